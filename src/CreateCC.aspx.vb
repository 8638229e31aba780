' Lets a customer add or update a card in two passes over the same page. On the first GET, the
' encrypted Info query value is decoded into hidden fields, the link's age and request status are
' checked, the header, logo and country list are filled, and the link values are saved in
' ViewState. When the hosted payment form posts back with HostedPaymentsAccountId, those values
' are restored, the card is pre-authorized through the payment API, and the returned details and
' token are written to a trip, customer account history or billing account, chosen by hdType.
' Successful stores and rejected links end with a redirect to Result.aspx carrying an encrypted,
' "[!]"-separated string.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Data.SqlClient
Imports System.Net
Imports System.IO

Partial Public Class CreateCC
    Inherits System.Web.UI.Page
    Private Shared ReadOnly log As log4net.ILog = log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Set from hdCustCode in each Load branch before any database call; LogCreditCardChanges and
    ''' GetTokenByHostedPaymentsAccountId read it, so they depend on Load having already set it in
    ''' the same request.
    ''' </summary>
    Private m_ConnectString As String
    ''' <summary>
    ''' Prefixes "102_" to the AES-256-encrypted parameter string, posts it to sURL and deserializes
    ''' the reply; if the call or deserialization throws, the exception is only logged and Nothing
    ''' is returned.
    ''' </summary>
    Private Function CallPreAuthByHostedPaymentsAccountId(sURL As String, sTokenizedParam As String) As GroundpayResponse
        Dim sResponse As String
        Dim json As GroundpayResponse = Nothing
        Try
            'Call GroundPay API PreAuthByHostedPaymentsAccountId
            sResponse = GroundPayAPI.CallGroundPayByURL(sURL, "102_" & ProjectTools.EncryptParamsDataByAES256(sTokenizedParam, "", True))
            json = JsonConvert.DeserializeObject(Of GroundpayResponse)(sResponse)
        Catch ex As Exception
            log.Error(ex)
        End Try
        Return json
    End Function

    ''' <summary>
    ''' Shows the loading element first and hides it last; any exception inside is logged and
    ''' swallowed, so the hide step at the end still runs.
    ''' </summary>
    Private Sub CreateCC_Load(sender As Object, e As EventArgs) Handles Me.Load
        loading.Style.Add("display", "block")
        Try
            ' This form value decides between the pre-auth branch and the first-load branch below,
            ' independently of IsPostBack.
            Dim hostedPaymentAccountId = Request.Form("HostedPaymentsAccountId")
            ' Must run before any hidden field is read: on the return post the link values come
            ' from the ViewState saved by SaveLinkValues, and restoring overwrites whatever the
            ' hidden inputs posted.
            If IsPostBack OrElse (hostedPaymentAccountId IsNot Nothing AndAlso hostedPaymentAccountId > "") Then
                RestoreLinkValues()
            End If
            Dim json As GroundpayResponse
            Dim sURL, sParamPreAuthByHostedPaymentsAccountId As String
            Dim MaskedCardNumber As String
            Dim isCheck As String
            Dim sBillToAddress, sCodeCountry As String
            Dim sZip As String
            Dim dAutoApproveAmount As Decimal
            Dim expirationDay As Date
            Dim NameOnCard As String
            Dim sMonthExpDate, sYear As String
            Dim dtTicket As Date
            Dim paymentMethod As Integer
            Dim iOwnerID As Integer
            Dim modelResDetailLine As ResDetailLine
            Dim CardInfo, StrCardNumberToken, CardToken As String
            If hostedPaymentAccountId IsNot Nothing AndAlso hostedPaymentAccountId > "" Then
                m_ConnectString = Functions.GetConnectStringByCustCode(hdCustCode.Value)
                iOwnerID = 0
                ' The owner ID is looked up only for trip links (type "0"); every other type sends
                ' 0 in the last parameter position.
                If hdType.Value = "0" Then
                    iOwnerID = Functions.GetOwnerIDByTripID(m_ConnectString, hdTripID.Value)
                End If

                '*** Request Post PreAuthByHostedPaymentsAccountId ***
                sCodeCountry = ddlCountry.SelectedValue
                dAutoApproveAmount = Utils.ObjectToDec(Utils.GetConfigKey("PreAuthAmount", "1"))
                sURL = GroundPayAPI.GetLCSGroundPayFunctionURL("PreAuthByHostedPaymentsAccountId")
                ' Nine positional fields joined by the literal "[$]" token; the order here is the
                ' message format, so reordering arguments changes what each position carries.
                sParamPreAuthByHostedPaymentsAccountId = String.Format("{0}[$]{1}[$]{2}[$]{3}[$]{4}[$]{5}[$]{6}[$]{7}[$]{8}", hdCustCode.Value, hdCustomerID.Value, hdTripID.Value, hostedPaymentAccountId, txtCardBilling.Text, Zip.Text, sCodeCountry, NameOnAccount.Value, iOwnerID)
                json = CallPreAuthByHostedPaymentsAccountId(sURL, sParamPreAuthByHostedPaymentsAccountId)
                If json Is Nothing Then
                    ' The call or its reply failed: nothing is stored, and the customer is told.
                    lbMessage.InnerText = Result.GetResultMessage(GroundPayAPI.UpdateResult.Card_failed)
                ElseIf json.isSuccessful Then
                    ' Checked again with Date.MinValue before anything is written; any nonzero
                    ' status ends the request here with no update, message or redirect.
                    Dim checkReq As Integer = ResdetailExtensionService.CheckiDataCustomerReq(hdInvoiceNumReq.Value, m_ConnectString, Date.MinValue)
                    If checkReq <> 0 Then
                        Return
                    End If
                    modelResDetailLine = Nothing
                    ' Runs only after the status check passes and before any card data is stored.
                    ResdetailExtensionService.UpdateiDataCustomer(hdInvoiceNumReq.Value, m_ConnectString)
                    ' Zero in hdPayMethod means no method was preselected, so the method is mapped
                    ' from the card type the payment API reported.
                    paymentMethod = hdPayMethod.Value
                    If paymentMethod = 0 Then
                        paymentMethod = Utils.GetPaymentMethodByCardType(json.accountDetails.paymentMethod)
                    End If
                    ' First four BIN digits, "XXX", then the last four: BIN "411111" with last
                    ' four "1111" gives "4111XXX1111".
                    MaskedCardNumber = Left(json.accountDetails.cardBIN, 4) + "XXX" + json.accountDetails.paymentAccountLast4
                    NameOnCard = Utils.ObjectToString(json.accountDetails.nameOnAccount)
                    sMonthExpDate = Utils.ObjectToString(json.accountDetails.expirationMonth)
                    sYear = Utils.ObjectToString(json.accountDetails.expirationYear)
                    ' Expiry is the last day of the card's month: month "2" in a non-leap year
                    ' gives day 28; non-numeric month or year throws and is caught at the end of
                    ' Load.
                    expirationDay = New Date(sYear, sMonthExpDate, DateTime.DaysInMonth(sYear, sMonthExpDate))
                    sBillToAddress = txtCardBilling.Text
                    sZip = Zip.Text
                    ' Same BIN prefix and last four as MaskedCardNumber, but with the payment token
                    ' between them instead of "XXX".
                    CardToken = Left(json.accountDetails.cardBIN, 4) + json.token + json.accountDetails.paymentAccountLast4
                    If hdTripID.Value > "" And hdType.Value = "0" Then
                        ' The trip is read before UpdateCCInfo so LogCreditCardChanges can compare
                        ' the stored values with the new ones; moving the read after the update
                        ' would log no differences.
                        modelResDetailLine = ResdetaillineService.GetTripByID(hdTripID.Value, m_ConnectString, 0)
                        If hdType.Value = 0 Then
                            ResdetailExtensionService.updateEncryptedCCDataResdetailExtensionbytripID(hdTripID.Value, CardToken, sCodeCountry, m_ConnectString)
                            ResdetaillineService.UpdateCCInfo(hdTripID.Value, NameOnCard, MaskedCardNumber, expirationDay, sBillToAddress, sZip, paymentMethod, m_ConnectString)
                            LogCreditCardChanges(modelResDetailLine, MaskedCardNumber, NameOnCard, expirationDay, sBillToAddress, sZip)
                        End If
                    End If

                    ' Defaults to the database timestamp; for a trip it is replaced by the trip's
                    ' pickup date before being stored with the card.
                    dtTicket = Functions.GetDateTimeStamp(m_ConnectString)
                    If modelResDetailLine IsNot Nothing Then
                        dtTicket = modelResDetailLine.PickUpDate
                    End If

                    ' Types "0", "1" and "3" with a customer ID go to account history; only types
                    ' "1" and "3" pass the invoice request number as isCheck, type "0" passes an
                    ' empty string.
                    If hdCustomerID.Value > "" And (hdType.Value = "0" Or hdType.Value = "1" Or hdType.Value = "3") Then
                        isCheck = ""
                        If hdType.Value = "1" Or hdType.Value = "3" Then
                            isCheck = hdInvoiceNumReq.Value
                        End If
                        CustAcctHistService.AddAcctHist(hdTripID.Value, hdCustomerID.Value, m_ConnectString, NameOnCard, MaskedCardNumber, expirationDay, sBillToAddress, sZip, paymentMethod, CardToken, dtTicket, isCheck, hdEntityID.Value, sCodeCountry)

                    ElseIf hdType.Value = "2" Then 'Add CC from billing account.
                        ' Type "2" stores the card against the billing account in hdEntityID
                        ' instead of a customer.
                        CreditCardHolderUsedForBillingAccountService.AddCreditCardHolderUsedForBillingAccount(hdEntityID.Value, m_ConnectString, NameOnCard, MaskedCardNumber, expirationDay, sBillToAddress, sZip, paymentMethod, CardToken, dtTicket, hdInvoiceNumReq.Value, sCodeCountry)
                    End If

                    ' Customer ID "0" sends the full card details as the redirect string: seven
                    ' "[!]" fields from CardInfo plus month, street, zip and country, each
                    ' followed by "[!]". Otherwise hdLcType "1" adds only the token and other link
                    ' types send only the method.
                    If hdCustomerID.Value = "0" Then
                        CardInfo = String.Format("{0}[!]{1}[!]{2}[!]{3}[!]{4}[!]{5}[!]{6}", hdCustCode.Value, 1, paymentMethod, CardToken, NameOnCard, MaskedCardNumber, sYear)
                        StrCardNumberToken = String.Format("{0}[!]{1}[!]{2}[!]{3}[!]{4}[!]", CardInfo, sMonthExpDate, sBillToAddress, sZip, sCodeCountry)
                        redirectToResultPage(1, paymentMethod, CardToken, StrCardNumberToken)
                    ElseIf hdLcType.Value = "1" Then
                        redirectToResultPage(1, paymentMethod, CardToken)
                    Else
                        redirectToResultPage(1, paymentMethod)
                    End If
                Else
                    ' Shows the first response detail message and stays on the page; nothing is
                    ' stored and no redirect happens.
                    lbMessage.InnerText = json.responseDetails(0).message
                End If
            Else
                ' Only the initial GET fills the page; a postback without a hosted account ID does
                ' nothing beyond restoring link values.
                If Not IsPostBack Then
                    Dim iInfo() As String
                    If Request.QueryString("Info") IsNot Nothing Then
                        ' Split on "[[!]]": positions 0 to 4 are trip, customer, customer code,
                        ' ticket date and invoice request; positions 5, 6 and 7 are optional and
                        ' default to type "0", no entity and hdLcType "0".
                        iInfo = Split(ProjectTools.Decrypt(Request.QueryString("Info").ToString()), "[[!]]")
                        dtTicket = New Date()
                        If iInfo.Length > 1 Then
                            hdTripID.Value = iInfo(0)
                            hdCustomerID.Value = iInfo(1)
                            hdCustCode.Value = iInfo(2)
                            dtTicket = DateTime.Parse(iInfo(3))
                            m_ConnectString = Functions.GetConnectStringByCustCode(hdCustCode.Value)
                            hdInvoiceNumReq.Value = iInfo(4)
                            hdType.Value = "0"
                            If iInfo.Length > 5 Then
                                hdType.Value = iInfo(5)
                            End If
                            If iInfo.Length > 6 Then
                                hdEntityID.Value = iInfo(6)
                            End If
                            hdLcType.Value = "0"
                            If iInfo.Length > 7 Then
                                hdLcType.Value = iInfo(7)
                            End If
                        Else
                            ' A decoded value with fewer than two parts is treated as an expired
                            ' link and redirects with result Invalid_Link.
                            divMessage.InnerHtml = "Your Link Has Expired!."
                            divMessage.Visible = True
                            divcontain.Visible = False
                            hdTripID.Value = ""
                            redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                            Return
                        End If
                    Else
                        divMessage.InnerHtml = "Your Link Is Invalid!."
                        divMessage.Visible = True
                        divcontain.Visible = False
                        redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        Return
                    End If
                    If hdLcType.Value = 1 Then
                        legendCardType.InnerText = "Add Credit Card"
                    Else
                        legendCardType.InnerText = "Credit Card Information"
                    End If

                    '*** Find Invoice Number Sent Date ***
                    Dim iCheckReq As Integer = ResdetailExtensionService.CheckiDataCustomerReq(hdInvoiceNumReq.Value, m_ConnectString, dtTicket)
                    Dim dtNow As Date = Functions.GetDateTimeStamp(m_ConnectString)
                    Dim hours As Integer = Functions.GetExpireInHour(m_ConnectString)
                    ' The link lives for the configured number of hours after its ticket time:
                    ' with 48 hours, a link issued at noon on Monday stops working after noon on
                    ' Wednesday, compared against the database clock.
                    If dtNow > dtTicket.AddHours(hours) Then
                        divMessage.InnerHtml = "Your Link Has Expired!."
                        divMessage.Visible = True
                        divcontain.Visible = False
                        hdTripID.Value = ""
                        redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        Return
                    End If

                    ' A nonzero status hides the form and redirects: 1 maps to result 2, 4 to
                    ' result 3, anything else to Invalid_Link. Because the redirect does not end
                    ' the response, the rest of this block still runs.
                    If iCheckReq <> 0 Then
                        divMessage.Visible = True
                        divcontain.Visible = False
                        hostedPaymentAccountIdform.Visible = False
                        If iCheckReq = 1 Then
                            redirectToResultPage(2)
                        ElseIf iCheckReq = 4 Then
                            redirectToResultPage(3)
                        Else
                            redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        End If
                    End If
                    divSuccessMessage.Visible = False

                    hdTripID.Value = iInfo(0)
                    hdCustomerID.Value = iInfo(1)
                    ' Saves the link values so RestoreLinkValues can recover them when the hosted
                    ' form posts back.
                    SaveLinkValues()
                    Dim sContactName As String = CustomerService.GetContactNameByCustomerID(iInfo(1), m_ConnectString)
                    ' Falls back to the customer's name when no contact name is stored.
                    If sContactName.Equals("") Then
                        sContactName = CustomerService.GetNameByCustomerID(iInfo(1), m_ConnectString)
                    End If
                    ' Trip links show trip ID and contact; types "2" and "3" show the entity ID
                    ' instead of a person.
                    Select Case hdType.Value
                        Case "0"
                            divTripID.InnerHtml = "Trip ID:  " + vbCrLf + iInfo(0)
                            divContactName.InnerHtml = "Contact Name:" + vbCrLf + sContactName
                        Case "1"
                            divContactName.InnerHtml = "Contact Name:" + vbCrLf + sContactName
                        Case "2"
                            divContactName.InnerHtml = "Billing Account:" + vbCrLf + hdEntityID.Value
                        Case "3"
                            divContactName.InnerHtml = "Company:" + vbCrLf + hdEntityID.Value
                    End Select
                    Dim sLogoCompanyURL As String = Functions.GetILiveryWebServiceURL(hdCustCode.Value, ConfigurationManager.ConnectionStrings("sqlConnectionStringLCS").ConnectionString)
                    If sLogoCompanyURL > "" Then
                        ' Lowercases the service URL, drops "service.svc" and appends the logo
                        ' path: ".../App/Service.svc" becomes
                        ' ".../app/CompanyLogos/companyLogoL.jpg".
                        sLogoCompanyURL = sLogoCompanyURL.ToLower().Replace("service.svc", "") + "CompanyLogos/companyLogoL.jpg"
                        companyLogo.Src = sLogoCompanyURL
                    End If

                    sCodeCountry = Functions.GetDefaultCountry(m_ConnectString)
                    ' Loads the countries and preselects the customer's default country.
                    Functions.LoadCountryList(m_ConnectString, ddlCountry, sCodeCountry, 0)
                End If
            End If

        Catch ex As Exception
            log.Error(ex)
        End Try

        loading.Style.Add("display", "none")
    End Sub

    ''' <summary>
    ''' Returns "-9999" when customer code or trip is missing; otherwise encrypts code, trip and
    ''' type joined by "[$]", prefixes "102_", calls the service and returns its authenticationKey.
    ''' An empty URL, empty reply or any exception yields an empty string.
    ''' </summary>
    Public Function GetAuthenticationKey() As String
        Dim authKey As String = String.Empty
        Try
            If hdCustCode.Value = "" Or hdTripID.Value = "" Then
                Return "-9999"
            End If
            '*** Generate Authentication Key ***
            Dim param As String
            ' Uses EncryptParamsDataByAES, not the AES-256 variant used for the pre-auth call.
            param = $"102_{ProjectTools.EncryptParamsDataByAES($"{hdCustCode.Value}[$]{hdTripID.Value}[$]{hdType.Value}", "", True)}"
            Dim sURL As String = GroundPayAPI.GetLCSGroundPayFunctionURL("GetAuthenticationKey")
            Dim jsonObject As String = ""

            If sURL > "" Then
                jsonObject = GroundPayAPI.CallGroundPayByURL(sURL, param)
            End If

            If jsonObject > "" Then
                Dim jObj As JObject
                jObj = JObject.Parse(jsonObject)
                authKey = jObj("authenticationKey").ToString
            End If
        Catch ex As WebException
            log.Error($"WebException in GetAuthenticationKey: {ex.Message}", ex)
            ' For HTTP errors the server's response body is read and logged alongside the
            ' exception.
            If ex.Response IsNot Nothing Then
                Using stream = ex.Response.GetResponseStream()
                    Using reader = New StreamReader(stream)
                        Dim responseText = reader.ReadToEnd() ' Log the response body
                        log.Error($"Error response: {responseText}")
                    End Using
                End Using
            End If
        Catch ex As Exception
            log.Error($"Error in GetAuthenticationKey: {ex.Message}", ex)
        End Try

        Return authKey
    End Function

    ''' <summary>
    ''' Sends customer code, trip, hosted account ID and customer ID, "[$]"-joined and encrypted,
    ''' then deserializes the reply; returns Nothing when any exception is caught.
    ''' </summary>
    Public Function GetTokenByHostedPaymentsAccountId(hostedPaymentsAccountId As String) As GroundpayResponse
        Dim responseJson As String = String.Empty
        Dim json As GroundpayResponse = Nothing
        Try
            'Call GroundPay API GetTokenByhostedPaymentsAccountId
            Dim tokenizedParam As String = $"102_{ProjectTools.EncryptParamsDataByAES($"{hdCustCode.Value}[$]{hdTripID.Value}[$]{hostedPaymentsAccountId}[$]{hdCustomerID.Value}", "", True)}"
            responseJson = GroundPayAPI.GetTokenByhostedPaymentsAccountId(tokenizedParam, m_ConnectString, hdType.Value)

            log.Info($"Token Response: {responseJson}")
            json = JsonConvert.DeserializeObject(Of GroundpayResponse)(responseJson)
        Catch ex As WebException
            log.Error($"WebException in GetTokenByHostedPaymentsAccountId: {ex.Message}", ex)
            If ex.Response IsNot Nothing Then
                Using stream = ex.Response.GetResponseStream()
                    Using reader = New StreamReader(stream)
                        Dim responseText = reader.ReadToEnd() ' Log the response body
                        log.Error($"Error response: {responseText}")
                    End Using
                End Using
            End If
        Catch ex As Exception
            log.Error($"Error in GetTokenByHostedPaymentsAccountId: {ex.Message}", ex)
        End Try
        Return json
    End Function

    Private Sub SaveLinkValues()
        ' Array order must match the indexes 0 to 6 read back in RestoreLinkValues.
        ViewState("LinkValues") = New String() {hdTripID.Value, hdCustomerID.Value, hdCustCode.Value, hdInvoiceNumReq.Value, hdType.Value, hdEntityID.Value, hdLcType.Value}
    End Sub

    Private Sub RestoreLinkValues()
        Dim values As String() = TryCast(ViewState("LinkValues"), String())
        ' A missing or short array clears every link field, so later checks such as hdTripID.Value
        ' > "" fail and nothing is stored.
        If values Is Nothing OrElse values.Length < 7 Then
            values = New String() {"", "", "", "", "", "", ""}
        End If
        hdTripID.Value = values(0)
        hdCustomerID.Value = values(1)
        hdCustCode.Value = values(2)
        hdInvoiceNumReq.Value = values(3)
        hdType.Value = values(4)
        hdEntityID.Value = values(5)
        hdLcType.Value = values(6)
    End Sub

    ''' <summary>
    ''' Without sParam the string is "code[!]result[!]method[!]token[!]", for example
    ''' "ABC[!]1[!]3[!][!]" when no token is given; a supplied sParam is sent verbatim. Passing
    ''' False to Redirect leaves the caller running after this returns.
    ''' </summary>
    Private Sub redirectToResultPage(ByVal result As Integer, Optional iPaymentMethod As Integer = 0, Optional sToken As String = "", Optional sParam As String = "")
        If sParam = "" Then
            sParam = $"{hdCustCode.Value}[!]{result}[!]{iPaymentMethod}[!]{sToken}[!]"
        End If
        Response.Redirect($"Result.aspx?result={ProjectTools.Encrypt(sParam)}", False)
    End Sub

    ''' <summary>
    ''' Types "2" and "3" skip the customer lookup, so they always resolve as "United States"; "US",
    ''' "USA" in any case and an empty country also map there before the Country table lookup.
    ''' </summary>
    Private Function GetCountryCode(sType As String, sCustomerID As String, m_ConnectString As String) As String
        Dim sAddress As String = ""
        If sType <> "2" And sType <> "3" Then
            Dim customer As Customer = CustomerService.GetCustomerByID(sCustomerID, m_ConnectString)
            sAddress = customer.Country
        End If
        If UCase(sAddress) = "US" Or sAddress = "" Or UCase(sAddress) = "USA" Then
            sAddress = "United States"
        End If
        ' Single quotes in the name are escaped by EscQuote before it is placed in the query text.
        Dim GroundPayCode = Utils.ObjectToString(Functions.ExecuteScalarQuery($"select GroundPayCountry from Country where Name = '{Utils.EscQuote(sAddress)}' ", m_ConnectString))
        Return GroundPayCode
    End Function

    ''' <summary>
    ''' Builds comma-separated "Field = value" pairs for each changed card field, card numbers
    ''' masked by HideCardNumber. For example, a new name and zip give From "AcctName = old,
    ''' Card_Zip = 11111" and the matching To list. One EventLog row is inserted even when nothing
    ''' changed.
    ''' </summary>
    Private Sub LogCreditCardChanges(resOld As ResDetailLine, sCustomerAcct As String, sNameOnCard As String, expDateCard As Date, sAddressCard As String, sZip As String)
        Dim sFromData As String = ""
        Dim sToData As String = ""

        If resOld.CustomerAcct <> sCustomerAcct Then
            sFromData = $"CustomerAcct = {Utils.HideCardNumber(resOld.CustomerAcct, -1)}"
            sToData = $"CustomerAcct = {Utils.HideCardNumber(sCustomerAcct, -1)}"
        End If

        If resOld.AcctName <> sNameOnCard Then
            If sFromData > "" Then
                sFromData = $"{sFromData}, AcctName = {resOld.AcctName}"
                sToData = $"{sToData}, AcctName = {sNameOnCard}"
            Else
                sFromData = $"AcctName = {resOld.AcctName}"
                sToData = $"AcctName = {sNameOnCard}"
            End If
        End If

        If resOld.Card_ExpDt <> expDateCard Then
            If sFromData > "" Then
                sFromData = $"{sFromData}, Card_ExpDt = {resOld.Card_ExpDt}"
                sToData = $"{sToData}, Card_ExpDt = {expDateCard}"
            Else
                sFromData = $"Card_ExpDt = {resOld.Card_ExpDt}"
                sToData = $"Card_ExpDt = {expDateCard}"
            End If
        End If

        If resOld.Card_Street <> sAddressCard Then
            If sFromData > "" Then
                sFromData = $"{sFromData}, Card_Street = {resOld.Card_Street}"
                sToData = $"{sToData}, Card_Street = {sAddressCard}"
            Else
                sFromData = $"Card_Street = {resOld.Card_Street}"
                sToData = $"Card_Street = {sAddressCard}"
            End If
        End If

        If resOld.Card_Zip <> sZip Then
            If sFromData > "" Then
                sFromData = $"{sFromData}, Card_Zip = {resOld.Card_Zip}"
                sToData = $"{sToData}, Card_Zip = {sZip}"
            Else
                sFromData = $"Card_Zip = {resOld.Card_Zip}"
                sToData = $"Card_Zip = {sZip}"
            End If
        End If

        ' A trip with no previous card account or name replaces only the From text; the To list is
        ' kept.
        If resOld.CustomerAcct = "" And resOld.AcctName = "" Then
            sFromData = "Client Submitted Card"
        End If

        Dim queryLogEvent As String = "insert into EventLog (DateTimeStamp, OperatorID, TripID, Category, FromData, ToData) values(getdate(),@OperatorID,@TripID,@Category,@FromData,@ToData)"
        Using loggedConnection As New SqlConnection(m_ConnectString)
            loggedConnection.Open()
            ' This local command named log hides the shared logger inside the Using block.
            Using log As New SqlCommand(queryLogEvent, loggedConnection)
                log.Parameters.AddWithValue("@OperatorID", hdCustomerID.Value)
                log.Parameters.AddWithValue("@TripID", hdTripID.Value)
                log.Parameters.AddWithValue("@Category", "GroundPay Charge Info")
                log.Parameters.AddWithValue("@FromData", sFromData)
                log.Parameters.AddWithValue("@ToData", sToData)
                log.ExecuteNonQuery()
            End Using
        End Using
    End Sub
End Class
