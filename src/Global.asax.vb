' Stand-in for the hospital program's sign-in, which this screen is cut out of: each new session gets
' the values that the sign-in sets (OutletCode, HoCode, UserCode, UserName) from appSettings in Web.config.
Imports System.Configuration
Imports System.Web

Public Class Global_asax
    Inherits HttpApplication

    Protected Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        For Each key As String In {"OutletCode", "HoCode", "UserCode", "UserName"}
            Session(key) = ConfigurationManager.AppSettings(key)
        Next
    End Sub
End Class
