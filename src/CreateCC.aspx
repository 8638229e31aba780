<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="CreateCC.aspx.vb" Inherits="CreateCC" Title="GroundPay" %>

<!DOCTYPE html>

<html xmlns="http://www.w3.org/1999/xhtml">
<head id="Head1" runat="server">
    <meta charset="utf-8" />
    <meta name="viewport" content="width=device-width, initial-scale=1.0" />
    
    <script src="Javascript/jquery-3.5.1.min.js"></script>
    <script src="<%= Utils.GetConfigKey("HostedControlsScriptURL", "") %>" type="text/javascript"></script>
    <script src="Javascript/CreateCC.js"></script>
    <title>Add Credit Card</title>
    <link href="Css/LC.css?version=1.0" rel="stylesheet" />
</head>
<body>

    <div class="container">
        <div id="divMessage" runat="server" clientidmode="Static" style="color: red; font-size: 14pt; text-align: center; margin-top: 40px; font-weight: bold">
        </div>
        <div id="divSuccessMessage" runat="server" clientidmode="Static" style="color: green; font-size: 14pt; text-align: center; margin-top: 40px; margin-bottom: -40px; margin-left: -415px; font-weight: bold">
        </div>
        <div id="divcontain" runat="server" style="width: 100%; border: 1px solid black; margin-top: 50px;">
            <form id="hostedPaymentAccountIdform" runat="server" style="width: 100%;">
                <div>
                    <input id="hdPaymethodSelected" clientidmode="Static" type="hidden" runat="server" />
                    <input id="hdPaymentName" clientidmode="Static" type="hidden" runat="server" />
                    <input type="hidden" id="HostedPaymentsAccountId" name="HostedPaymentsAccountId" />
                    <input type="hidden" id="hdPayMethod" clientidmode="Static" runat="server" />
                    <input type="hidden" id="hdPramOK" clientidmode="Static" runat="server" />
                    <div id="divCreateCC" runat="server" clientidmode="Static" style="clear: both; width: 100%; margin-top: 10px; text-align: left;">
                        <fieldset style="border: hidden; margin-left: 15px; margin-top: 0px">
                            <div class="logo-container">
                                <img src="Image/companyLogoP.jpg" id="companyLogo" runat="server" alt="Livery logo" class="logo-image" />
                            </div>
                            <div class="flex-container">
                                <div class="legend-container">
                                    <legend id="legendCardType" runat="server" style="color: blue; font-size: 35px; padding-top: 20px; margin-left: 15px;" clientidmode="Static">Credit Card Information</legend>

                                </div>
                                <div style="clear: both; margin-top: 10px; width: 100%; float: right; padding-right: 35px">
                                    <div id="divTripID" runat="server" style="color: black; font-size: 17px; text-align: right" clientidmode="Static">
                                    </div>
                                    <div id="divContactName" runat="server" style="color: black; font-size: 17px; text-align: right; white-space: nowrap;" clientidmode="Static">
                                    </div>
                                </div>
                            </div>
                            <div style="clear: both; width: 100%; text-align: left;">
                                <div id="divInfoCard" runat="server" clientidmode="Static" style="clear: both; width: 98%; padding-top: 10px; padding-left: 10px; text-align: left;">
                                    <input id="hdTextInformationCardSelect" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdTripID" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdCustCode" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdInvoiceNumReq" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdCustomerID" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdType" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdEntityID" clientidmode="Static" type="hidden" runat="server" />
                                    <input id="hdLcType" clientidmode="Static" type="hidden" runat="server" />
                                    <div id="divCardNumber" class="info-label" clientidmode="Static" runat="server">Card number:<span id="Span1" class="Require">* </span></div>
                                    <div id="divExpirationCard" class="info-group" clientidmode="Static" runat="server">
                                        <label for="maxExpireMonth">Expiration:<span Id="Span2" class="Require">* </span></label>
                                        <div class="select-dropdownLC">
                                            <select id="maxExpireMonth">
                                                <option value="">Month *</option>
                                                <option value="01">01</option>
                                                <option value="02">02</option>
                                                <option value="03">03</option>
                                                <option value="04">04</option>
                                                <option value="05">05</option>
                                                <option value="06">06</option>
                                                <option value="07">07</option>
                                                <option value="08">08</option>
                                                <option value="09">09</option>
                                                <option value="10">10</option>
                                                <option value="11">11</option>
                                                <option value="12">12</option>
                                            </select>
                                        </div>
                                        <div class="select-dropdownLC">
                                            <select id="maxExpireYear">
                                                <option value="">Year *</option>
                                            </select>
                                        </div>

                                    </div>
                                    <div id="divCVV" class="info-group" clientidmode="Static" runat="server">
                                        <label for="cvv">CVN(CID/CVV2)<br />
                                            <span style="font-weight: lighter; font-size: 15px;">(Last three digits on back):
                                <span ID="Span3" class="Require">* </span></span>
                                        </label>
                                        <input type="text" name="cvv" id="cvv" autocomplete="cc-csc" data-de-persist-click="false" onblur="checkInputBlur('cvv')" class="form-control imgSelect-cvv">
                                    </div>
                                    <div id="divNameOnCard" class="info-group">
                                        <div id="divNameCard" class="info-label" clientidmode="Static" runat="server">Name on card:<span id="Span3" class="Require">* </span></div>
                                        <div class="info-input">

                                            <input type="text" class="hosted-control" id="NameOnAccount" name="NameOnAccount" autocomplete="off" onblur="checkInputBlur('NameOnAccount')" clientidmode="Static" runat="server" />

                                        </div>
                                        <span class="text-danger" id="fullsteam-hosted-NameOnAccount-error"></span>
                                    </div>
                                    <div id="divBilling" class="info-group" clientidmode="Static" runat="server">
                                        <div class="info-label">Card billing street address:<span id="starStreet" class="Require" runat="server">* </span></div>
                                        <div class="info-input">
                                            
                                            <asp:TextBox ID="txtCardBilling" runat="server" CssClass="hosted-control" autocomplete="off" Style="width: 100%" onblur="checkInputBlur('txtCardBilling')"></asp:TextBox>

                                        </div>
                                        <span class="text-danger" id="fullsteam-hosted-txtCardBilling-error"></span>
                                    </div>



                                    <div id="divPostal" class="info-group" clientidmode="Static" runat="server">
                                        <div class="info-label">Zip/Postal code:<span id="starZip" class="Require" runat="server">* </span></div>
                                        <div class="info-input">
                                            <asp:TextBox ID="Zip" runat="server" CssClass="hosted-control" autocomplete="off" Style="width: 100px" onblur="checkInputBlur('Zip')"></asp:TextBox>
                                        </div>
                                        <span class="text-danger" id="fullsteam-hosted-Zip-error"></span>
                                    </div>
                                    <div id="divCountry" class="info-group" clientidmode="Static" runat="server">
                                        <div class="info-label">Country:<span id="Span4" class="Require" runat="server">* </span></div>
                                        <div class="info-input">
                                            <asp:DropDownList ID="ddlCountry" runat="server" CssClass="hosted-control" Style="width: 200px"></asp:DropDownList>
                                            
                                        </div>
                                        <span class="text-danger" id="lbMessage" clientidmode="Static" runat="server"></span>
                                    </div>
                                    <div style="width: 100%; height: 10px; clear: both;">&nbsp;</div>
                                </div>

                            </div>
                            <div class="loading" id="loading" clientidmode="Static" runat="server">Processing...</div>
                            <div class="button-container" style="padding-bottom:15px">
                                <asp:Button runat="server" Text="Save" ID="btnSubmit" OnClientClick="return CheckValid()" class="btn btn-primary" />
                                <button onclick="CloseWindow();" autopostback="false" class="btn btn-secondary">Cancel</button>
                            </div>

                        </fieldset>
                    </div>

                </div>



            </form>
        </div>
    </div>
    <script>


        let TripID, CustCode, InvoiceNumber, CustomerID, EntityID,Type,hdLcType;


        window.onload = function () {
            var handlerOnLoad = new Posthead_CreateCC("HeadCon");
            handlerOnLoad.ExecuteTrip();
            const d = new Date();
            let year = d.getFullYear();
            for (let i = 0; i <= 15; i++) {
                let option = document.createElement("option");
                option.value = year + i;
                option.text = year + i;
                document.getElementById("maxExpireYear").appendChild(option);
            }

        };

        function CheckRadio(id) {
            document.getElementById(id).checked = true;
        }
        $(document).ready(function () {
            ToggleTextBlock(false, "All");
            $('#maxExpireMonth').focus(function () {

            });
        });

        let tokenPayment,
            postPayAmount = 0,
            SubmitHostedPayment = "Reserve",
            ApprovaMessage = "Reserve Credit",
            PaymentMethodID;
        let eBalance = "<%= GetAuthenticationKey() %>";

        function SetAmount(amount) {
            eBalance = document.getElementById('eBalance').innerText;
        }

        let ActionCode;

        const WaitingMessae = "Connecting to gateway, please wait!!";
        function ErrorAMeri(aftercvCode) {
            let errorMess = "Waiting....";
            let submitTransData = function (error, response) {


                if (error) {
                    // handle processing error

                } else {
                    let ResponseObj = JSON.parse(response);
                    let ResponseCode = Number(ResponseObj.ResponseCode);
                    let TransactionId = Number(ResponseObj.TransactionId);
                    if (TransactionId === 0) {
                        alert("TID=0, payment error! Pls try another payment method");

                    } else {
                        aftercvCode(ResponseCode, TransactionId, ActionCode);

                    }

                }
            };
            // Callback function is called either when the form is Validated (No errors) or when form has errors so you can then show the errors to the user and try to correct them.
            let tokenData = function (error, response) {
                if (error) {
                    // The form has errors, handle them here. Show error message in the NameOnAccount-error span
                    $(".text-danger").empty(); // Clear all error messages
                    for (let i = 0; i < error.length; i++) {
                        $("#fullsteam-hosted-" + error[i].control + "-error").append(error[i].message + "<br />");
                    }

                } else {
                    // SUCCESS. NO Errors. Process the form with Server Post.
                    tokenPayment = response;
                    $.post('FullsteamPay.aspx', response, function (data) { submitTransData(null, data); }, 'text');

                }
            };
            let pam = document.getElementById('hdPayMethod').value;
            let namecard = document.getElementById('NameOnAccount');
            $('#loading').show();


            if (Number(pam) === 2) {
                // Assists with validation and Tokenization
                FullsteamHostedControls.validateAch(tokenData, errorMess);
            } else {
                // Assists with validation and Tokenization
                FullsteamHostedControls.validateCreditCard(tokenData, errorMess);
            }
        }

        function CheckValid() {
            let flag = validateInput();

            if (flag) {
                ErrorAMeri(SaveData);
            }
            return false;
        }


        var validateInput = function () {
            var isValid = true;
            var txtCardBilling = $('#txtCardBilling');
            var NameOnAccount = $('#NameOnAccount');
            var Zip = $('#Zip');
            if (!NameOnAccount.val()) {
                isValid = false;
                $('#fullsteam-hosted-NameOnAccount-error').append('Please enter a value');
                NameOnAccount.focus();
            }

            if (!$('#cvv').val()) {
                isValid = false;
                $('#fullsteam-hosted-cvv-error').append('Please enter a value');
                $('#cvv').focus();
            }

            if (!txtCardBilling.val()) {
                isValid = false;
                $('#fullsteam-hosted-txtCardBilling-error').append('Please enter a value');
                txtCardBilling.focus();
            }
            if (!Zip.val()) {
                isValid = false;
                $('#fullsteam-hosted-Zip-error').append('Please enter a value');
                Zip.focus();
            }

            return isValid;
        };
        function checkInputBlur(nameControl) {
            if (!$('#' + nameControl).val()) {
                switch (nameControl) {
                    case 'maxExpireMonth': $('#fullsteam-hosted-expiration-error').append('Please enter a value'); $('#maxExpireMonth').focus(); break;
                    case 'maxExpireYear': $('#fullsteam-hosted-expiration-error').append('Please enter a value'); $('#maxExpireYear').focus(); break;
                    case 'txtNameOnCard': $('#fullsteam-hosted-txtNameOnCard-error').append('Please enter a value'); $('#txtNameOnCard').focus(); break;
                    case 'cvv': $('#fullsteam-hosted-cvv-error').append('Please enter a value'); $('#cvv').focus(); break;
                    case 'txtCardBilling': $('#fullsteam-hosted-txtCardBilling-error').append('Please enter a value'); $('#txtCardBilling').focus(); break;
                    case 'NameOnAccount': $('#fullsteam-hosted-NameOnAccount-error').append('Please enter a value'); $('#NameOnAccount').focus(); break;
                    default: break;
                }
            }
        }
    </script>
</body>
</html>
