<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="DialysisMedicineRequest.aspx.vb" Inherits="NS_MedicineRequest" %>

<html>
<head id='Head1'>
<!-- CSS Files -->
<link rel="stylesheet" type="text/css" href="../Movex_StyleSheet.css">
<link href="../Scripts/js/jquery-ui.css" rel="stylesheet" />
<style type="text/css">
    .tdFont1
    {
        font-size: 12px;
        text-align: left;
        padding-left: 2px;
        color: Black;
        font-family: Calibri;   
    }

    .tr_header
    {
        text-align: center;
        background-color: #acbcd9;
        height: 12px;
        font: 18px Verdana;
        color: Black;
        font-weight: bold;
    }

    .input_txt3
    {
        text-align: left;
        border-style: none;
        white-space: nowrap;
        font: 100% sans-serif;
        height: 10px;
        background-color: #eee9e9;
    }

    .input_txt4
    {
        font-size: 12px;
        height: 100%;
        border: 1px solid rgba(0, 107, 0, 0.12);
    }

    .input_txt5
    {
        font-size: 12px;
        height: 100%;
        border: 1px solid rgba(0, 107, 0, 0.12);
    }

    .input_txt6
    {
        font-size: 12px;
        height: 100%;
        border: 1px solid rgba(0, 107, 0, 0.12);
    }

    .input_allocate
    {
        font-size: 12px;
        height: 23px;
        border: 1px solid rgba(0, 107, 0, 0.12);
    }

    .input_style
    {
        font-size: 12px;
        height: 24px;
        border: 1px solid rgba(0, 107, 0, 0.12);
        background-color: antiquewhite;
        color: blue;
        width: 99%;
        text-transform: uppercase;
    }

    .bedshift_popup_txt2
    {
        font-size: 12px;
        height: 15px;
        float: left;
        width: 100%;
        margin-left: -1px;
        margin-top: -1px;
        border-bottom: 1px solid rgba(0, 107, 0, 0.12);
        border-right: 1px solid rgba(0, 107, 0, 0.12);
        background-color: #eee9e9;
        color: #0000CC;
        text-transform: uppercase;
    }

    /* The header row's cells ask for more than the row's width: keep these two wide enough to be used. */
    #DdlPharmasy, #txtCommonMed
    {
        min-width: 120px;
    }

    #UpdatePanel2
    {
        width: 100%;
        height: 100%;
        box-sizing: border-box; /*background-color: antiquewhite; */
    }
</style>
<script language="javascript" type="text/javascript" src="../Scripts/jquery-1.8.0.min.js"></script>
<script language="javascript" type="text/javascript" src="../Scripts/js/jquery-ui.js"></script>
<link href="../Scripts/bootbox/bootstrap.css" rel="stylesheet" />
<link href="../Scripts/style/popup.css" rel="stylesheet" />
<script src="../Scripts/js/PriceChart.js"></script>
<script language="javascript" type="text/javascript">
    function LoadItems() {
        PageMethods.LoadItems();
    }
    function LoadErx() {
        document.getElementById('ctl00_ContentPlaceHolder1_hdnErx').value = '1';
        var DocCd = document.getElementById('ctl00_ContentPlaceHolder1_HidDocCode');
        if (DocCd.value == '') {
            window.showModalDialog('ErxMedRequestByDoctor.aspx?Reqno=' + document.getElementById('ctl00_ContentPlaceHolder1_Div_Med_Req_No').innerHTML + '&PharmacyCode=' + ctl00_ContentPlaceHolder1_DdlPharmasy.value, '_blank', 'dialogWidth:650; dialogHeight:550; dialogLeft:200; dialogTop:100; center:yes; status:no; scroll:no; resizable:no');
        }
        else {
            window.showModalDialog('ErxMedicineRequest.aspx?Request=1&DocCode=' + document.getElementById('ctl00_ContentPlaceHolder1_HidDocCode').value + '&OptOu=' + ctl00_ContentPlaceHolder1_DdlOutLets.value + '&ModCode=D', '_blank', 'dialogWidth:800; dialogHeight:600; dialogLeft:200; dialogTop:100; center:yes; status:no; scroll:no; resizable:no');
        }
    }
