<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="InvoicePayment.aspx.vb" Inherits="InvoicePayment" Title="GroundPay" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <script src="Javascript/jquery-3.5.1.min.js"></script>
    <script src="<%= Utils.GetConfigKey("HostedControlsScriptURL", "") %>" type="text/javascript"></script>
    <script src="Javascript/CreateCC.js"></script>
    <title>Invoice Payment</title>
    <link href="Css/LC.css?version=1.0" rel="stylesheet" />
</head>
<body>
    <div class="container">
        <div id="divMessage" runat="server" clientidmode="Static" class="message"></div>
        <div id="divSuccessMessage" runat="server" clientidmode="Static" class="success-message"></div>
        <div id="divcontain" runat="server">
            <form id="hostedPaymentAccountIdform" runat="server">
                <input id="hdPaymethodSelected" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdPaymentName" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdAmount" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdTripID" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdCustCode" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdCustomerID" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdTextInformationCardSelect" clientidmode="Static" type="hidden" runat="server" />
                <input type="hidden" id="HostedPaymentsAccountId" name="HostedPaymentsAccountId" />
                <div id="divCreateCC" runat="server" clientidmode="Static">
                    <div id="divBillInfo" runat="server" clientidmode="Static">
                        <asp:Label ID="lblBalanceDue" runat="server" CssClass="balance"></asp:Label>
                        <asp:Label ID="lblInvoiceCode" runat="server"></asp:Label>
                        <asp:Label ID="lblInvoiceDate" runat="server"></asp:Label>
                        <asp:Label ID="LlblInvoiceDueDate" runat="server"></asp:Label>
                        <div id="divCompany" runat="server"><asp:Label ID="lblCompany" runat="server"></asp:Label></div>
                        <div id="divFirstName_container" runat="server"><asp:Label ID="lblFirstName" runat="server"></asp:Label></div>
                        <div id="divLastName_container" runat="server"><asp:Label ID="lblLastName" runat="server"></asp:Label></div>
                        <div id="divAddress_container" runat="server"><asp:Label ID="lblAddress" runat="server"></asp:Label></div>
                        <div id="divCity_container" runat="server"><asp:Label ID="lblCityStateZip" runat="server"></asp:Label></div>
                        <div id="divCountry_container" runat="server"><asp:Label ID="lblCountry" runat="server"></asp:Label></div>
                        <div id="divEmail_container" runat="server"><asp:Label ID="lblEmail" runat="server"></asp:Label></div>
                    </div>
                    <legend id="legendCardType" runat="server" clientidmode="Static">Pay Invoice</legend>
                    <div id="divInfoCard" runat="server" clientidmode="Static">
                        <div id="divCardNumber" class="info-label" clientidmode="Static" runat="server">Card number:<span class="Require">* </span></div>
                        <div id="divExpirationCard" class="info-group" clientidmode="Static" runat="server">
                            <select id="maxExpireMonth"><option value="">Month *</option><option value="01">01</option><option value="02">02</option><option value="03">03</option><option value="04">04</option><option value="05">05</option><option value="06">06</option><option value="07">07</option><option value="08">08</option><option value="09">09</option><option value="10">10</option><option value="11">11</option><option value="12">12</option></select>
                            <select id="maxExpireYear"><option value="">Year *</option><option>2027</option><option>2028</option><option>2029</option><option>2030</option><option>2031</option></select>
                            <span class="text-danger" id="fullsteam-hosted-expiration-error"></span>
                        </div>
                        <div id="divCVV" class="info-group" clientidmode="Static" runat="server">CVV: <input type="text" id="cvv" name="cvv" /></div>
                        <div class="info-group">
                            <div id="divNameCard" class="info-label" clientidmode="Static" runat="server">Name on card:<span class="Require">* </span></div>
                            <input type="text" class="hosted-control" id="NameOnAccount" name="NameOnAccount" clientidmode="Static" runat="server" />
                            <span class="text-danger" id="fullsteam-hosted-NameOnAccount-error"></span>
                        </div>
                        <div id="divBilling" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Card billing street address:<span id="starStreet" class="Require" runat="server">* </span></div>
                            <asp:TextBox ID="txtCardBilling" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:TextBox>
                            <span class="text-danger" id="fullsteam-hosted-txtCardBilling-error"></span>
                        </div>
                        <div id="divPostal" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Zip/Postal code:<span id="starZip" class="Require" runat="server">* </span></div>
                            <asp:TextBox ID="Zip" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:TextBox>
                            <span class="text-danger" id="fullsteam-hosted-Zip-error"></span>
                        </div>
                        <div id="div1" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Country:<span id="Span4" class="Require" runat="server">* </span></div>
                            <asp:DropDownList ID="ddlCountry" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:DropDownList>
                        </div>
                    </div>
                    <asp:Label ID="lblTotal" runat="server" CssClass="balance"></asp:Label>
                    <div id="divButtonLocation" runat="server" class="button-container">
                        <asp:Button runat="server" Text="Pay" ID="btnSubmit" ClientIDMode="Static" OnClientClick="return PayInvoice()" CssClass="btn btn-primary" />
                    </div>
                </div>
            </form>
        </div>
    </div>
    <script>
        let eBalance = "<%= GetAuthenticationKey() %>";
        function PayInvoice() {
            FullsteamHostedControls.validateCreditCard(function (error, response) {
                if (error) {
                    $(".text-danger").empty();
                    for (let i = 0; i < error.length; i++) {
                        $("#fullsteam-hosted-" + error[i].control + "-error").append(error[i].message + "<br />");
                    }
                } else {
                    SaveData(0, response.hostedPaymentsAccountId, 0);
                }
            }, "Waiting....");
            return false;
        }
    </script>
</body>
</html>
