' Shows an invoice reached through an encrypted link and charges it through a hosted payments
' account. On the first GET, Load decrypts the "Info" query string into trip, customer and
' customer code values. It checks the link's age against the database clock, then fills hidden
' fields and labels with the trip total and customer details. When the form posts back a
' HostedPaymentsAccountId, Load rebuilds the charge parameters from those hidden fields and the
' billing inputs and calls the charge function. On success it writes an EventLog row with the old
' and new card details, unless the trip is already marked as processed. Hidden inputs carry state
' between requests, and failures go to Result.aspx with an encrypted result code.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports log4net

Public Class InvoicePayment
    Inherits System.Web.UI.Page

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents divMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divSuccessMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdPaymethodSelected As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdPaymentName As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdAmount As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents lblBalanceDue As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblInvoiceCode As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblInvoiceDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LlblInvoiceDueDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divCompany As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCompany As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divFirstName_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblFirstName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divLastName_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblLastName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divAddress_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblAddress As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divCity_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCityStateZip As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divCountry_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblCountry As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divEmail_container As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblEmail As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divBillInfo As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents legendCardType As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hdTextInformationCardSelect As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdTripID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdCustCode As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents hdCustomerID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents divCardNumber As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divExpirationCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divCVV As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divNameCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents NameOnAccount As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents starStreet As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents txtCardBilling As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents divBilling As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents starZip As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Zip As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents divPostal As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents Span4 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents ddlCountry As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents div1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divInfoCard As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents lblTotal As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnSubmit As Global.System.Web.UI.WebControls.Button
    Protected WithEvents divButtonLocation As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents divCreateCC As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hostedPaymentAccountIdform As Global.System.Web.UI.HtmlControls.HtmlForm
    Protected WithEvents divcontain As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    ''' <summary>
    ''' One logger shared by every request, named after the declaring page type.
    ''' </summary>
    Private Shared ReadOnly log As ILog = LogManager.GetLogger(MethodBase.GetCurrentMethod().DeclaringType)
    ''' <summary>
    ''' Set per request from hdCustCode before any database call. A new page instance starts with it
    ''' empty, so GetAuthenticationKey, GetTotalbyTripId and LogCreditCardChanges depend on Load
    ''' having set it earlier in the same request.
    ''' </summary>
    Dim m_ConnectString As String
    ''' <summary>
    ''' Encrypts the parameter string with the AES-256 helper, prefixes it with "102_", posts it to
    ''' the given URL and parses the JSON reply into a GroundpayResponse. Any exception, from the
    ''' call or from parsing, is logged and swallowed, so Nothing means failure to the caller.
    ''' </summary>
    Private Function CallChargeByHostedPaymentsAccountId(sURL As String, sTokenizedParam As String) As GroundpayResponse
        Dim grpPaymentResponse As GroundpayResponse = Nothing

        Try
            Dim responseContent As String = GroundPayAPI.CallGroundPayByURL(sURL, "102_" & ProjectTools.EncryptParamsDataByAES256(sTokenizedParam, "", True))
            grpPaymentResponse = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GroundpayResponse)(responseContent)

        Catch ex As Exception
            log.Error(ex)
        End Try

        Return grpPaymentResponse
    End Function
    Private Sub InvoicePayment_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Request.Form returns Nothing when the field was not posted. That absence tells a
            ' first visit or ordinary postback apart from the hosted payment form submitting an
            ' account id.
            Dim sHostedPaymentsAccountId As String = Request.Form("HostedPaymentsAccountId")
            If sHostedPaymentsAccountId IsNot Nothing AndAlso sHostedPaymentsAccountId > "" Then
                ' Hidden inputs post their values back, so the customer code stored on the first
                ' GET picks the database for this request.
                m_ConnectString = Functions.GetConnectStringByCustCode(hdCustCode.Value)
                Dim sURL As String = GroundPayAPI.GetELROLIAGroundPayFunctionURL(GroundPayAPI.GPFuncName.ChargeByHostedPaymentsAccountId)
                ' Nine values joined by "[$]" in a fixed order: customer code, customer id, trip
                ' id, account id, billing street, zip, country, name on account and amount. The
                ' amount is the rounded figure stored in hdAmount on the first GET.
                Dim sParams As String = String.Format("{0}[$]{1}[$]{2}[$]{3}[$]{4}[$]{5}[$]{6}[$]{7}[$]{8}", hdCustCode.Value, hdCustomerID.Value, hdTripID.Value, sHostedPaymentsAccountId,
                                                      txtCardBilling.Text, Zip.Text, ddlCountry.SelectedValue, NameOnAccount.Value, hdAmount.Value)
                Dim result As GroundpayResponse = CallChargeByHostedPaymentsAccountId(sURL, sParams)
                ' A Nothing result covers both a failed HTTP call and unparsable JSON, since the
                ' helper swallows both.
                If result Is Nothing Then
                    Me.redirectToResultPage(GroundPayAPI.UpdateResult.Card_failed)
                ElseIf result.isSuccessful Then
                    ' The form and the containing block are hidden so the card cannot be submitted
                    ' again from this rendering.
                    divMessage.InnerHtml = "Your credit card has already been added."
                    divMessage.Visible = True
                    divcontain.Visible = False
                    hostedPaymentAccountIdform.Visible = False
                    If Not String.IsNullOrEmpty(hdTripID.Value) AndAlso hdTripID.Value > "" Then
                        ' A value of "1" marks the trip's card as already added. Returning here
                        ' keeps a repeated submit from writing a second EventLog row.
                        Dim sCardAdded As String = ResdetailExtensionService.GetAddCardFromMailbyTripID(hdTripID.Value, m_ConnectString)
                        If Not String.IsNullOrEmpty(sCardAdded) AndAlso sCardAdded.Equals("1") Then ' already processed
                            Return
                        End If
                        ' The trip's stored card fields are loaded before anything is logged so
                        ' LogCreditCardChanges can compare old against new.
                        Dim resOld As ResDetailLine = ResdetaillineService.GetTripByID(hdTripID.Value, m_ConnectString, 0)

                        Dim paymentMethod As Integer = Utils.GetPaymentMethodByCardType(result.accountDetails.paymentMethod)
                        ' Masks the account as the first four BIN digits, "XXX", then the last
                        ' four. For example, BIN "411111" with last four "1234" gives
                        ' "4111XXX1234".
                        Dim sCustomerAcct As String = Left(result.accountDetails.cardBIN, 4) & "XXX" & result.accountDetails.paymentAccountLast4
                        Dim sNameOnCard As String = Utils.ObjectToString(result.accountDetails.nameOnAccount)
                        Dim sMonth As String = Utils.ObjectToString(result.accountDetails.expirationMonth)
                        Dim sYear As String = Utils.ObjectToString(result.accountDetails.expirationYear)
                        ' Expiry becomes the last day of the card's month. Year 2028 and month 2
                        ' give DaysInMonth 29, so the date is 2028-02-29. An empty or non-numeric
                        ' month or year makes CInt throw, and the outer Catch only logs it.
                        Dim expDateCard As DateTime = New DateTime(CInt(sYear), CInt(sMonth), System.DateTime.DaysInMonth(CInt(sYear), CInt(sMonth)))
                        ' Street and zip come from the page's inputs, not from the payment
                        ' response.
                        Dim sAddressCard As String = txtCardBilling.Text
                        Dim sZip As String = Zip.Text
                        LogCreditCardChanges(resOld, sCustomerAcct, sNameOnCard, expDateCard, sAddressCard, sZip)
                    End If

                    Return
                End If
            ElseIf Not IsPostBack Then
                If Request.QueryString("Info") IsNot Nothing Then
                    ' The decrypted text is split on "[[!]]". Positions 0 to 3 are read as trip
                    ' id, customer id, customer code and the date the link was sent.
                    Dim aQSInfo() As String = Split(ProjectTools.Decrypt(Request.QueryString("Info")), "[[!]]")
                    Dim dtSentDate As Date
                    'check if link has expired
                    If aQSInfo.Length > 1 Then
                        ' Index 3 is parsed as a date below, so the decrypted link is expected to
                        ' hold four parts.
                        hdTripID.Value = aQSInfo(0)
                        hdCustomerID.Value = aQSInfo(1)
                        hdCustCode.Value = aQSInfo(2)
                        dtSentDate = DateTime.Parse(aQSInfo(3))
                        ' Must run before the expiry lookups below, which read settings from the
                        ' customer's own database.
                        m_ConnectString = Functions.GetConnectStringByCustCode(hdCustCode.Value)
                    Else
                        ' Sorry your link has expired
                        divMessage.InnerHtml = "Your Link Has Expired!."
                        divMessage.Visible = True
                        divcontain.Visible = False
                        hdTripID.Value = ""
                        ' The redirect does not end the response, so the Return is what stops the
                        ' rest of Load from running.
                        redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        Return
                    End If
                    ' Expiry uses the database's time, not the web server's. With a sent date of
                    ' 09:00 and nExpireInHour of 24, the link works until 09:00 the next day, and
                    ' any later stamp makes Compare return positive.
                    Dim dtDateTimeStamp As Date = Functions.GetDateTimeStamp(m_ConnectString)
                    Dim nExpireInHour As Integer = Functions.GetExpireInHour(m_ConnectString)
                    If DateTime.Compare(dtDateTimeStamp, dtSentDate.AddHours(nExpireInHour)) > 0 Then
                        divMessage.InnerHtml = "Your Link Has Expired!."
                        divMessage.Visible = True
                        divcontain.Visible = False
                        hdTripID.Value = ""
                        redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        Return
                    End If

                    Dim iUpdateStatus As Integer = GroundPayAPI.PaymethodUpdateStatus.Success

                    ' Maps each non-success status to a result page code. The message, form and
                    ' container visibility are set first, so that is what renders when the
                    ' redirect is not followed.
                    If iUpdateStatus <> GroundPayAPI.PaymethodUpdateStatus.Success Then
                        divMessage.Visible = True
                        divcontain.Visible = False
                        hostedPaymentAccountIdform.Visible = False
                        If (iUpdateStatus = GroundPayAPI.PaymethodUpdateStatus.CallELROLIA_Card_Failed) Then ' call ELROLIA Card failed
                            Me.redirectToResultPage(GroundPayAPI.UpdateResult.Card_failed)
                        ElseIf (iUpdateStatus = GroundPayAPI.PaymethodUpdateStatus.Invalid_Link) Then
                            Me.redirectToResultPage(GroundPayAPI.UpdateResult.Invalid_Link)
                        Else 'internal error
                            Me.redirectToResultPage(GroundPayAPI.UpdateResult.Unkown)
                        End If
                    End If
                    divSuccessMessage.Visible = False
                    hdTripID.Value = aQSInfo(0)
                    hdCustomerID.Value = aQSInfo(1)
                    ' Falls back to the customer's name when no contact name is stored. The value
                    ' is computed but not shown anywhere on this page.
                    Dim contactName As String = CustomerService.GetContactNameByCustomerID(aQSInfo(1), m_ConnectString)
                    If contactName.Equals("") Then
                        contactName = CustomerService.GetNameByCustomerID(aQSInfo(1), m_ConnectString)
                    End If
                    ' Math.Round on a Decimal rounds half to even, so 10.125 becomes 10.12 and
                    ' 10.135 becomes 10.14. The rounded value is kept in hdAmount so the charge
                    ' postback sends exactly the amount displayed.
                    hdAmount.Value = Math.Round(GetTotalbyTripId(hdTripID.Value), 2)
                    lblTotal.Text = "Total: " & hdAmount.Value & "$"
                    lblBalanceDue.Text = "$ " & hdAmount.Value
                    lblInvoiceCode.Text = "Invoice: #" & hdTripID.Value
                    ' Both the invoice date and the due date show the database timestamp read
                    ' during the expiry check, formatted as MM/dd/yyyy.
                    lblInvoiceDate.Text = "Invoice Date: " & Format(dtDateTimeStamp, "MM/dd/yyyy")
                    LlblInvoiceDueDate.Text = "Due Date: " & Format(dtDateTimeStamp, "MM/dd/yyyy")
                    GetCustomerInfoByCustomerID(hdCustomerID.Value)

                    Dim sCountry As String = Functions.GetDefaultCountry(m_ConnectString)
                    ' The country list is filled only on the first GET, with the customer
                    ' database's default country preselected. On postback the chosen value is read
                    ' into the charge parameters.
                    Functions.LoadCountryList(m_ConnectString, ddlCountry, sCountry, 0)
                Else
                    ' With no Info parameter there is no redirect; the page just renders this
                    ' message with the payment block hidden.
                    divMessage.InnerHtml = "Your Link Is Invalid!."
                    divMessage.Visible = True
                    divcontain.Visible = False
                    Return
                End If
            End If
        Catch ex As Exception
            ' Every exception in Load is logged and swallowed, so the page renders in whatever
            ' state it had reached.
            log.Error(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Compares the trip's stored card fields with the new ones and builds matching "old" and "new"
    ''' strings listing only the fields that differ. For example, if only the name and zip changed,
    ''' FromData reads "AcctName = A, Card_Zip = 1" and ToData lists the new values. One row is
    ''' always inserted, with empty strings when nothing differs.
    ''' </summary>
    Private Sub LogCreditCardChanges(resOld As ResDetailLine, sCustomerAcct As String, sNameOnCard As String, expDateCard As DateTime, sAddressCard As String, sZip As String)

        Dim sDiffOld As String = ""
        Dim sDiffNew As String = ""

        ' VB string comparison treats Nothing as an empty string, so a missing stored account
        ' compares equal to "". Both sides pass through HideCardNumber before being logged.
        If resOld.CustomerAcct <> sCustomerAcct Then
            sDiffOld = String.Format("CustomerAcct = {0}", Utils.HideCardNumber(resOld.CustomerAcct, -1))
            sDiffNew = String.Format("CustomerAcct = {0}", Utils.HideCardNumber(sCustomerAcct, -1))
        End If
        If resOld.AcctName <> sNameOnCard Then
            ' A comma separator is added only once a field has been recorded, so the first
            ' difference has no leading comma.
            If sDiffOld > "" Then
                sDiffOld = String.Format("{0}, AcctName = {1}", sDiffOld, resOld.AcctName)
                sDiffNew = String.Format("{0}, AcctName = {1}", sDiffNew, sNameOnCard)
            Else
                sDiffOld = String.Format("AcctName = {0}", resOld.AcctName)
                sDiffNew = String.Format("AcctName = {0}", sNameOnCard)
            End If
        End If
        ' DateTime inequality compares time of day as well, so a stored expiry with a time part
        ' counts as changed even on the same date.
        If resOld.Card_ExpDt <> expDateCard Then
            If sDiffOld > "" Then
                sDiffOld = String.Format("{0}, Card_ExpDt = {1}", sDiffOld, resOld.Card_ExpDt)
                sDiffNew = String.Format("{0}, Card_ExpDt = {1}", sDiffNew, expDateCard)
            Else
                sDiffOld = String.Format("Card_ExpDt = {0}", resOld.Card_ExpDt)
                sDiffNew = String.Format("Card_ExpDt = {0}", expDateCard)
            End If
        End If
        If resOld.Card_Street <> sAddressCard Then
            If sDiffOld > "" Then
                sDiffOld = String.Format("{0}, Card_Street = {1}", sDiffOld, resOld.Card_Street)
                sDiffNew = String.Format("{0}, Card_Street = {1}", sDiffNew, sAddressCard)
            Else
                sDiffOld = String.Format("Card_Street = {0}", resOld.Card_Street)
                sDiffNew = String.Format("Card_Street = {0}", sAddressCard)
            End If
        End If
        If resOld.Card_Zip <> sZip Then
            If sDiffOld > "" Then
                sDiffOld = String.Format("{0}, Card_Zip = {1}", sDiffOld, resOld.Card_Zip)
                sDiffNew = String.Format("{0}, Card_Zip = {1}", sDiffNew, sZip)
            Else
                sDiffOld = String.Format("Card_Zip = {0}", resOld.Card_Zip)
                sDiffNew = String.Format("Card_Zip = {0}", sZip)
            End If
        End If

        ' getdate() stamps the row with the database server's time. The customer id is stored as
        ' OperatorID because the change was made by the customer through this page.
        Dim sSQL As String = "insert into EventLog (DateTimeStamp, OperatorID, TripID, Category, FromData, ToData) values(getdate(),@OperatorID,@TripID,@Category,@FromData,@ToData)"
        Using connCust As New SqlConnection(m_ConnectString)

            connCust.Open()
            Using cmdCustomerAcct As New SqlCommand(sSQL, connCust)
                cmdCustomerAcct.Parameters.AddWithValue("@OperatorID", hdCustomerID.Value)
                cmdCustomerAcct.Parameters.AddWithValue("@TripID", hdTripID.Value)
                cmdCustomerAcct.Parameters.AddWithValue("@Category", "Update Paymethod")
                cmdCustomerAcct.Parameters.AddWithValue("@FromData", sDiffOld)
                cmdCustomerAcct.Parameters.AddWithValue("@ToData", sDiffNew)

                cmdCustomerAcct.ExecuteNonQuery()

            End Using
        End Using

    End Sub

    ''' <summary>
    ''' Returns "-9999" when the customer code or trip id is empty, and an empty string when the
    ''' call or JSON parsing fails. Otherwise it returns the "authenticationKey" property of the
    ''' JSON reply. It uses the plain AES helper, unlike the AES-256 helper used for the charge
    ''' call.
    ''' </summary>
    Public Function GetAuthenticationKey() As String
        Dim authenticationKey As String = String.Empty
        Try

            ' Or does not short-circuit, but both operands are plain property reads, so evaluating
            ' both changes nothing.
            If hdCustCode.Value = "" Or hdTripID.Value = "" Then
                Return "-9999"
            End If

            Dim params As String = "102_" & ProjectTools.EncryptParamsDataByAES(String.Format("{0}[$]{1}", hdCustCode.Value, hdTripID.Value), "", True)

            Dim key As String = GroundPayAPI.GetAuthenticationKey(params, m_ConnectString)

            ' String comparison treats Nothing as "", so a missing reply skips parsing and the
            ' empty default is returned.
            If key > "" Then
                Dim joKey As Newtonsoft.Json.Linq.JObject = Newtonsoft.Json.Linq.JObject.Parse(key)
                authenticationKey = joKey("authenticationKey").ToString()
            End If

        Catch ex As WebException
            ' When the service answers with an error status, the response body is read and logged
            ' as well, because the exception message alone does not show what the service said.
            log.Error("WebException in GetAuthenticationKey: " & ex.Message, ex)
            If ex.Response IsNot Nothing Then
                Using responseStream As Stream = ex.Response.GetResponseStream()
                    Using reader As New StreamReader(responseStream)
                        Dim responseContent As String = reader.ReadToEnd()
                        log.Error("Error response: " & responseContent)
                    End Using
                End Using
            End If
        Catch ex As Exception
            log.Error("Error in GetAuthenticationKey: " & ex.Message, ex)
        End Try
        Return authenticationKey
    End Function
    ''' <summary>
    ''' Returns the TotalDue of the last row read for the trip, and 0 when no row matches or any
    ''' error occurs. A DBNull TotalDue fails the conversion and falls into the Catch, so it also
    ''' yields 0.
    ''' </summary>
    Private Function GetTotalbyTripId(ByVal tripID As String) As Decimal
        Dim curTotalBalance As Decimal = 0
        Try
            Dim SQL As String = "select TotalDue from Reservations where tripid=@tripid"
            Using connCust As New SqlConnection(m_ConnectString)
                connCust.Open()

                Dim cmd As New SqlCommand(SQL, connCust)
                cmd.Parameters.AddWithValue("@tripid", tripID)
                Dim reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read
                    curTotalBalance = reader("TotalDue")
                End While
                connCust.Close()
            End Using
        Catch ex As Exception
            log.Error(ex)
        End Try
        Return curTotalBalance
    End Function
    ''' <summary>
    ''' Copies the customer's address, name and email columns into the labels. If no row matches,
    ''' the labels keep their markup values.
    ''' </summary>
    Private Sub GetCustomerInfoByCustomerID(ByVal customerID As String)
        Try
            Dim sSQL As String = "select address2,city,Zip,State,country, company, first_name, last_name, email from customer where customerid=@customerid"
            Using connCust As New SqlConnection(m_ConnectString)
                connCust.Open()

                Dim cmd As New SqlCommand(sSQL, connCust)
                cmd.Parameters.AddWithValue("@customerid", customerID)
                Dim reader As SqlDataReader = cmd.ExecuteReader()
                While reader.Read
                    lblCompany.Text = Utils.ObjectToString(reader("Company"))
                    lblFirstName.Text = Utils.ObjectToString(reader("first_name"))
                    lblLastName.Text = Utils.ObjectToString(reader("last_name"))
                    lblEmail.Text = Utils.ObjectToString(reader("Email"))
                    lblAddress.Text = Utils.ObjectToString(reader("address2"))
                    ' Joins city, state and zip with commas and no spaces, so "Austin", "TX" and
                    ' "78701" become "Austin,TX,78701".
                    lblCityStateZip.Text = reader("city") & "," & reader("State") & "," & reader("Zip")
                    lblCountry.Text = Utils.ObjectToString(reader("country"))

                End While
                connCust.Close()
            End Using

        Catch ex As Exception
            log.Error(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Joins customer code, result, payment method and token with "[!]" and a trailing separator,
    ''' encrypts the whole string and redirects to Result.aspx. With endResponse False, execution
    ''' returns to the caller, so the caller must stop its own processing after calling this.
    ''' </summary>
    Private Sub redirectToResultPage(ByVal result As Integer, Optional ByVal iPaymentMethod As Integer = 0, Optional ByVal sToken As String = "")
        Dim sParams As String = String.Format("{0}[!]{1}[!]{2}[!]{3}[!]", hdCustCode.Value, result, iPaymentMethod, sToken)
        Response.Redirect(String.Format("Result.aspx?result={0}", ProjectTools.Encrypt(sParams)), False)
    End Sub

End Class
