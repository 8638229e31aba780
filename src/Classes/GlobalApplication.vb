''' <summary>Reads the log4net section of web.config when the site starts.</summary>
Public Class GlobalApplication
    Inherits HttpApplication

    Protected Sub Application_Start(sender As Object, e As EventArgs)
        log4net.Config.XmlConfigurator.Configure()
    End Sub
End Class
