// Stand-in for the payment provider's hosted-controls script: it adds a card number field to the
// page and registers the entered card with the payment API stand-in that serves this file.
var FullsteamHostedControls = (function () {
    var origin = new URL(document.currentScript.src).origin;
    document.addEventListener('DOMContentLoaded', function () {
        var label = document.getElementById('divCardNumber');
        if (label && !document.getElementById('hostedCardNumber')) {
            var input = document.createElement('input');
            input.id = 'hostedCardNumber';
            input.autocomplete = 'off';
            label.insertAdjacentElement('afterend', input);
            var error = document.createElement('span');
            error.id = 'fullsteam-hosted-cardNumber-error';
            error.className = 'text-danger';
            input.insertAdjacentElement('afterend', error);
        }
    });
    function value(id) {
        var element = document.getElementById(id);
        return element ? element.value : '';
    }
    function validate(callback) {
        var card = { cardNumber: value('hostedCardNumber'), month: value('maxExpireMonth'), year: value('maxExpireYear'), name: value('NameOnAccount') };
        var errors = [];
        if (!card.cardNumber) { errors.push({ control: 'cardNumber', message: 'Please enter a card number' }); }
        if (!card.month || !card.year) { errors.push({ control: 'expiration', message: 'Please enter the expiration' }); }
        if (errors.length) { callback(errors); return; }
        fetch(origin + '/hosted/register', { method: 'POST', body: new URLSearchParams(card) })
            .then(function (reply) { return reply.json(); })
            .then(function (answer) {
                if (answer.error) { callback([{ control: 'cardNumber', message: answer.error }]); }
                else { callback(null, { hostedPaymentsAccountId: answer.hostedPaymentsAccountId }); }
            });
    }
    return { validateCreditCard: validate, validateAch: validate };
})();
