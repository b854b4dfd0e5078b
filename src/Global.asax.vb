Public Class Global_asax
    Inherits HttpApplication
    ' Stands in for the program's login: the session takes the hospital code from Web.config.
    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        Session("HoCode") = Configuration.ConfigurationManager.AppSettings("HoCode")
    End Sub
End Class
