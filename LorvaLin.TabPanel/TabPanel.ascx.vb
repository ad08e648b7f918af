' Builds a row or column of tab links as raw HTML for a user control, and shows or hides the page
' controls that each tab points at by setting their CSS display style. Callers register tabs with
' AddTab, and optionally extra ids with AddAdditionalId, before PreRender. At PreRender the
' additional ids are hidden, the last selected container id is optionally restored from
' SelectedDataContainerId, and InstallTabs writes the markup and shows the selected tab's
' container. Tab and additional container ids are also kept in the ContainerIdList and AddtlIdList
' values as pipe-terminated strings. TabItem holds each tab's caption, container id and optional
' link.
Option Strict On
Option Explicit On

Imports System.Collections
Imports System.ComponentModel
Imports System.Drawing
Imports System.Web
Imports System.Web.Security
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports System.Resources


Public Class TabPanel
    Inherits System.Web.UI.UserControl


    Protected divTabs As HtmlContainerControl

    ' a collection of tabs
    Private SelectedTab As Integer = -1
    ''' <summary>
    ''' Holds TabItem objects in the order they were added; a tab's position here is the index that
    ''' TabSelected uses.
    ''' </summary>
    Private Tabs As New ArrayList
    Private Containers As New ArrayList
    ''' <summary>
    ''' Ids of extra page controls that are hidden at every PreRender and shown only when the Show
    ''' All tab is the selected one.
    ''' </summary>
    Private AdditionalIds As New ArrayList
    ''' <summary>
    ''' Container id reserved for the Show All tab; when the stored selected id equals it,
    ''' InstallTabs shows every container.
    ''' </summary>
    Private SHOWALLID As String = "ShowAll"
    ''' <summary>
    ''' Prefix for each rendered anchor id, so a tab for container "x" gets the id "tabx".
    ''' </summary>
    Private TabIdPrefix As String = "tab"
    Private iPanelWidth As Integer
    Private IsHorizontal As Boolean = True
    Private bMaintainLastTab As Boolean = True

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
    Public Property TabSelected() As Integer
        Get
            Return SelectedTab
        End Get
        Set(ByVal Value As Integer)
            ' Only indexes 1 to Count-1 are stored along with their container id; 0, negative and
            ' out-of-range values all fall back to tab 0 without touching SelectedDataContainerId.
            ' With three tabs, setting 2 stores tab 2's id, while setting 5 selects tab 0.
            If Value > 0 And Value < Tabs.Count Then
                SelectedTab = Value
                ' need to save the selected container in the hidden variable as we are in POST mode and want to restore the selected container
                Dim t As TabItem = CType(Tabs(Value), TabItem)
                SelectedDataContainerId.Value = t.ContainerId
            Else
                SelectedTab = 0
            End If
        End Set
    End Property


    Public Property PanelWidth() As Integer
        Get
            Return iPanelWidth
        End Get
        Set(ByVal Value As Integer)
            iPanelWidth = Value
            ' The width is applied to the displayTabs style at once; InstallTabs also reuses it
            ' for each vertical tab's div and anchor.
            displayTabs.Style.Add("width", iPanelWidth.ToString)
        End Set
    End Property


    Public Property displayTabsHorizontally() As Boolean
        Get
            Return IsHorizontal
        End Get
        Set(ByVal Value As Boolean)
            IsHorizontal = Value
        End Set
    End Property

    ' <summary>
    ' When this property is true we will maintain the last selected tab, when false we will show the first tab on screen
    ' </summary>
    Public Property MaintainLastSelectedTab() As Boolean
        Get
            Return bMaintainLastTab
        End Get
        Set(ByVal value As Boolean)
            bMaintainLastTab = value
        End Set
    End Property

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        ' Additional items are hidden before InstallTabs runs, so that a selected Show All tab can
        ' make them visible again afterwards.
        HideAdditionalItems()
        ' Works out the index again from the stored container id rather than keeping the index
        ' itself; an empty or unmatched id selects tab 0.
        If bMaintainLastTab Then SetSelectedTabByContainerId(SelectedDataContainerId.Value)

        ' Build the html here
        InstallTabs()
    End Sub

    Public Function HasTabs() As Boolean
        Return (Tabs.Count > 0)
    End Function

    ' Loops through all the tabs we have stored, and sets the tab to selected
    Public Sub SetSelectedTabByContainerId(ByVal id As String)
        Dim i As Integer
        ' Resetting first means an empty or unmatched id leaves tab 0 selected and the stored id
        ' empty. id must not be Nothing, since Equals is called on it. Both sides are trimmed, and
        ' if ids repeat the first matching tab wins.
        TabSelected = 0
        SelectedDataContainerId.Value = ""
        If Not id.Equals("") Then
            For i = 0 To Tabs.Count - 1
                Dim t As TabItem = CType(Tabs(i), TabItem)
                If t.ContainerId.Trim.Equals(id.Trim) Then
                    TabSelected = i
                    SelectedDataContainerId.Value = t.ContainerId.Trim
                    Exit For
                End If
            Next
        End If
    End Sub

    Public Function getSelectedContainerId() As String
        Return SelectedDataContainerId.Value
    End Function

    'Adds a new tab to the container
    Public Sub AddTab(ByVal Text As String, ByVal ContainerId As String, ByVal Link As String)
        Dim t As New TabItem(Text, ContainerId, Link)
        Tabs.Add(t)
        ' Builds a pipe-terminated list in the order tabs are added; adding "a" then "b" gives
        ' "a|b|". Duplicates are kept.
        ContainerIdList.Value = ContainerIdList.Value & ContainerId & "|"
    End Sub

    Public Sub ClearTabs()
        Tabs.Clear()
        AdditionalIds.Clear()
        ' Assigns the field directly and bypasses the TabSelected setter, so
        ' SelectedDataContainerId keeps its earlier value.
        SelectedTab = 0
        ContainerIdList.Value = ""
        ' InstallTabs appends to this markup, so it must be emptied here before tabs are rebuilt
        ' on the same control.
        displayTabs.InnerHtml = ""
        AddtlIdList.Value = ""
    End Sub

    ' Allows additional custom ids to be added that will be toggled with the Tabs clicks
    Public Sub AddAdditionalId(ByVal id As String)
        AddtlIdList.Value &= id & "|"
        AdditionalIds.Add(id)
    End Sub

    Public Sub ClearAdditionalIds()
        AddtlIdList.Value = ""
        AdditionalIds.Clear()
    End Sub

    Public Sub AddShowAllTab()
        ' Because this link is not empty, InstallTabs uses it as the href as it stands instead of
        ' the tabSelect call.
        AddTab("Show All", SHOWALLID, "javascript: ShowAll(""" & Me.ID & """,""ShowAll"")")
    End Sub

#Region " render "

    ''' <summary>
    ''' Only the selected tab's container is made visible here; this method does not hide the other
    ''' containers.
    ''' </summary>
    Private Sub InstallTabs()
        Dim total As Integer = Tabs.Count
        Dim html As String = ""
        If total > 0 Then
            Dim i As Integer
            For i = 0 To total - 1
                Dim t As TabItem = CType(Tabs(i), TabItem)
                If IsHorizontal Then
                    html &= "<span>"
                Else
                    html &= "<div style='width:" & iPanelWidth.ToString() & ";'  >"
                End If

                ' A Link that is Nothing or empty falls to the second branch, whose href calls
                ' tabSelect with this control's ID and the container id.
                If t.Link <> "" And Not t.Link Is Nothing Then
                    If TabSelected = i Then 'togle selected status
                        html &= "<a  class='SelectedTab' href= '" & t.Link & "' id=" & TabIdPrefix & t.ContainerId
                        If Not IsHorizontal Then html &= " style='width:" & iPanelWidth.ToString() & ";' "
                        html &= " >" & t.TabText & "</a>"
                        ShowSelectedContainer(t.ContainerId, True)
                    Else
                        html &= "<a class='UnSelectedTab' href= '" & t.Link & "' id=" & TabIdPrefix & t.ContainerId
                        If Not IsHorizontal Then html &= " style='width:" & iPanelWidth.ToString() & ";' "
                        html &= " >" & t.TabText & "</a>"
                    End If

                Else
                    If TabSelected = i Then
                        html &= "<a  class=' SelectedTab ' href=javascript:tabSelect('" & Me.ID & "','" & t.ContainerId & "') id=" & TabIdPrefix & t.ContainerId
                        If Not IsHorizontal Then html &= " style='width:" & iPanelWidth.ToString() & ";' "
                        html &= " >" & t.TabText & "</a>"
                        ShowSelectedContainer(t.ContainerId, True)
                    Else
                        html &= "<a  class=' UnSelectedTab ' href=javascript:tabSelect('" & Me.ID & "','" & t.ContainerId & "') id=" & TabIdPrefix & t.ContainerId
                        If Not IsHorizontal Then html &= " style='width:" & iPanelWidth.ToString() & ";' "
                        html &= " >" & t.TabText & "</a>"
                    End If
                End If
                If IsHorizontal Then
                    html &= "</span>"
                Else
                    html &= "</div>"
                End If
            Next
            displayTabs.InnerHtml &= html
            ' Runs after the loop, so it widens the single selected container to every tab
            ' container plus the additional ids.
            If SelectedDataContainerId.Value = SHOWALLID Then displayAllDataContainers()
        End If
    End Sub

#End Region

    Private Sub displayAllDataContainers()
        Dim total As Integer = Tabs.Count
        Dim html As String = ""
        Dim i As Integer
        If total > 0 Then
            For i = 0 To total - 1
                Dim t As TabItem = CType(Tabs(i), TabItem)
                ' Also looks up the Show All tab's own id, which ShowSelectedContainer skips if no
                ' control has it.
                ShowSelectedContainer(t.ContainerId, True)
            Next
        End If
        For i = 0 To AdditionalIds.Count - 1
            Dim s As String = CStr(AdditionalIds(i))
            ShowSelectedContainer(s, True)
        Next
    End Sub

    Private Sub HideAdditionalItems()
        Dim i As Integer
        For i = 0 To AdditionalIds.Count - 1
            Dim s As String = CStr(AdditionalIds(i))
            ShowSelectedContainer(s, False)
        Next
    End Sub


    Private Sub ShowSelectedContainer(ByVal containerId As String, ByVal makeVisible As Boolean)
        Dim webctrl As Control
        ' We get a html element on this page
        webctrl = Me.Page.FindControl(containerId)
        ' Visibility is switched through the CSS display style rather than Visible, so hidden
        ' containers are still rendered to the page.
        If TypeOf webctrl Is HtmlTable Then
            Dim c As HtmlTable = CType(webctrl, HtmlTable)
            If makeVisible Then
                c.Style.Item("display") = "block"
            Else
                c.Style.Item("display") = "none"
            End If
        ElseIf TypeOf webctrl Is HtmlContainerControl Then
            Dim c As HtmlContainerControl = CType(webctrl, HtmlContainerControl)
            If makeVisible Then
                c.Style.Item("display") = "block"
            Else
                c.Style.Item("display") = "none"
            End If
        ElseIf TypeOf webctrl Is Panel Then
            Dim c As Panel = CType(webctrl, Panel)
            If makeVisible Then
                c.Style.Item("display") = "block"
            Else
                c.Style.Item("display") = "none"
            End If
        End If
    End Sub


End Class


' Storage class for the tabs
Public Class TabItem
    Private sTabText As String
    Private sContainerId As String
    Private sLink As String = ""

    Public Property TabText() As String
        Get
            Return sTabText
        End Get
        Set(ByVal Value As String)
            sTabText = Value
        End Set
    End Property


    Public Property ContainerId() As String
        Get
            Return sContainerId
        End Get
        Set(ByVal Value As String)
            sContainerId = Value
        End Set
    End Property

    Public Property Link() As String
        Get
            Return sLink
        End Get
        Set(ByVal Value As String)
            sLink = Value
        End Set
    End Property

    Public Sub New(ByVal Text As String, ByVal ContainerId As String, ByVal Link As String)
        TabText = Text
        ' Only TabText goes through its property. The container id and link are set on the fields
        ' directly, which has the same result because their setters only assign.
        sContainerId = ContainerId
        sLink = Link
    End Sub

End Class
