// The registration page's script functions: messages, the confirm box, date pickers, age and
// date of birth, key filters, the national ID mask and the duplicates grid.

// Shows a message ('Info', 'Warning' or 'Error') in #divMessage once the document is ready.
function ShowError(type, text) {
    $(function () {
        $('#divMessage').attr('class', 'divNormalMessage Message' + type).text(text).show();
    });
}

// Asks the question that the server put in #divconfirmation; Yes saves again, accepting the national ID.
function ShowEmiratedIdMismatch() {
    $(function () {
        $('#divconfirmation').dialog({
            modal: true, title: 'Confirm', width: 420,
            buttons: {
                Yes: function () {
                    $(this).dialog('close');
                    $('#hidregwithemiratedid').val('Y');
                    $('#btnRegistration:visible, #btnUpdatePatient:visible').first().click();
                },
                No: function () { $(this).dialog('close'); }
            }
        });
    });
}

// A DD/MM/YYYY date picker on the element, opened at its first focus (the plugin opens it after that);
// onPick runs with the picked text.
function OpenDatePicker(id, onPick) {
    var input = $('#' + id);
    if (input.data('pickerSet')) return;
    input.data('pickerSet', true).datetimepicker({
        timepicker: false, format: 'd/m/Y', scrollInput: false,
        onChangeDateTime: function () { onPick(input.val()); }
    });
    input.datetimepicker('show');
}

function NewCal2(id, fmt) {
    OpenDatePicker(id, PtSetAge);
}

function NewCalexp(id, fmt) {
    OpenDatePicker(id, function () { });
}

function ParseDate(text) {
    var parts = /^(\d{2})\/(\d{2})\/(\d{4})$/.exec($.trim(text || ''));
    if (!parts) return null;
    var date = new Date(+parts[3], parts[2] - 1, +parts[1]);
    return date.getDate() == +parts[1] && date.getMonth() == parts[2] - 1 ? date : null;
}

// Fills the age in years, months and days from a DD/MM/YYYY date of birth.
function PtSetAge(dob) {
    var birth = ParseDate(dob), today = new Date();
    if (!birth || birth > today) return;
    var years = today.getFullYear() - birth.getFullYear();
    var months = today.getMonth() - birth.getMonth();
    var days = today.getDate() - birth.getDate();
    if (days < 0) {
        months--;
        days += new Date(today.getFullYear(), today.getMonth(), 0).getDate();
    }
    if (months < 0) {
        years--;
        months += 12;
    }
    $('#PttxtAgeYears').val(years);
    $('#PttxtAgeMonths').val(months);
    $('#PttxtAgeDays').val(days);
}

// Fills the date of birth from the age in years, months and days.
function SetDOB() {
    var date = new Date();
    date.setFullYear(date.getFullYear() - (+$('#PttxtAgeYears').val() || 0), date.getMonth() - (+$('#PttxtAgeMonths').val() || 0), date.getDate() - (+$('#PttxtAgeDays').val() || 0));
    var two = function (n) { return (n < 10 ? '0' : '') + n; };
    $('#PttxtDOB').val(two(date.getDate()) + '/' + two(date.getMonth() + 1) + '/' + date.getFullYear());
}

// Key filters: true lets the key through; control keys always pass.
function KeyMatches(e, pattern) {
    var code = e.which || e.keyCode;
    return code < 32 || pattern.test(String.fromCharCode(code));
}
function NumbersOnly(e) { return KeyMatches(e, /[0-9]/); }
function numPlusOnly(e) { return KeyMatches(e, /[0-9+]/); }
function ValidAlphabet(e) { return KeyMatches(e, /[A-Za-z0-9]/); }
function alpha(e) { return KeyMatches(e, /[A-Za-z ]/); }

// Puts the dashes of the format (such as 999-9999-9999999-9) into the national ID as it is typed.
function Ptmaskedit(format) {
    var input = $('#PttxtEmiratesID');
    if (!format || input.data('maskSet')) return;
    input.data('maskSet', true).attr('maxlength', format.length).on('input', function () {
        var chars = input.val().replace(/[^0-9A-Za-z]/g, ''), text = '', next = 0;
        for (var i = 0; i < format.length && next < chars.length; i++) {
            text += format.charAt(i) == '-' ? '-' : chars.charAt(next++);
        }
        input.val(text);
    });
}

// Leaves at most the given row ticked in the duplicates grid.
function CheckUncheckAll(box) {
    if (box.checked) $('#tblQRCode .chksel').not(box).prop('checked', false);
}

// Fits the page's body between the top of the window and the footer.
function FitToPage() {
    $('#SummaryDiv').css('height', Math.max($(window).height() - $('#divFooterTools').outerHeight() - 10, 200) + 'px');
}

// Escape presses the page's Cancel button, where it has one.
function SetSearchBrowseCancel() {
    $(document).off('keydown.cancel').on('keydown.cancel', function (e) {
        if (e.keyCode == 27) $('#btnCancel').click();
    });
}

// Suggestions from url for the element, where the page has it.
function RegistoerSearchAutoComplete(url, id) {
    var input = $('#' + id);
    if (input.length) input.autocomplete({ source: url, minLength: 2 });
}

// "RISK" (a foreign patient) enables the passport number and expiry; unticked, they are disabled.
function SetPassportFields() {
    var foreigner = $('#chkforeigner').is(':checked');
    $('#txtPassportNo, #txtExpDate').prop('disabled', !foreigner).toggleClass('Mandatoryinpage', foreigner);
}

$(function () {
    SetPassportFields();
    $(document).on('click', '#chkforeigner', SetPassportFields);
    if (window.Sys && Sys.WebForms) Sys.WebForms.PageRequestManager.getInstance().add_endRequest(SetPassportFields);
});
