-- Tables of the Discharge Requisition page. Safe to run again on an existing database.

-- One row a discharge request; each step column is NULL while that step is pending.
CREATE TABLE IF NOT EXISTS discharge_request (
    id                        serial PRIMARY KEY,
    ho_code                   varchar(20)  NOT NULL,
    pt_no                     varchar(20)  NOT NULL,
    ip_no                     varchar(20)  NOT NULL,
    ptc_ptname                varchar(100),
    doc_name                  varchar(100),
    bed_no                    varchar(20),
    nsc_desc                  varchar(100),
    ReasonCode                varchar(20),
    disch_reason              varchar(200),
    PlanningDate              timestamp,
    req_date                  timestamp    NOT NULL,
    MedicineReturnRequest     timestamp,
    MedicineReturnFinalised   timestamp,
    DischargeMedicine         timestamp,
    DischargeMedicineBilled   timestamp,
    DischargeSummaryFinalised timestamp,
    DischargeInitiated        timestamp,
    BillGenerated             timestamp,
    DisBillNo                 varchar(20),
    DisBillMode               varchar(5),
    DisBillSerial             varchar(20),
    BillReceipt               timestamp,
    RoomCleanRequest          timestamp,
    RoomReady                 timestamp
);

-- Menu entries and specific rights of each user, by module (e.g. NS) and menu type (e.g. S).
CREATE TABLE IF NOT EXISTS user_menu (
    ho_code        varchar(20)  NOT NULL,
    user_code      varchar(20)  NOT NULL,
    module_code    varchar(10)  NOT NULL,
    menu_type      varchar(5)   NOT NULL,
    cmenu_uniqueid varchar(100) NOT NULL
);
