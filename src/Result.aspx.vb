' Where every page ends: the encrypted result value is "code[!]result[!]method[!]token[!]" (or, for
' customer 0, CreateCC's longer card string, whose second field is the result too); the page shows
' the message for the result code.
Partial Public Class Result
    Inherits System.Web.UI.Page

    Protected WithEvents divResult As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Private Sub Result_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim aResult() As String = Split(ProjectTools.Decrypt(Request.QueryString("result")), "[!]")
        Dim iResult As Integer = -1
        If aResult.Length > 1 AndAlso IsNumeric(aResult(1)) Then
            iResult = CInt(aResult(1))
        End If
        divResult.InnerText = GetResultMessage(iResult)
    End Sub

    Public Shared Function GetResultMessage(iResult As Integer) As String
        Select Case iResult
            Case 0
                Return "Your link is invalid or has expired."
            Case 1
                Return "Your credit card has been saved. Thank you."
            Case 2
                Return "This request has already been completed: your credit card was saved before."
            Case 3
                Return "This request has already been closed."
            Case 4
                Return "Your credit card has been updated. Thank you."
            Case GroundPayAPI.UpdateResult.Card_failed
                Return "Your credit card could not be processed."
            Case Else
                Return "Something went wrong. Please contact us."
        End Select
    End Function
End Class
