// Client script of the sample-collection page: the functions its markup and its server-side RunScript calls run,
// and the handlers of its buttons, count boxes and pop-up lists.
var CP = 'DoctorContentPlaceHolder_';

// The page's own controls carry the placeholder's prefix; those that DrawTest adds may not.
function ctl(id) { var el = $('#' + CP + id); return el.length ? el : $('#' + id); }

// The dashboard fills the window.
function SetHeight() {
    $('#DivContent').css('min-height', Math.max($(window).height() - 90, 300) + 'px');
}

// Shows the tests, sample and acceptance areas once a bill's tests are on the page. The server's
// Style.Remove("display") does not reach the page under Mono, so the buttons and the nursing-station label
// it would show are shown here.
function SetInnerHeight() {
    var hasTests = $('[id$=tblBillDetails] tr').length > 1, hasSamples = $('#divSample input[id*=txtSampleNo]').length > 0;
    $('#divAccept').toggle(hasTests || $('.AcceptTable tr').length > 0);
    $('#divSample').toggle(hasSamples);
    $('.eventdelete, .eventbarcode').toggle(hasSamples);
    ctl('divNStations').toggle(ctl('hidCuripop').val() !== 'O');
}

// Keeps the bill list's scroll position in hidScrollHeight across postbacks.
function scrolls() {
    $('.BillDetails').parent().off('scroll.keep').on('scroll.keep', function () {
        $('#hidScrollHeight').val($(this).scrollTop());
    });
}

function SetScroll() {
    $('.BillDetails').parent().scrollTop(parseInt($('#hidScrollHeight').val(), 10) || 0);
}

function DatePickers() {
    $('.datepick').datepicker({ dateFormat: 'dd/mm/yy' });
}

// Unticks a generate box whose bill and sub-test already have a ticked box above it.
function UncheckedDuplicates() {
    var seen = {};
    $('input[id*=ChkGenSlno_]:checked').each(function () {
        var i = this.id.split('_').pop();
        var key = ctl('hidbmc_slno_' + i).val() + '|' + ctl('hidsubpdcode_' + i).val();
        if (seen[key]) { this.checked = false; } else { seen[key] = true; }
    });
}

// kind: Info, Warning or Error.
function ShowError(kind, text) {
    var box = $('#divShowError');
    if (box.length === 0) {
        box = $('<div id="divShowError" title="Close"></div>').appendTo('body').on('click', function () { $(this).hide(); });
    }
    box.attr('class', 'ShowError ' + kind).text(text).show();
}

// The outside-test box enables its remarks box.
function enableRemark() {
    $(document).off('change.remark').on('change.remark', 'input[id*=chkoutTest_]', function () {
        ctl('txtRemarks_' + this.id.split('_').pop()).prop('disabled', !this.checked);
    });
}

function PrintPreview(url) {
    $('#SamplePreviewFrame').off('load').on('load', function () { this.contentWindow.print(); }).attr('src', url).show();
}

function GetBIllNumber(el) {
    var value = $.trim(el.value);
    if (value !== '' && value.length < 6) { el.value = ('000000' + value).slice(-6); }
}

function GetPatientNumber(el) {
    el.value = $.trim(el.value).toUpperCase();
}

// The Patient Type box searches by the patient-type code typed in it.
function SearchData() {
    ctl('hidptype').val($.trim(ctl('txtserpattype').val()));
    ctl('btndummy').click();
}

// The header box of the bill list ticks every bill and loads their tests; that of the sample grid ticks its rows.
function CheckAll(el) {
    if ($(el).closest('.SampleGrid').length > 0) {
        $('#divSample input.chkAll').prop('checked', el.checked);
    } else {
        $('.BillDetails input[id*=chkItems]').prop('checked', el.checked);
        GetCheckedItems(el);
    }
}

function GetCheckedItems(el) {
    ctl('btdummy').click();
}

function SelectAllSamples(el, grid) {
    $('.chkAcc').prop('checked', el.checked);
}

// Ticks that bill alone in the bill list and shows its tests.
function SingleCollection(img) {
    var slno = $(img).attr('data-bmcslno');
    $('.BillDetails input[id*=chkItems]').each(function () {
        this.checked = $(this).closest('tr').find('input[id*=hidBillSlno]').val() === slno;
    });
    GetCheckedItems(img);
}

