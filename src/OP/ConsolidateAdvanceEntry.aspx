<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="ConsolidateAdvanceEntry.aspx.vb"
    Inherits="OP_ConsolidateAdvanceEntry" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml" class="FullHeight">
<head>
    <title>Advance Entry</title>

    <!-- #BeginEditable "doctitle" -->
    <!-- #EndEditable -->
    <!-- #BeginEditable "head" -->

    <script type="text/javascript" src="../node_modules/jquery/dist/jquery.min.js"></script>
    <script type="text/javascript">

        function OnPageLoad() {
            if ('<%=Request("arslno")%>' != '') {
                if ('<%=Request("Cmodule")%>' == 'IP' || '<%=Request("Module")%>' == 'IP') {
                            document.getElementById("hdfCheck").value = "IP";
                }
                if ('<%=Request("Cmodule")%>' == 'OP' || '<%=Request("Module")%>' == 'OP') {
                document.getElementById("hdfCheck").value = "OP";
                }
                if ('<%=Request("Cmodule")%>' == 'BL' || '<%=Request("Module")%>' == 'BL') {
                document.getElementById("hdfCheck").value = "BL";
                }
                if ('<%=Request("Cmodule")%>' == 'PB' || '<%=Request("Module")%>' == 'PB') {
                document.getElementById("hdfCheck").value = "PB";
                }
            var _ArSlno = '<%=Request("arslno")%>';
            if (_ArSlno.trim().length > 0) {
                $('#divTransHistory').html("<div id='divPageLoad'></div>");
                ShowTransHistoryDialog();
                var _MhCode = '<%=Session("HoCode")%>';
                if ('<%=Request("Module")%>'.length > 0) {
                    Modules = '<%=Request("Module")%>';
                }
                else {
                    Modules = '<%=Request("Cmodule")%>'
                }

                $.ajax({
                    type: "POST",
                    url: 'ConsolidateAdvanceEntry.aspx/GetTransHistory',
                    data: '{_Ppno: "0", _AnLckReq: "IP", _ScreenCode: "0", _ArSlno: "' + _ArSlno + '",_decimalCount:"' + $("#hidDecimal").val() + '", _Module: "' + Modules + '", _MhCode: "' + _MhCode + '" }',
                    contentType: "application/json; charset=utf-8",
                    dataType: "json",
                    success: function (data) {
                        var TransHistoryData = data.d;
                        BindTransHistory(TransHistoryData.UpdatedRows);
                        var bBlk = '', tBlk = '', _strAdvDetails = '', FromRefund = '', total_bbAmt = '', total_bbRefund = '';
                        $.each(data.d.TransHistoryDetails, function (idx, el) {
                            if (el.OW_TYPE != 'B') {
                                _strAdvDetails = '<table width="100%" id="TblarsData_' + el.ReceiptSlNo + '" class="TblarsData TblGrid"><thead><tr class="GridHead"><td>AR(S)</td><td>Receipt No</td><td>Date</td><td>Amount</td><td>Refund</td><td>Balance</td></thead>';
                            } else {
                                _strAdvDetails = '<table width="100%" id="TblarsData_' + el.ReceiptSlNo + '" class="TblarsData TblGrid"><thead><tr class="GridHead"><td>AR(S)</td><td>Receipt No</td><td>Date</td><td>Amount</td><td>Refund</td><td>Balance</td></thead>';
                            }
                            var total_bbAmt = 0.00, total_bbRefund = 0.00;
                            $.each(data.d.TransHistoryDetails, function (idx_1, el_1) {
                                _strAdvDetails = _strAdvDetails + '<tbody id="tblHead_' + el.ReceiptSlNo + '"><tr><td>' + el_1.AR_SLNO + '</td><td>' + el_1.AR_NO + '</td><td>' + el_1.ARD_DATE + '</td><td style="text-align: right;">' + FormatNumber(el_1.ARN_AMOUNT, $('#hidDecimal').val()) + '</td><td style="text-align: right;">' + FormatNumber(el_1.ARN_REFUND, $('#hidDecimal').val()) + '</td><td style="text-align: right;">' + FormatNumber(el_1.BALANCE, $('#hidDecimal').val()) + '</td></tr></tbody>';
                                total_bbAmt = total_bbAmt + parseFloat(FormatNumber(el_1.ARN_AMOUNT), $('#hidDecimal').val());
                                total_bbRefund = total_bbRefund + parseFloat(FormatNumber(el_1.ARN_REFUND), $('#hidDecimal').val());

                                FromRefund = el_1.ARN_REFUND;
                            });
                            _strAdvDetails = _strAdvDetails + '</table>';
                            _HtmlAmount = '<td style="text-align: right;">' + el.BILL_AMOUNT + '</td>';
                            _HtmlRefund = '<td style="text-align: right;">' + el.RECEIPT_AMOUNT + '</td>';
                            _strHTML = '';
                            _strHTML = '<tr><td class="ClsData"><div class="btExpand"  data-arslno="' + el.ReceiptSlNo + '" id="btExp_' + el.ReceiptSlNo + '">+</div></td><td>Bill Account Details</td>' + _HtmlAmount + _HtmlRefund + '<td style="text-align: right;">' + el.BALANCE + '</td></tr>';
                            _strHTML = _strHTML + '<tr id="trDetail_' + el.ReceiptSlNo + '" class="trDetail"><td></td><td colspan="4">' + _strAdvDetails + '</td></tr>';
                            $('#tblTransHistoryData').append(_strHTML);
                            $('#display_' + el.ReceiptSlNo).html(_strAdvDetails);
                            bBlk = '';
                        });
                        OnRepeaterLoad();

                    }
                });
                $('#tblTransHistoryData').on("click", ".btExpand", function () {
                    var trID = this.id.replace('btExp_', 'trDetail_');

                    var _arslno = $(this).data("arslno");

                    var _ArtbleID = _arslno;
                    $('#trDetail_' + _arslno).toggle();

                    if ($('#' + trID).is(':visible')) {
                        $(this).html('-');
                    }
                    else {
                        $(this).html('+');
                    }
                });
            }
            }
            else {
                OnRepeaterLoad();
            }
        }

    </script>
    <script type="text/javascript">
        var TransHistoryTable = '';

        function PageMethod(name, paramData, success) {
            $.ajax({
                type: "POST",
                url: 'ConsolidateAdvanceEntry.aspx/' + name,
                data: JSON.stringify({ paramData: paramData }),
                contentType: "application/json; charset=utf-8",
                dataType: "json",
                success: function (data) { if (data.d) success(data.d); }
            });
        }

        // Looks up the patient typed in the patient ID box and shows who it is; a refused patient leaves none selected.
        function Patientinfo() {
            if ($.trim($('#txtPatientID').val()) == '') return;
            PageMethod('GetPatient', { ptno: $.trim($('#txtPatientID').val()), hocode:
        '<%=Session("HoCode")%>'
            }, function (r) {
                var found = r.ptno != '0';
                if (!found) r = { PMsg: r.PMsg || 'Patient ' + r.patientno + ' not found', photo: '../img/nophoto.png' };
                $.each({ ptname: 'name', gender: 'gender', age: 'age', address: 'address', mobile: 'mobile' }, function (id, key) { $('#' + id).text(r[key] || ''); });
                $.each({ hidPtno: 'ptno', hidPtname: 'name', hidGender: 'gender', hidAge: 'age', hidAddress: 'address', hidMobile: 'mobile', hidPhoto: 'photo', hidIpNo: 'IpNo' }, function (id, key) { $('#' + id).val(r[key] || ''); });
                $('#imgPhoto').attr('src', r.photo);
                if (found) {
                    $('#txtPatientID').val(r.ptno);
                    $('#advno').text(r.advno);
                    $('#advdate').text(r.advdate);
                }
                if (r.PMsg) ShowError('Warning', r.PMsg); else $('#divMessage').hide();
            });
        }

        function SearchPatient() {
                if ('<%=Request("Module")%>'.length > 0) {
                    var Modules = '<%=Request("Module")%>';
                }
                else {
                    var Modules = '<%=Request("Cmodule")%>';
                }
                window.parent.$("#CallingPageDiv").attr('src', "../OP/PatientSearch.aspx?from=advance&HoCode=" + '<%=Session("HoCode")%>' + "&Module=" + Modules);
        }

        function GetSwipeMachine() {
            PageMethod('GetSwipeMachine', { SwCode: $('#hfswaipeMachineCode').val() }, function (r) { $('#ddlSwipe').val(r.Bkc_Code); });
        }

        // Card and cheque/DD details the hospital marks mandatory, and fields of the class Mandatoryinpage.
        function CheckMandatory() {
            var checks = [['txtCardAmt', 'hdncardno', 'txtCardNo', 'Enter card no'], ['txtCardAmt', 'hdncardname', 'txtCreditCardName', 'Enter card name'],
                ['txtCardAmt', 'hdnexpiry', 'txtCardExpDate', 'Enter expiry date'], ['txtCardAmt', 'hdnreceipt', 'txtReceiptNo', 'Enter receipt no'],
                ['txtChequeDDAmt', 'hdnReference', 'txtReference', 'Enter reference']];
            for (var i = 0; i < checks.length; i++) {
                var c = checks[i];
                if (parseFloat($('#' + c[0]).val()) > 0 && $('#' + c[1]).val() == 'Y' && $.trim($('#' + c[2]).val()) == '') {
                    ShowError('Warning', c[3]);
                    $('#' + c[2]).focus();
                    return false;
                }
            }
            var empty = $('.Mandatoryinpage').filter(function () { return $.trim($(this).val()) == '' || $(this).val() == '0'; });
            if (empty.length > 0) {
                ShowError('Warning', 'Enter mandatory fields');
                empty.first().focus();
                return false;
            }
            return true;
        }

        // Save ("S" new, "E" a loaded advance) or cancel ("D"); an edit or cancel needs the reason and authority.
        function SaveAdvance(mode) {
                if ('<%=Request("Module")%>'.length > 0) {
                    var Modules = '<%=Request("Module")%>';
                }
                else {
                    var Modules = '<%=Request("Cmodule")%>';
                }
            if (mode == 'S' && $('#hdnedit').val() == 'E') mode = 'E';
            if (mode != 'D' && !CheckMandatory()) return false;
            if (mode == 'S') {
                $('#hdfCheck').val(Modules);
            } else {
                if ($.trim($('#txtreason').val()) == '' || $('#DdlAuthority').val() == '0') {
                    ShowError('Warning', 'Enter reason and select authority');
                    return false;
                }
                $('#hdnreason').val($.trim($('#txtreason').val()));
                $('#hdnauthcode').val($('#DdlAuthority').val());
            }
            $('#hdnedit').val(mode);
            __doPostBack('btnadvsav', '');
            return false;
        }

        // Prints the advance saved or loaded last by loading this page for it in the hidden frame.
        function PrintAdvance() {
                if ('<%=Request("Module")%>'.length > 0) {
                    Modules = '<%=Request("Module")%>';
                }
                else {
                    Modules = '<%=Request("Cmodule")%>';
                }
            if ($('#hdnarslno').val() != '') {
                $('#ifrmPrint').off('load').on('load', function () { this.contentWindow.print(); })
                    .attr('src', 'ConsolidateAdvanceEntry.aspx?Module=' + Modules + '&arslno=' + $('#hdnarslno').val());
            }
            return false;
        }

        function ShowPrintDialog() {
            $('#divMessage').hide();
            if (confirm($('#divconfirmation').text())) PrintAdvance();
        }

        function ShowPrintDialogDigitalBill(ptno, name, mobile, billno) {
            $('#divMessage').hide();
            if (confirm('Advance saved successfully for ' + name + ' (' + ptno + '), mobile ' + mobile + '. Do you want to print?')) PrintAdvance();
        }

        function ShowError(type, msg) {
            $('#divMessage').attr('class', 'divNormalMessage ' + type).html('<b>' + type + ':</b> ' + msg).show();
        }

        function FormatNumber(value, dec) {
            if (dec === undefined) dec = $('#hidDecimal').val();
            return (parseFloat(String(value).replace(/,/g, '')) || 0).toFixed(parseInt(dec) || 0);
        }

        function FormatValues() {
            $('#txtCashAmt,#txtChequeDDAmt,#txtCardAmt').each(function () { this.value = FormatNumber(this.value); });
        }

        function GetTotal() {
            var total = 0;
            $('#txtCashAmt,#txtChequeDDAmt,#txtCardAmt').each(function () { total += parseFloat(FormatNumber(this.value)); });
            $('#advtotal').text(FormatNumber(total));
        }

        // An amount of at most "digits" whole digits and not below "min", shown to the hospital's decimals.
        function ValidateDecimal(id, digits, min) {
            var value = parseFloat($('#' + id).val()) || 0;
            if (value < min || Math.floor(value).toString().length > digits) {
                ShowError('Warning', 'Enter valid amount');
                value = 0;
            }
            $('#' + id).val(FormatNumber(value));
            GetTotal();
        }

        function alpha(e) {
            return /[A-Za-z0-9 .\/-]/.test(String.fromCharCode(e.which || e.keyCode));
        }

        function PreventText() {
            $('.RedNumericValue').off('keypress.amount').on('keypress.amount', function (e) { return /[0-9.]/.test(String.fromCharCode(e.which)); });
        }

        function dateload() {
            $('#txtDateOnInstrument,#txtCardExpDate').attr('placeholder', 'dd/mm/yyyy');
        }

        function DisableControl(id) {
            if (id) $('#' + id).attr('disabled', 'disabled');
        }

        function CheckValidationAfterSave() {
            $('#hidPtname,#hidGender,#hidAge,#hidAddress,#hidMobile,#hidPhoto,#hidIpNo').val('');
            PreventText();
            FormatValues();
            GetTotal();
            $('#txtPatientID').focus();
        }

        // The Transaction History panel: its table is drawn again where the page-load request cleared it.
        function ShowTransHistoryDialog() {
            if ($('#tblTransHistoryData').length == 0) $('#divPageLoad').html(TransHistoryTable);
            OnRepeaterLoad();
        }

        function OnRepeaterLoad() {
            $('.trDetail').hide();
            // Each row's expand image opens the receipt details of its advance below it; a second click hides them.
            $('.imgExpandHistory').off('click').on('click', function () {
                var trDetail = $(this).closest('tr').next('.trDetail').toggle(), _decimal = $('#hidDecimal').val();
                if (!trDetail.is(':visible')) return;
                $.ajax({
                    type: "POST",
                    url: 'ConsolidateAdvanceEntry.aspx/GetTransHistory',
                    data: '{_Ppno: "0", _AnLckReq: "IP", _ScreenCode: "0", _ArSlno: "' + $(this).data('arslno') + '",_decimalCount:"' + _decimal + '", _Module: "' + ('<%=Request("Module")%>' || '<%=Request("Cmodule")%>') + '", _MhCode: "<%=Session("HoCode")%>" }',
                    contentType: "application/json; charset=utf-8",
                    dataType: "json",
                    success: function (data) {
                        var _strAdvDetails = '<table width="100%" class="TblarsData TblGrid"><thead><tr class="GridHead"><td>AR(S)</td><td>Receipt No</td><td>Date</td><td>Amount</td><td>Refund</td><td>Balance</td></thead>';
                        $.each(data.d.TransHistoryDetails, function (idx, el) {
                            _strAdvDetails = _strAdvDetails + '<tbody><tr><td>' + el.AR_SLNO + '</td><td>' + el.AR_NO + '</td><td>' + el.ARD_DATE + '</td><td style="text-align: right;">' + FormatNumber(el.ARN_AMOUNT, _decimal) + '</td><td style="text-align: right;">' + FormatNumber(el.ARN_REFUND, _decimal) + '</td><td style="text-align: right;">' + FormatNumber(el.BALANCE, _decimal) + '</td></tr></tbody>';
                        });
                        trDetail.find('.divAdvDetl').html(_strAdvDetails + '</table>');
                    }
                });
            });
        }

        // The edits and cancel of the advance, from its audit rows.
        function BindTransHistory(rows) {
            var html = '';
            $.each(rows, function (idx, el) { html += '<tr><td>' + el.APD_CREATED + '</td><td>' + el.APC_BEFORE + '</td><td>' + el.APC_AFTER + '</td><td>' + el.APC_REASON + '</td></tr>'; });
            $('#divadvhis').html(html == '' ? '' : '<table width="100%" class="TblGrid"><thead><tr class="GridHead"><th>Changed</th><th>Before</th><th>After</th><th>Reason</th></tr></thead><tbody>' + html + '</tbody></table>');
        }

        document.addEventListener('DOMContentLoaded', function () {
            TransHistoryTable = $('#divTransHistory').html();
            $(document).on('click', '#btSave', function () { return SaveAdvance('S'); })
                .on('click', '#btDelete', function () { return SaveAdvance('D'); })
                .on('click', '#btnPrint,#btnPrintDummy', PrintAdvance)
                .on('click', '#img1', SearchPatient)
                .on('change', '#txtPatientID', Patientinfo)
                .on('keydown', '#txtPatientID', function (e) { if (e.which == 13) { Patientinfo(); return false; } });
            PreventText();
            dateload();
            FormatValues();
            GetTotal();
            if ($('#hdnarslno').val() == '') GetSwipeMachine();
        });
    </script>
    <!-- #EndEditable -->
