' Builds the navigation menu on each request by collecting Common_Code.MenuItem entries in display
' order and binding them to MenuSections at the end of Page_Load. Introduction and Logout are
' always added. The four entries between them are added only when Common_Code.Authorization
' accepts the session's AuthLevel against level 1. An entry whose page name appears in the
' lowercased request URL is built in its selected form.
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

Partial Public Class Menu
    Inherits System.Web.UI.UserControl

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Runs on the control's Init event, before Page_Load. InitializeComponent has an empty body,
    ''' so this step changes nothing.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim neweitem As Common_Code.MenuItem
        Dim AllowedMenu As Boolean
        ' The list is rebuilt from nothing on every load, postbacks included, so it always
        ' reflects the current URL and session.
        Dim ConstantMenu As New ArrayList

        ' InStr returns a 1-based position, or 0 when the text is absent, so "> 1" holds only for
        ' a match after the first character. An absolute URL starts with its scheme, so any real
        ' match qualifies.
        If (InStr(Request.Url.ToString().ToLower, "tornezodirect/default.aspx") > 1) Then
            ' The current page's entry gets a leading "&gt;", which shows as ">", and the
            ' LFnavHDsel class instead of LFnavHD. Keep the other arguments the same in both
            ' branches.
            neweitem = New Common_Code.MenuItem("_self", "&gt;Introduction", "Default.aspx", "/LorvaLin/images/Nothing.gif", "Welcome page to TorneZo Direct Private", "LFnavHDsel")
            ConstantMenu.Add(neweitem)
        Else
            neweitem = New Common_Code.MenuItem("_self", "Introduction", "Default.aspx", "/LorvaLin/images/Nothing.gif", "Welcome page to TorneZo Direct Private", "LFnavHD")
            ConstantMenu.Add(neweitem)
        End If

        'Device Status Menu
        AllowedMenu = Common_Code.Authorization(Session("AuthLevel"), 1)
        ' Each guarded section repeats the Authorization call with the same arguments, so changing
        ' one section's level affects only that entry.
        If AllowedMenu Then
            'Devices Menu
            If (InStr(Request.Url.ToString().ToLower, "devicestatus.aspx") > 1) Then
                neweitem = New Common_Code.MenuItem("_self", "&gt;Device Status", "DeviceStatus.aspx", "/LorvaLin/images/Nothing.gif", "Device Status/Command page", "LFnavHDsel")
                ConstantMenu.Add(neweitem)
            Else
                neweitem = New Common_Code.MenuItem("_self", "Device Status", "DeviceStatus.aspx", "/LorvaLin/images/Nothing.gif", "Device Status/Command page", "LFnavHD")
                ConstantMenu.Add(neweitem)
            End If
        End If

        'Accounts
        AllowedMenu = Common_Code.Authorization(Session("AuthLevel"), 1)
        If AllowedMenu Then
            If (InStr(Request.Url.ToString().ToLower, "accounts.aspx") > 1) Then
                neweitem = New Common_Code.MenuItem("_self", "&gt;View Accounts", "Accounts.aspx", "/LorvaLin/images/Nothing.gif", "View Registered Accounts", "LFnavHDsel")
                ConstantMenu.Add(neweitem)
            Else
                neweitem = New Common_Code.MenuItem("_self", "View Accounts", "Accounts.aspx", "/LorvaLin/images/Nothing.gif", "View Registered Accounts", "LFnavHD")
                ConstantMenu.Add(neweitem)
            End If
        End If

        'Sites Menu Receivers
        AllowedMenu = Common_Code.Authorization(Session("AuthLevel"), 1)
        If AllowedMenu Then
            ' The query text must match exactly after lowercasing. For
            ' ".../Sites.aspx?Recv_Super=0" the test finds "sites.aspx?recv_super=0", but with
            ' another parameter first, as in "?x=1&Recv_Super=0", the entry keeps its plain form.
            If (InStr(Request.Url.ToString().ToLower, "sites.aspx?recv_super=0") > 1) Then
                neweitem = New Common_Code.MenuItem("_self", "&gt;View Receivers", "Sites.aspx?Recv_Super=0", "/LorvaLin/images/Nothing.gif", "View Receivers page", "LFnavHDsel")
                ConstantMenu.Add(neweitem)
            Else
                neweitem = New Common_Code.MenuItem("_self", "View Receivers", "Sites.aspx?Recv_Super=0", "/LorvaLin/images/Nothing.gif", "View Receivers page", "LFnavHD")
                ConstantMenu.Add(neweitem)
            End If
        End If

        'Sites Menu Supervisor
        AllowedMenu = Common_Code.Authorization(Session("AuthLevel"), 1)
        If AllowedMenu Then
            If (InStr(Request.Url.ToString().ToLower, "sites.aspx?recv_super=1") > 1) Then
                neweitem = New Common_Code.MenuItem("_self", "&gt;View Supervisors", "Sites.aspx?Recv_Super=1", "/LorvaLin/images/Nothing.gif", "View Supervisors page", "LFnavHDsel")
                ConstantMenu.Add(neweitem)
            Else
                neweitem = New Common_Code.MenuItem("_self", "View Supervisors", "Sites.aspx?Recv_Super=1", "/LorvaLin/images/Nothing.gif", "View Supervisors page", "LFnavHD")
                ConstantMenu.Add(neweitem)
            End If
        End If

        'Logout
        neweitem = New Common_Code.MenuItem("_self", "Logout", "UserLogout.aspx", "/LorvaLin/images/Nothing.gif", "Logout from TorneZo Direct Private page", "LFnavHD")
        ' Logout is appended with no Authorization check and never in the selected form, so every
        ' user sees it, always last.
        ConstantMenu.Add(neweitem)

        ' The list binds in insertion order, so the order of the sections above is the binding
        ' order. DataBind must follow this assignment for the new list to render.
        MenuSections.DataSource = ConstantMenu
        MenuSections.DataBind()
    End Sub
End Class
