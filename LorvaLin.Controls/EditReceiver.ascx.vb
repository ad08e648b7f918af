' Shows and edits the stored configuration of a 7810PC receiver or supervisor device inside an
' ASP.NET user control. On the first request, Page_Load calls GetSubscriberInfo7810, which reads
' the device configuration and fills, enables or hides the form rows based on the enterprise mode,
' the device type, the direct mode and the automation setting. Postback handlers keep dependent
' controls consistent: the automation choice, the pair of role dropdowns and the "specify IP"
' checkboxes. btnUpdate_Click checks the IP fields that are in use, and then UpdateReceiverInfo
' copies every control into a ClassSubscriberInfo and sends it, using keys that were saved in
' ViewState at load time. Session values for the city, CS, subscriber, device type, connection
' string and IDs are read throughout, and btnExit_Click routes back according to Session
' "LastPage".
Imports System.Math
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class EditReceiver
    Inherits System.Web.UI.UserControl

    ''' <summary>
    ''' Row indexes into ReceiverDetailsTable, used with Rows(index) to hide whole sections, so they
    ''' must match the row order of that table in the markup.
    ''' </summary>
    Const RD_SUBGRP As Short = 0
    Const RD_AUTO As Short = 1
    Const RD_ROLES As Short = 2
    Const RD_NETWORK As Short = 3
    Const RD_ANIPLAN As Short = 4
    Const RD_EXIT As Short = 5

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' btnUpdate is made visible on every request, whatever state the loaded data left it in.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
        Me.btnUpdate.Visible = True

        ' Controls are filled only on the first request. On postbacks, view state carries the
        ' user's edits, and reloading here would reset them to stored values before the click
        ' handlers read them.
        If Not Page.IsPostBack Then

            ' In VB string comparison, a missing session item compares equal to "", so a missing
            ' key also skips loading and the form keeps its markup values.
            If (Session.Item("s_City") <> "") And (Session.Item("s_CS") <> "") And (Session.Item("s_Subscriber") <> "") Then
                ' Only these two device types are loaded. The "Receiver" type gets the roles,
                ' network and plan sections, and "Supervisor" has them hidden in
                ' GetSubscriberInfo7810.
                If (Session.Item("s_DeviceType") = "7810PC Receiver") Or (Session.Item("s_DeviceType") = "7810PC Supervisor") Then
                    GetSubscriberInfo7810()
                End If

            End If

        End If

        ' The hidden TabId field carries the tab id into btnExit_Click, which builds the return
        ' URL from it.
        Me.TabId.Value = Request.QueryString.Item("tabid")

        ' When DSTabid is set it replaces the query-string value; otherwise that value stays.
        If Session("DSTabid") IsNot Nothing Then
            Me.TabId.Value = CType(Session.Item("DSTabid"), String)
        End If

    End Sub

    ''' <summary>
    ''' Role value 1 forces supervision on and locks the checkbox. Any other role only unlocks it
    ''' and keeps its current checked state. Both role handlers call this after changing
    ''' DropDownPCSMode.
    ''' </summary>
    Private Sub UpdateRolesControls()
        'only allow supervision options for 1 PC device
        If DropDownPCSMode.SelectedValue = 1 Then
            chkSupportSupervision.Checked = True
            chkSupportSupervision.Enabled = False ' cannot unset for primary role
        Else
            chkSupportSupervision.Enabled = True
        End If
    End Sub

    'Get the subscribers directory information for backward compatibility 
    '(i.e. the new directory items)
    Public Sub GetSubscriberInfo7810()
 
        ' Declared Boolean but assigned 1 or 0 below; 1 converts to True and 0 to False.
        Dim displayMonitor As Boolean

        Dim SubInfoToUse As ClassSubscriberInfo

        Try

            ' Reads the stored receiver configuration using the city, CS and subscriber session
            ' keys and the connection string held in session.
            SubInfoToUse = ClassSubscriberFunctions.GetReceiverInfo7810PC(CType(Session.Item("s_City"), String), _
             CType(Session.Item("s_CS"), String), _
             CType(Session.Item("s_Subscriber"), String), _
             CType(Session.Item("glbConnection"), String), _
             True, _
             CType(Session.Item("s_DeviceType"), String))

            ' When no info comes back, every control keeps its markup state, but the account label
            ' below is still built from session.
            If SubInfoToUse IsNot Nothing Then
                'store off keys for passthrough function we do not display
                ' Kept in the view state, so that an Update posted back later still has them.
                ViewState("Key_City") = SubInfoToUse.Key_City
                ViewState("Key_CS") = SubInfoToUse.Key_CS
                ViewState("Key_Sub") = SubInfoToUse.Key_Sub

                'Determine monitor mode from config file
                If SubInfoToUse.Configuration.Monitor = 1 Then
                    displayMonitor = 1
                Else
                    displayMonitor = 0
                End If
                ' Saved for DropdownAuto_SelectedIndexChanged, which runs on a later postback when
                ' this local variable no longer exists. There, a missing entry reads as False.
                ViewState("Monitor") = displayMonitor

                ' In ten-digit mode the receiver/group row is hidden and its text boxes stay
                ' unfilled. UpdateReceiverInfo still sends whatever txtEditRecv and txtEditGroup
                ' hold.
                If Common_Code.GetEnterpriseModeFromRegistry = Common_Code.ENT_TEN_DIGIT Then
                    ReceiverDetailsTable.Rows(RD_SUBGRP).Visible = False

                Else
                    ReceiverDetailsTable.Rows(RD_SUBGRP).Visible = True
                    txtEditRecv.Text = SubInfoToUse.ReceiverNumber
                    ' Receiver and group numbers are displayed read-only, so the update sends them
                    ' back unchanged.
                    txtEditRecv.Enabled = False

                    txtEditGroup.Text = SubInfoToUse.GroupNumber
                    txtEditGroup.Enabled = False
                End If

                txtAutoIPPort.Text = SubInfoToUse.Configuration.AutoIPPort

                txtAutoIPIP.Text = SubInfoToUse.Configuration.AutoIPAddress

                'Cannot select manual when in monitor mode
                If displayMonitor Then
                    ' The item is disabled before the stored value is selected, which keeps it out
                    ' of the list the user can pick from.
                    DropdownAuto.Items(0).Enabled = False
                End If

                ' The branch below tests SelectedIndex rather than the value. Index 2 is direct
                ' connect and index 1 is auto connect, the same positions
                ' DropdownAuto_SelectedIndexChanged uses, so the list order in markup must not
                ' change.
                DropdownAuto.SelectedValue = SubInfoToUse.Configuration.Automation

                ' Everything starts disabled and each automation branch re-enables its own
                ' controls. Index 0 leaves all of them off. The same pattern is repeated in
                ' DropdownAuto_SelectedIndexChanged, and the two must stay in step.
                txtAutoIPPort.Enabled = False 'disable this dropdown
                txtAutoIPIP.Enabled = False
                chkSpecifyAutoIP.Enabled = False
                DropDownBaudRate.Enabled = False

                chkFailToManual.Enabled = False
                If DropdownAuto.SelectedIndex = 2 Then
                    DropDownBaudRate.Enabled = True
                    ' The expression evaluates to Not displayMonitor. Not False is True (-1), and
                    ' 1 And -1 is 1, which is True. Not True is 0, and 1 And 0 is False.
                    chkFailToManual.Enabled = 1 And Not displayMonitor  ' not if monitor
                    chkSpecifyAutoIP.Enabled = False

                ElseIf DropdownAuto.SelectedIndex = 1 Then
                    txtAutoIPPort.Enabled = True
                    chkSpecifyAutoIP.Enabled = True
                    chkFailToManual.Enabled = 1 And Not displayMonitor  ' not if monitor

                    If (SubInfoToUse.Configuration.AutoIPAddress = "0.0.0.0") Or (SubInfoToUse.Configuration.AutoIPAddress = "") Then
                        chkSpecifyAutoIP.Checked = False
                        txtAutoIPIP.Enabled = False
                        txtAutoIPIP.Text = ""
                    Else
                        chkSpecifyAutoIP.Checked = True
                        txtAutoIPIP.Text = SubInfoToUse.Configuration.AutoIPAddress
                        txtAutoIPIP.Enabled = True
                    End If

                End If
                ' Each label's enabled state is copied from its control so that the label greys
                ' out together with the input.
                lblAutoIPIP.Enabled = txtAutoIPIP.Enabled
                lblAutoIPPort.Enabled = txtAutoIPPort.Enabled
                lblBaudRate.Enabled = DropDownBaudRate.Enabled

                ' The mode is read from the registry again for each check. In ten-digit mode the
                ' report format is fixed at 2 and the stored value is not shown, so an update
                ' sends 2.
                If Common_Code.GetEnterpriseModeFromRegistry = Common_Code.ENT_TEN_DIGIT Then 'HA Mode
                    DropDownReportFormat.Enabled = False 'HA Mode on cannot change report format
                    DropDownReportFormat.SelectedValue = 2
                Else
                    DropDownReportFormat.Enabled = True   'Non-HA Mode on can change report format
                    DropDownReportFormat.SelectedValue = SubInfoToUse.Configuration.ReportFormat
                End If

                txtEditLineNumber.Text = SubInfoToUse.Configuration.RXLine

                ' The checked state is set even when the box was disabled above, so a stored "1"
                ' still shows as ticked.
                If SubInfoToUse.Configuration.FailToManual = "1" Then
                    chkFailToManual.Checked = True
                Else
                    chkFailToManual.Checked = False
                End If

                ' The VPN box is shown only in standard mode. UpdateReceiverInfo writes VPN from
                ' its checked state whether or not it is visible.
                If Common_Code.GetEnterpriseModeFromRegistry = Common_Code.ENT_STANDARD Then ' No HA
                    chkVPN.Visible = True

                    If SubInfoToUse.Configuration.VPN = "1" Then
                        chkVPN.Checked = True
                    Else
                        chkVPN.Checked = False

                    End If
                Else
                    chkVPN.Visible = False

                End If

                DropDownBaudRate.SelectedValue = SubInfoToUse.Configuration.BaudRate

                ' A receiver fills the roles, network and plan sections from its configuration.
                ' The Else branch hides those sections for a supervisor device.
                If Session.Item("s_DeviceType") = "7810PC Receiver" Then
                    If SubInfoToUse.Configuration.DirectMode = "0" Then  ' this is direct connect data
                        ' Stored SupportSupervision is applied first, and then role 1 overrides it
                        ' below. The rule is the same as UpdateRolesControls.
                        DropDownPCSMode.SelectedValue = SubInfoToUse.Configuration.Role

                        If SubInfoToUse.Configuration.SupportSupervision = "1" Then
                            chkSupportSupervision.Checked = True
                        Else
                            chkSupportSupervision.Checked = False
                        End If

                        If DropDownPCSMode.SelectedValue = 1 Then ' this is the primary device
                            chkSupportSupervision.Checked = True ' so we better support supervision
                            chkSupportSupervision.Enabled = False
                        Else
                            chkSupportSupervision.Enabled = True

                        End If

                        ' The last known IP of this device is for display only. UpdateReceiverInfo
                        ' does not read txtThisCSIP.
                        txtThisCSIP.Text = SubInfoToUse.LastIP
                        txtThisCSIP.Enabled = False
                        lblThisCSIP.Enabled = False
                        DropDownOtherPCSMode.SelectedValue = SubInfoToUse.Configuration.RoleOther
                        txtOtherCSIP.Text = SubInfoToUse.Configuration.OtherCSIP

                        ' When the other role is 0 there is no other IP to edit. btnUpdate_Click
                        ' also skips validating txtOtherCSIP in that case.
                        If SubInfoToUse.Configuration.RoleOther = 0 Then
                            txtOtherCSIP.Enabled = False    ' if other role is backup disable
                        End If
                    Else
                        ' When the data is not in direct mode, the roles row is hidden and its
                        ' controls are also disabled.
                        ReceiverDetailsTable.Rows(RD_ROLES).Visible = False 'disable roles section
                        DropDownPCSMode.Enabled = False
                        lblThisRecv.Enabled = False
                        chkSupportSupervision.Enabled = False
                        DropDownOtherPCSMode.Enabled = False
                        lblOtherRecv.Enabled = False
                        txtOtherCSIP.Enabled = False
                        lblOtherCSIP.Enabled = False
                        txtThisCSIP.Enabled = False
                        lblThisCSIP.Enabled = False
                    End If

                    txtEditListenPort.Text = SubInfoToUse.Configuration.ListenPort
                    ' An unspecified listen address shows as an unticked box with empty text.
                    ' Otherwise the box is ticked and the text is filled.
                    If SubInfoToUse.Configuration.ListenIPAddress = "0.0.0.0" Or SubInfoToUse.Configuration.ListenIPAddress = "" Then
                        chkSpecifyListenIP.Checked = False
                        txtListenIP.Text = ""
                    Else
                        chkSpecifyListenIP.Checked = True
                        txtListenIP.Text = SubInfoToUse.Configuration.ListenIPAddress
                    End If

                    ' The text box follows the checkbox, which is the same rule
                    ' chkSpecifyListenIP_CheckedChanged applies on later clicks.
                    txtListenIP.Enabled = chkSpecifyListenIP.Checked
                    lblListenIP.Enabled = txtListenIP.Enabled


                    txtEditCompassPort.Text = SubInfoToUse.Configuration.CompassPort
                    If SubInfoToUse.Configuration.CompassIPAddress = "0.0.0.0" Or SubInfoToUse.Configuration.CompassIPAddress = "" Then
                        chkSpecifyCompassIP.Checked = False
                        txtCompassIP.Text = ""
                    Else
                        chkSpecifyCompassIP.Checked = True
                        txtCompassIP.Text = SubInfoToUse.Configuration.CompassIPAddress
                    End If

                    txtCompassIP.Enabled = chkSpecifyCompassIP.Checked
                    lblCompassIP.Enabled = txtCompassIP.Enabled

                    txtEditWebPort.Text = SubInfoToUse.Configuration.WebPort 'direct connect WebPort

                    ' DropDownTornezo is disabled on every load path, so only its stored value is
                    ' shown and sent back.
                    DropDownTornezo.Enabled = False

                    ' The direct-mode check is repeated here to decide between showing the plan
                    ' section and hiding it.
                    If SubInfoToUse.Configuration.DirectMode = "0" Then ' this is direct connect data

                        DropDownTornezo.SelectedValue = SubInfoToUse.Configuration.ReceiveMode
                        DropDownOldAlarmTime.SelectedValue = SubInfoToUse.Configuration.OldAlarmTime
                        DropDownSupervision.SelectedValue = SubInfoToUse.Configuration.SuperOpen

                        ' ReceiveMode 1 shows the web port and alarm options; any other mode hides
                        ' them. DropDownTornezo_SelectedIndexChanged enables or disables them
                        ' instead of hiding.
                        If SubInfoToUse.Configuration.ReceiveMode = 1 Then 'Main Applcation.exe runs in NONE mode disable web port and alarm protcls
                            txtEditWebPort.Enabled = True
                            DropDownOldAlarmTime.Enabled = True
                            DropDownSupervision.Enabled = True
                        Else
                            txtEditWebPort.Visible = False
                            DropDownOldAlarmTime.Visible = False
                            DropDownSupervision.Visible = False

                            lblOldAlarmTime.Visible = False
                            lblSupervision.Visible = False

                        End If
                    Else
                        ' When not in direct mode the plan row is hidden, and the web port and
                        ' alarm controls are hidden with it.
                        ReceiverDetailsTable.Rows(RD_ANIPLAN).Visible = False 'disable anip_plan section
                        DropDownTornezo.Enabled = False
                        txtEditWebPort.Visible = False
                        DropDownOldAlarmTime.Visible = False
                        DropDownSupervision.Visible = False
                        lblOldAlarmTime.Visible = False
                        lblSupervision.Visible = False
                    End If

                Else ' for secondary and supervisor devices
                    ' A supervisor device hides the roles, network and plan sections. The hidden
                    ' controls are still read by UpdateReceiverInfo, so an update sends whatever
                    ' they hold.
                    ReceiverDetailsTable.Rows(RD_ROLES).Visible = False 'disable roles section
                    DropDownPCSMode.Visible = False
                    lblThisRecv.Visible = False
                    chkSupportSupervision.Visible = False
                    DropDownOtherPCSMode.Visible = False
                    lblOtherRecv.Visible = False
                    txtOtherCSIP.Visible = False
                    lblOtherCSIP.Visible = False
                    ReceiverDetailsTable.Rows(RD_NETWORK).Visible = False 'disable network section
                    chkSpecifyListenIP.Visible = False
                    txtListenIP.Visible = False
                    lblListenIP.Visible = False
                    lblListenPort.Visible = False
                    txtEditListenPort.Visible = False
                    chkSpecifyCompassIP.Visible = False
                    txtCompassIP.Visible = False
                    lblCompassIP.Visible = False
                    lblCompassPort.Visible = False
                    txtEditCompassPort.Visible = False
                    lblWebPort.Visible = False
                    txtEditWebPort.Visible = False


                    ReceiverDetailsTable.Rows(RD_ANIPLAN).Visible = False 'disable anip_plan section
                    DropDownTornezo.Visible = False
                    txtEditWebPort.Visible = False
                    DropDownOldAlarmTime.Visible = False
                    DropDownSupervision.Visible = False
                End If
            End If

            Dim useLast As Boolean = False

            ' The ten-digit check on the city string decides how DisplayCS formats the CS part of
            ' the label.
            useLast = Common_Code.CheckCityStringForTenDigit(CType(Session.Item("s_City"), String))

            ' The label is built as city, CS and trimmed subscriber joined by "-". It is shown
            ' even when no configuration was found.
            lbl_Account.Text = Common_Code.DisplayCity(CType(Session.Item("s_City"), String)) & "-" & Common_Code.DisplayCS(CType(Session.Item("s_CS"), String), useLast) & "-" & (Trim(CType(Session.Item("s_Subscriber"), String)))

        Catch ex As Exception
            ' Any failure while loading is shown to the user as an alert and is not rethrown, so
            ' the page still renders.
            Say(ex.Message)
        Finally
            ' Runs on both success and failure, releasing the info object once the controls hold
            ' their values.
            If SubInfoToUse IsNot Nothing Then SubInfoToUse.Dispose()
            If SubInfoToUse IsNot Nothing Then SubInfoToUse = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Builds a JavaScript alert call into the ltlAlert literal. Single quotes become \' so they do
    ''' not close the string, LF becomes \n and CR is dropped. For example, "Can't" + CR + LF +
    ''' "save" becomes alert('Can\'t\nsave'). Each call overwrites the literal, so only the last
    ''' message of a request remains.
    ''' </summary>
    Public Sub Say(ByVal Message As String)
        'Displays a message where requested
        Message = Message.Replace("'", "\'")
        Message = Message.Replace(Convert.ToChar(10), "\n")
        Message = Message.Replace(Convert.ToChar(13), "")
        Me.ltlAlert.Text = "alert('" & Message & "')"
    End Sub

    ''' <summary>
    ''' Builds a fresh info object from the current control values plus the keys saved at load time,
    ''' and sends it with UpdateSubscriberInfo7810PC. Result 0 is reported as queued, and any other
    ''' value as an error.
    ''' </summary>
    Private Sub UpdateReceiverInfo()
        Dim SubscriberInfo As New ClassSubscriberInfo

        Try
            If Not SubscriberInfo Is Nothing Then

                'Assign the information to the object
                SubscriberInfo.SubscriberID = CType(Session.Item("s_SubscriberId"), String)
                ' The device ID from session is sent as the MAC address.
                SubscriberInfo.MACAddress = CType(Session.Item("s_DeviceID"), String)

                'store off keys for passthrough function we do not display
                SubscriberInfo.Key_City = CType(ViewState("Key_City"), String)
                SubscriberInfo.Key_CS = CType(ViewState("Key_CS"), String)
                SubscriberInfo.Key_Sub = CType(ViewState("Key_Sub"), String)

                ' The stored configuration file data is loaded first, and every form value below
                ' is assigned after it. The subscriber ID from session is converted to Double for
                ' this call.
                SubscriberInfo.Configuration.ConfigurationFileData = ClassSubscriberFunctions.GetDeviceConfigurationFileBySubscriberId(CType(Session.Item("s_SubscriberId"), Double), _
                                                                                                                               CType(Session.Item("glbConnection"), String), _
                                                                                                                               CType(Session.Item("s_DeviceType"), String))

                SubscriberInfo.Configuration.AutoIPPort = Me.txtAutoIPPort.Text.Trim

                If txtAutoIPIP.Text.Trim = "" Then
                    SubscriberInfo.Configuration.AutoIPAddress = "0.0.0.0"
                Else
                    SubscriberInfo.Configuration.AutoIPAddress = Me.txtAutoIPIP.Text.Trim
                End If

                SubscriberInfo.Configuration.BaudRate = Me.DropDownBaudRate.SelectedValue

                ' Checkbox flags are sent as the strings "1" and "0", matching how the load code
                ' compares them.
                If chkVPN.Checked = True Then
                    SubscriberInfo.Configuration.VPN = "1"
                Else
                    SubscriberInfo.Configuration.VPN = "0"
                End If

                SubscriberInfo.Configuration.RXLine = Me.txtEditLineNumber.Text.Trim


                ' Dropdown SelectedValue strings are passed straight through for report format,
                ' automation and baud rate.
                SubscriberInfo.Configuration.ReportFormat = Me.DropDownReportFormat.SelectedValue
                SubscriberInfo.Configuration.Automation = Me.DropdownAuto.SelectedValue

                If chkFailToManual.Checked = True Then
                    SubscriberInfo.Configuration.FailToManual = "1"
                Else
                    SubscriberInfo.Configuration.FailToManual = "0"
                End If

                ' Role values are sent as selected. The role handlers have already kept this role
                ' and the other role from being equal when both are 1 or 2.
                SubscriberInfo.Configuration.Role = Me.DropDownPCSMode.SelectedValue

                If (chkSupportSupervision.Checked = True) Then
                    SubscriberInfo.Configuration.SupportSupervision = "1"
                Else
                    SubscriberInfo.Configuration.SupportSupervision = "0"
                End If
                SubscriberInfo.Configuration.RoleOther = DropDownOtherPCSMode.SelectedValue
                ' Sent untrimmed. When the other role is 0,
                ' DropDownOtherPCSMode_SelectedIndexChanged has set this to 255.255.255.255.
                SubscriberInfo.Configuration.OtherCSIP = txtOtherCSIP.Text

                SubscriberInfo.Configuration.ListenPort = Me.txtEditListenPort.Text.Trim
                If txtListenIP.Text.Trim = "" Then
                    SubscriberInfo.Configuration.ListenIPAddress = "0.0.0.0"
                Else
                    SubscriberInfo.Configuration.ListenIPAddress = Me.txtListenIP.Text.Trim
                End If
                SubscriberInfo.Configuration.CompassPort = Me.txtEditCompassPort.Text.Trim

                If txtCompassIP.Text.Trim = "" Then
                    SubscriberInfo.Configuration.CompassIPAddress = "0.0.0.0"
                Else
                    SubscriberInfo.Configuration.CompassIPAddress = Me.txtCompassIP.Text.Trim
                End If

                ' The web port, group and receiver numbers are sent even when their controls are
                ' hidden or disabled.
                SubscriberInfo.Configuration.WebPort = Me.txtEditWebPort.Text.Trim  'webport (WebPort)
                SubscriberInfo.Configuration.GroupNumber = Me.txtEditGroup.Text.Trim
                SubscriberInfo.Configuration.ReceiverNumber = Me.txtEditRecv.Text.Trim

                ' The receive mode and alarm settings come from controls that may be disabled or
                ' hidden, and their current values are sent regardless.
                SubscriberInfo.Configuration.ReceiveMode = Me.DropDownTornezo.SelectedValue
                SubscriberInfo.Configuration.OldAlarmTime = Me.DropDownOldAlarmTime.SelectedValue
                SubscriberInfo.Configuration.SuperOpen = Me.DropDownSupervision.SelectedValue

                Dim swResult As Int32 = ClassSubscriberFunctions.UpdateSubscriberInfo7810PC(SubscriberInfo, _
                                                                                 CType(Session.Item("glbConnection"), String), _
                                                                                 CType(Session.Item("s_DeviceType"), String))

                ' A result of 0 is treated as success and any other value as failure. The message
                ' only says the command was queued.
                If swResult = 0 Then
                    Me.Say("Send Update command successfully queued up.  This may take up to 90 seconds.")
                Else
                    Me.Say("Error sending Update command.")
                End If
            Else
                Me.Say("Memory Error sending Update command.")
            End If

        Catch ex As Exception
            ' An exception during the update is shown as an alert, and the Finally block still
            ' disposes the object.
            Me.Say(ex.Message)
        Finally
            If SubscriberInfo IsNot Nothing Then SubscriberInfo.Dispose()
            If SubscriberInfo IsNot Nothing Then SubscriberInfo = Nothing

        End Try

    End Sub


    ''' <summary>
    ''' Validates only the IP fields that are in use: the other CS IP when the other role is not 0,
    ''' and each address whose "specify" box is ticked. Any single invalid address blocks the whole
    ''' update with one general message.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim add_error As Boolean = False

        If DropDownOtherPCSMode.SelectedValue <> 0 Then
            If Not Common_Code.IsValidIP(txtOtherCSIP.Text) Then
                add_error = True
            End If

        End If

        If chkSpecifyListenIP.Checked = True Then
            If Not Common_Code.IsValidIP(txtListenIP.Text) Then
                add_error = True
            End If
        End If

        If chkSpecifyCompassIP.Checked = True Then
            If Not Common_Code.IsValidIP(txtCompassIP.Text) Then
                add_error = True
            End If
        End If

        If chkSpecifyAutoIP.Checked = True Then
            If Not Common_Code.IsValidIP(txtAutoIPIP.Text) Then
                add_error = True
            End If
        End If

        ' The update runs only when every checked address passed IsValidIP.
        If Not add_error Then
            UpdateReceiverInfo()
        Else
            Me.Say("Update not performed, invalid parameters!")

        End If

    End Sub

    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload

    End Sub


    Protected Sub chkSupportSupervision_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSupportSupervision.CheckedChanged

    End Sub


    ''' <summary>
    ''' Keeps the two roles from matching. If both are 1, the other role becomes 2. If both are 2,
    ''' the other role becomes 1. A value of 0 is never adjusted. UpdateRolesControls runs first, so
    ''' role 1 locks supervision on.
    ''' </summary>
    Protected Sub DropDownPCSMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DropDownPCSMode.SelectedIndexChanged

        'only allow supervision options for 1 PC device
        UpdateRolesControls()


        ' For example, choosing role 1 while the other role is 1 sets the other role to 2, so one
        ' device is 1 and the other is 2.
        If DropDownPCSMode.SelectedValue = 1 And DropDownOtherPCSMode.SelectedValue = 1 Then ' only 1 primary device can be secondary role
            DropDownOtherPCSMode.SelectedValue = 2
        ElseIf DropDownPCSMode.SelectedValue = 2 And DropDownOtherPCSMode.SelectedValue = 2 Then
            DropDownOtherPCSMode.SelectedValue = 1
        End If

    End Sub

    Protected Sub DropDownSupervision_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DropDownSupervision.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' Value 1 enables the web port and alarm controls, and any other value disables them. Unlike
    ''' the load path, it does not hide them.
    ''' </summary>
    Protected Sub DropDownTornezo_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DropDownTornezo.SelectedIndexChanged
        'enable webport when set to NONE  disable when HTTP, 

        If DropDownTornezo.SelectedValue = 1 Then
            txtEditWebPort.Enabled = True
            DropDownOldAlarmTime.Enabled = True
            DropDownSupervision.Enabled = True
        Else
            txtEditWebPort.Enabled = False
            DropDownOldAlarmTime.Enabled = False
            DropDownSupervision.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Recomputes the automation-dependent controls from SelectedIndex, mirroring the block in
    ''' GetSubscriberInfo7810. Index 0 leaves them all disabled.
    ''' </summary>
    Protected Sub DropdownAuto_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DropdownAuto.SelectedIndexChanged
        txtAutoIPPort.Enabled = False ' disable these controls by default
        txtAutoIPIP.Enabled = False
        DropDownBaudRate.Enabled = False
        chkFailToManual.Enabled = False
        chkSpecifyAutoIP.Enabled = False

        If DropdownAuto.SelectedIndex = 2 Then ' Direct Connect
            DropDownBaudRate.Enabled = True  ' show baud rate
            ' Monitor mode is taken from ViewState because the loaded data is not kept between
            ' requests. CBool(Nothing) is False, so a missing entry allows fail-to-manual.
            chkFailToManual.Enabled = Not CBool(ViewState("Monitor"))  ' not if monitor
            chkSpecifyAutoIP.Enabled = False

        ElseIf DropdownAuto.SelectedIndex = 1 Then     ' Auto Connect

            txtAutoIPPort.Enabled = True
            chkSpecifyAutoIP.Enabled = True

            ' The address box follows the checkbox's existing state. Its text is not cleared here,
            ' unlike at load time.
            txtAutoIPIP.Enabled = chkSpecifyAutoIP.Checked

            chkFailToManual.Enabled = Not CBool(ViewState("Monitor"))  ' not if monitor
        End If

        'Associate drop Down option with label ID
        lblAutoIPIP.Enabled = txtAutoIPIP.Enabled
        lblAutoIPPort.Enabled = txtAutoIPPort.Enabled
        lblBaudRate.Enabled = DropDownBaudRate.Enabled

    End Sub

    ''' <summary>
    ''' Applies the same no-match rule as the other role handler, but adjusts this device's role
    ''' instead. UpdateRolesControls is then called, because role 1 forces supervision. For example,
    ''' this=2 and other=2 gives this=1 with supervision ticked and locked.
    ''' </summary>
    Protected Sub DropDownOtherPCSMode_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DropDownOtherPCSMode.SelectedIndexChanged

        If DropDownPCSMode.SelectedValue = 1 And DropDownOtherPCSMode.SelectedValue = 1 Then ' only 1 primary device can be secondary role
            DropDownPCSMode.SelectedValue = 2
            UpdateRolesControls()
        ElseIf DropDownPCSMode.SelectedValue = 2 And DropDownOtherPCSMode.SelectedValue = 2 Then
            DropDownPCSMode.SelectedValue = 1
            UpdateRolesControls()
        End If

        If DropDownOtherPCSMode.SelectedValue = 0 Then ' don't need PC IPs if secondary this device is secondary
            txtOtherCSIP.Text = "255.255.255.255"
            txtOtherCSIP.Enabled = False
            lblOtherCSIP.Enabled = False

        Else
            txtOtherCSIP.Enabled = True
            lblOtherCSIP.Enabled = True
        End If

    End Sub

    Protected Sub chkSpecifyAutoIP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSpecifyAutoIP.CheckedChanged
        If chkSpecifyAutoIP.Checked = True Then
            txtAutoIPIP.Enabled = True
        Else
            txtAutoIPIP.Enabled = False
        End If
        lblAutoIPIP.Enabled = txtAutoIPIP.Enabled
        If chkSpecifyAutoIP.Checked = False Then txtAutoIPIP.Text = ""
    End Sub

    Protected Sub chkFailToManual_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkFailToManual.CheckedChanged
    End Sub
    Protected Sub chkSpecifyCompassIP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSpecifyCompassIP.CheckedChanged
        txtCompassIP.Enabled = chkSpecifyCompassIP.Checked
        lblCompassIP.Enabled = txtCompassIP.Enabled
        If chkSpecifyCompassIP.Checked = False Then txtCompassIP.Text = ""

    End Sub
    Protected Sub chkSpecifyListenIP_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSpecifyListenIP.CheckedChanged

        txtListenIP.Enabled = chkSpecifyListenIP.Checked
        lblListenIP.Enabled = txtListenIP.Enabled
        If chkSpecifyListenIP.Checked = False Then txtListenIP.Text = ""

    End Sub
    Protected Sub txtAutoIPIP_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtAutoIPIP.TextChanged

    End Sub

    Protected Sub txtOtherCSIP_DataBinding(ByVal sender As Object, ByVal e As EventArgs) Handles txtOtherCSIP.DataBinding

    End Sub

    Protected Sub txtListenIP_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txtListenIP.TextChanged

    End Sub


    ''' <summary>
    ''' Returns to the page recorded in Session "LastPage". Every branch except "DP" clears it. "DP"
    ''' sets it to "EDIT" and passes that in the query string as well.
    ''' </summary>
    Protected Sub btnExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnExit.Click
        'DP, DS, EDIT, or SS
        Dim LastPageValue As Object

        Dim tabnum As String

        LastPageValue = Session.Item("LastPage")

        Select Case LastPageValue

            Case "DP"
                If Session.Item("LastPage") = "DP" Then
                    Session.Item("LastPage") = "EDIT"
                    Response.Redirect("DeviceProgramming.aspx?LastPage=EDIT")

                Else
                    Session.Item("LastPage") = ""

                    Response.Redirect("DeviceStatus.aspx?tabid=" & Me.TabId.Value) 'DeviceStatus.aspx

                End If
            ' Returns to DeviceStatus with the tab id stored in session, or with an empty tabid
            ' when none is stored.
            Case "DS"
                'store off the subscriber ID for reload into the subgrid after load of the page
                If Session.Item("DSTabid") IsNot Nothing Then
                    tabnum = CType(Session.Item("DSTabid"), String)
                Else
                    tabnum = ""
                End If

                Session.Item("LastPage") = ""
                Response.Redirect("DeviceStatus.aspx?tabid=" & tabnum)

            ' Does not redirect. It writes a script that opens DeviceStatus in a window named DS1,
            ' with tabs off and the city, CS, subscriber and device ID from session in the query
            ' string, and leaves this page in place.
            Case "popup"

                Session.Item("LastPage") = ""
                Response.Write("<script>var winds = window.open('DeviceStatus.aspx?popup_flag=1&TabsOff=1&" _
                + "s_City=" + (Session.Item("s_City")) _
                + "&s_CS=" + (Session.Item("s_CS")) _
                + "&s_Subscriber=" + (Session.Item("s_Subscriber")) _
                + "&s_DeviceID=" + (Session.Item("s_DeviceID")) _
                 + "','DS1','scrollbars=no,height=493,left=300,top=25,width=545,location=no,menubar=no,resizable=yes,status=yes,titlebar=no,toolbar=no');" + _
                 "</script>")

            ' Returns to the sites page using the tab id kept in the hidden field since Page_Load.
            Case "SS"
                Session.Item("LastPage") = ""
                Response.Redirect("Sites.aspx?tabid=" & TabId.Value)
            ' An unknown or empty LastPage falls back to DeviceStatus with the hidden-field tab
            ' id.
            Case Else
                Session.Item("LastPage") = ""
                Response.Redirect("DeviceStatus.aspx?tabid=" & TabId.Value)

        End Select


    End Sub


End Class