</script>
<script language="javascript" type="text/javascript">
    // ASP.NET AJAX calls pageLoad at load and after each partial postback, which draws the pickers anew.
    function pageLoad() {
        $(function () {
            $("#txtCommonMed").autocomplete({
                source: function (request, response) {
                    $.ajax({
                        type: "POST",
                        contentType: "application/json; charset=utf-8",
                        url: "DialysisMedicineRequest.aspx/FetchCommonMed",
                        dataType: "json",
                        data: "{ 'Medicine': '" + request.term + "' }",
                        async: true,
                        success: function (data) {
                            response(data.d);
                        },
                        error: function (result) {

                        }
                    });
                },
                select: function (event, ui) {
                    document.getElementById('txtCommonMed').value = ui.item.countryName;
                    $('#hidCommnmedCode')[0].value = ui.item.countryId;
                    document.getElementById('btndummy').click();
                    return false;
                }
            }).bind('input', function (event) {
                if (this.value.length == 0)
                    $(this).autocomplete("disable");
            });

        });
        $(function () {
            $('#txtDocName').autocomplete({
                source: function (request, response) {
                    $.ajax({
                        type: "POST",
                        contentType: "application/json; charset=utf-8",
                        url: "DialysisMedicineRequest.aspx/FetchBillingdoctors",
                        dataType: "json",
                        data: "{ 'doctors': '" + request.term + "' }",
                        async: true,
                        success: function (data) {
                            response(data.d);
                        },
                        error: function (result) {

                        }
                    });
                },
                select: function (event, ui) {
                    $('#txtDocName').val(ui.item.label);
                    $('#HidDocCode').val(ui.item.val);
                    return false;
                }
            });
        });
    }
</script>
<script language="javascript" type="text/javascript">
    var DoCode = '<%= Request("DoCode") %>';
    $(document).ready(function () {
        $(document).keydown(function (e) {
            if (e.altKey && e.keyCode == 83) {
                document.getElementById("btSave").click();
                return true;
            }
            if (e.altKey && e.keyCode == 67) {
                document.getElementById("btnCancel").click();
                return true;
            }

        });
    });
</script>
<script language="javascript" type="text/javascript">
    function LoadMSG() {
        alert("Medicine request already saved");
    }
    function numOnly(e) {
        var key;
        if (window.event) key = window.event.keyCode;
        else if (e) key = e.which;
        else return true;
        if (((key != 13 && key > 47 && key < 59) || (key > 95 && key < 106))) {
            return true;
        } else if (key == null || key == 0 || key == 8 || key == 9 || key == 27) {
            return true;
        } else {
            return false;
        }
    }

    function numOnlyDecimal(e, i) {
        var key;
        if (window.event) key = window.event.keyCode;
        else if (e) key = e.which;
        else return true;
        var text = document.getElementById('ctl00_ContentPlaceHolder1_RptAddItems_ctl' + i + '_TxtQty').value;
        var index;
        var index1;
        if ((index = text.indexOf(".")) > 0)
        {
            if ((index1 = text.indexOf(".", index + 1)) > 0) {
                if (key == 8) {
                }
                else {

                    return false;
                }
            }
        }
        if (((key != 13 && key > 47 && key < 59) || (key > 95 && key < 106) || key == 110 || key == 190)) {
            return true;
        } else if (key == null || key == 0 || key == 8 || key == 9 || key == 27) {
            return true;
        } else {
            return false;
        }
    }


    function AllowButtons() {
        document.getElementById('ctl00_ContentPlaceHolder1_btnCancel').style.display = "block";
    }

    $(document).ready(function () {
        var today = new Date();

        var hours = today.getHours();
        var minutes = today.getMinutes();
        var ampm = hours >= 12 ? 'pm' : 'am';
        hours = hours % 12;
        hours = hours ? hours : 12; // the hour '0' should be '12'
        minutes = minutes < 10 ? '0' + minutes : minutes;
        var strTime = hours + ':' + minutes + ' ' + ampm;
        var htmlText = '';
        htmlText += today.toLocaleDateString('en-us', { month: 'short', day: 'numeric', year: 'numeric' }) + " " + strTime;
        document.getElementById('div_ReqDate').innerHTML = htmlText;
    });
