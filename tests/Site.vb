''' <summary>Requests to the started site, made as a browser makes them, redirects not followed.</summary>
Public Class Site
    ''' <summary>
    ''' SITE_URL overrides the address. It must end in a slash, because Open appends relative paths
    ''' directly.
    ''' </summary>
    Public Shared ReadOnly BaseURL As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
    Public Const PaymentURL As String = "http://127.0.0.1:8091/"
    Public Const Database As String = "Data Source=tcp:127.0.0.1,14330;Initial Catalog=LIMO1;User ID=test;Password=stand-in;Encrypt=false"

    Public Status As Integer
    Public Location As String = ""
    Public Body As String = ""

    Public Shared Function Open(sURL As String, Optional form As Dictionary(Of String, String) = Nothing) As Site
        ' Relative paths are appended to BaseURL, and anything starting with http is used as it
        ' stands.
        Dim request As HttpWebRequest = CType(WebRequest.Create(If(sURL.StartsWith("http"), sURL, BaseURL & sURL)), HttpWebRequest)
        ' Keeping the redirect lets Location hold the Result.aspx address that ResultCode reads.
        request.AllowAutoRedirect = False
        If form IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            ' Values are URL-encoded, while keys are sent as they stand.
            Dim data As Byte() = Encoding.UTF8.GetBytes(String.Join("&", form.Select(Function(p) p.Key & "=" & WebUtility.UrlEncode(p.Value))))
            request.GetRequestStream().Write(data, 0, data.Length)
        End If
        Dim response As HttpWebResponse
        Try
            ' A non-success status raises WebException. Its response is used instead, so error
            ' pages come back like any other page, and only failures with no response propagate.
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        ' Location is an empty string when the header is absent, so ResultCode then returns -1.
        Dim page As New Site With {.Status = CInt(response.StatusCode), .Location = If(response.Headers("Location"), "")}
        Using reader As New StreamReader(response.GetResponseStream())
            page.Body = reader.ReadToEnd()
        End Using
        Return page
    End Function

    ''' <summary>A link as the link sender makes it, ticket date included.</summary>
    Public Shared Function Link(sPage As String, ParamArray fields() As String) As String
        Dim list As New List(Of String)(fields)
        If sPage <> "UpdateCC" Then
            ' The time goes at index 3, or at the end if there are fewer fields: Link("X", "a",
            ' "b") gives a, b, time.
            list.Insert(Math.Min(3, list.Count), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        End If
        ' UpdateCC reads a lowercase info key and the other pages read Info. The fields are joined
        ' with [[!]] before encryption.
        Return $"{sPage}.aspx?{If(sPage = "UpdateCC", "info", "Info")}={ProjectTools.Encrypt(String.Join("[[!]]", list))}"
    End Function

    ''' <summary>The result code in the Result.aspx address this page redirected to, or -1.</summary>
    Public Function ResultCode() As Integer
        ' Everything after result= to the end of the address is taken as the cipher.
        Dim match As Match = Regex.Match(Location, "Result\.aspx\?result=(.*)$")
        If Not match.Success Then
            Return -1
        End If
        ' The decrypted value is split on [!], and field 1 is the code: LIMO1[!]4[!]0[!][!] gives
        ' 4. CInt throws if that field is not a number.
        Return CInt(Split(ProjectTools.Decrypt(match.Groups(1).Value), "[!]")(1))
    End Function

    ''' <summary>The page's form fields with their values, ready to post back.</summary>
    Public Function Form() As Dictionary(Of String, String)
        Dim fields As New Dictionary(Of String, String)
        ' Every named input is collected whether or not it is checked, and one without a value
        ' gets an empty string. A later duplicate name overwrites the earlier one.
        For Each match As Match In Regex.Matches(Body, "<input[^>]*>")
            Dim name As Match = Regex.Match(match.Value, " name=""([^""]+)""")
            If name.Success Then
                fields(name.Groups(1).Value) = WebUtility.HtmlDecode(Regex.Match(match.Value, " value=""([^""]*)""").Groups(1).Value)
            End If
        Next
        ' A select is matched only when name is its first attribute. Its value is the selected
        ' option's value, otherwise the first value in the block.
        For Each match As Match In Regex.Matches(Body, "<select name=""([^""]+)""[\s\S]*?</select>")
            Dim selected As Match = Regex.Match(match.Value, "<option selected=""selected"" value=""([^""]*)""")
            fields(match.Groups(1).Value) = If(selected.Success, selected.Groups(1).Value, Regex.Match(match.Value, "value=""([^""]*)""").Groups(1).Value)
        Next
        Return fields
    End Function

    ''' <summary>Registers a card with the hosted form, as its script does; returns the account id.</summary>
    Public Shared Function RegisterCard(sNumber As String) As String
        Using client As New WebClient()
            client.Headers(HttpRequestHeader.ContentType) = "application/x-www-form-urlencoded"
            ' Expiry and name are fixed, and only the card number varies. If the reply has no id,
            ' an empty string is returned.
            Dim sReply As String = client.UploadString(PaymentURL & "hosted/register", $"cardNumber={sNumber}&month=09&year=2029&name=Jane+Card")
            Return Regex.Match(sReply, """hostedPaymentsAccountId"": ""(\d+)""").Groups(1).Value
        End Using
    End Function

    Public Shared Function Query(sSQL As String) As Object
        Using conn As New System.Data.SqlClient.SqlConnection(Database)
            conn.Open()
            ' ExecuteScalar gives the first column of the first row, Nothing when there are no
            ' rows. It is also used for the update statement, whose result is ignored.
            Return New System.Data.SqlClient.SqlCommand(sSQL, conn).ExecuteScalar()
        End Using
    End Function
End Class
