<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="UpdateCC.aspx.vb" Inherits="UpdateCC" Title="GroundPay" %>

<!DOCTYPE html>
<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <title>Update Credit Card</title>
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
                <input id="hdCustCode" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdCustomerID" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdType" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdtoken" clientidmode="Static" type="hidden" runat="server" />
                <input id="hdAccthistKey" clientidmode="Static" type="hidden" runat="server" />
                <div id="divCreateCC" runat="server" clientidmode="Static">
                    <div class="logo-container">
                        <img src="Image/companyLogoP.jpg" id="companyLogo" runat="server" alt="Livery logo" class="logo-image" />
                    </div>
                    <legend id="legendCardType" runat="server" clientidmode="Static">Update Credit Card</legend>
                    <div id="divTripID" runat="server" clientidmode="Static"></div>
                    <div id="divContactName" runat="server" clientidmode="Static"></div>
                    <div id="divInfoCard" runat="server" clientidmode="Static">
                        <div id="divCardNumber" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Card number:</div>
                            <img id="cardImage" runat="server" clientidmode="Static" src="Image/CreditCard.png" alt="card" class="card-image" />
                            <span id="txtCardNumber" runat="server" clientidmode="Static"></span>
                        </div>
                        <div id="divExpirationCard" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Expiration:<span class="Require">* </span></div>
                            <asp:DropDownList ID="ddlHostedExpirationMonth" runat="server" ClientIDMode="Static"></asp:DropDownList>
                            <asp:DropDownList ID="ddlHostedExpirationYear" runat="server" ClientIDMode="Static"></asp:DropDownList>
                        </div>
                        <div class="info-group">
                            <div id="divNameCard" class="info-label" clientidmode="Static" runat="server">Name on card:<span class="Require">* </span></div>
                            <input type="text" class="hosted-control" id="NameOnAccount" name="NameOnAccount" clientidmode="Static" runat="server" />
                        </div>
                        <div id="divBilling" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Card billing street address:<span id="starStreet" class="Require" runat="server">* </span></div>
                            <asp:TextBox ID="txtCardBilling" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:TextBox>
                        </div>
                        <div id="divPostal" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Zip/Postal code:<span id="starZip" class="Require" runat="server">* </span></div>
                            <asp:TextBox ID="Zip" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:TextBox>
                        </div>
                        <div id="divCountry" class="info-group" clientidmode="Static" runat="server">
                            <div class="info-label">Country:<span id="Span4" class="Require" runat="server">* </span></div>
                            <asp:DropDownList ID="ddlCountry" runat="server" ClientIDMode="Static" CssClass="hosted-control"></asp:DropDownList>
                            <span class="text-danger" id="lbMessage" clientidmode="Static" runat="server"></span>
                        </div>
                    </div>
                    <div class="loading" id="loading" clientidmode="Static" runat="server">Processing...</div>
                    <div class="button-container">
                        <asp:Button runat="server" Text="Save" ID="btnSubmit" ClientIDMode="Static" CssClass="btn btn-primary" />
                    </div>
                </div>
            </form>
        </div>
    </div>
</body>
</html>
