''' <summary>
''' Stores the registration and change-password page paths in application state at startup.
''' </summary>
Public Class GlobalApplication
    Inherits System.Web.HttpApplication

    Sub Application_Start(sender As Object, e As EventArgs)
        Application("RegisterURL") = "~/Register.aspx"
        Application("ChgPwdURL") = "~/ChangePassword.aspx"
    End Sub

End Class
