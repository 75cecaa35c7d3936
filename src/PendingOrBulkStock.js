// Client script of PendingOrBulkStock.aspx. Mono renders the repeater footer's ids with an extra
// segment, so fields are found by the end of their id.
function field(name) { return $('[id$=' + name + ']'); }

// The tab headers switch between the entry form and the list; when a request's scripts show or
// hide the entry form, the tabs follow.
function loadTabs() {
    $('#LiOne').off('click').on('click', function () { showTab(true); });
    $('#LiTwo').off('click').on('click', function () { showTab(false); });
    var form = document.getElementById('PRLeftDiv');
    if (form) new MutationObserver(function () { showTab(!$(form).hasClass('disply')); }).observe(form, { attributes: true, attributeFilter: ['class'] });
}
function showTab(entry) {
    $('#LiOne').toggleClass('active', entry); $('#LiTwo').toggleClass('active', !entry);
    $('#tab_5_contents').toggleClass('tab_contents_active', entry); $('#tab_grid_contents').toggleClass('tab_contents_active', !entry);
    $('#PRLeftDiv').toggleClass('disply', !entry); $('#DIV2').toggleClass('disply', entry);
    $('#btnRegClear').toggle(entry);
}

// A date picker on the footer's bleed date field, writing dd/MM/yyyy hh:mm:ss tt; it waits for the
// page, since the code-behind calls it from a script block above the form's fields.
function BleedDateCalender() { $(addBleedDatePicker); }
function addBleedDatePicker() {
    var text = field('txtBleededDate');
    if (text.length == 0 || text.next('.bleedPicker').length) return;
    var picker = $('<input type="datetime-local" step="1" class="bleedPicker">').insertAfter(text);
    picker.on('change', function () {
        var d = new Date(this.value), h = d.getHours() % 12 || 12;
        function two(n) { return (n < 10 ? '0' : '') + n; }
        text.val(two(d.getDate()) + '/' + two(d.getMonth() + 1) + '/' + d.getFullYear() + ' ' + two(h) + ':' +
            two(d.getMinutes()) + ':' + two(d.getSeconds()) + ' ' + (d.getHours() < 12 ? 'AM' : 'PM'));
    });
}

function ShowError(title, message) {
    $('#msgTitle').text(title); $('#msgText').text(message); $('#divMessage').removeClass('disply');
}
function ShowSuccess() { ShowError('Success', 'Saved successfully'); }

// A picked option puts its code (and name, and extra details) into the fields that the
// code-behind reads; text that matches no option leaves them empty.
var pickers = {
    dlLabTech: ['hidLabTech'], dlSupplier: ['hidSupplier', '', 'txtSupplerAddress', 'txtMobPhone'],
    dlBloodGroup: ['hidHIDEBloodGroupCode', 'hidACTIVEBloodGroupName'],
    dlComponent: ['txtComponentNamehideList', 'txtComponentNameactiveList', 'hidExpiryDayVal'],
    dlType: ['txtTypeNamehideList', 'txtTypeNameactiveList'], dlRack: ['hidComponentRack']
};
$(document).on('input change', 'input[list]', function () {
    var value = this.value, option = $('#' + $(this).attr('list') + ' option').filter(function () { return this.value == value; });
    var values = [option.data('code'), option.length ? value : '', option.data('info1'), option.data('info2')];
    $.each(pickers[$(this).attr('list')], function (i, name) { if (name) field(name).val(values[i] || ''); });
});
$(document).on('click', function () { $('#divMessage').addClass('disply'); });