</script>
<script language="javascript" type="text/javascript">
    function LoadPrevReqNo() {
        document.getElementById("HidPrevReqNo").value = document.getElementById("Div_Med_Req_No").innerHTML;
    }
    function ErrorCode(mode) {
        if (mode == '1')
            alert("Please enter Common Medicine Name");
        else if (mode == '2')
            alert("Please select Common Medicine Name");
        else if (mode == '0')
            alert("Invalid Data");
        else if (mode == '4')
            alert("Allocate to Pharmacy");
        else
            alert("Slip Saved Successfully");
    }

    function OnlyForView() {
        document.getElementById("DdlOutLets").disabled = true;
        document.getElementById("txtCommonMed").disabled = true;
        document.getElementById("DdlCommnMed").disabled = true;
        document.getElementById("btSave").style.display = 'none';
        document.getElementById("btnCancel").style.display = 'none';
    }
    function SaveClearBtn() {
        document.getElementById("btnCancel").style.display = 'block';
    }

</script>
<script src="../scripts/bootbox/bootbox.js"></script>
</head>
<body id='Body1'>
    
    <form id="MedicineRequest" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
        <div id="SummaryDiv" style="margin-top: 36px; width: 100%; height: 535px; box-sizing: border-box; /*background-color: aliceblue*/">
            <input type="hidden" id="hidInitialTotal" runat="server" />
            <asp:UpdateProgress ID="divLoadMessage" runat="server">
                <ProgressTemplate>
                    <div class="divNormalMessage">
                        Processing.. Please Wait...
                    </div>
                </ProgressTemplate>
            </asp:UpdateProgress>
            <div id="divMessage" class="divNormalMessage" style="display: none">
            </div>
            <asp:UpdatePanel ID="UpdatePanel1" runat="server">
                <ContentTemplate>
                </ContentTemplate>
            </asp:UpdatePanel>
            <div class="Clear">
            </div>
            
            <asp:UpdatePanel ID="UpdatePanel2" runat="server">
                <ContentTemplate>
                    <div style="width: 100%; height: 142px; box-sizing: border-box; border: 1px solid rgba(0, 107, 0, 0.12);">
                        <table style="width: 99%; height: 100%;" border="0">
                            <tr>
                                <td style="width: 3%;">
                                    <div class="bedshift_popup_txt2" id="DivPtNo" runat="server">
                                    </div>
                                </td>
                                <td style="width: 4%;">
                                    KN
                                </td>
                                <td style="width: 22%;">
                                    <div class="bedshift_popup_txt2" id="Div_Med_Req_No" runat="server">
                                    </div>
                                    <input type="hidden" id="hidPrevSlno" runat="server" />
                                </td>
                                <td style="width: 5%;">
                                    Doctor
                                </td>
                                <td style="width: 20%; color: Blue;">
                                    <input id="txtDocName" runat="server" disabled="true" class="Mandatory" type="text"
                                        autocomplete="off" tabindex="0" style="width: 99%; margin-left: -2px;" />
                                        <input id="HidDocCode" runat="server" type="hidden" />
                                </td>
                                <td style="width: 8%;">
                                    Out let
                                </td>
                                <td style="width: 12%;">
                                    <asp:DropDownList ID="DdlOutLets" runat="server" CssClass="input_allocate Mandatory"
                                        Style="width: 102%; margin-left: -2px; box-sizing: border-box">
                                        <asp:ListItem Text="--Select--"></asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                                <td style="width: 7%;">
                                    Priority
                                </td>
                                <td style="width: 8%;">
                                    <asp:DropDownList ID="DdlPrioriytStat" runat="server" CssClass="input_allocate Mandatory"
                                        TabIndex="3" Style="width: 76%">
                                        <asp:ListItem Value="H" Text="High"></asp:ListItem>
                                        <asp:ListItem Value="L" Text="Low"></asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                                <td style="width: 8%;">
                                    Req.Date
                                </td>
                                <td style="width: 8%; color: green;">
                                    <div id="div_ReqDate" runat="server" class="bedshift_popup_txt2" style="border: none;">
                                    </div>
                                </td>
                                <td style="width: 6%;">
                                    Pharmasy
                                </td>
                                <td style="width: 8%;">
                                    <asp:DropDownList ID="DdlPharmasy" runat="server" CssClass="input_allocate Mandatory"
                                        TabIndex="4" Style="width: 76%">
                                        <asp:ListItem Text="--Select--"></asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                                <td style="width: 6%;">
                                    Common Med
                                </td>
                                <td style="width: 16%;">
                                    <input type="text" id="txtCommonMed" runat="server" class="input_allocate" style="width: 75%;" />
                                        <input type="hidden" id="hidCommnmedCode" runat="server" />
                                </td>
                                <td style="width: 10%;">
                                    <asp:DropDownList ID="DdlCommnMed" runat="server">
                                        <asp:ListItem Text="--Select--"></asp:ListItem>
                                    </asp:DropDownList>
                                </td>
                            </tr>
                        </table>
                    </div>
                    <input type="hidden" id="hdnChanged" runat="server" />
                    <input type="hidden" id="hdnMode" runat="server" />
                    <input type="hidden" id="HidPrevReqNo" runat="server" />
                    <input type="hidden" id="hdnErx" runat="server" />
                    <div style="width: 100%; box-sizing: border-box; height: 72%; overflow: auto;">
                        <asp:Repeater ID="RptAddItems" runat="server">
                            <HeaderTemplate>
                                <table style="width: 99%">
                                    <tr class="tr_header">
                                        <td style="width: 1%">
                                            SL
                                        </td>
                                        <td style="width: 40%">
                                            Generic Medicine
                                        </td>
                                        <td style="width: 40%">
                                            Medicine
                                        </td>
                                        <td style="width: 5%">
                                            Units
                                        </td>
                                        <td style="width: 5%">
                                            Amount
                                        </td>
                                        <td style="width: 5%">
                                        </td>
                                        <td style="width: 4%">
                                        </td>
                                    </tr>
                            </HeaderTemplate>
                            <ItemTemplate>
                                <tr bgcolor="#f0efef">
                                    <td width="1%">
                                        <%# Container.DataItem("Slno") %>
                                    </td>
                                    <td width="40%">
                                        <%# Container.DataItem("Generic") %>
                                    </td>
                                    <td width="40%">
                                        <%# Container.DataItem("Medicine") %>
                                    </td>
                                    <td width="5%" style="text-align: right;">
                                        <%# Container.DataItem("Qty") %>
                                    </td>
                                    <td width="5%" style="text-align: right;">
                                        <%# Container.DataItem("Amount") %>
                                        <input type="hidden" id="hidGenericName" runat="server" value='<%# Container.DataItem("Generic") %>' />
                                        <input type="hidden" id="hidGenericCode" runat="server" value='<%# Container.DataItem("GenericCode") %>' />
                                        <input type="hidden" id="hidMedicineName" runat="server" value='<%# Container.DataItem("Medicine") %>' />
                                        <input type="hidden" id="hidMedicineCode" runat="server" value='<%# Container.DataItem("MedicineCode") %>' />
                                        <input type="hidden" id="hidQty" runat="server" value='<%# Container.DataItem("Qty") %>' />
                                        <input type="hidden" id="hidAmount" runat="server" value='<%# Container.DataItem("Amount") %>' />
                                        <%-------------------------------------Edit popup purpose------------------------------------%>
                                        <input type="hidden" id="hidItemSlno" runat="server" value='<%# Container.DataItem("ItemSlno") %>' />
                                        <input type="hidden" id="hidUnitAmount" runat="server" value='<%# Container.DataItem("UnitAmount") %>' />
                                        <input type="hidden" id="hidSaved" runat="server" value='<%# Container.DataItem("Saved") %>' />
                                        <input type="hidden" id="hidRemoved" runat="server" value='<%# Container.DataItem("Removed") %>' />
                                        <input type="hidden" id="hidEdited" runat="server" value='<%# Container.DataItem("Edited") %>' />
                                    </td>
                                    <td width="5%" align="center">
                                        <asp:ImageButton ImageUrl="../Img/Edit.png" Style="padding: 2px; cursor: pointer; margin-top: 0px;"
                                            CommandName="EditItem" CommandArgument='<%# Container.DataItem("ItemSlno") %>'
                                            CssClass="NewButton" ID="imgEdit" runat="server" ToolTip="Edit Item" Visible='<%# IIf(Container.DataItem("BILLNO") = "N", "true", "false") %>' />
                                    </td>
                                    <td width="4%" align="center">
                                        <asp:ImageButton ImageUrl="../Img/Clear.png" Style="padding: 2px; cursor: pointer; margin-top: 0px;"
                                            CommandName="DeleteItem" CommandArgument='<%# Container.DataItem("ItemSlno") %>'
                                            CssClass="NewButton" ID="imgDelete" runat="server" ToolTip="Delete Item" Visible='<%# IIf(Container.DataItem("BILLNO") = "N", "true", "false") %>' />
                                    </td>
                                </tr>
                            </ItemTemplate>
                            <FooterTemplate>
                                <tr bgcolor="#f0efef ">
                                    <td width="1%"></td>
                                    <td width="40%">
                                        <input type="text" class="input_txt4 Mandatory" id="TxtGenericName" runat="server"
                                            style="width: 98%" tabindex="5" />
                                        <input type="hidden" id="hidFootGenericCode" runat="server" />
                                    </td>
                                    <td width="40%">
                                        <input type="text" class="input_txt5 Mandatory" id="TxtMedicineName" runat="server"
                                            style="width: 98%" tabindex="6" />
                                        <input type="hidden" id="hidFootMedicineCode" runat="server" />
                                    </td>
                                    <td width="5%" style="text-align: right;">
                                        <input type="text" class="input_txt6 Mandatory" id="TxtQty" runat="server"
                                            maxlength="5" tabindex="7" onkeypress="return numOnly(event);"
                                            style="width: 85%; text-align: right;" />
                                        <input type="hidden" id="hidFootQty" runat="server" />
                                    </td>
                                    <td width="5%" style="text-align: right;">
                                        <input type="text" class="input_txt6 Mandatory" id="TxtAmount" runat="server"
                                            value="0.00" style="width: 80%; text-align: right;" readonly="readonly" />
                                        <input type="hidden" id="HidUnitAmount" runat="server" />
                                        <input type="hidden" id="hidFootTotalAmount" runat="server" />
                                    </td>
                                    <td width="5%" align="center">
                                        <input type="hidden" id="hidFootItemSlno" runat="server" />
                                        <asp:ImageButton ImageUrl="../Img/OK.png" Style="padding: 2px; vertical-align: middle"
                                            CommandName="AddRow" TabIndex="8" CssClass="NewButton" ID="imgAdd" runat="server"
                                            ToolTip="Add Item" />
                                    </td>
                                    <td width="4%" align="center">
                                        <asp:ImageButton ImageUrl="../Img/Clear.png" Style="padding: 2px; cursor: pointer; vertical-align: middle"
                                            CommandName="ClearItem" CssClass="NewButton" ID="imgclear" runat="server"
                                            ToolTip="Clear Item" />
                                    </td>
                                    <td id="tdtotal" runat="server" style="font-size: 14px; font-weight: bold; text-align: right; color: Red;">0.00
                                    </td>
                                </tr>
                                </table>
                            </FooterTemplate>
                        </asp:Repeater>

                        <div style="overflow: auto; width: 100%; box-sizing: border-box;">
                            <asp:Repeater ID="RptItemDetails" runat="server" Visible="false">
                                <HeaderTemplate>
                                    <table>
                                </HeaderTemplate>
                                <ItemTemplate>
                                    <tr>
                                        <td style="width: 1%;">
                                            <%# Container.DataItem("Slno") %>
                                        </td>
                                        <td style="width: 13%;">
                                            <%# Container.DataItem("ReqNo") %>
                                        </td>
                                        <td style="width: 24%;">
                                            <%# Container.DataItem("PharmacyName") %>
                                            <input id="hdnoutletCode" type="hidden" runat="server" value='<%# Container.DataItem("PharmacyCode") %>' />
                                        </td>
                                        <td style="width: 18%;">
                                            <%# Container.DataItem("OUC_DESC") %>
                                            <input id="HidOuCode" type="hidden" runat="server" value='<%# Container.DataItem("OU_CODE") %>' />
                                        </td>
                                        <td style="width: 24%;">
                                            <input id="hdnDoctorCode" type="hidden" runat="server" value='<%# Container.DataItem("DoctorCode") %>' />
                                            <input id="hdndocName" type="hidden" runat="server" value='<%# Container.DataItem("DoctorName") %>' />
                                        </td>
                                        <td style="width: 24%;">
                                            <%# Container.DataItem("RequestDate") %>
                                            <input id="hidPriority" type="hidden" runat="server" value='<%# Container.DataItem("Priority") %>' />
                                            <input id="hidDisAdvice" type="hidden" runat="server" value='<%# Container.DataItem("DisAdvice") %>' />
                                        </td>
                                        <td style="width: 3%;">
                                            <asp:ImageButton Style="padding: 2px" CommandName="ViewRow" CssClass="NewButton"
                                                ID="imgView" runat="server" ToolTip="View Item"
                                                ImageUrl='<%# IIf(IsDBNull(Container.DataItem("BMC_SLNO")), "../Img/Edit.png", "../Img/Billed.png") %>'
                                                CommandArgument='<%# Container.DataItem("ReqNo") %>'
                                                data-ph='<%# Container.DataItem("PharmacyCode") %>'
                                                data-doc='<%# Container.DataItem("DoctorCode") %>' />
                                        </td>
                                    </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                    </table>
                                </FooterTemplate>
                            </asp:Repeater>
                        </div>

                        <asp:HiddenField ID="hfdecimalcount" runat="server" />
                        <div>
                            <asp:Button ID="btnView" runat="server" ToolTip="Click to view previous"
                                UseSubmitBehavior="False" Text="View Previous" CssClass="NewButton" Style="padding: 5px; height: 33px; width: 133px; /*margin-left: 38%; */" />
                            <asp:Button ID="btSave" runat="server" Text="Save [Alt+S]"
                                UseSubmitBehavior="False" ToolTip="Click to save" CssClass="NewButton" Style="padding: 5px; height: 33px; width: 100px;" />
                            <asp:Button ID="btnCancel" runat="server" Text="Clear [Alt+C]"
                                AccessKey="C" CssClass="NewButton" Style="padding: 5px; height: 33px; width: 100px;"
                                Visible="False" />
                            <asp:Button ID="btndummy" runat="server" Text="Dummy"
                                CssClass="NewButton" Style="padding: 5px; height: 33px; width: 100px; display: none;" />
                        </div>
                    </div>
                </ContentTemplate>
            </asp:UpdatePanel>
        </div>
        <!--SummaryDiv"-->
    </form>
</body>
</html>
