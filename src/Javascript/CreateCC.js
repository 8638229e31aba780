// Page helpers that CreateCC.aspx's inline script calls.

// Reads the link values that the server put in the hidden fields into the page's variables.
function Posthead_CreateCC(headerId) {
    this.headerId = headerId;
    this.ExecuteTrip = function () {
        TripID = $('#hdTripID').val();
        CustCode = $('#hdCustCode').val();
        InvoiceNumber = $('#hdInvoiceNumReq').val();
        CustomerID = $('#hdCustomerID').val();
        EntityID = $('#hdEntityID').val();
        Type = $('#hdType').val();
        hdLcType = $('#hdLcType').val();
        if (!$('#hdPayMethod').val()) {
            $('#hdPayMethod').val('0');
        }
    };
}

// Shows (true) or hides (false) the processing block; the server's message in lbMessage stays.
function ToggleTextBlock(show, which) {
    $('#loading').toggle(show);
}

// Posts the form back to the same page with the hosted payments account id, so the server
// pre-authorizes and stores the card.
function SaveData(ResponseCode, TransactionId, ActionCode) {
    var form = document.forms[0];
    document.getElementById('HostedPaymentsAccountId').value = TransactionId;
    form.submit();
}

function CloseWindow() {
    window.close();
    return false;
}
