Public Class Utils

    Public Shared Function ObjectToString(value As Object) As String
        If value Is Nothing OrElse IsDBNull(value) Then
            Return ""
        End If
        Return value.ToString()
    End Function

    Public Shared Function ObjectToDec(value As Object) As Decimal
        If value Is Nothing OrElse IsDBNull(value) OrElse Not IsNumeric(value) Then
            Return 0
        End If
        Return CDec(value)
    End Function

    Public Shared Function GetConfigKey(sKey As String, sDefault As String) As String
        Dim sValue As String = ConfigurationManager.AppSettings(sKey)
        If String.IsNullOrEmpty(sValue) Then
            Return sDefault
        End If
        Return sValue
    End Function

    ''' <summary>
    ''' Maps the card type the payment API reports to the pay method codes that UpdateCC's
    ''' LoadImageForCC reads: 1 American Express, 2 MasterCard, 3 Visa, 6 Discover, 10 Diners Club,
    ''' 12 JCB; any other type gives 0.
    ''' </summary>
    Public Shared Function GetPaymentMethodByCardType(sCardType As String) As Integer
        Select Case ObjectToString(sCardType).Replace(" ", "").ToUpper()
            Case "AMEX", "AMERICANEXPRESS"
                Return 1
            Case "MC", "MASTERCARD"
                Return 2
            Case "VISA"
                Return 3
            Case "DISCOVER"
                Return 6
            Case "DINERS", "DINERSCLUB"
                Return 10
            Case "JCB"
                Return 12
            Case Else
                Return 0
        End Select
    End Function

    Public Shared Function EscQuote(sText As String) As String
        Return ObjectToString(sText).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Replaces every character but the last iVisible with "X"; a negative iVisible keeps the last
    ''' four, so "4111XXX1111" gives "XXXXXXX1111".
    ''' </summary>
    Public Shared Function HideCardNumber(sCardNumber As String, iVisible As Integer) As String
        Dim sNumber As String = ObjectToString(sCardNumber)
        If iVisible < 0 Then
            iVisible = 4
        End If
        If sNumber.Length <= iVisible Then
            Return sNumber
        End If
        Return New String("X"c, sNumber.Length - iVisible) & Right(sNumber, iVisible)
    End Function
End Class
