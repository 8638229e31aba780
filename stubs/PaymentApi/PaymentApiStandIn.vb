' Stand-in for the payment API and its hosted payment form, which can't be had here. It listens on
' 127.0.0.1 and serves:
'   POST /api/<function>  the functions GroundPayAPI calls; the body is "102_" and the parameters
'                         encrypted with the configured key (ProjectTools), joined by "[$]"; the
'                         answer has the form of GroundpayResponse.
'   GET  /js/hostedcontrols.js  the hosted form's script (FullsteamHostedControls).
'   POST /hosted/register  where that script registers an entered card; answers its hosted
'                         payments account id.
' Cards live in memory for the run. Usage: mono PaymentApiStandIn.exe <port>

Module PaymentApiStandIn
    Private Class HostedCard
        Public Number, Month, Year, Name As String
    End Class

    Private ReadOnly cards As New Dictionary(Of String, HostedCard)
    Private nextAccountId As Integer = 7001

    Sub Main(args() As String)
        Dim listener As New HttpListener()
        listener.Prefixes.Add("http://127.0.0.1:" & args(0) & "/")
        listener.Start()
        Console.WriteLine("Payment API stand-in on http://127.0.0.1:" & args(0) & "/")
        Do
            Dim context As HttpListenerContext = listener.GetContext()
            Try
                Handle(context)
            Catch ex As Exception
                Console.Error.WriteLine(ex)
                Reply(context, 500, "text/plain", ex.Message)
            End Try
        Loop
    End Sub

    Private Sub Handle(context As HttpListenerContext)
        Dim sPath As String = context.Request.Url.AbsolutePath
        Dim sBody As String
        Using reader As New StreamReader(context.Request.InputStream, Encoding.UTF8)
            sBody = reader.ReadToEnd()
        End Using
        If sPath = "/js/hostedcontrols.js" Then
            Reply(context, 200, "application/javascript", File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "hostedcontrols.js")))
        ElseIf sPath = "/hosted/register" Then
            Reply(context, 200, "application/json", Register(HttpUtility.ParseQueryString(sBody)).ToString())
        ElseIf sPath.StartsWith("/api/") Then
            Reply(context, 200, "application/json", CallFunction(sPath.Substring(5), sBody).ToString())
        Else
            Reply(context, 404, "text/plain", "not found")
        End If
    End Sub

    Private Sub Reply(context As HttpListenerContext, iStatus As Integer, sType As String, sText As String)
        Dim data As Byte() = Encoding.UTF8.GetBytes(sText)
        context.Response.StatusCode = iStatus
        context.Response.ContentType = sType
        context.Response.AddHeader("Access-Control-Allow-Origin", "*")
        context.Response.OutputStream.Write(data, 0, data.Length)
        context.Response.Close()
    End Sub

    ''' <summary>Keeps a card that passes the Luhn check and gives it a hosted payments account id.</summary>
    Private Function Register(form As Specialized.NameValueCollection) As JObject
        Dim card As New HostedCard With {.Number = New String(CStr(form("cardNumber") & "").Where(AddressOf Char.IsDigit).ToArray()),
            .Month = form("month"), .Year = form("year"), .Name = form("name")}
        If Not IsLuhnValid(card.Number) Then
            Return New JObject(New JProperty("error", "The card number is not valid."))
        End If
        SyncLock cards
            Dim sId As String = CStr(nextAccountId)
            nextAccountId += 1
            cards(sId) = card
            Return New JObject(New JProperty("hostedPaymentsAccountId", sId))
        End SyncLock
    End Function

    Private Function IsLuhnValid(sNumber As String) As Boolean
        If sNumber.Length < 12 OrElse sNumber.Length > 19 Then
            Return False
        End If
        Dim iSum As Integer = 0
        For i As Integer = 0 To sNumber.Length - 1
            Dim iDigit As Integer = AscW(sNumber(sNumber.Length - 1 - i)) - 48
            If i Mod 2 = 1 Then
                iDigit *= 2
                If iDigit > 9 Then iDigit -= 9
            End If
            iSum += iDigit
        Next
        Return iSum Mod 10 = 0
    End Function

    ''' <summary>
    ''' Decrypts the parameters and answers the function. Each lists the positions that must not be
    ''' empty and, for the ones that use a hosted card, the position of its account id.
    ''' </summary>
    Private Function CallFunction(sName As String, sBody As String) As JObject
        Dim sCipher As String = If(sBody.StartsWith("102_"), sBody.Substring(4), sBody)
        Dim fields() As String
        Select Case sName
            Case "GetAuthenticationKey", "GetTokenByhostedPaymentsAccountId"
                fields = Split(ProjectTools.EncryptParamsDataByAES(sCipher, "", False), "[$]")
            Case Else
                fields = Split(ProjectTools.EncryptParamsDataByAES256(sCipher, "", False), "[$]")
        End Select
        Select Case sName
            Case "GetAuthenticationKey"
                If Not HasValues(fields, 0, 1) Then
                    Return Refuse("Customer code and trip are required.")
                End If
                Return New JObject(New JProperty("authenticationKey", Guid.NewGuid().ToString("N")))
            Case "PreAuthByHostedPaymentsAccountId", "ChargeByHostedPaymentsAccountId"
                If Not HasValues(fields, 0, 3, 4, 5, 7) Then
                    Return Refuse("Name, billing street and zip are required.")
                End If
                Return CardReply(fields(3))
            Case "GetTokenByhostedPaymentsAccountId"
                If Not HasValues(fields, 0, 2) Then
                    Return Refuse("The hosted payments account id is required.")
                End If
                Return CardReply(fields(2))
            Case "UpdateToken"
                If Not HasValues(fields, 0, 2, 3, 4, 5, 6, 7) Then
                    Return Refuse("Name, expiry, billing street and zip are required.")
                End If
                Return New JObject(New JProperty("isSuccessful", True), New JProperty("responseDetails", New JArray()))
            Case Else
                Return Refuse("Unknown function " & sName & ".")
        End Select
    End Function

    Private Function HasValues(fields() As String, ParamArray positions() As Integer) As Boolean
        Return positions.All(Function(i) i < fields.Length AndAlso fields(i).Trim() > "")
    End Function

    Private Function CardReply(sAccountId As String) As JObject
        Dim card As HostedCard = Nothing
        SyncLock cards
            cards.TryGetValue(sAccountId, card)
        End SyncLock
        If card Is Nothing Then
            Return Refuse("The card was declined: unknown hosted payments account.")
        End If
        Return New JObject(New JProperty("isSuccessful", True),
                           New JProperty("token", Guid.NewGuid().ToString("N").Substring(0, 12)),
                           New JProperty("accountDetails", New JObject(
                               New JProperty("paymentMethod", CardType(card.Number)),
                               New JProperty("cardBIN", card.Number.Substring(0, 6)),
                               New JProperty("paymentAccountLast4", card.Number.Substring(card.Number.Length - 4)),
                               New JProperty("nameOnAccount", card.Name),
                               New JProperty("expirationMonth", card.Month),
                               New JProperty("expirationYear", card.Year))),
                           New JProperty("responseDetails", New JArray()))
    End Function

    Private Function CardType(sNumber As String) As String
        If sNumber.StartsWith("34") OrElse sNumber.StartsWith("37") Then Return "AmericanExpress"
        If sNumber.StartsWith("35") Then Return "JCB"
        If sNumber.StartsWith("36") OrElse sNumber.StartsWith("38") Then Return "DinersClub"
        If sNumber.StartsWith("4") Then Return "Visa"
        If sNumber.StartsWith("5") OrElse sNumber.StartsWith("2") Then Return "MasterCard"
        If sNumber.StartsWith("6") Then Return "Discover"
        Return "Unknown"
    End Function

    Private Function Refuse(sMessage As String) As JObject
        Return New JObject(New JProperty("isSuccessful", False),
                           New JProperty("responseDetails", New JArray(New JObject(New JProperty("message", sMessage)))))
    End Function
End Module
