// The medicine request screen's messages and the pickers of its entry row (the repeater's footer).

// Shows a message of the server (title: Warning, Info or Error).
function ShowError(title, message) {
    alert(message);
}

// The entry row's field of that server id; the row is drawn anew by each partial postback.
function entryField(id) {
    return $('[name$="$' + id + '"]');
}

function fetchPageMethod(name, args, response) {
    $.ajax({
        type: "POST",
        contentType: "application/json; charset=utf-8",
        url: location.pathname + "/" + name,
        dataType: "json",
        data: JSON.stringify(args),
        success: function (data) {
            response(data.d);
        },
        error: function () {
            response([]);
        }
    });
}

// The amount of the entry row: quantity times unit amount, with the hospital's decimals.
function showEntryAmount() {
    var amount = (parseFloat(entryField('TxtQty').val()) || 0) * (parseFloat(entryField('HidUnitAmount').val()) || 0);
    entryField('TxtAmount').val(amount.toFixed(parseInt($('#hfdecimalcount').val(), 10) || 0));
}

// Binds the entry row: the generic picker, the picker of that generic's medicines and the amount.
function DrawPicker() {
    entryField('TxtGenericName').autocomplete({
        source: function (request, response) {
            fetchPageMethod('FetchGeneric', { Generic: request.term }, response);
        },
        select: function (event, ui) {
            entryField('TxtGenericName').val(ui.item.label);
            entryField('hidFootGenericCode').val(ui.item.val);
            entryField('TxtMedicineName').val('');
            entryField('hidFootMedicineCode').val('');
            entryField('HidUnitAmount').val('');
            showEntryAmount();
            return false;
        }
    });
    entryField('TxtMedicineName').autocomplete({
        source: function (request, response) {
            fetchPageMethod('FetchMedicine', { GenericCode: entryField('hidFootGenericCode').val(), Medicine: request.term }, response);
        },
        select: function (event, ui) {
            entryField('TxtMedicineName').val(ui.item.label);
            entryField('hidFootMedicineCode').val(ui.item.val);
            entryField('HidUnitAmount').val(ui.item.price);
            showEntryAmount();
            return false;
        }
    });
    entryField('TxtQty').unbind('keyup', showEntryAmount).bind('keyup', showEntryAmount);
}

$(function () {
    DrawPicker();
    Sys.WebForms.PageRequestManager.getInstance().add_endRequest(DrawPicker);
});
