' Stand-in for the back office that emails the links, which is not here. It prints the URL of a
' link, its Info value made by the site's own ProjectTools.Encrypt from the fields joined by
' "[[!]]". For CreateCC and InvoicePayment the current time goes in as the ticket date after the
' third field. The site's address comes from SITE_URL (default http://127.0.0.1:8080/).
' Usage: mono LinkSender.exe CreateCC <trip> <customer> <custcode> <request> [type] [entity] [lctype]
'        mono LinkSender.exe InvoicePayment <trip> <customer> <custcode>
'        mono LinkSender.exe UpdateCC <custcode> <type> <customer or company or billing account> <token>
Module LinkSender
    Function Main(args() As String) As Integer
        If args.Length < 2 Then
            Console.Error.WriteLine("usage: LinkSender.exe CreateCC|InvoicePayment|UpdateCC field...")
            Return 1
        End If
        Dim fields As New List(Of String)(args.Skip(1))
        If args(0) <> "UpdateCC" Then
            fields.Insert(Math.Min(3, fields.Count), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
        End If
        Dim sSite As String = If(Environment.GetEnvironmentVariable("SITE_URL"), "http://127.0.0.1:8080/")
        Dim sName As String = If(args(0) = "UpdateCC", "info", "Info")
        Console.WriteLine($"{sSite}{args(0)}.aspx?{sName}={ProjectTools.Encrypt(String.Join("[[!]]", fields))}")
        Return 0
    End Function
End Module
