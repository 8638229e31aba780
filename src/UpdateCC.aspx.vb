' Lets a customer change the expiry, holder name, street, postal code and country of a stored
' card, then mirrors the change into local records. On first load, Load decrypts the "info" query
' value into customer code, record type, customer id and token, keeps them in hidden fields and
' ViewState, and fills the form from the matching record. On submit, the page restores those
' identifiers from ViewState and sends the edited fields to the gateway's UpdateToken function.
' Only when the gateway reports success are local records updated and the browser sent to
' Result.aspx; otherwise the gateway's message is shown.
Imports System.Web.UI

Partial Public Class UpdateCC
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' The logger is named after the declaring type, so entries appear under UpdateCC.
    ''' </summary>
    Private Shared ReadOnly log As log4net.ILog =
            log4net.LogManager.GetLogger(System.Reflection.MethodBase.GetCurrentMethod().DeclaringType)

    ''' <summary>
    ''' All work runs only on the first GET, because a postback gets its identifiers from
    ''' RestoreAccountFields instead. Any exception is logged and the page renders with whatever was
    ''' filled so far.
    ''' </summary>
    Private Sub UpdateCC_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            If (Not IsPostBack) Then

                ' The lists are filled before the record is read, so selecting the stored month
                ' and year can find a matching item.
                LoadDataExpirationMonth()
                LoadDataExpirationYear()

                If (Request.QueryString("info") Is Nothing) Then
                    redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                Else
                    ' The decrypted text is split on "[[!]]" into customer code, type, customer id
                    ' and raw token, in that order.
                    Dim strInfo = Split(ProjectTools.Decrypt(Request.QueryString("info")), "[[!]]")

                    If strInfo.Length > 1 Then
                        hdCustCode.Value = strInfo(0)
                        hdType.Value = strInfo(1)
                        hdCustomerID.Value = strInfo(2)
                        ' The token is re-encrypted for the hidden field and ViewState, and it is
                        ' decrypted again wherever a service needs the raw value.
                        hdtoken.Value = ProjectTools.Encrypt(strInfo(3))

                        ViewState("CustCode") = hdCustCode.Value
                        ViewState("Type") = hdType.Value
                        ViewState("CustomerID") = hdCustomerID.Value
                        ViewState("Token") = hdtoken.Value

                        Dim strconn = Functions.GetConnectStringByCustCode(hdCustCode.Value)

                        Dim expirationDate As Date
                        Dim accthist As CustAcctHist = Nothing
                        ' Type "1" reads a customer's card history and shows the contact name, "3"
                        ' reads by company, and any other type reads the billing-account card
                        ' holder record.
                        If (hdType.Value = "1") Then
                            accthist = CustAcctHistService.GetCustAcctHist(hdCustomerID.Value, ProjectTools.Decrypt(hdtoken.Value), strconn)
                            divContactName.InnerText = "Contact Name: " & CustomerService.GetNameByCustomerID(hdCustomerID.Value,
                                                                                                         strconn)
                        ElseIf (hdType.Value = "3") Then
                            divContactName.InnerText = "Company:" & vbNewLine & hdCustomerID.Value
                            accthist = CustAcctHistService.GetCustAcctHistByCompany(hdCustomerID.Value, ProjectTools.Decrypt(hdtoken.Value), strconn)
                        Else
                            accthist = CreditCardHolderUsedForBillingAccountService.GetCreditCardHolderUsedForBillingAccount(hdCustomerID.Value, ProjectTools.Decrypt(hdtoken.Value), strconn)
                            divContactName.InnerText = "Billing Account:" & vbNewLine & hdCustomerID.Value
                        End If

                        Dim groundPay_CountryCode = ""

                        ' When no record is found, the redirect is only queued because endResponse
                        ' is False, so the logo and country steps below still run.
                        If (Not accthist Is Nothing) Then
                            txtCardNumber.InnerHtml = accthist.CustomerAcct
                            NameOnAccount.Value = accthist.AcctName
                            expirationDate = accthist.Card_ExpDt
                            ' Formatting with "00" makes the month match the list values "01"
                            ' through "12"; for example, March becomes "03".
                            ddlHostedExpirationMonth.SelectedValue = expirationDate.Month.ToString("00")
                            ' A card that expired before this year has no year in the list and
                            ' keeps the first year shown.
                            If ddlHostedExpirationYear.Items.FindByValue(expirationDate.Year) IsNot Nothing Then
                                ddlHostedExpirationYear.SelectedValue = expirationDate.Year
                            End If
                            txtCardBilling.Text = accthist.Card_Street
                            Zip.Text = accthist.Card_zip
                            hdAccthistKey.Value = accthist.AcctHistKey
                            ViewState("AccthistKey") = hdAccthistKey.Value
                            LoadImageForCC(accthist.PayMethod)
                            groundPay_CountryCode = accthist.GroundPay_CountryCode
                        Else
                            redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        End If

                        Dim iLiveryWebServiceURL = Functions.GetILiveryWebServiceURL(hdCustCode.Value,
                                                                System.Configuration.ConfigurationManager.ConnectionStrings("sqlConnectionStringLCS").
                                                      ConnectionString)
                        ' VB compares Nothing as an empty string, so this is true only for a
                        ' non-empty URL. The whole URL is lowercased, and "service.svc" is removed
                        ' before "CompanyLogos/companyLogoL.jpg" is appended.
                        If (iLiveryWebServiceURL > "") Then
                            iLiveryWebServiceURL = iLiveryWebServiceURL.ToLower().Replace("service.svc", "") & "CompanyLogos/companyLogoL.jpg"
                            companyLogo.Src = iLiveryWebServiceURL
                        End If

                        'Load Country List
                        Dim iSelected As Integer = 1
                        ' When the record has no country, the connection's default country is used
                        ' and iSelected is passed as 0 instead of 1.
                        If groundPay_CountryCode = "" Then
                            groundPay_CountryCode = Functions.GetDefaultCountry(strconn)
                            iSelected = 0
                        End If

                        Functions.LoadCountryList(strconn, ddlCountry, groundPay_CountryCode, iSelected)
                    Else
                        redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                    End If
                End If
            End If
        Catch ex As Exception

            log.Error(ex)
        End Try

    End Sub

    Private Sub LoadDataExpirationMonth()
        Try
            ddlHostedExpirationMonth.Items.Clear()
            ' Month items carry two-digit text and values, "01" to "12".
            For index = 1 To 12
                ddlHostedExpirationMonth.Items.Add(New System.Web.UI.WebControls.ListItem(index.ToString("00"), index.ToString("00")))
            Next

        Catch ex As Exception
            log.Error(ex)
        End Try
    End Sub

    Private Sub LoadDataExpirationYear()
        Try
            ddlHostedExpirationYear.Items.Clear()

            ' The list holds 31 years, from the current year through the current year plus 30.
            For iyear = DateTime.Now.Year To DateTime.Now.Year + 30
                ddlHostedExpirationYear.Items.Add(New System.Web.UI.WebControls.ListItem(iyear.ToString(), iyear.ToString()))
            Next
        Catch ex As Exception
            log.Error(ex)
        End Try
    End Sub

    Private Sub redirectToResultPage(ByVal result As Integer, Optional ByVal iPaymentMethod As Integer = 0,
                                    Optional ByVal sToken As String = "")
        ' The payload is "code[!]result[!]method[!]token[!]" and is encrypted before it goes into
        ' the query string. This page sends Invalid_Link for bad or missing input and 4 after a
        ' successful update.
        Dim str As String = String.Format("{0}[!]{1}[!]{2}[!]{3}[!]", hdCustCode.Value, result, iPaymentMethod, sToken)

        Response.Redirect(String.Format("Result.aspx?result={0}", ProjectTools.Encrypt(str)), False)
    End Sub

    Private Function CallUpdateTokenAPI(ByVal sURL As String, ByVal sTokenizedParam As String) As GroundpayResponse
        Dim objGroundpayResponse As GroundpayResponse = Nothing

        Try
            ' The parameters are encrypted with AES-256 and sent with the prefix "102_". A
            ' transport or JSON failure is logged and makes the function return Nothing.
            Dim sRet As String = GroundPayAPI.CallGroundPayByURL(sURL, "102_" & ProjectTools.EncryptParamsDataByAES256(sTokenizedParam, "", True))

            objGroundpayResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GroundpayResponse)(sRet)
        Catch ex As Exception
            log.Error(ex)
        End Try

        Return objGroundpayResponse
    End Function

    Private Sub btnSubmit_Click(sender As Object, e As EventArgs) Handles btnSubmit.Click
        Try
            ' The identifiers are taken from ViewState saved on first load, overwriting whatever
            ' the hidden inputs posted back.
            RestoreAccountFields()

            Dim strconn = Functions.GetConnectStringByCustCode(hdCustCode.Value)

            Dim Groundpay_response As GroundpayResponse = Nothing
            Dim sURL = GroundPayAPI.GetLCSGroundPayFunctionURL("UpdateToken")
            ' When no UpdateToken URL is configured, the response stays Nothing and the failure
            ' branch runs.
            If sURL > "" Then

                ' Nine fields are joined with "[$]"; the token is sent still encrypted, as held in
                ' the hidden field.
                Dim paramGroundpay As String = String.Format("{0}[$]{1}[$]{2}[$]{3}[$]{4}[$]{5}[$]{6}[$]{7}[$]{8}", hdCustCode.Value, hdCustomerID.Value, hdtoken.Value,
                                                      ddlHostedExpirationMonth.SelectedValue, ddlHostedExpirationYear.SelectedValue,
                                                      NameOnAccount.Value, txtCardBilling.Text, Zip.Text, ddlCountry.SelectedValue)

                Groundpay_response = CallUpdateTokenAPI(sURL, paramGroundpay)
            End If

            If Not Groundpay_response Is Nothing AndAlso Groundpay_response.isSuccessful Then
                ' The stored expiry is the last day of the chosen month: the first of that month
                ' plus one month, minus one day. For example, 02/2028 gives 2028-03-01 and then
                ' 2028-02-29.
                Dim currentDate = New Date(CInt(ddlHostedExpirationYear.SelectedValue), Convert.ToInt32(ddlHostedExpirationMonth.SelectedValue), 1)
                currentDate = currentDate.AddMonths(1)
                ' Type "2" updates the billing-account holder by customer id and raw token, and
                ' every other type updates the card history row by its key.
                If (hdType.Value <> "2") Then
                    CustAcctHistService.UpdateAcctHist(hdAccthistKey.Value, strconn, NameOnAccount.Value, currentDate.AddDays(-1), txtCardBilling.Text, Zip.Text, ddlCountry.SelectedValue)
                Else
                    CreditCardHolderUsedForBillingAccountService.UpdateCreditCardHolderUsedForBillingAccount(hdCustomerID.Value, strconn, NameOnAccount.Value, currentDate.AddDays(-1), txtCardBilling.Text, Zip.Text, ProjectTools.Decrypt(hdtoken.Value), ddlCountry.SelectedValue)
                End If
                redirectToResultPage(4)
            Else
                ' The loading indicator is hidden so the user can retry. When the call failed with
                ' no response, no message text is set.
                loading.Style.Add("display", "none")
                If Not Groundpay_response Is Nothing Then
                    lbMessage.InnerText = Groundpay_response.responseDetails(0).message
                End If
            End If


        Catch ex As Exception

            log.Error(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each value is read with CStr, so a ViewState entry that is missing becomes Nothing in its
    ''' field.
    ''' </summary>
    Private Sub RestoreAccountFields()
        hdCustCode.Value = CStr(ViewState("CustCode"))
        hdType.Value = CStr(ViewState("Type"))
        hdCustomerID.Value = CStr(ViewState("CustomerID"))
        hdtoken.Value = CStr(ViewState("Token"))
        hdAccthistKey.Value = CStr(ViewState("AccthistKey"))
    End Sub

    Private Sub LoadImageForCC(ByVal iPayMethod As Integer)
        Try
            ' The version is appended as "?v=1" to every image URL.
            Dim version As Double = 1
            ' Pay method codes 1, 2, 3, 6, 10 and 12 each pick a brand image, and any other code
            ' shows the generic card image.
            Select Case iPayMethod
                Case 1
                    cardImage.Src = "Image/ae.svg?v=" & version
                Case 2
                    cardImage.Src = "Image/mc.svg?v=" & version
                Case 3
                    cardImage.Src = "Image/visa_new.svg?v=" & version
                Case 10
                    cardImage.Src = "Image/dc_new.svg?v=" & version
                Case 6
                    cardImage.Src = "Image/discover_new.svg?v=" & version
                Case 12
                    cardImage.Src = "Image/jcb.svg?v=" & version
                Case Else
                    cardImage.Src = "Image/CreditCard.png?v=" & version

            End Select

        Catch ex As Exception

            log.Error(ex)
        End Try
    End Sub

End Class
