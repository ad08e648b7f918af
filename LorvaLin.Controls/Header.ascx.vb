' Shows the signed-in user's name from session state and exposes its notes label and header link
' so a hosting page can set text, colour and visibility. The notes properties read and write the
' lNotes label directly, so their changes take effect at once. ShowUsername is only stored, and
' Page_Load reads it on each load, so a host must set it before the Load event for it to apply.
Partial Public Class Header
    Inherits System.Web.UI.UserControl
    Private bShowUsername As Boolean = True
    Private bShowNotes As Boolean = True
    Private sNotesColor As String = "lightgrey"

    Public Property ShowUsername() As Boolean
        Get
            Return bShowUsername
        End Get
        Set(ByVal value As Boolean)
            bShowUsername = value
        End Set
    End Property
    ''' <summary>
    ''' Replacing this label changes which control NotesText, NotesColor and ShowNotes act on;
    ''' setting it to Nothing makes those properties throw.
    ''' </summary>
    Public Property Notes() As System.Web.UI.WebControls.Label
        Get
            Return lNotes
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.Label)
            lNotes = Value
        End Set
    End Property
    Public Property NotesText() As String
        Get
            Return lNotes.Text
        End Get
        Set(ByVal Value As String)
            lNotes.Text = Value
        End Set
    End Property

    Public Property NotesColor() As System.Drawing.Color
        Get
            Return lNotes.ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            lNotes.ForeColor = Value
        End Set
    End Property

    Public Property ShowNotes() As Boolean
        Get
            Return lNotes.Visible
        End Get
        Set(ByVal Value As Boolean)
            lNotes.Visible = Value
        End Set
    End Property

    Public Property Link() As System.Web.UI.WebControls.HyperLink
        Get
            Return HeaderLink
        End Get
        Set(ByVal Value As System.Web.UI.WebControls.HyperLink)
            HeaderLink = Value
        End Set
    End Property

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
        ' With no name in session, the span stays hidden whatever ShowUsername says.
        If Session("UserName") Is Nothing Then
            UsernameSpan.Visible = False
        Else
            If ShowUsername Then
                UsernameSpan.Visible = True
                ' A session value of "admin" displays as "admin.".
                username.Text = Session("UserName") & "."
            Else
                UsernameSpan.Visible = False
            End If
        End If
    End Sub
End Class
