' Renders a dashboard of inpatient discharge requests for one day, with a progress track for each
' request and a set of totals for each step. Page_Load checks the session and fixes the day in the
' hidvdate hidden field. It then runs LoadSpecificRights, which may set hidischgentryfrmreq,
' before GetDischargeRequests builds the HTML. The order matters because GetDischargeRequests
' reads that flag to decide whether rows get the ClassReqRow class. The button handler rebuilds
' the same output on postback, using the day already held in hidvdate.
Imports Cylaza.Sysatro.CAS.Domain
Imports System.Data

Partial Class NS_NS_DischargeRequisition
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim CommFunctions As New GenFunction()
        CommFunctions.CheckSession()
        ' hidvdate is filled only when it is empty, so a day already posted back in the hidden
        ' field wins over the vdate query value. The query value is used only on the first request
        ' that carries it.
        If String.IsNullOrEmpty(hidvdate.Value) Then
            If Len(Request("vdate")) > 0 Then
                hidvdate.Value = Request("vdate")
            Else
                ' The default is today's date in the same dd/MM/yyyy pattern that
                ' GetDischargeRequests uses to parse the field. A different pattern here would
                ' break that conversion.
                hidvdate.Value = DateTime.Now.ToString("dd/MM/yyyy")
            End If
        End If
        ' Runs on every load, postbacks included, and always before any table build, so
        ' hidischgentryfrmreq is set before GetDischargeRequests reads it.
        LoadSpecificRights()

        ' Only the first GET builds the table here. On a postback from btnLoadRequest the rebuild
        ' comes from its click handler, so the HTML is not built twice in one request.
        If Not IsPostBack Then
            GetDischargeRequests()
        End If
    End Sub
    ''' <summary>
    ''' Sets hidischgentryfrmreq to "Y" when the user's menu data for this module contains the
    ''' DISCHARGENTRY_FROM_DISCHARGEREQ entry. It returns False after logging any failure, and
    ''' Page_Load ignores the result. The code here never sets the flag back to another value.
    ''' </summary>
    Private Function LoadSpecificRights() As Boolean
        Dim obj As New MenuBLL()
        Dim dtUserSpecificRds As New DataTable()
        Dim cFun As New GenFunction()
        Try
            ' Reads three session values with ToString. If any of them is missing, the resulting
            ' exception goes to the Catch block, which logs it, and the flag keeps its current
            ' value.
            dtUserSpecificRds = obj.GetUserMenuData(HttpContext.Current.Session("HOCODE").ToString(), HttpContext.Current.Session("UserCode").ToString(), HttpContext.Current.Session("UserName").ToString(), "NS", "S", "")
            If dtUserSpecificRds.Rows.Count > 0 Then
                Dim drv As DataRow
                ' Select with no arguments returns every row, so each menu row is checked. A row
                ' whose unique ID is DBNull is skipped instead of being compared.
                For Each drv In dtUserSpecificRds.Select()
                    If Not IsDBNull(drv("CMENU_UNIQUEID")) Then
                        If drv("CMENU_UNIQUEID").ToString() = "DISCHARGENTRY_FROM_DISCHARGEREQ" Then
                            hidischgentryfrmreq.Value = "Y"
                        End If
                    End If
                Next
            End If
            Return True
        Catch ex As Exception
            ' The log entry holds the method name, the exception message and the raw request URL,
            ' so a failure can be traced to the page and query that caused it.
            cFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds the table and totals for the day held in hidvdate. Nothing in this handler changes
    ''' that day.
    ''' </summary>
    Protected Sub btnLoadRequest_ServerClick(sender As Object, e As System.EventArgs) Handles btnLoadRequest.ServerClick
        GetDischargeRequests()
    End Sub
    ''' <summary>
    ''' Builds the request table into DvInner and the per-step totals into divSummaryContent. Each
    ''' row shows eleven steps in fixed order: DR, MRR, MR, AD, ADB, DS, DBI, DBG, RG, CR, RC. A step
    ''' counts as done when its timestamp column is not null.
    ''' </summary>
    Sub GetDischargeRequests()
        ' tstamp carries the time of the last completed step through one row. Each completed step
        ' measures its delay from that time and then becomes the new start point. Pending steps do
        ' not move it.
        Dim CommFunctions As New GenFunction()
        Dim dt As New DataTable
        Dim OBJADT As New IPAdmissionBLL
        Dim iSlNo As Integer
        Dim SBStatus As New Text.StringBuilder
        Dim vheading As String
        Dim vmincal As Integer
        Dim tstamp As Date
        ' vlatereq is True only when the row's request date equals today's server date. Pending
        ' steps get a data-delay only then, so the running wait is shown just for requests raised
        ' today.
        Dim vlatereq As Boolean = False
        Dim drgrp As DataRow
        Dim totreq As Integer
        Dim totreceipt As Integer
        Dim totmedreturnreq As Integer
        Dim totmedreturn As Integer
        Dim totadvmedsbld As Integer
        Dim totadvmed As Integer
        Dim totdisgenrpt As Integer
        Dim totdisginit As Integer
        Dim totdisbilled As Integer
        Dim totcleanreq As Integer
        Dim totrmready As Integer
        Dim vstfstr As String
        Dim vheadtxt As String
        Try
            Dim vTmpDate As Date
            ' The hidden field's dd/MM/yyyy text is converted into vTmpDate, which is passed by
            ' reference, and that date picks the day of requests to load.
            CommFunctions.ConvertToDate(hidvdate.Value, vTmpDate, "dd/MM/yyyy")
            dt = OBJADT.GetDischargeStatus(HttpContext.Current.Session("HoCode"), vTmpDate)
            ' The header has ten columns. The empty-result row further down spans colspan 10 so
            ' that it stays aligned with this header.
            SBStatus.AppendLine("    <table id='tblDischargeRqstn' class='CommonTable' cellspacing='0' cellpadding='0' width='100%'>")
            SBStatus.AppendLine("    <thead>")
            SBStatus.AppendLine("        <tr>")
            SBStatus.AppendLine("            <th width='1%'>Sl#</th>")
            SBStatus.AppendLine("            <th width='5%'>Req. Date</th>")
            SBStatus.AppendLine("            <th width='5%'>Patient ID</th>")
            SBStatus.AppendLine("            <th width='10%'>Patient Name</th>")
            SBStatus.AppendLine("            <th width='9%'>Doctor</th>")
            SBStatus.AppendLine("            <th width='5%'>Bed</th>")
            SBStatus.AppendLine("            <th width='5%'>Nursing Station</th>")
            SBStatus.AppendLine("            <th width='10%'>Discharge Date</th>")
            SBStatus.AppendLine("            <th width='10%'>Reason</th>")
            SBStatus.AppendLine("            <th width='40%'>Status</th>")
            SBStatus.AppendLine("        </tr>")
            SBStatus.AppendLine("    </thead>")
            SBStatus.AppendLine("    <tbody>")
            vlatereq = False
            ' Uses an empty filter, so every row is returned, sorted ascending by Req_Date. The
            ' serial number in the first column follows this order.
            For Each drgrp In dt.Select("", "Req_Date")
                '''''Patient Header
                iSlNo += 1
                ' The data attributes are built for the tr element and are HTML-encoded. The
                ' discharged and billed flags below come from the same DischargeInitiated and
                ' BillGenerated columns that drive the DBI and DBG steps.
                vstfstr = "data-ptno='" & HttpUtility.HtmlEncode(drgrp("pt_no")) & "' "
                vstfstr = vstfstr & "data-ipno='" & HttpUtility.HtmlEncode(drgrp("ip_no")) & "' "
                vstfstr = vstfstr & "data-reason='" & HttpUtility.HtmlEncode(drgrp("ReasonCode")) & "'"
                If Not IsDBNull(drgrp("DischargeInitiated")) Then
                    vstfstr = vstfstr & "data-discharged='Y'"
                Else
                    vstfstr = vstfstr & "data-discharged='N'"
                End If
                If Not IsDBNull(drgrp("BillGenerated")) Then
                    vstfstr = vstfstr & "data-billed='Y'"
                Else
                    vstfstr = vstfstr & "data-billed='N'"
                End If

                ' ClassReqRow is added only when LoadSpecificRights granted the right, so users
                ' without it get the same data attributes but not that class.
                If hidischgentryfrmreq.Value = "Y" Then
                    SBStatus.AppendLine("<tr class='ClassReqRow' " & vstfstr & ">")
                Else
                    SBStatus.AppendLine("<tr " & vstfstr & ">")
                End If
                SBStatus.AppendLine("    <td style=''>" & iSlNo & "</td>")
                SBStatus.AppendLine("    <td style=''>" & CommFunctions.GetDateString(drgrp("req_date"), "dd/MM/yyyy hh:mm tt") & "</td>")
                SBStatus.AppendLine("    <td style=''>" & HttpUtility.HtmlEncode(drgrp("pt_no")) & "")
                SBStatus.AppendLine("    </td>")
                SBStatus.AppendLine("    <td style=''><span class='spnPatientName' title='" & HttpUtility.HtmlEncode(drgrp("ptc_ptname")) & "'>" & HttpUtility.HtmlEncode(drgrp("ptc_ptname")) & "</span></td>")
                SBStatus.AppendLine("    <td style='' title='" & HttpUtility.HtmlEncode(drgrp("doc_name")) & "'><span class='spnPatientName' style='max-width:100px !important'>Dr." & HttpUtility.HtmlEncode(drgrp("doc_name")) & "")
                SBStatus.AppendLine("        </span></td>")
                SBStatus.AppendLine("    <td style=''><span class='spnPatientName'>" & HttpUtility.HtmlEncode(drgrp("bed_no")) & "</span></td>")
                SBStatus.AppendLine("    <td style=''><span class='spnPatientName' style='max-width:70px !important' title='" & HttpUtility.HtmlEncode(drgrp("nsc_desc")) & "'>" & HttpUtility.HtmlEncode(drgrp("nsc_desc")) & "</span></td>")
                SBStatus.AppendLine("    <td style=''><span class='spnPatientName' style='max-width:70px !important'>" & CommFunctions.GetDateString(drgrp("PlanningDate"), "dd/MM/yyyy") & "</span></td>")
                SBStatus.AppendLine("    <td style=''><span class='spnPatientName' style='max-width:70px !important'>" & HttpUtility.HtmlEncode(drgrp("disch_reason")) & "</span></td>")
                SBStatus.AppendLine("    <td style='height:25px;'>")
                SBStatus.AppendLine("        <div class='Parent'>")

                '''''Req. Added
                If Not IsDBNull(drgrp("req_date")) Then
                    ' DR is the starting point of the row, so it carries a date but no data-delay.
                    ' A request date of today also turns on the pending-delay display for the
                    ' later steps.
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("req_date"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Discharge requested"
                    ' Seeds tstamp with the request time, so the first completed step measures its
                    ' delay from the moment the discharge was requested.
                    tstamp = drgrp("req_date")
                    totreq = totreq + 1
                    If tstamp.Date = Date.Today Then
                        vlatereq = True
                    Else
                        vlatereq = False
                    End If
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Discharge requested"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                End If
                SBStatus.AppendLine("    <div class='StatusItem DR " & vheading & "' " & vstfstr & " title='" & vheadtxt & "'>DR</div>")

                If Not IsDBNull(drgrp("MedicineReturnRequest")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("MedicineReturnRequest"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Medicine return request"
                    ' Worked example: DR at 10:00 and MRR at 10:45 give data-delay='45'. tstamp
                    ' then moves to 10:45, so the next completed step is measured from the
                    ' medicine return request instead of the original request.
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("MedicineReturnRequest"))
                    tstamp = drgrp("MedicineReturnRequest")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totmedreturnreq = totmedreturnreq + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Medicine return request"
                    ' Worked example: the last completed step was at 10:45, this step is pending,
                    ' the request was made today and the time now is 11:30. This gives
                    ' data-delay='45'. Each following pending step in the row gets the same 45,
                    ' because tstamp only moves on completed steps.
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                ' The connector before each step shares that step's Completed class, so a line is
                ' drawn as done exactly when the step it leads to is done.
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem MRR " & vheading & "' " & vstfstr & " title='" & vheadtxt & "'>MRR</div>")

                If Not IsDBNull(drgrp("MedicineReturnFinalised")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("MedicineReturnFinalised"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Medicine return"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("MedicineReturnFinalised"))
                    tstamp = drgrp("MedicineReturnFinalised")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totmedreturn = totmedreturn + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Medicine return not done"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem MR " & vheading & "' " & vstfstr & " title='" & vheadtxt & "'>MR</div>")

                '''''Med. Added
                If Not IsDBNull(drgrp("DischargeMedicine")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("DischargeMedicine"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Advice on discharge"
                    ' Delays can be negative when a later step's timestamp comes before the
                    ' previous completed step. For example, AD at 10:30 after MR at 10:45 gives
                    ' data-delay='-15'.
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("DischargeMedicine"))
                    tstamp = drgrp("DischargeMedicine")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totadvmed = totadvmed + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Advice on discharge not done"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem AD " & vheading & "' " & vstfstr & " title='" & vheadtxt & "'>AD</div>")

                '''''Med. Billed
                If Not IsDBNull(drgrp("DischargeMedicineBilled")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("DischargeMedicineBilled"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Advice on discharge - billed"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("DischargeMedicineBilled"))
                    tstamp = drgrp("DischargeMedicineBilled")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totadvmedsbld = totadvmedsbld + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Advice on discharge - not billed"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                ' The same pattern repeats for every remaining step. A timestamp means Completed,
                ' a formatted date, a delay from tstamp and a count in the step's total. A null
                ' means no class and no date, and a wait since tstamp only for today's requests.
                SBStatus.AppendLine("    <div class='StatusItem ADB " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>ADB</div>")


                ''''Disch. Summary 
                If Not IsDBNull(drgrp("DischargeSummaryFinalised")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("DischargeSummaryFinalised"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Discharge summary generated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("DischargeSummaryFinalised"))
                    tstamp = drgrp("DischargeSummaryFinalised")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totdisgenrpt = totdisgenrpt + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Discharge summary not generated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem DS " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>DS</div>")

                '''''Bill Initiated
                If Not IsDBNull(drgrp("DischargeInitiated")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("DischargeInitiated"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Discharge bill initiated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("DischargeInitiated"))
                    tstamp = drgrp("DischargeInitiated")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totdisginit = totdisginit + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Discharge bill not initiated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem DBI " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>DBI</div>")

                '''''Bill Generated
                If Not IsDBNull(drgrp("BillGenerated")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("BillGenerated"), "dd/MM/yyyy hh:mm tt") & "'"
                    ' The bill number, mode and serial are attached only to a completed DBG step.
                    ' A pending DBG step carries none of them.
                    vstfstr = vstfstr & " data-billno='" & HttpUtility.HtmlEncode(drgrp("DisBillNo")) & "'"
                    vstfstr = vstfstr & " data-billmode='" & HttpUtility.HtmlEncode(drgrp("DisBillMode")) & "'"
                    vstfstr = vstfstr & " data-billslno='" & HttpUtility.HtmlEncode(drgrp("DisBillSerial")) & "'"
                    vheadtxt = "Discharge bill generated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("BillGenerated"))
                    tstamp = drgrp("BillGenerated")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totdisbilled = totdisbilled + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Discharge bill not generated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem DBG " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>DBG</div>")

                '''''Bill Receipt
                If Not IsDBNull(drgrp("BillReceipt")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("BillReceipt"), "dd/MM/yyyy hh:mm tt") & "'"
                    ' Appending "" turns a DBNull mode into an empty string before the compare.
                    ' Mode "R" only changes the tooltip wording. The step is still marked
                    ' completed and still counted in totreceipt.
                    If drgrp("DisBillMode") & "" = "R" Then
                        vheadtxt = "Receipt not required"
                    Else
                        vheadtxt = "Receipt generated"
                    End If
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("BillReceipt"))
                    ' A receipt in mode "R" still moves tstamp, so the clean-request delay that
                    ' follows is measured from this receipt time.
                    tstamp = drgrp("BillReceipt")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totreceipt = totreceipt + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Receipt not generated"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem RG " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>RG</div>")

                '''''Clean Request
                If Not IsDBNull(drgrp("RoomCleanRequest")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("RoomCleanRequest"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Cleaning request given"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("RoomCleanRequest"))
                    tstamp = drgrp("RoomCleanRequest")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totcleanreq = totcleanreq + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Cleaning request not given"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                ' CR and RC come last in the track. Room cleaning delays are therefore measured
                ' from the receipt, or from whichever earlier step last had a timestamp.
                SBStatus.AppendLine("    <div class='StatusItem CR " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>CR</div>")

                '''''Room Ready
                If Not IsDBNull(drgrp("RoomReady")) Then
                    vheading = "Completed"
                    vstfstr = "data-date='" & CommFunctions.GetDateString(drgrp("RoomReady"), "dd/MM/yyyy hh:mm tt") & "'"
                    vheadtxt = "Room cleaned"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, drgrp("RoomReady"))
                    tstamp = drgrp("RoomReady")
                    vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    totrmready = totrmready + 1
                Else
                    vheading = ""
                    vstfstr = ""
                    vheadtxt = "Room cleaning not done"
                    vmincal = DateDiff(DateInterval.Minute, tstamp, Date.Now)
                    If vlatereq Then
                        vstfstr = vstfstr & " data-delay='" & vmincal & "'"
                    End If
                End If
                SBStatus.AppendLine("    <div class='StatusLine " & vheading & "' ></div>")
                SBStatus.AppendLine("    <div class='StatusItem RC " & vheading & "' " & vstfstr & "  title='" & vheadtxt & "'>RC</div>")

                SBStatus.AppendLine("</div>")
                SBStatus.AppendLine("    </td>")
                SBStatus.AppendLine("</tr>")
            Next
            ' iSlNo stays 0 only when the query returned no rows. In that case a single message
            ' row replaces the body, and every total below is 0.
            If iSlNo = 0 Then
                SBStatus.AppendLine("<tr class=''>")
                SBStatus.AppendLine("    <td style='text-align:center;' colspan='10'>No discharge request found!</td>")
                SBStatus.AppendLine("</tr>")
            End If
            SBStatus.AppendLine("</tbody>")
            SBStatus.AppendLine("</table>")
            ' The table is written to DvInner before the builder is cleared and reused for the
            ' totals. An exception while the rows are built therefore leaves DvInner without the
            ' new table.
            Me.DvInner.InnerHtml = SBStatus.ToString()
            SBStatus.Clear()
            ' Each total counts rows whose step has a timestamp, whatever its delay. The totals
            ' appear in step order.
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totreq & "</span></div><div class='SummaryNote'>Discharge Requests</div>")
            ' The order of the totals differs slightly from the track. Advice on Discharge comes
            ' before Advice on Discharge Billed, matching the AD then ADB steps.
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totmedreturnreq & "</span></div><div class='SummaryNote'>Medicine Return Requests</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totmedreturn & "</span></div><div class='SummaryNote'>Medicine Return</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totadvmed & "</span></div><div class='SummaryNote'>Advice on Discharge</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totadvmedsbld & "</span></div><div class='SummaryNote'>Advice on Discharge Billed</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totdisgenrpt & "</span></div><div class='SummaryNote'>Discharge Summary</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totdisginit & "</span></div><div class='SummaryNote'>Billing Initiated</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totdisbilled & "</span></div><div class='SummaryNote'>Bill Generated</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totreceipt & "</span></div><div class='SummaryNote'>Receipt Generated</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totcleanreq & "</span></div><div class='SummaryNote'>Cleaning Request</div>")
            SBStatus.AppendLine(" <div class='SummaryCount'><span>" & totrmready & "</span></div><div class='SummaryNote'>Room Cleaned</div>")
            ' divSummaryContent gets only the totals markup, which is built from the same counters
            ' that each completed step increases.
            Me.divSummaryContent.InnerHtml = SBStatus.ToString()
        Catch ex As Exception
            CommFunctions.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name & " : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl & " - " & System.Reflection.MethodBase.GetCurrentMethod().DeclaringType.Name, ex, "", "")
            ' After logging, a client script shows an error dialog. The exception does not escape
            ' to the page, so the rest of the request continues.
            CommFunctions.RunScript(Me, "ShowError('Error','Failed to load discharge requests');", False)
        End Try
    End Sub

End Class
