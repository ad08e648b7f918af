Partial Class Login
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Signs in through 7810PCLogin.dll in the site's bin folder. On success the session holds the
    ''' user id, name, level list and connection string, and the forms ticket carries the client
    ''' address that Global.Application_AuthenticateRequest checks.
    ''' </summary>
    Private Sub btnLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim userID As Double
        Dim UserLevel As Integer
        Dim Name As String = txtUserName.Text.Trim

        If Name = "" Then
            lblMessage.Text = "Please enter your user name."
            Exit Sub
        End If

        If Common_Code.VerifyLoginDynamic(Name, txtPassword.Text, userID, UserLevel) = 0 Then
            Session("BCID") = userID
            Session("UserName") = Name
            Session("AuthLevel") = "," & UserLevel & ","
            Session("glbConnection") = ConfigurationManager.ConnectionStrings("glbConnection").ConnectionString

            Dim ticket As New FormsAuthenticationTicket(1, Name, Now, Now.AddMinutes(30), False, Request.UserHostAddress)
            Response.Cookies.Add(New HttpCookie(FormsAuthentication.FormsCookieName, FormsAuthentication.Encrypt(ticket)))
            Response.Redirect("Default.aspx")
        Else
            lblMessage.Text = "The user name or password is wrong."
        End If
    End Sub

End Class
