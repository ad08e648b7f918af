Imports System
Imports System.ComponentModel
Imports System.Web
Imports System.Web.SessionState
Imports System.Security
Imports System.Security.Principal
Imports System.Web.Security
Imports System.IO

Public Class [Global]
    Inherits System.Web.HttpApplication

#Region " Component Designer Generated Code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub

#End Region

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        'Fires when the application is started
    End Sub

    Sub Session_Start(ByVal sender As Object, ByVal e As EventArgs)
        'Fires when the session is started

    End Sub

    ''' <summary>
    ''' A backslash in the URL path ends the request as not found. So does a physical path that
    ''' GetFullPath normalises to something else, such as one containing "..". Or evaluates both
    ''' tests, so GetFullPath runs on every request.
    ''' </summary>
    Sub Application_BeginRequest(ByVal sender As Object, ByVal e As EventArgs)
        'Fires at the beginning of each request
        If (Request.Path.IndexOf("\"c) >= 0 Or _
            (System.IO.Path.GetFullPath(Request.PhysicalPath) <> _
                Request.PhysicalPath)) Then
            Throw New HttpException(404, "Not Found")
        End If
    End Sub

    ''' <summary>
    ''' The login is expected to store the client address in the ticket's UserData. The cast assumes
    ''' forms authentication; any other identity type throws InvalidCastException here.
    ''' </summary>
    Protected Sub Application_AuthenticateRequest(ByVal sender As Object, _
     ByVal e As EventArgs)
        'check if request is authenticated 
        If Request.IsAuthenticated Then

            'check user's host address
            '  - this prevents a XSS attack
            If CType(User.Identity, FormsIdentity).Ticket.UserData <> _
                Request.UserHostAddress.ToString() Then
                ' An empty name makes IsAuthenticated false, so the rest of this request runs as
                ' anonymous with no roles. The cookie itself stays in place and is checked again
                ' on each request.
                Dim identity As New GenericIdentity("", "")

                Dim roles As String() = New String() {}
                Context.User = New GenericPrincipal(identity, roles)

            End If

        End If
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        'Fires when an error occurs
    End Sub

    Sub Session_End(ByVal sender As Object, ByVal e As EventArgs)
        'Fires when the session ends
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        'Fires when the application ends
    End Sub

End Class
