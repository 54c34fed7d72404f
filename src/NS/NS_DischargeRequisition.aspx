<%@ Page Title="" Language="VB" MasterPageFile="~/NS/NursesHome.master" AutoEventWireup="false" CodeBehind="NS_DischargeRequisition.aspx.vb" Inherits="NS_NS_DischargeRequisition" %>

<asp:Content ID="Content3" runat="server" contentplaceholderid="head">
    <title>Nursing</title>
    <script type="text/javascript">
        var today = '<%= Date.Today.ToString("dd MMM yyyy")%>';
        var vdate = '<%= Request("vdate")%>';
        $(document).ready(function () {
            $('#btnRefresh').click(function () { $('#<%= btnLoadRequest.ClientID %>').click(); });
        });
    </script>
</asp:Content>
<asp:Content ID="Content2" runat="server" contentplaceholderid="ContentPlaceHolder1">
    <div style="width:100%;">
      
        <div style="padding-left: 10px;width:99%;">

           <input type="hidden" runat="server" id="hidvdate" />
           <input type="hidden" id="hidischgentryfrmreq" runat="server" />

            <asp:UpdateProgress ID="UpdateProgess1" runat="server">
                    <ProgressTemplate>
                    <div class="divLoadStatus">
                        Processing.. Please Wait...</div>
                </ProgressTemplate>
            </asp:UpdateProgress>
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                    <div id="DvInner" runat="server" style="width:100%;box-sizing:border-box; height: auto;overflow:auto;">
                          
                        </div>
                    <div style="width: 74%; margin-left: auto; margin-right: auto; padding-top: 3px;">
                        <div style="padding-left: 10px;background-color: rgb(193, 193, 193); padding-bottom: 3px;
                            color: White; font-weight: bold; font-size: 15px; height: 20px;">Discharge Requisition</div>
                        <div class="mrn">
                            <div class="SummaryMain" id="divSummaryContent" runat="server">                                             	                      
                     </div>
                  </div>
                </div>
                </ContentTemplate>
                <Triggers>
                    <asp:AsyncPostBackTrigger ControlID="btnLoadRequest" EventName="ServerClick" />
                </Triggers>
            </asp:UpdatePanel>
        </div>

        <div id="DivRightDate" style="padding-top: 13px; padding-bottom: 10px;">
            <img class="NewButton" id="btnRefresh" title="Refresh" src="../img/Refresh.png" style="vertical-align: bottom;" />
            <input type="submit" runat="server" id="btnLoadRequest" value="Load Requests" style="display:none;" />
           
            <span style="font-weight: bold; font-family: Verdana; color: #A1A1A1; font-size: 22px; vertical-align: bottom;">
        <%= Date.Today.ToString("dd/MM/yyyy")%>
            </span>
        </div>
    </div>
    
</asp:Content>
