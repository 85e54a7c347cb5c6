// Client side of Indent Conversion: choosing a supplier, the add-purchase dialog, the tick boxes
// and the messages that the server registers. Repeater rows are found by class and data-
// attributes, as their ids differ between hosts.
function ShowError(title, message) {
    alert(title + ' : ' + message);
}

function NumbersOnly(e) {
    var key = e.which || e.keyCode;
    return key < 32 || (key >= 48 && key <= 57);
}

function highlightRow() {
    $('tr[data-sucode]').removeClass('rwselect');
    $('tr[data-sucode][data-slno="' + $('#hdnHighlightSlno').val() + '"]').addClass('rwselect');
}

function HideCheckBox() {
    $('.tditemschkmark').hide();
}

// ASP.NET AJAX calls pageLoad after the first load and after every UpdatePanel postback.
function pageLoad() {
    $('.tditemschkmark').toggle($('#chkitemselect').prop('checked'));
}

// The Add Purchase Order icon asks the server to open the dialog; the click then goes on to its
// row, which shows that supplier's lines.
$(document).on('click', 'img[data-sucode]', function () {
    $('#hdnslno').val($(this).attr('data-sucode'));
});

$(document).on('click', 'tr[data-sucode] .highlightTR', function () {
    var row = $(this).closest('tr');
    $('#hidSelectedSupplier').val(row.attr('data-sucode'));
    $('#hdnIndex').val(row.attr('data-slno') - 1);
    $('#hdnHighlightSlno').val(row.attr('data-slno'));
    $('#BTNshowDetails').click();
});

$(document).on('click', '#cmdSave', function () {
    var row = $('tr[data-sucode="' + $('#hidSelectedSupplier').val() + '"]');
    row.find('[name$=hiddelivery]').val($('#txtdelivery').val());
    row.find('[name$=hidpayment]').val($('#txtpayment').val());
    row.find('[name$=hidremark]').val($('#txtremarks').val());
    row.find('[name$=hiddespatch]').val($('#txtdispatch').val());
    $('#divAddPurchaseOrder').hide();
});

$(document).on('click', '#btnCloseRemarks', function () {
    $('#divAddPurchaseOrder').hide();
    return false;
});

$(document).on('click', '.chkAllmark', function () {
    $('.chkmark').prop('checked', this.checked);
});

$(document).on('click', '.chkAllItemsmark', function () {
    $('.chkitemsmark').prop('checked', this.checked);
});

$(document).on('click', '#chkitemselect', function () {
    $('.tditemschkmark').toggle(this.checked);
    if (this.checked) {
        $('#cmdhide').click();
    }
});
