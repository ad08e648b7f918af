Public Class UserLogout
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Ends the forms sign-in and the session, then returns to the sign-in page.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        FormsAuthentication.SignOut()
        Session.Abandon()
        Response.Redirect("Login.aspx")
    End Sub

End Class
