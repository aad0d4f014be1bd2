// Page script of DietaryBilling.aspx: what its markup and code-behind call.
function footer(box) {
    return $('[id^=RptBillDetl][id$=_' + box + ']');
}
function pageMethod(name, paramData, done) {
    $.ajax({
        type: 'POST', url: window.location.pathname + '/' + name, contentType: 'application/json; charset=utf-8', dataType: 'json',
        data: JSON.stringify(paramData ? { paramData: paramData } : {}),
        success: function (r) { done(r.d); }
    });
    return true;
}
function ShowError1(kind, message) {
    $('<div class="divMessage"></div>').text(message).dialog({
        title: kind, modal: true,
        buttons: { Ok: function () { $(this).dialog('close').remove(); } }
    });
    return true;
}
function ChangeType() {
    var staff = $('#cmbtype').val() == 'S';
    $('#psId').text(staff ? 'Staff ID' : 'Patient ID');
    if (staff) {
        $('#btnstSearch').show();
    } else {
        hidesearch();
    }
    $('#cmbPaymentType option').each(function () {
        $(this).prop('disabled', !staff && this.value != 'I' && this.value != 'C');
    });
    if ($('#cmbPaymentType option:selected').prop('disabled')) {
        $('#cmbPaymentType').val('I');
    }
    return true;
}
function clrscr() {
    $('#txtPtno,#txtpname,#txtCustomer,#hidCustomer,#hidCustmrCode,#hidIpno,#hidStCode,#hidScCode,#hdnempcode').val('');
    return true;
}
function numDotOnly(e) {
    var key = e.which || e.keyCode;
    var box = e.target || e.srcElement;
    return key == 0 || key == 8 || (key >= 48 && key <= 57) || (key == 46 && box.value.indexOf('.') < 0);
}
function isNumber(e) {
    var key = e.which || e.keyCode;
    return key == 0 || key == 8 || (key >= 48 && key <= 57);
}
function checkDec(id) {
    $('#' + id).val((parseFloat($('#' + id).val()) || 0).toFixed(2));
    Change(id);
    return true;
}
function Change(id) {
    var gross = (parseFloat(footer('txtUnits').val()) || 0) * (parseFloat(footer('txtRate').val()) || 0);
    if (/_txtDiscAmount$/.test(id)) {
        footer('txtDiscPercentage').val((gross ? (parseFloat(footer('txtDiscAmount').val()) || 0) * 100 / gross : 0).toFixed(2));
    } else {
        footer('txtDiscAmount').val(((parseFloat(footer('txtDiscPercentage').val()) || 0) * gross / 100).toFixed(2));
    }
    footer('txtNetAmount').val((gross - (parseFloat(footer('txtDiscAmount').val()) || 0)).toFixed(2));
    return true;
}
function GetBillno() {
    return pageMethod('GetBillno', null, function (billno) { $('#txtBill').val(billno); });
}
function LoadpatDt(ptno) {
    return pageMethod('loadPatdetails', { type: ptno }, function (pat) {
        $('#txtPtno').val(pat.Ptno);
        $('#txtpname').val(pat.Ptname || '');
        $('#hidIpno').val(pat.Ptipno || '');
    });
}
function LoadStaffDt(stno) {
    return pageMethod('loadStaffdetails', { type: stno }, function (st) {
        $('#txtPtno').val(st.Stno);
        $('#txtpname').val(st.Stname || '');
        $('#txtCustomer').val(st.CustName || '');
        $('#hidCustomer').val(st.CuCode || '');
        $('#hidScCode').val(st.ScCode || '');
        $('#hidStCode').val(st.StCode || '');
    });
}
function Setwindow() {
    ChangeType();
    footer('TxtItem').autocomplete({
        minLength: 1,
        source: function (request, response) {
            pageMethod('loadItemList', { Item: request.term }, function (items) {
                response($.map(items, function (item) { return { label: item.FiName, value: item.FiName, code: item.FiCode }; }));
            });
        },
        select: function (e, ui) {
            footer('hidItemCode').val(ui.item.code);
            pageMethod('LoadItemRate', { FiCode: ui.item.code, Type: $('#cmbtype').val(), Sccode: $('#hidScCode').val(), IPno: $('#hidIpno').val() }, function (rate) {
                footer('txtRate').val(rate);
                Change('');
            });
        }
    });
    if ($('#hidRateEdit').val() == 'Y') {
        footer('txtRate').removeAttr('disabled');
    }
    return true;
}
function ClrscrBillSearch() {
    return pageMethod('ClrscrBillSearch', null, function (table) { $('#divBillList').html(table); });
}
function datepickerset() {
    $('#txtBillDate').datepicker({ dateFormat: 'dd/mm/yy' });
    return true;
}
function setbutton() {
    Disable();
    DisableCancelButton();
    $('#btncancel,#btnclearbill').show();
    $('#btncancel').attr('disabled', $('#hdncancelstat').val() == 'true');
    return true;
}
function clearlodbill() {
    Enable();
    $('#btncancel,#btnclearbill').hide();
    $('#btSave').attr('disabled', false);
    clrscr();
    GetBillno();
    return true;
}
function chosen(list) {
    return $(list + ' tr.RwSelected');
}
$(document).ready(function () {
    GetBillno();
    setTimeout(Setwindow, 0);
    $(document).on('change', '#txtPtno', function () {
        if ($('#cmbtype').val() == 'S') {
            LoadStaffDt($(this).val());
        } else {
            LoadpatDt($(this).val());
        }
    });
    $(document).on('input', '[id^=RptBillDetl][id$=_TxtItem]', function () { footer('hidItemCode').val(''); });
    $(document).on('keyup', '[id^=RptBillDetl][id$=_txtUnits]', function () { Change(this.id); });
    // a locked rate still goes to the server with the item
    $(document).on('click', '[id^=RptBillDetl][id$=_imgAdd]', function () {
        $('[id^=RptBillDetl][id$=_txtRate],[id^=RptBillDetl][id$=_txtDiscAmount],[id^=RptBillDetl][id$=_txtDiscPercentage]').attr('disabled', false);
    });
    $(document).on('click', '#divStaffList tr.RwData, #divBillList tr.RwData', function () {
        $(this).addClass('RwSelected').css('background-color', '#fbec88').siblings().removeClass('RwSelected').css('background-color', '');
    });
    $(document).on('click', '#btnstSearch', function () {
        pageMethod('ClrscrStaffSearch', null, function (table) { $('#divStaffList').html(table); });
        $('#divEmpSearch').show();
    });
    $(document).on('click', '#btnser', function () {
        pageMethod('loadStaffList', { Empno: $('#txtEmpid').val(), EpAlias: $('#txtalias').val(), EpName: $('#txtStname').val() }, function (table) {
            $('#divStaffList').html(table);
        });
    });
    $(document).on('click', '#btnSOk', function () {
        var row = chosen('#divStaffList');
        if (row.length == 0) {
            return;
        }
        var cells = row.children('td');
        $('#txtPtno').val(cells.eq(1).text());
        $('#txtpname').val(cells.eq(3).text());
        $('#txtCustomer').val(cells.eq(5).text());
        $('#hidCustomer').val(row.find('#hidSLcucode').val());
        $('#hidScCode').val(row.find('#hidSLsccode').val());
        $('#hidStCode').val(row.find('#hidSLstcode').val());
        $('#divEmpSearch').hide();
    });
    $(document).on('click', '#btnSclose', function () { $('#divEmpSearch').hide(); });
    $(document).on('click', '#btnbillsearch', function () { $('#btrptclear').click(); });
    $(document).on('click', '#btnBsearch', function () {
        pageMethod('loadBillList', {
            Bdate: $('#txtBillDate').val(), Bno: $('#txtSbillno').val(), ptno: $('#txtSptno').val(), Pname: $('#txtSname').val(),
            Bamt: $('#txtSnetamt').val(), Ptype: $('#cmbPaymentType').val()
        }, function (table) { $('#divBillList').html(table); });
    });
    $(document).on('click', '#btnbok', function () {
        var row = chosen('#divBillList');
        if (row.length == 0) {
            return;
        }
        var cells = row.children('td');
        $('#hdnbillslno').val(row.find('#hidcmcslno').val());
        $('#cmbtype').val(row.find('#hidpattype').val());
        $('#hdnpaymentype').val(row.find('#hidpaytype').val());
        $('#cmbPaymentType').val(row.find('#hidpaytype').val());
        $('#txtBill').val(cells.eq(2).text());
        $('#txtPtno').val(cells.eq(5).text());
        $('#txtpname').val(cells.eq(6).text());
        $('#hdncancelstat').val(row.find('#chkcancel').is(':checked') ? 'true' : 'false');
        $('#hdncanceltype').val(row.find('#hidpattype').val());
        $('#divbillsearch').hide();
        $('#btload').click();
    });
    $(document).on('click', '#btnclear', function () {
        $('#txtBillDate,#txtSbillno,#txtSptno,#txtSname,#txtSnetamt').val('');
        ClrscrBillSearch();
    });
    $(document).on('click', '#btnbclose', function () { $('#divbillsearch').hide(); });
    $(document).on('click', '#btnclearbill', function () { $('#btnrpt').click(); });
    $(document).on('click', '#btClose', function () { window.close(); });
});
