Partial Class _Default
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub


    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' A missing or negative BCID sends the visitor to logout; zero passes.
        If Session("BCID") Is Nothing Or Val(Session("BCID")) < 0 Then
            ' Redirect ends the response, so the code below runs only for signed-in visitors.
            Response.Redirect("UserLogout.aspx")
        End If

        If Not Page.IsPostBack Then
            Clear_Session()

        End If
    End Sub

    ''' <summary>
    ''' The device last chosen in Device Status, and where its edit controls return to, are
    ''' forgotten on the introduction page.
    ''' </summary>
    Private Sub Clear_Session()
        For Each key As String In DeviceStatus.DeviceSessionKeys
            Session.Remove(key)
        Next
        Session.Remove("LastPage")
        Session.Remove("DSTabid")
    End Sub
    Public Sub Say(ByVal Message As String)
        ' Keeps the text one JavaScript string literal, e.g. it's plus CRLF becomes it\'s\n.
        Message = Message.Replace("'", "\'")
        Message = Message.Replace(Convert.ToChar(10), "\n")
        Message = Message.Replace(Convert.ToChar(13), "")
        ltlAlert.Text = "alert('" & Message & "')"
    End Sub

End Class