// Gathers the durations of the ticked tests (D days, H hours, else minutes) and posts Generate.
function GenerateSample(btn) {
    var durations = [], max = 0;
    $('input[id*=ChkGenSlno_]:checked').each(function () {
        var text = $.trim($(this).closest('td').next('td').text());
        var m = /^([0-9.]+)\s*(\S*)$/.exec(text);
        if (!m) { return; }
        var minutes = parseFloat(m[1]) * (m[2] === 'D' ? 1440 : m[2] === 'H' ? 60 : 1);
        durations.push(m[1] + m[2]);
        max = Math.max(max, minutes);
    });
    ctl('hdndurations').val(durations.join(','));
    ctl('hdnmaxduration').val(max);
    ctl('btSave').click();
}

function pageMethod(name, data) {
    return $.ajax({ type: 'POST', url: 'SampleCollection.aspx/' + name, data: JSON.stringify(data),
        contentType: 'application/json; charset=utf-8', dataType: 'json' }).then(function (r) { return r.d; });
}

function failed() { ShowError('Error', 'The request failed'); }

// Label rows that LoadSampleCollectionGrid wrote, one entry a row.
function barcodeRows() {
    var rows = [];
    $('[id^=txtsampleNo_]').each(function () {
        var i = this.id.split('_').pop();
        rows.push({ SampleNo: this.value, PrintQty: $('#txtprintqty_' + i).val(), BmcSlno: $('#hidbmcslno_' + i).val(),
            VisNo: ctl('hidbmcslno').val(), sampletype: $('#hidSampleType_' + i).val() });
    });
    return rows;
}