</head>
<body id="Body" class="FullHeight" onload="OnPageLoad()">
    <form id="form1" runat="server">
        <asp:ScriptManager ID="ScriptManager1" runat="server">
        </asp:ScriptManager>
        <asp:UpdateProgress ID="updateProgress2" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="background-color: transparent; border: none; margin-top: 20%">
                    <img src="../img/ILoad.GIF" alt="" />
                </div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <div id="divMessage" class="divNormalMessage" style="display: none">
        </div>
        <div id="divconfirmation" style="display: none">
        </div>
        <asp:UpdatePanel ID="UpdatePanel1" runat="server">
            <ContentTemplate>
                <input type="hidden" id="hidOpnKey" runat="server" />
                <input type="hidden" id="hidDecimal" runat="server" />
                <input type="hidden" id="hidMode" runat="server" />
                <input type="hidden" id="hidType" runat="server" />
                <input type="hidden" id="hidIpNo" runat="server" />
                <input type="hidden" id="hfswaipeMachineCode" runat="server" />
                <input type="hidden" id="hdnUserShift" runat="server" />
                <input type="hidden" id="hidOpcIp" runat="server" />
                <input type="hidden" id="hdnDigitalBill" runat="server" />
                <input type="hidden" id="hidBillRight" runat="server" />
                <input type="hidden" id="hidPharmRight" runat="server" />
                 <input type="hidden" id="hdncardno" runat="server" />
                <input type="hidden" id="hdncardname" runat="server" />
                <input type="hidden" id="hdnexpiry" runat="server" />
                <input type="hidden" id="hdnreceipt" runat="server" />
                <input type="hidden" id="hdnInstrument" runat="server" />
                <input type="hidden" id="hdnReference" runat="server" />
                <input type="hidden" id="hdnDateOnInstrument" runat="server" />  
                <asp:Button ID="btnDisable" runat="server" Text="Button" Style="display: none" />
                <div style="width: 100%;">
                    <div class="TabSectionPatch-Tabs" style="width: 98%; height: auto; margin-left: auto;
                        margin-right: auto;">
                        <div class="TabSectionPatch-Tab">
                            <span class="cTab-TabHeader">Patient Info</span> <span class="cTab-Btn"><a class="TabLeft">
                            </a><a class="TabRight"></a></span>
                        </div>
                    </div>
                    <!--Tabs Ends-->
                </div>
                <div style="width: 100%; height: auto;">
                    <div id="" style="width: 98%; margin-left: auto; margin-right: auto;">
                        <table width="100%" style="text-align: left; height: auto; border-collapse: separate;
                            border-spacing: 0px 5px;">
                            <tbody>
                                <tr>
                                    <td width="20%">
                                        PATIENT ID
                                    </td>
                                    <td colspan="5">
                                        <asp:TextBox ID="txtPatientID" runat="server" Text="" placeholder="PatientID" autofocus
                                           Style="width: 40%; font-size: 15px;" MaxLength="10" class="AppSearchText Mandatory"></asp:TextBox>
                                        <div style="position: relative; padding-right: 4px; top: 2px; float: right">
                                            <img id="img1" class="MagnifyImage"
                                            style="position: relative; right: 0px; top: 0px; float: right;" alt="image" width="20px"
                                            src="../Images/Img_Search.png" data-search="1" title="Patient Search" data-title="Patient Search"
                                            data-imgsearch="1" id="imgsearchDoctor" height="21px" /></div>
                                    </td>
                                </tr>
                                <tr>
                                    <td width="20%">
                                    </td>
                                    <td colspan="10">
                                        <div>
                                            <asp:Image ID="imgPhoto" runat="server" ImageUrl="~/img/nophoto.png" class="LGBorder"
                                                Style="padding: 4px; border-color: rgb(221, 217, 217); float: right; margin: 5px 5px; width: 21%;" />
                                            <input type="hidden" id="hidPhoto" runat="server" />
                                        </div>
                                        <div style="width: 78%; line-height: 1;">
                                            <label id="ptname" class="ValueText" runat="server">
                                            </label>
                                            <br />
                                            <br />
                                            <input type="hidden" id="hidPtname" runat="server" />
                                            <label>
                                                Gender</label><br />
                                            <label class="ValueText" id="gender" runat="server">
                                            </label>
                                            <br />
                                            <br />
                                            <input type="hidden" id="hidGender" runat="server" />
                                            <label>
                                                Age</label><br />
                                            <label class="ValueText" id="age" runat="server">
                                            </label>
                                            <br />
                                            <br />
                                            <input type="hidden" id="hidAge" runat="server" />
                                            <label>
                                                Address</label><br />
                                            <label id="address" class="ValueText" style="/*font-weight: normal*/" runat="server">
                                                <br />
                                                <br />
                                            </label>
                                            <br />
                                            <input type="hidden" id="hidAddress" runat="server" />
                                            <br />
                                            <label>
                                                Mobile</label><br />
                                            <label id="mobile" class="ValueText" runat="server">
                                            </label>
                                            <br />
                                            <input type="hidden" id="hidMobile" runat="server" />
                                        </div>
                                    </td>
                                </tr>
                                <tr>
                                    <td colspan="4">
                                        <label id="advno" class="ValueText" style="margin-left: 4%;" runat="server">
                                        </label>
                                        <input type="hidden" id="hdnarslno" runat="server" />
                                        <input type="hidden" id="hidRefund" runat="server" />
                                        <input type="hidden" id="hdnarcancel" runat="server" />
                                        <input type="hidden" id="hdnarcfinyear" runat="server" />
                                        <input type="hidden" id="hdnFinYear" runat="server" />
                                        <input type="hidden" id="hdnedit" runat="server" />
                                        <input type="hidden" id="hdnadvno" runat="server" />
                                        <input type="hidden" id="hdnuser" runat="server" />
                                        <input type="hidden" id="hidPtno" runat="server" />
                                    </td>
                                    <td style="text-align: center;">Date
                                        <label id="advdate" class="ValueText" style="margin-left: 4%;" runat="server">
                                        </label>
                                    </td>
                                    <td style="text-align: center;">
                                        <div>
                                            Total AR(S)
                                            <label id="advtotal" class="ValueText" style="font-size: 30px; color: black; line-height: 24px; margin-left: 4%; vertical-align: middle; float: left;" runat="server">
                                                0.00</label>
                                        </div>
                                        <input type="hidden" id="hdnapcbefore" runat="server" />
                                        <input type="hidden" id="hdnreason" runat="server" />
                                        <input type="hidden" id="hdnauthcode" runat="server" />
                                    </td>
                                </tr>
                            </tbody>
                        </table>
                    </div>
                </div>
                <!--Patient Ends-->
                <div style="width: 100%;">
                    <div class="TabSectionPatch-Tabs" style="width: 98%; height: auto; margin-left: auto;
                        margin-right: auto;">
                        <div class="TabSectionPatch-Tab">
                            <label id="lblCancel" visible="false" style="color: Red; text-align: left; padding-right: 25%;" runat="server">
                            </label>
                        </div>
                    </div>
                    <!--Tabs Ends-->
                </div>
                <div style="width: 100%; height: auto;">
                    <div style="width: 99%; margin-left: auto; margin-right: auto;">
                        <div style="width: 49%; float: left;">
                            <div style="height: 100%; width: 98%;  text-align: left; float: left;">
                                <div style="width: 100%; height: auto; float: left; margin-top: 1%">
                                    <div class="TabSectionPatch-Tabs" style="width: 100%;">
                                        <div class="TabSectionPatch-Tab">
                                            <span class="cTab-TabHeader">Advances Details</span> <span class="cTab-Btn"><a class="TabLeft">
                                            </a><a class="TabRight"></a></span>
                                        </div>
                                    </div>
                                    <div style="width: 100%; height: auto;" class="LGBorder CheqAmtBorder">
                                        <div class="CheqHead">
                                            CASH
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            AMOUNT
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <input type="text" id="txtCashAmt" runat="server" value="0.00" maxlength="14" class="RedNumericValue"
                                                onblur="ValidateDecimal(this.id, 10, 0)" style="width: 150px; font-size: 16px; text-align: right;" autofill="off" />
                                        </div>
                                        <div style="clear: both;">
                                        </div>
                                    </div>
                                    <div style="width: 100%; height: auto; margin-top: 1%;" class="LGBorder CheqAmtBorder">
                                        <div class="CheqHead">
                                            CHEQUE/DD
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            AMOUNT
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <input type="text" id="txtChequeDDAmt" runat="server" value="0.00" maxlength="14"
                                                class="RedNumericValue" onblur="ValidateDecimal(this.id, 10, 0)" style="width: 150px; font-size: 16px; text-align: right;" autofill="off" />
                                        </div>
                                        <div style="clear: both;">
                                        </div>
                                    </div>
                                    <div style="width: 100%; height: auto; margin-top: 1%;" class="LGBorder CheqAmtBorder">
                                        <div class="CheqHead">
                                            CHEQUE/DD DETAILS
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            BANK
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:DropDownList ID="ddlBankpymt" runat="server" Width="100%" AutoPostBack="True">
                                            </asp:DropDownList>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            INSTRUMENT NO
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:TextBox ID="txtInstrumentNo" runat="server" MaxLength="15" Style="width: 97%;"
                                                onkeypress="return alpha(event)" data-manname="Arc_ChequNo"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            BANK NAME
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:TextBox ID="txtBankName" runat="server" MaxLength="30" Style="width: 97%;" onkeypress="return alpha(event)"></asp:TextBox>
                                            <asp:DropDownList ID="ddlBank" runat="server" Visible="false" Width="100%">
                                            </asp:DropDownList>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            DATE ON INSTRUMENT
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px;">
                                            <asp:TextBox ID="txtDateOnInstrument" runat="server" Style="width: 45%;" data-manname="Arc_CheqDate"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            REFERENCE
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:TextBox ID="txtReference" runat="server" MaxLength="30" Style="width: 97%;"
                                                data-manname="Arc_Ref"></asp:TextBox>
                                        </div>
                                        <div style="clear: both; margin-top: 1%;">
                                        </div>
                                    </div>
                                    <div style="width: 100%; height: auto; margin-top: 1%" class="LGBorder CheqAmtBorder">
                                        <div class="CheqHead">
                                            CARD
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            AMOUNT
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <input type="text" id="txtCardAmt" runat="server" value="0.00" maxlength="14" class="RedNumericValue"
                                                onblur="ValidateDecimal(this.id, 10, 0)" style="width: 150px; font-size: 16px; text-align: right;" autofill="off" />
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            CARD DETAIL
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            CARD NO
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px;">
                                            <asp:TextBox ID="txtCardNo" runat="server" Style="width: 45%;" onkeypress="return alpha(event)"
                                                MaxLength="4" data-manname="OPC_CARDNO"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            CARD NAME
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:TextBox ID="txtCreditCardName" runat="server" MaxLength="30" Style="width: 97%;"
                                                onkeypress="return alpha(event)" data-manname="OPC_CARDNAME"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            RECEIPT NO
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:TextBox ID="txtReceiptNo" runat="server" MaxLength="50" Style="width: 97%;"
                                                onkeypress="return alpha(event)" data-manname="OPC_CARDAPPCODE"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            EXPIRY DATE
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px;">
                                            <asp:TextBox ID="txtCardExpDate" runat="server" Style="width: 45%;" data-manname="OPD_EXPDATE"></asp:TextBox>
                                        </div>
                                        <div class="ValueText CheqLabel">
                                            SWIPE MACHINE
                                        </div>
                                        <div style="height: 30px; float: left; margin-top: 9px; margin-left: -1px; font-size: 16px;">
                                            <asp:DropDownList ID="ddlSwipe" runat="server" Width="100%">
                                            </asp:DropDownList>
                                        </div>
                                        <div style="clear: both;">
                                        </div>
                                    </div>
                                    <div style="width: 100%; height: auto; margin-top: 1%;" class="LGBorder CheqAmtBorder">
                                        <div class="CheqHead">
                                            DESCRIPTION
                                        </div>
                                        <div style="padding-top: 1%;">
                                            <div class="ValueText CheqLabel">
                                                (DESCRIPTION OF SUBJECT MATTER OF ADVANCE)
                                            </div>
                                            <textarea id="txtDescription" class="AppSearchText Mandatory" placeholder="" rows="1"
                                                maxlength="60" style="width: 59%;" runat="server">Amount Received Towards Advance</textarea>
                                        </div>
                                        <div style="clear: both;">
                                        </div>
                                    </div>
                                    <div class="CheqHead" style="float: left; clear: both; line-height: 1; padding: 7px;">
                                        <asp:CheckBox ID="chbAdvanceOP" runat="server" Checked="True" CssClass="Chek" Text="OP" />
                                        <asp:CheckBox ID="chbAdvanceBill" runat="server" Checked="True" CssClass="Chek" Text="Billing" />
                                        <asp:CheckBox ID="chbAdvancePharm" runat="server" Checked="True" CssClass="Chek" Text="Pharmacy" />
                                        <asp:CheckBox ID="chbAdvanceIP" runat="server" Checked="True" CssClass="Chek" Text="IP" />
                                        <asp:CheckBox ID="chkOther" runat="server" CssClass="Chek" Text="IP Security Deposit"
                                            ToolTip="This Advance Only Applicable for Allocation" />

                                        <asp:HiddenField ID="hdfCheck" runat="server" Value="" />
                                    </div>
                                    <div style="height: auto; float: left; margin-top: 1%; margin-left: -1px; margin-bottom: 1%;">
                                        <button id="btDelete" class="NewButton" runat="server" accesskey="L" style="width: 100px; height: 30px;">
                                            De<u>l</u>ete [Alt+L]</button>
                                        <button id="btnPrint" class="NewButton" runat="server" style="width: 100px; height: 30px; display: none;">
                                            <u>P</u>rint [Alt+P]</button>
                                        <button id="btnPrintDummy" class="NewButton" runat="server" accesskey="p" style="width: 100px; height: 30px;">
                                            <u>P</u>rint [Alt+P]</button>
                                        <button id="btSave" class="NewButton" runat="server" accesskey="s" style="width: 100px; height: 30px;">
                                            <u>S</u>ave [Alt+S]</button>

                                        <input id="btnadvsav" runat="server" type="button" value="button" style="display: none;" />
                                        <input type="button" class="NewButton" id="btnTransHistory" runat="server" style="height: 30px; float: left; display: none;"
                                            value="Advance History" />
                                    </div>
                                </div>
                            </div>
                        </div>
                        <div style="width: 50%; float: right;">
                            <div style="height: 100%; width: 97%;">
                                <div style="width: 100%; height: auto; margin-top: 1%;">
                                    <div class="TabSectionPatch-Tabs" style="width: 100%;">
                                        <div class="TabSectionPatch-Tab">
                                            <span class="cTab-TabHeader">Transaction History</span> <span class="cTab-Btn"><a class="TabLeft">
                                            </a><a class="TabRight"></a></span>
                                        </div>
                                    </div>
                                    <div style="height: auto; width: 100%;" id="divTransHistory">
                                       <table  width="100%" id="tblTransHistory" class="TblGrid">
                                            <thead>
                                                <tr class="GridHead">
                                                    <th width="2%">
                                                    </th>
                                                    <th width="40%">
                                                    </th>
                                                    <th width="30%">
                                                        Amount
                                                    </th>
                                                    <th width="25%">
                                                        Refund
                                                    </th>
                                                    <th width="30%">
                                                        Balance
                                                    </th>
                                                </tr>
                                            </thead>
                                            <tbody id="tblTransHistoryData">
                <asp:Repeater ID="rptTransHistory" runat="server">
                    <HeaderTemplate>
                    </HeaderTemplate>
                    <ItemTemplate>
                                <tr>
                                    <td>
                                        <img class="NewButton imgExpandHistory" src="../img/AddMaster.png" style="margin-top: 0px; height: 10px;" data-arslno='<%# Container.DataItem("AR_SLNO")%>' />
                                    </td>
                                    <td>
                                        <%# Container.DataItem("AR_NO")%>
                                    </td>
                                    <td>
                                        <%# Container.DataItem("ARD_DATE")%>
                                    </td>
                                    <td style="text-align: right;">
                                        <%# FormatNumber(Container.DataItem("ARN_AMOUNT"), Convert.ToInt32(decimalCount))%>
                                    </td>
                                    <td style="text-align: right;">
                                        <%# FormatNumber(Container.DataItem("ARN_REFUND"), Convert.ToInt32(decimalCount))%>
                                    </td>
                                </tr>
                                <tr class="trDetail">
                                    <td></td>
                                    <td colspan="4">
                                        <div class="divAdvDetl">
                                        </div>
                                    </td>
                                </tr>
                            </ItemTemplate>
                    <FooterTemplate>
                                </tbody> </table>
                            </FooterTemplate>
                </asp:Repeater>
                                            </tbody>
                                        </table>
                                    </div>
                                    <div style="height: auto; width: 100%; margin-top: 0.5%" id="divadvhis">
                                    </div>
                                </div>
                            </div>
                        </div>
                    </div>
                </div>
                <div style="width: 98%; margin-left: auto; margin-right: auto;">
                    <table style="width: 100%;">
                        <tr>
                            <td width="20%">
                                Reason
                            </td>
                            <td>
                                <asp:TextBox ID="txtreason" runat="server" CssClass="Mandatory" MaxLength="100" Style="width: 85%;"></asp:TextBox>
                            </td>
                        </tr>
                        <tr>
                            <td width="20%">Authority
                            </td>
                            <td>
                                <asp:DropDownList ID="DdlAuthority" runat="server" class="chooseCombo Mandatory"
                                    Width="88%">
                                    <asp:ListItem Text="--Select--"></asp:ListItem>
                                </asp:DropDownList>
                            </td>
                        </tr>
                    </table>
                </div>
            </ContentTemplate>
            <Triggers>
                <asp:AsyncPostBackTrigger ControlID="btnadvsav" EventName="ServerClick" />
            </Triggers>
        </asp:UpdatePanel>
        <iframe id="ifrmPrint" style="display: none;"></iframe>
    </form>
</body>
</html>
