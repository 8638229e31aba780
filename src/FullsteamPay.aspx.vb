' Answers the hosted payment form's token reply, posted by CreateCC.aspx's script: ResponseCode 0
' and the hosted payments account id as TransactionId, or 0 for both codes when none was sent.
Partial Public Class FullsteamPay
    Inherits System.Web.UI.Page

    Private Sub FullsteamPay_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim sAccountId As String = Utils.ObjectToString(Request.Form("hostedPaymentsAccountId"))
        Dim answer As New Newtonsoft.Json.Linq.JObject()
        answer("ResponseCode") = If(IsNumeric(sAccountId), 0, 1)
        answer("TransactionId") = If(IsNumeric(sAccountId), sAccountId, "0")
        Response.ContentType = "application/json"
        Response.Write(answer.ToString(Newtonsoft.Json.Formatting.None))
    End Sub
End Class
