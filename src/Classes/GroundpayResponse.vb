''' <summary>
''' The JSON reply of the payment API, read with Newtonsoft.Json by the pages.
''' </summary>
Public Class GroundpayResponse
    Public Property isSuccessful As Boolean
    Public Property token As String
    Public Property accountDetails As GroundpayAccountDetails
    Public Property responseDetails As List(Of GroundpayResponseDetail)
End Class

Public Class GroundpayAccountDetails
    Public Property paymentMethod As String
    Public Property cardBIN As String
    Public Property paymentAccountLast4 As String
    Public Property nameOnAccount As String
    Public Property expirationMonth As String
    Public Property expirationYear As String
End Class

Public Class GroundpayResponseDetail
    Public Property message As String
End Class
