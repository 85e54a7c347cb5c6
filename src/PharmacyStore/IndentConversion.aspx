<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="IndentConversion.aspx.vb" Inherits="PharmacyStore_IndentConversion" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="head" runat="server">
    <title>Indent Conversion</title>
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet"
        type="text/css" />
    <script type="text/javascript" src="../jqueryui/js/jquery.min.js"></script>
    <script type="text/javascript" src="IndentConversion.js"></script>
    <script type="text/javascript" src="../jqueryui/js/jquery.dataTables.js"></script>
    <script src="../jqueryui/js/jquery-DT-pagination.js" type="text/javascript"></script>
    <link href="../CSS/jquery-DT-pagination.css" rel="stylesheet" type="text/css" />
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script src="../jqueryui/js/jquery.datetimepicker.js" type="text/javascript"></script>
     <link href="css/CommonStyles.css" rel="stylesheet" type="text/css" />
     
</head>
<body>
    <form id="form1" runat="server">
    <asp:ScriptManager ID="ScriptManager1" runat="server">
    </asp:ScriptManager>
    <div id="div1" class="divLoadStatus" style="display: none; top: 40px">
        Refreshing....</div>
    <asp:UpdateProgress ID="updateProgress1" runat="server">
        <ProgressTemplate>
             <div class="divNormalMessage" style="margin-top:7%;position: absolute;width: 88.2%;margin-left: 6%;">
                    Processing.. Please Wait...</div>
        </ProgressTemplate>
    </asp:UpdateProgress>
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
           
            <div style="width: 100%; height: auto; margin-top: 0%; margin-left: 0px; margin-right: 2%; margin-bottom: 1%; box-sizing: border-box;">
                <input type="hidden" id="hidAmtDecimal" runat="server" />
                <input type="hidden" id="hidTotalDecimal" runat="server" />
                <input type="hidden" runat="server" id="hdnIndex" />

                <div id="div2" runat="server" style="height: 44%; overflow: auto;">
                    <input type="hidden" id="hdnHighlightSlno" runat="server" />
                    <asp:Repeater ID="rptList" runat="server">
                        <HeaderTemplate>
                            <table class="TABLE" cellspacing="0px" rules="all"
                                style="width: 100%; border-collapse: collapse; border-bottom:none; font-size: 12px; font-family: 'Times New Roman', Times, serif; text-align: left; color: black;">
                                <thead>
                                    <tr class="GridHead HighLightTH">
                                        <td style="width: 1%; height: 14px;">
                                            <input title="Select All" style="border:1px solid red;" runat="server" id="chkAllmark" class="chkAllmark" type="checkbox" />
                                        </td>
                                        <td>
                                            SL.NO
                                        </td>
                                        <td>
                                            Supplier
                                        </td>
                                        <td style="text-align:right">
                                            Amount
                                        </td>
                                        <td style="text-align:center">
                                            Delivery Details
                                        </td>
                                       
                                    </tr>
                                </thead>
                        </HeaderTemplate>
                        <ItemTemplate>
                            <tr id="rptRW" runat="server" class="TableData" data-sucode='<%#Container.DataItem("su_code")%>' data-slno='<%#Container.ItemIndex+1 %>'>
                                <td style="width:1%;">
                                    
                                </td>
                                <td runat="server" style="text-align: right; padding-right: 1%; width:3%;" class="highlightTR" data-slno='<%#Container.ItemIndex+1 %>'>
                                    <%#Container.ItemIndex+1%>
                                </td>
                                <td runat="server" class="tdsupp highlightTR" data-supplier='<%# Container.DataItem("suc_name")%>' data-sucode='<%# Container.DataItem("su_code")%>' style="text-align: left; font-size: 12px; " data-slno='<%#Container.ItemIndex+1 %>'>
                                    <%#Strings.StrConv(Container.DataItem("suc_name"), VbStrConv.ProperCase)%>
                                    <input type="hidden" id="hidSUCODE" runat="server" value='<%# Container.DataItem("SU_CODE")%>' />
                                    <input type="hidden" id="hidSupplierDesc" value='<%#Strings.StrConv(Container.DataItem("suc_name"), VbStrConv.ProperCase)%>' />
                                </td>
                                <td runat="server" style="text-align: right; padding-right: 15%;width:10%;" class="highlightTR" data-slno='<%#Container.ItemIndex+1%>'>
                                       <%# FormatNumber(CDbl(Container.DataItem("amt")), Val(hidDecimalRound.Value), , , False)%>
                                    <input type="hidden" id="hdnamt" runat="server" value='<%#Container.DataItem("amt")%>' />
                                </td>
                                <td runat="server" class="tdchkmark" data-slno='<%#Container.ItemIndex+1 %>'>
                                    <input id="chkmark" runat="server" data-supplier='<%#Container.DataItem("suc_name")%>' class="chkmark" data-sucode='<%#Container.DataItem("su_code")%>' type="checkbox" />
                                </td>
                                <td runat="server" class="selectclass highlightTR" data-slno='<%#Container.ItemIndex+1 %>'>
                                    <img src="../Img/AddToList.png" alt="" title="Add Purchase Order" id="btnremarks"
                                        style="float: left; cursor: default;" data-sucode='<%# Container.DataItem("su_code")%>'>
                                    <input type="hidden" id="hiddelivery" runat="server" value='<%# Container.DataItem("POC_DELIVERY")%>' class="hdndel" />
                                    <input type="hidden" id="hidpayment" runat="server" value='<%# Container.DataItem("AMT")%>' />
                                    <input type="hidden" id="hidremark" runat="server" />
                                    <input type="hidden" id="hiddespatch" runat="server" />
                                    <input type="hidden" id="hidPurchaseAmt" runat="server" />
                                </td>
                                <td style="width:2%;">
                                    <input type="button" id="btnSuppTNC" value="T&C" class="NewButton" />
                                </td>
                            </tr>
                        </ItemTemplate>
                        <FooterTemplate>
                            </table>
                        </FooterTemplate>
                    </asp:Repeater>
                </div>
                
                <div id="divAddPurchaseOrder" runat="server" class="LGShadow LGBorder" style="width: 44%;
                    display: none; overflow: hidden; max-height: 35%; position: absolute;
                    top:50%; left: 50%; transform:translate(-50%,-50%); z-index: 999;">
                    <div id="divCloseRemarks" style="position: absolute; top: 0px; background-color: rgb(211, 71, 27);
                        z-index: 35; right: 0px;">
                        <asp:ImageButton ID="btnCloseRemarks" runat="server" ImageUrl="../Img/whiteclose.png" />
                    </div>
                    <div>
                        <h3>Add purchase details</h3>
                        <table>
                            <tr>
                                <td>
                                    <input type="text" id="txtdelivery" runat="server" headerstyle-horizontalalign="left" autocomplete="off" tabindex="5" spellcheck="false" placeholder="Delivery" style="text-align: left;
                                        padding-right: 2px;width:30%;" size="60" value="IMMEDIATE" />
                                    <input type="text" onkeypress="return NumbersOnly(event);" id="txtpayment" runat="server" headerstyle-horizontalalign="left" autocomplete="off" tabindex="5" spellcheck="false" placeholder="Payment" style="text-align: left;
                                        padding-right: 2px;;width:30%;" size="60" />
                                    <textarea name="txtremarks" id="txtremarks" runat="server" cols="1" rows="2" autocomplete="off" spellcheck="false" class="Dictionary" placeholder="Remarks" style="width: 86%;
                                        margin-top: 5px;"></textarea>
                                    <input type="text" id="txtdispatch" runat="server" headerstyle-horizontalalign="left" autocomplete="off" tabindex="5" spellcheck="false" placeholder="Dispatch" style="width:86%;text-align: left;
                                        padding-right: 2px;" size="60" />
                                </td>
                            </tr>
                        </table>
                        <input type="button" id="cmdSave" runat="server" style="width: 10em; cursor: pointer;
                           margin-left:50%;margin-bottom:10%;transform:translate(-50%);margin-top:1%; " tabindex="11" value="OK" class="NewButton" />
                    </div>
                    <div style="float: right;">
                    </div>
                </div>
                <div class="TableHead2" style="height: 6%; width: 100%; margin-top: 1%; box-sizing: border-box;">
                    <div class="SelectAll" id="divpurchasemain" runat="server" style="padding: 6px; background-color: rgb(136, 136, 136); float: left; margin-top: 2px;">
                        Indent Details
                    </div>
                </div>
                   
                    <div id="div3" style=" height: 43%; overflow: auto; width: 100%">
                        <input type="hidden" id="hdnMode" runat="server" />
                        <asp:Repeater ID="RPTindentdetails" runat="server">
                        <HeaderTemplate>
                             <table class="TABLE" cellspacing="0px" rules="all"
                                style="width:100%;border-collapse: collapse; border-top: none; background-color:white;font-family: 'Times New Roman', Times, serif; text-align: left; color: black; font-size:12px;">
                                <thead>
                                    <tr class="GridHead HighLightTH">
                                        <td>
                                           
                                        </td>
                                        <td style="text-align:right;width:3%;">
                                            SL.NO
                                        </td>
                                        <td>
                                            Category
                                        </td>
                                        <td>
                                            Brand/Generic
                                        </td>
                                        <td style="text-align: right;">
                                            PHQOH
                                        </td>
                                        <td style="text-align: right;">
                                            QOH
                                        </td>
                                        <td style="text-align: right;">
                                            Reorder
                                        </td>
                                        <td style="text-align: right;">
                                            Manual
                                        </td>
                                        <td style="text-align: right;">
                                            Rate
                                        </td>
                                        <td style="padding-left:15px;" class="tditemschkmark">
                                        <td style="padding-left:15px;color:red;" >
                                         <input title="Select All" style="border:1px solid red;text-align:right;" runat="server" id="chkAllItemsmark" class="chkAllItemsmark" type="checkbox" />
                                        </td>
                                        
                                    </tr>
                                </thead>
                              
                        </HeaderTemplate>
                        <ItemTemplate>
                                <tr class="TableData" style="cursor: pointer;">
                                    <td style="text-align:right;padding-right:1%;width:3%;">
                                        <%#Container.ItemIndex+1%>
                                        <input type="hidden" id="hidSLno" runat="server" value='<%#Container.ItemIndex + 1%>' />
                                    </td>
                                    <td style="">
                                        <input type="hidden" id="hidCategory" runat="server" value='<%#Container.DataItem("mcc_alias")%>' />
                                        <input type="hidden" id="hidOrdDate" runat="server" value='<%#New GenFunction().GetDateString(Container.DataItem("or_Date"), "dd/MM/yyyy")%>' />
                                        <%#Container.DataItem("mcc_alias")%>
                                    </td>
                                    <td style="">
                                        <%#Strings.StrConv(Container.DataItem("itc_desc"), VbStrConv.ProperCase)%>
                                        <input type="hidden" id="hidSupplierCode" runat="server" value='<%# Container.DataItem("SU_CODE")%>' />
                                        <input type="hidden" id="hidMedicine" runat="server" style="text-align: right;" value='<%# Container.DataItem("itc_desc")%>' />
                                        <input type="hidden" id="hiditemcode" runat="server" value='<%# Container.DataItem("IT_CODE")%>' />
                                        <input type="hidden" id="hidstorecode" runat="server" value='<%# Container.DataItem("ST_CODE")%>' />
                                        <input type="hidden" id="hidinno" runat="server" value='<%# Container.DataItem("IN_NO")%>' />
                                        <input type="hidden" id="hid_itnslno" runat="server" value='<%# Container.DataItem("ITN_SLNO")%>' />
                                        <input type="hidden" id="hdn_quno" runat="server" value='<%# Container.DataItem("qu_no")%>' />
                                        <input type="hidden" id="hdn_txcode" runat="server" value='<%# Container.DataItem("TX_CODE")%>' />
                                        <input type="hidden" id="hdn_pdnstrip" runat="server" value='<%# Container.DataItem("itn_strip")%>' />
                                        <input type="hidden" id="hdn_purtype" runat="server" value='<%# Container.DataItem("itc_purtype")%>' />
                                        <input type="hidden" id="hdn_freetype" runat="server" value='<%# Container.DataItem("itc_fretype")%>' />
                                        <input type="hidden" id="hdn_itnmrp" runat="server" value='<%# Container.DataItem("itn_mrp")%>' />
                                        <input type="hidden" id="hdn_orgmrp" runat="server" value='<%# Container.DataItem("itn_originalmrp")%>' />
                                        <input type="hidden" id="hid_itnpack" runat="server" value='<%# Container.DataItem("itn_pack")%>' />
                                        <input type="hidden" id="hid_incslno" runat="server" style="text-align: right;" value='<%# Container.DataItem("INC_SLNO")%>' />
                                    </td>
                                    <td><%#Container.DataItem("TXC_DESC")%></td>
                                    <td style="text-align: right; padding-right: 2px;">
                                        <%# FormatNumber(CDbl(Container.DataItem("ORN_PHQOH")), Val(hidDecimalRound.Value), , , False)%>
                                        <input type="hidden" id="hidPHQOH" runat="server" value='<%# Container.DataItem("ORN_PHQOH")%>' />
                                    </td>
                                    <td style="text-align: right; padding-right: 2px;">
                                        <%# FormatNumber(CDbl(Container.DataItem("ORN_QOH")), Val(hidDecimalRound.Value), , , False)%>
                                        <input type="hidden" id="hidQOH" runat="server" value='<%# Container.DataItem("ORN_QOH")%>' />
                                    </td>
                                    <td style="text-align: right; padding-right: 6px;">
                                        <%# FormatNumber(CDbl(Container.DataItem("ORN_REORDER")), Val(hidDecimalRound.Value), , , False)%>
                                        <input type="hidden" id="hidREORDER" runat="server" value='<%# Container.DataItem("ORN_REORDER")%>' />
                                    </td>
                                    <td style="text-align: right; padding-right: 2px;">
                                        <%# FormatNumber(CDbl(Container.DataItem("ORN_MANUAL")), Val(hidDecimalRound.Value), , , False)%>
                                        <input type="hidden" id="hidmanual" runat="server" value='<%# Container.DataItem("ORN_MANUAL")%>' />
                                    </td>
                                    <td style="text-align: right; padding-right: 2px;">
                                        <%# FormatNumber(CDbl(Container.DataItem("pdN_RATE")), Val(hidAmtDecimal.Value), , , False)%>
                                        <input type="hidden" id="hidrate" runat="server" value='<%# Container.DataItem("pdN_RATE")%>' />
                                    </td>
                                    <td class="tditemschkmark" style="padding-left:15px;" >
                                    <input id="chkitemsmark" runat="server" class="chkitemsmark" type="checkbox" />
                                    </td>
                                </tr>
                            </ItemTemplate>
                        <FooterTemplate>
                                </tbody>
                                </table>
                            </FooterTemplate>
                        </asp:Repeater>
                    </div>
              
                <input type="hidden" id="hidDecimalRound" runat="server" />
                <input type="hidden" id="hidid" runat="server" />
                <input type="hidden" id="hdnslno" runat="server" />
                <input type="hidden" id="hidSelectedSupplier" runat="server" />
                <input id="BTNshowDetails" runat="server" style="display: none;" type="button" value="Details" />
            </div>
            <div id="Div4" runat="server" class="footerStyle LGBorder " align="center">
                <asp:Button ID="cmdClose" runat="server" Style="width: 100px;height:30px; float:right;margin-right:1%; margin-top: 3px; cursor: pointer;"
                    Text="Close[Alt+C]" TabIndex="14" CssClass="NewButton" />
                    <input type="button" id="cmdSavenew" runat="server" style="width: 100px; height:30px; float:right;margin-right:1%; margin-top: 3px; cursor: pointer;"
                            text="Save[Alt+S]" class="NewButton" value="Save[Alt+S]"/>
                   
                <input type="button" id="cmdhide" runat="server" style=" display :none ; width: 100px; height:30px; float:right;margin-right:1%; margin-top: 3px; cursor: pointer;"
                           text="hide" class="NewButton" value="hide" />


                    <label style ="font-weight:bold; float:right;margin-right:5%; margin-top: 10px;" for ="chkitemselect"> Item wise selection </label>
                     <input style="margin-top: 10px;margin-right: 5px;float:right;" id="chkitemselect" runat="server" type="checkbox" title="Item wise selection" />

                        <input type="button" id="BtnViewTerms" runat="server" text="View Supplier Terms & Conditions"
                            style="display:none;  background-color: #fccd4d !important;" class="SubButton" value="View Supplier Terms and Conditions" />
                </div>
        </ContentTemplate>
    </asp:UpdatePanel>
    </form>
     <div id="txtSupTermsConditions"  > <textarea   id="txtarConditions" style="display:none; width:98%;height:97%;" readonly></textarea></div>
</body>
</html>
