<%@ Page Language="vb" AutoEventWireup="false" CodeBehind="DietaryBilling.aspx.vb" Inherits="Dietary_DietaryBilling" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <title>Billing</title>
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <script type="text/javascript" src="../jqueryui/js/jquery-1.9.0.js"></script>
    <script type="text/javascript" src="../jqueryui/js/jquery-ui-1.10.0.custom.js"></script>
    <script type="text/javascript" src="DietaryBilling.js"></script>
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">
        function hidesearch() {
            $('#btnstSearch').hide();
            return true;
        }
        function DisableCancelButton(tmval) {
            $('#btncancel').attr("disabled", "disabled");
            $('#<%= btSave.ClientID %>').attr("disabled", "disabled");
            return true;
        }
        function Enable() {
            $('input[id^="RptBillDetl"]').attr('disabled', false);
           // $('#<%= btSave.ClientID %>').attr("disabled", false);
            $('#btncancel').attr("disabled", false);
            return true;
        }
        function Disable() {
            $('input[id^="RptBillDetl"]').attr('disabled', 'disabled');
            return true;
        }
    </script>
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <asp:UpdateProgress ID="updateProgress1" runat="server">
        <ProgressTemplate>
            <div class="divLoadStatus" style="top: 0px">
                Working...Please Wait...</div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <div class="LGBorder LGShadow" style="width: 99.5%; height: 98%; margin-left: 1%;
        margin-top: 4px;">
        <asp:UpdatePanel ID="UpdatePanel" runat="server">
            <ContentTemplate>
                <div>
                <div style="position: inherit; height:8%;">
                    <table id="tblbillheader" style="width: 99.5%; height: 98%;" 
                        cellspacing="2" cellpadding="2" rules="none">
                        <tr style=" height:12%;">
                            <td style="color: Black; text-align: right; width:5%;">
                                Bill#
                            </td>
                            <td style="text-align: left; width: 20%;">
                                <input id="txtBill" readonly="readonly" type="text" runat="server" style="width:93%;" />
                            </td>
                            <td style="color: Black; text-align: right; width:5%;">
                                Type
                            </td>
                            <td style="text-align: left; width: 20%;">
                                <asp:DropDownList runat="server" ID="cmbtype" AutoPostBack="false" name="ddlBill"
                                    onchange="clrscr(),ChangeType()" Style="width: 96%;" size="1">
                                    <asp:ListItem Value="G">General</asp:ListItem>
                                    <asp:ListItem Value="S">Staff</asp:ListItem>
                                </asp:DropDownList>
                            </td>
                            <td style="width: 7%; text-align: right; color: Black;">
                                Payment type
                            </td>
                            <td style="text-align: left; width: 20%;">
                                <asp:DropDownList runat="server" ID="cmbPaymentType" AutoPostBack="false" name="ddlBill"
                                    Style="width: 96%;" size="1">
                                    <asp:ListItem Value="I">Inpatient</asp:ListItem>
                                    <asp:ListItem Value="C">Cash</asp:ListItem>
                                    <asp:ListItem Value="R">Credit</asp:ListItem>
                                    <asp:ListItem Value="M">Complimentary</asp:ListItem>
                                </asp:DropDownList>
                            </td>
                            <td style="text-align: center; color: Black; text-align: right;">
                                Date
                            </td>
                            <td style="text-align: left; width: 17%;">
                                <input id="txtdate" type="text" style="width:93%;" runat="server" readonly="readonly" />
                            </td>
                        </tr>
                        <tr>
                            <td id="psId" runat="server" style="color: Black; text-align: right; width:5%;">
                                Patient ID
                            </td>
                            <td style="width: 20%; text-align: left; width:20%;">
                                <input id="txtPtno" maxlength="10" type="text" runat="server" style="width:92%;" class="input_allocate4 Mandatory" />
                                <input id="btnstSearch" runat="server" type="button" class="NewButton" value="__"
                                    title="Search Staff" style="display: none;" />
                            </td>
                            <td id="txtname" style="color: Black; text-align: right; width:10%;">
                                Name
                            </td>
                            <td style="text-align: Left; width:20%;">
                                <input id="txtpname" type="text" runat="server" style="width: 92%;" readonly="readonly" />
                            </td>
                            <td style="width: 8%; text-align: right; color: Black;">
                                Customer
                            </td>
                            <td colspan="3" style="text-align: left; width:25%;">
                                <input id="txtCustomer" disabled="disabled" type="text" runat="server" style="width: 93%;" />
                            </td>
                        </tr>
                    </table>
                    <div id="divhid" style="display: none;">
                        <input id="hidCustmrCode" runat="server" type="hidden" />
                        <input id="hidRateEdit" runat="server" type="hidden" />
                        <input id="hidIpno" runat="server" type="hidden" />
                        <input id="hidCustomer" runat="server" type="hidden" />
                        <input id="hidStCode" runat="server" type="hidden" />
                        <input id="hidScCode" runat="server" type="hidden" />
                        <input id="hidgross" runat="server" type="hidden" />
                        <input id="hiddiscamt" runat="server" type="hidden" />
                        <input id="hidnetamt" runat="server" type="hidden" />
                        <input id="hdnbillslno" runat="server" type="hidden" />
                        <input id="hdnempcode" runat="server" type="hidden" />
                        <input id="hdncanceltype" runat="server" type="hidden" />
                        <input id="hdncancelstat" runat="server" type="hidden" />
                          <input id="hdnpaymentype" runat="server" type="hidden" />
                    </div>
                    
                </div>
                <div id="divBillDtl" class="LGBorder" style="height: 82%; width: 99.6%; overflow-y: auto; margin-left: 0%; margin-top: 3px;">
                    <asp:Repeater ID="RptBillDetl" runat="server" Visible="true">
                        <HeaderTemplate>
                            <table id="tblitemlist" cellspacing="0" class="display expandable-table dataTable"
                                style="width: 100%; text-align: center; overflow-y: auto;">
                                <thead style="text-align: center">
                                    <tr style="background-color: #dceaf7; height: 20px; text-align: center">
                                        <th id="th5" style="width: 1%;">
                                            Slno
                                        </th>
                                        <th id="th1" style="width: 10%;">
                                            Item
                                        </th>
                                        <th id="tbcode" style="width: 2%; text-align: right;">
                                            Units
                                        </th>
                                        <th id="tbcls" style="width: 2%; text-align: right;">
                                            Rate
                                        </th>
                                        <th id="th2" style="width: 2%; text-align: right; display:none ;">
                                            Disc%
                                        </th>
                                        <th id="th3" style="width: 2%; text-align: right;display:none ;">
                                            DiscAmt
                                        </th>
                                        <th class="" id="th4" style="width: 2%; text-align: right;">
                                            NetAmt
                                        </th>
                                        <th class="" style="width: 5%; display: none;">
                                        </th>
                                        <th class="" style="width: 1%; text-align: center;">
                                        </th>
                                        <th class="" style="width: 1%; text-align: center;">
                                        </th>
                                    </tr>
                                </thead>
                                <tbody>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr id="rwSeleceted" runat="server">
                                <td style="width: 1%;">
                                    <%# Container.DataItem("Slno") %>
                                </td>
                                <td style="width: 10%;" class="fixedtable">
                                    <%# Container.DataItem("Item") %>
                                </td>
                                <td style="width: 2%; text-align: right;">
                                    <%# Container.DataItem("Units") %>
                                </td>
                                <td style="width: 2%; text-align: right;">
                                    <%# Container.DataItem("Rate") %>
                                </td>
                                <td style="width: 2%; text-align: right;display:none ;">
                                    <%# Container.DataItem("Disc%") %>
                                </td>
                                <td style="width: 2%; text-align: right;display:none ;">
                                    <%# Container.DataItem("DiscAmt") %>
                                </td>
                                <td style="width: 2%; text-align: right;">
                                    <%# String.Format("{0:0.00}", DataBinder.Eval(Container.DataItem, "NetAmt")) %>
                                </td>
                                <td style="width: 5%; display: none;">
                                    <input type="hidden" id="hiditemName" runat="server" value='<%# Container.DataItem("Item") %>' />
                                    <input type="hidden" id="hiditemcodeM" runat="server" value='<%# Container.DataItem("ItemCode") %>' />
                                    <input type="hidden" id="hidUnt" runat="server" value='<%# Container.DataItem("Units") %>' />
                                    <input type="hidden" id="hidrte" runat="server" value='<%# Container.DataItem("Rate") %>' />
                                    <input type="hidden" id="hiddiscprc" runat="server" value='<%# Container.DataItem("Disc%") %>' />
                                    <input type="hidden" id="hiddiscamt" runat="server" value='<%# Container.DataItem("DiscAmt") %>' />
                                    <input type="hidden" id="hidNtAmt" runat="server" value='<%# String.Format("{0:0.00}", DataBinder.Eval(Container.DataItem, "NetAmt")) %>' />
                                    <input type="hidden" id="hidSavd" runat="server" value='<%# Container.DataItem("Saved") %>' />
                                    <input type="hidden" id="hidRemovd" runat="server" value='<%# Container.DataItem("Removed") %>' />
                                    <input type="hidden" id="hidEditd" runat="server" value='<%# Container.DataItem("Edited") %>' />
                                    <input type="hidden" id="hidItemSlno" runat="server" value='<%# Container.DataItem("ItemSlno") %>' />
                                </td>
                                <td class="" style="width: 1%; text-align: center;">
                                    <asp:ImageButton ID="ImageButton1" runat="server" CommandArgument='<%# Container.DataItem("ItemSlno") %>'
                                        ImageUrl="../Img/Edit.png" Style="padding: 1px; margin-top:1px;" CommandName="EditRow" CssClass="NewButton" ToolTip="Edit Item" />
                                </td>
                                <td class="" style="width: 1%; text-align: center;">
                                    <asp:ImageButton ID="imgDelete" runat="server" title="Clear"
                                        CommandArgument='<%# Container.DataItem("ItemSlno") %>'
                                        Style="padding: 1px; margin-top:1px;
                                        cursor: pointer;" CssClass="NewButton" ImageUrl="../Img/Clear.png" ToolTip="Delete Row" CommandName="DeleteRow" />
                                </td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            <tr id="Tr2">
                                <td style="width: 2%;">
                                    <input type="text" id="TxtItem" runat="server" class="input_allocate4 Mandatory" style="width: 98%;" />
                                    <input type="hidden" id="TxtFootItem" runat="server" value="" />
                                    <input type="hidden" id="hidItem" runat="server" />
                                    <input type="hidden" id="hidItemCode" runat="server" />
                                </td>
                                <td style="width: 2%;">
                                    <input id="txtUnits" runat="server" type="text" class="input_allocate3 Mandatory"
                                        style="width: 92%; text-align: right;" value="1" maxlength="3" onkeypress="return numDotOnly(event);" />
                                    <input type="hidden" id="hidFootUnits" runat="server" />
                                    <input type="hidden" id="hidUnits" runat="server" />
                                </td>
                                <td style="width: 2%;">
                                    <input id="txtRate" runat="server" type="text" class="input_allocate3 Mandatory  NumTxt"
                                        style="width: 90%; text-align: right;" value="0.00" maxlength="7" onkeypress="return numDotOnly(event);"
                                        onblur="javascript:checkDec(this.id)" onkeyup="javascript:Change(this.id);" />
                                    <input type="hidden" id="hidFootRate" runat="server" /> 
                                    <input type="hidden" id="hidRate" runat="server" />
                                </td>
                                <td style="width: 2%;display:none ;">
                                    <input id="txtDiscPercentage" runat="server" type="text" class="input_allocate4"
                                        style="width: 95%; text-align: right;display:none ;" value="0.00" maxlength="6" onkeypress="return numDotOnly(event);"
                                        onkeyup="javascript:Change(this.id);" />
                                    <input type="hidden" id="hidFootDiscPercentage" runat="server" />
                                    <input type="hidden" id="hidDiscPercentage" runat="server" />
                                </td>
                                <td style="width: 2%;display:none ;">
                                    <input id="txtDiscAmount" runat="server" type="text" class="input_allocate4" style="width: 95%; text-align: right;display:none;"
                                        maxlength="9" value="0.00" onkeypress="return numDotOnly(event);"
                                        onkeyup="javascript:Change(this.id);" />
                                    <input type="hidden" id="hidFootDiscAmount" runat="server" />
                                    <input type="hidden" id="hidDiscAmount" runat="server" />
                                </td>
                                <td style="width: 2%;">
                                    <input id="txtNetAmount" runat="server" type="text" style="width: 95%; text-align: right;"
                                        readonly="readonly" value="0.00" />
                                    <input type="hidden" id="hidFootNetAmount" runat="server" />
                                    <input type="hidden" id="hidNetAmount" runat="server" />
                                </td>
                                <td class='' style="width: 1%; text-align: center;">
                                    <input type="hidden" id="hidFootItemSlno" runat="server" />
                                    <asp:ImageButton ID="imgAdd" runat="server" CssClass="NewButton"
                                        ImageUrl="../Img/OK.png" Style="padding: 1px" CommandName="AddRow" ToolTip="Add Item" />
                                </td>
                                <td class='' style="width: 1%; text-align: center;">
                                    <asp:ImageButton ID="Imgclear" runat="server" CssClass="NewButton"
                                        ImageUrl="../Img/Clear.png" Style="padding: 1px" CommandName="ClearTxt" ToolTip="Clear" />
                                </td>
                            </tr>
                            </tbody> </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>
            </div>
            </ContentTemplate>
        </asp:UpdatePanel>
                    </div>
            <asp:UpdatePanel ID="UpdatePanel2" runat="server">
        <ContentTemplate>
            <div id="divFooterTools" class="LGBorder LGShadow" style="position: fixed; bottom: -4px;
                left: -23px; background-color: #f1f1f1; height:39px; width: 100%; padding: 10px; text-align: right;">

                  <input ID="btnbillsearch" runat="server" type="button" class="NewButton" value="Search"
                    title="Search Bill" style="margin-right: 4px; width: 7%;" />
                 <input ID="btnclearbill" runat="server" type="button" class="NewButton" value="Clear"
                    title="Clear Bill" style="margin-right: 4px; width: 7%;display :none;" />
                <input ID="btncancel" runat="server" type="button" class="NewButton" value="Cancel"
                    title="Cancel Bill" style="margin-right: 4px; width: 7%;display :none;" />
                <asp:Button AccessKey="s" ID="btSave" runat="server" CssClass="NewButton"
                    Text="Save[Alt+S]" Style="width:100px;height:35px;" UseSubmitBehavior="false" />
                <input type="button" accesskey="o" id="btClose" class="NewButton" value="Close[Alt+O] " style=" width:100px;height:35px;" />
                <input ID="btload" runat="server" type="button" style="display: none" value="load marked bill"  />
                <input ID="btrptclear" runat="server" type="button" style="display: none" value="clear repeater"  />
                 <input ID="btnrpt" runat="server" type="button" style="display: none" value="clear repeater"  />
            </div>
            <div style="position: absolute; left: 55%;">
                <label>
                    Total Amount
                </label>
                <label ID="lblTotPayable" runat="server" class="TotalPayable" style="color:black;">
                    0.00</label>
            </div>
            <div id="divEmpSearch" runat="server" style="display: none; position: absolute; top: 13%;
                left: 13%; width: 75%; height: 75%; background-color: rgb(240, 240, 240);" class="LGBorder LGShadow">
                <table id="Table2" style="width: 100%; text-align: left; height: 100%;" cellspacing="1"
                    cellpadding="1" rules="all">
                    <tr bgcolor="#BEE0E4">
                        <td style="width: 20%;">
                            EmpNo. :
                            <input type="text" id="txtEmpid" runat="server" maxlength="5" style="width: 65%;"
                                onkeypress="return isNumber(event)" />
                        </td>
                        <td style="width: 25%;">
                            Alias :
                            <input type="text" id="txtalias" runat="server" maxlength="5" style="width: 65%;" />
                        </td>
                        <td style="width: 48%;">
                            Name :
                            <input type="text" id="txtStname" runat="server" maxlength="40" style="width: 85%;" />
                        </td>
                        <td style="width: 9%;">
                            <input type="button" id="btnser" runat="server" class="NewButton" value="Search"
                                style="width: 97%;" />
                        </td>
                    </tr>
                    <tr>
                        <td colspan="4" style="vertical-align: top;"><div id="divStaffList"></div></td>
                    </tr>
                </table>
                <div>
                    <input type="button" id="btnSOk" runat="server" class="NewButton" value="Ok" style="width: 9%;" />
                    <input type="button" id="btnSclose" runat="server" class="NewButton" value="Close"
                        style="width: 9%;" />
                </div>
            </div>


                 <div id="divbillsearch" runat="server" style="display: none; position: absolute; top: 5%;
                left: 1%; width: 97%; height: 92%; background-color: rgb(240, 240, 240);" class="LGBorder LGShadow">
                <table id="Table4" style="width: 100%; text-align: left; height: 98%;" cellspacing="1"
                    cellpadding="1" rules="all">
                    <tr bgcolor="#BEE0E4">
                        <td style="width: 9%;">
                            Date :
                            <input type="text" id="txtBillDate" runat="server" autocomplete="off" readonly="readonly"
                                style="width:100px;margin:1px;" />
                        </td>
                        <td style="width: 10%;">
                            Bill# :
                            <input type="text" id="txtSbillno" runat="server" maxlength="8" style="width: 55%;" />
                        </td>
                        <td style="width: 15%;">
                            Patient# :
                            <input type="text" id="txtSptno" runat="server" maxlength="12" style="width:60%;margin:1px;" />
                        </td>
                        <td style="width: 17%;">
                            Name :
                            <input type="text" id="txtSname" runat="server" maxlength="40"
                                style="width: 73%;" />
                        </td>
                        <td style="width: 11%;">
                            NetAmt :
                            <input type="text" id="txtSnetamt" runat="server" maxlength="8" onkeypress="return numDotOnly(event);"
                                style="width: 35%;" />
                        </td>
                       
                        <td style="width: 20%;">
                             <input type="button" id="btnBsearch" runat="server" class="NewButton" value="Search"
                                style="width: 50%;" />
                        </td>
                    </tr>
                    <tr>
                        <td colspan="6" style="vertical-align: top;"><div id="divBillList"></div></td>
                    </tr>
                </table>
                <div>
                            <input type="button" id="btnclear" runat="server" class="NewButton" value="Clear"
                                style="width: 9%;" title="Clear Search" />
                    <input type="button" id="btnbok" runat="server" class="NewButton" value="Ok" style="width: 9%;" />
                    <input type="button" id="btnbclose" runat="server" class="NewButton" value="Close"
                        style="width: 9%;" />
                </div>
            </div>


        </ContentTemplate>
        <Triggers>
            <asp:AsyncPostBackTrigger ControlID="btSave" EventName="Click" />
            <asp:AsyncPostBackTrigger ControlID="btload" EventName="ServerClick" />
            <asp:AsyncPostBackTrigger ControlID="btrptclear" EventName="ServerClick" />
            <asp:AsyncPostBackTrigger ControlID="btnrpt" EventName="ServerClick" />
        </Triggers>
    </asp:UpdatePanel>
    </form>
</body>
</html>
