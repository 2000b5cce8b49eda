// Client functions that CentralLinePatientList.aspx and its code-behind call.
function Setwindow() {
    var div = $('#DivCentLine');
    if (div.length) {
        div.css('max-height', $(window).height() - $('#divSave').outerHeight() - div.offset().top);
    }
}

function SetDateTimePicker() {
    $('.clsPickDate').datetimepicker({ format: 'd/m/Y h:i:s A' });
}

function ShowError(type, message) {
    alert(type + ': ' + message);
}

function scrolltbl() {
    var div = $('#DivCentLine');
    div.scrollTop(div.prop('scrollHeight'));
}