function padDate(text) {
    // d/M/yyyy hh:mm:ss tt to dd/MM/yyyy hh:mm:ss tt
    return text.replace(/^(\d{1,2})\/(\d{1,2})\//, function (all, d, m) { return ('0' + d).slice(-2) + '/' + ('0' + m).slice(-2) + '/'; });
}

// A field of a repeater row: its id is ..._id_rowindex.
function rowValue(row, id) { return $.trim(row.find('[id*=_' + id + '_]').val() || ''); }

function askUser(done) {
    var form = $('<div title="Authorize"><p>User name <input type="text" id="txtAuthUser" /></p><p>Password <input type="password" id="txtAuthPassword" /></p></div>');
    form.dialog({ modal: true, buttons: {
        OK: function () { var u = $('#txtAuthUser').val(), p = $('#txtAuthPassword').val(); $(this).dialog('destroy').remove(); done(u, p); },
        Cancel: function () { $(this).dialog('destroy').remove(); } } });
}

function acceptSamples(user, password) {
    var rows = $('.AcceptTable input.chkAcc:checked').closest('tr'), data = [];
    if (rows.length === 0) { ShowError('Warning', 'Please select a sample'); return; }
    rows.each(function () {
        var row = $(this);
        data.push({ BmcSlno: rowValue(row, 'hidbmc_slno'), Bmccnt: rowValue(row, 'hidbmccount'), Pdcode: rowValue(row, 'hidMainpdcode'),
            Pdsubcode: rowValue(row, 'hidsubpdcode'), SmcSlno: rowValue(row, 'hidSmcSlno'), WorkGroupCode: row.find('select').val() || '',
            LastNo: '', WorkListNo: 'N', Username: user, Password: password });
    });
    var numbered = $.Deferred().resolve();
    if (WorkListRequired === 'Y') {
        numbered = pageMethod('GenerateWorkNo', { Data: data }).then(function (numbers) {
            $.each(numbers || [], function (n, no) {
                $.each(data, function (k, item) {
                    if (item.WorkGroupCode === no.Code) {
                        item.LastNo = String(no.LastInt); item.WorkListNo = no.LastNo;
                        rows.eq(k).find('[id*=_txtworkNo_]').val(no.LastNo);
                    }
                });
            });
        });
    }
    numbered.then(function () { return pageMethod('UpdateAccept', { Data: data, Worklist: WorkListRequired === 'Y' ? 'Y' : 'N' }); })
        .then(function (result) {
            if (result === 'Success') { ShowError('Info', 'Samples accepted'); GetCheckedItems(); } else { ShowError('Error', result); }
        }, failed);
}

function togglePopup(e, popup) {
    if ($(e.target).closest('.divNurseStationSel').length > 0) { return; }
    $('.divNurseStationSel').not(popup).hide();
    popup.toggle();
}

// OK writes the checked codes of a pop-up list back in the quoted-list form, then searches.
function popupOk(popup, field) {
    var codes = '';
    popup.find('li').each(function () {
        if ($(this).find('input:checkbox').prop('checked')) { codes += "'" + $(this).attr('data-nscode') + "',"; }
    });
    field.val(codes);
    popup.hide();
    SearchData();
}

$(document)
    .on('mouseenter', '.RemarksFlag', function () {
        var at = $(this).offset();
        $('#divBillRemark').text($(this).attr('data-value')).css({ position: 'absolute', zIndex: 10, background: '#fff', padding: '2px 4px' }).show()
            .offset({ top: at.top, left: at.left + $(this).outerWidth() + 4 });
    })
    .on('mouseleave', '.RemarksFlag', function () { $('#divBillRemark').hide(); })
    .on('click', '.eventbarcode', function () {
        var call = BarCodePopup === 'Y' ? pageMethod('BarCodePrintGroup', { SubData: ctl('hidbmcslno').val() })
                                        : pageMethod('BarCodePrint', { SubData: barcodeRows() });
        call.then(function (msg) {
            if (msg === '') { ShowError('Info', 'Barcode labels sent to the printer'); } else { ShowError('Error', msg); }
        }, failed);
    })
    .on('click', '.eventdelete', function () {
        var data = [];
        $('#divSample input.chkAll:checked').closest('tr').each(function () {
            var row = $(this), slno = rowValue(row, 'hidbmc_slno');
            var bill = $('.BillDetails input[id*=_hidBillSlno_]').filter(function () { return this.value === slno; }).closest('tr');
            data.push({ BillSlno: slno, MainPdCode: rowValue(row, 'hidMainpdcode'), SubPdCode: rowValue(row, 'hidsubpdcode'),
                BillCnt: rowValue(row, 'hidbmccount'), SampleNo: rowValue(row, 'hidSmcSlno'), Remarks: $.trim(row.find('textarea').val()),
                PatientName: $.trim(bill.find('td[title]').first().attr('title') || ''), PatientID: rowValue(bill, 'hidPatientNo'),
                Sampledate: padDate(rowValue(row, 'hidSampleDate')), SampleName: rowValue(row, 'hidSubName') });
        });
        if (data.length === 0) { ShowError('Warning', 'Please select a sample'); return; }
        pageMethod('DeleteEntry', { Data: data }).then(function (result) {
            if (result === 'Success') { ShowError('Info', 'Sample number deleted'); GetCheckedItems(); }
            else { ShowError('Error', 'Sample number not deleted'); ctl('BtnDelete').click(); }
        }, failed);
    })
    .on('click', '.evetaccept', function () {
        if (AuthReq === 'Y') { askUser(acceptSamples); } else { acceptSamples('', ''); }
    })
    .on('click', '.ALL', function () {
        var type = $(this).hasClass('DPButtonMiddle') ? 'I' : $(this).hasClass('OIButtonRight') ? 'O' : 'ALL';
        ctl('hidCuripop').val(type);
        ctl(type === 'I' ? 'radIPMain' : type === 'O' ? 'RadOPMain' : 'RadMainAll').prop('checked', true);
        ctl('RadAll').prop('checked', true);
        SearchData();
    })
    .on('click', '.SummaryCount', function () {
        var kinds = { vvipsub: 'RadVVIPSum', vipSub: 'radVIPSum', HPSub: 'radHPSum', IPSUB: 'RadIp', OPSUB: 'RadOP', emrgSUB: 'radEmerg' };
        var radio = 'RadAll', box = $(this);
        $.each(kinds, function (cls, id) { if (box.hasClass(cls)) { radio = id; } });
        ctl(radio).prop('checked', true);
        SearchData();
    })
    .on('click', '#' + CP + 'divNStations', function (e) { togglePopup(e, ctl('divNurstations')); })
    .on('click', '#' + CP + 'DivMainCont > div > div:nth-child(2)', function (e) {
        if (e.target === this) { togglePopup(e, ctl('divNurseStationSel')); }
    })
    .on('click', '.divNurseStationSel li a', function (e) {
        if ($(e.target).is('input')) { return; }
        e.preventDefault();
        var box = $(this).find('input');
        box.prop('checked', !box.prop('checked'));
    })
    .on('click', '#ChkAll, #ChkNAll', function () {
        $(this).closest('.divNurseStationSel').find('li input:checkbox').prop('checked', this.checked);
    })
    .on('click', '#btnNurseOk', function () { popupOk(ctl('divNurseStationSel'), ctl('hdnNSCode')); })
    .on('click', '#btnNOk', function () { popupOk(ctl('divNurstations'), ctl('hidNurSations')); })
    .on('click', '#btnNurseClose, #imgNurseClose, #btnNClose, #imgNClose', function () {
        $(this).closest('.divNurseStationSel').hide();
    });

$(function () {
    SetHeight(); SetInnerHeight(); scrolls(); SetScroll(); DatePickers();
});
