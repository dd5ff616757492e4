<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="PaymentHistory.aspx.vb"
    Inherits="PP_PaymentHistory" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head>

    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
<title>|| Patient Portal ||</title>
   
    <link href="css/inner_css.css" rel="stylesheet" type="text/css" />
    <link href="css/responsive.css" rel="stylesheet" type="text/css" />
    <link href="CSS/buttons.css" rel="stylesheet" type="text/css" />
    <meta name="viewport" content="width=device-width, initial-scale=1">
    <script type="text/javascript" src="../jqueryui/js/jquery-1.9.0.js"></script>
    <script src="js/jquery-ui-1.10.0.custom.js" type="text/javascript"></script>
    <link href="CSS/jquery-ui-1.10.0.custom.css" rel="stylesheet" type="text/css" />

    


   
    <style type="text/css">
      

    </style>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <asp:UpdateProgress ID="UpdateProgress1" runat="server" AssociatedUpdatePanelID="UpdatePanel1">
        <ProgressTemplate>                    
            <div class="divLoadStatus" style="top: 40px">
                Loading...
            </div>               
        </ProgressTemplate>
    </asp:UpdateProgress>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
         <div id="BodyCover" class="hideContent" style="display: none;">
        </div>
            <div class="content_box">
                <h2>
                    Payment History</h2>
                 <div class="OptionCard" style="display:<%= Iif(Request("Mode")="MobileApp","Block","None") %>">
                <div class="option_box" runat="server" id="divHospital">
                    <p>
                        Hospital</p>
                    <asp:DropDownList ID="cmbHospital" runat="server" class="input_option" AutoPostBack="True">
                    </asp:DropDownList>
                </div>
                <div class="option_box">
                    <p>
                        Patient</p>
                    <asp:DropDownList ID="cmbPatient" runat="server" class="input_option" AutoPostBack="True">
                    </asp:DropDownList>
                </div>
                <div class="option_box" style="">
                    <p>
                        Status</p>
                    <asp:DropDownList ID="cmbStatus" runat="server" class="input_option" AutoPostBack="True">
                    </asp:DropDownList>
                </div>
                <div class="clear">
                </div>
                <br />
                <div class="clear" style="">
                </div>
                <br />
                <input type="hidden" runat="server" id="hidbmslno" />
                <input type="hidden" runat="server" id="hidbmno" />
                <input type="hidden" runat="server" id="hidbmddt" />
                <input type="hidden" runat="server" id="hidptname" />
                </div>
                <div class="CardContainer">
                <div runat="server" id="divNoData" style="text-align: center;font-size: 16px;color: gray;">No payment history !</div>
                <asp:Repeater ID="rptList" runat="server">
                    <HeaderTemplate>
                    
                    </HeaderTemplate>
                    <ItemTemplate>
                        <div class="ViewCard" data-prckey='<%#Container.DataItem("OPC_KEY")%>' data-reqtype='<%#Container.DataItem("OPC_TRANSTYPE")%>'
                             data-ptno='<%#Container.DataItem("PT_NO")%>' data-ptname='<%#Container.DataItem("PTC_PTNAME")%>'
                             data-prddate='<%#New GenFunction().GetDateString(Container.DataItem("OPD_DATE"), "dd/MM/yyyy hh:mm:ss tt")%>'
                             data-amount='<%#FormatNumber(Container.DataItem("OPN_AMOUNT"), 2, TriState.UseDefault, TriState.UseDefault, TriState.False)%>'
                             data-ipno='<%#Container.DataItem("IP_NO")%>' data-status='<%#Container.DataItem("OPC_PAYMENTSTATUS")%>' 
                             data-BankTransId='<%#Container.DataItem("OPC_PGTXNID")%>' data-BankReceipt='<%#Container.DataItem("OPC_PGRECEIPTNO")%>'
                             data-BankReceipt='<%#Container.DataItem("OPC_TRANSINFO")%>'   >
                            <div class="Item">
                                <div class="ItemLabel">
                                    Transaction Id
                                </div>
                                <div class="ItemValue">
                                    <%#Container.DataItem("OPC_KEY")%>                                    
                                </div>
                            </div>
                            <div class="Item">
                                <div class="ItemLabel">
                                    Transaction Date
                                </div>
                                <div class="ItemValue">
                                    <%#New GenFunction().GetDateString(Container.DataItem("OPD_DATE"), "dd/MM/yyyy hh:mm:ss tt")%>
                                </div>
                            </div>
                            <div class="Item">
                                <div class="ItemLabel">
                                    Type
                                </div>
                                <div class="ItemValue">
                                   <label class="StatusLegend <%#Container.DataItem("OPC_TRANSTYPE")%>"> 
                                   <%#IIf(Container.DataItem("OPC_TRANSTYPE") = "GeneralBill", "General Bill", IIf(Container.DataItem("OPC_TRANSTYPE") = "PharmacyBill", "Pharmacy Bill", IIf(Container.DataItem("OPC_TRANSTYPE") = "Advance", "Advance", IIf(Container.DataItem("OPC_TRANSTYPE") = "DischargeBill", "Discharge Bill", Container.DataItem("OPC_TRANSTYPE")))))%></label>
                                </div>
                            </div>                            
                            <div class="Item">
                                <div class="ItemLabel">
                                    Bill#
                                </div>
                                <div class="ItemValue">
                                    <%#Container.DataItem("OPC_TRANSINFO")%>                                    
                                </div>
                            </div>
                             
                            <div class="Item">
                                <div class="ItemLabel">
                                    Patient ID
                                </div>
                                <div class="ItemValue">
                                    <%#Container.DataItem("PT_NO")%>
                                </div>
                            </div>
                          <div class="Item">
                                <div class="ItemLabel">
                                    Patient Name
                                </div>
                                <div class="ItemValue">
                                    <%#Container.DataItem("PTC_PTNAME")%>
                                </div>
                            </div>
                           
                           
                            <div class="Item">
                                <div class="ItemLabel">
                                    Amount
                                </div>
                                <div class="ItemValue Highlight">
                                    <%#FormatNumber(Container.DataItem("OPN_AMOUNT"), 2, TriState.UseDefault, TriState.UseDefault, TriState.False)%>
                                </div>
                            </div>
                            <div class="Item">
                                <div class="ItemLabel">
                                    Status
                                </div>
                                <div class="ItemValue">
                                   <label class="StatusLegend <%#IIf(Container.DataItem("OPC_PAYMENTSTATUS") = "S", "Success", "Failed")%>"> 
                                   <%#IIf(Container.DataItem("OPC_PAYMENTSTATUS") = "S", "Success", "Failed")%></label>
                                </div>
                            </div>
                            <div class="CardFooter">&nbsp;
                                <input type="button"  style="float:right;" class="ActionButton btnPay" value="View Details"/>
                            </div>
                        </div>                                             
                    </ItemTemplate>
                    <FooterTemplate>                       
                    </FooterTemplate>
                </asp:Repeater>
                </div>
                <br />
                <div class="clear" style="">
                </div>
                </div>
                <input type="button" runat="server" id="btnbind" value="binddata" style="display: none;" />
                <input type="button" runat="server" id="btnpreview" value="Preview" style="display: none;" />
                <input type="hidden" runat="server" id="hdnReqId" value="" />
                <input type="hidden" runat="server" id="hdnReqType" value="" />
                  <div class="clear">
                </div>
                <div runat="server" id="divMessage" style="color: red; margin-top: 7px; display: none; margin: 10px;
                    font-weight: bold;" class="divMessage">
                </div>
                <script type="text/javascript">
                    
                    $(document).ready(function () {
                        // Bound on the document, so that it serves the cards that a filter's async postback puts in place too.
                        $(document).on('click', '.btnPay', function () {
                            var card = $(this).closest('.ViewCard');
                            var details = $('<table></table>');
                            $.each([['Transaction Id', 'prckey'], ['Type', 'reqtype'], ['Transaction Date', 'prddate'], ['Patient ID', 'ptno'], ['Patient Name', 'ptname'], ['IP No', 'ipno'],
                                    ['Amount', 'amount'], ['Status', 'status'], ['Bank Transaction Id', 'banktransid'], ['Bank Receipt No', 'bankreceipt']], function (i, field) {
                                var value = card.attr('data-' + field[1]);
                                details.append($('<tr></tr>').append($('<th align="left"></th>').text(field[0]), $('<td></td>').text(field[1] == 'status' ? (value == 'S' ? 'Success' : 'Failed') : value)));
                            });
                            details.dialog({ title: 'Payment Details', modal: true, width: 400, close: function () { $(this).remove(); } });
                        });
                    });

                </script>
        </ContentTemplate>
    </asp:UpdatePanel>
    </form>
</body>
</html>
