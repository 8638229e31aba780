''' <summary>
''' Calls the payment API. Each function's address is a base URL from appSettings followed by the
''' function name; the parameters travel as the text body of a POST and the reply text is returned.
''' </summary>
Public Class GroundPayAPI

    Public Enum GPFuncName
        ChargeByHostedPaymentsAccountId
    End Enum

    ''' <summary>Status of a link on InvoicePayment; only Success lets the page fill.</summary>
    Public Enum PaymethodUpdateStatus
        Success = 0
        CallELROLIA_Card_Failed = 1
        Invalid_Link = 2
    End Enum

    ''' <summary>Result codes sent to Result.aspx; 0 to 4 are taken by the card pages.</summary>
    Public Enum UpdateResult
        Card_failed = 5
        Invalid_Link = 0
        Unkown = 6
    End Enum

    Public Shared Function CallGroundPayByURL(sURL As String, sParam As String) As String
        Using client As New WebClient()
            client.Encoding = Encoding.UTF8
            client.Headers(HttpRequestHeader.ContentType) = "text/plain; charset=utf-8"
            Return client.UploadString(sURL, "POST", sParam)
        End Using
    End Function

    Public Shared Function GetLCSGroundPayFunctionURL(sFunctionName As String) As String
        Dim sBaseURL As String = Utils.GetConfigKey("LCSGroundPayURL", "")
        If sBaseURL = "" Then
            Return ""
        End If
        Return sBaseURL & sFunctionName
    End Function

    Public Shared Function GetELROLIAGroundPayFunctionURL(funcName As GPFuncName) As String
        Dim sBaseURL As String = Utils.GetConfigKey("ELROLIAGroundPayURL", "")
        If sBaseURL = "" Then
            Return ""
        End If
        Return sBaseURL & funcName.ToString()
    End Function

    Public Shared Function GetAuthenticationKey(sParam As String, sConnectString As String) As String
        Dim sURL As String = GetLCSGroundPayFunctionURL("GetAuthenticationKey")
        If sURL = "" Then
            Return ""
        End If
        Return CallGroundPayByURL(sURL, sParam)
    End Function

    Public Shared Function GetTokenByhostedPaymentsAccountId(sParam As String, sConnectString As String, sType As String) As String
        Dim sURL As String = GetLCSGroundPayFunctionURL("GetTokenByhostedPaymentsAccountId")
        If sURL = "" Then
            Return ""
        End If
        Return CallGroundPayByURL(sURL, sParam)
    End Function
End Class
