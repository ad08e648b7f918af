Partial Public Class DeviceStatus
    Inherits System.Web.UI.Page

    ''' <summary>The session keys of the device chosen here, which the edit controls read.</summary>
    Public Shared ReadOnly DeviceSessionKeys As String() = {"s_City", "s_CS", "s_Subscriber", "s_DeviceID", "s_DeviceType", "s_SubscriberId"}

    ''' <summary>
    ''' The lookup runs here, on a request that carries the account or device ID in its query string,
    ''' so that the session keys are set before the edit controls' Load reads them.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Val gives 0 for non-numeric text, so only a missing or negative BCID sends the user to
        ' logout. Response.Redirect ends the request, so nothing below runs for a signed-out user.
        If Session("BCID") Is Nothing Or Val(Session("BCID")) < 0 Then
            Response.Redirect("UserLogout.aspx")
        End If

        ' The tab strip is rebuilt on every request, postbacks included, and both panels start
        ' hidden each time.
        Tabs.ClearTabs()
        Tabs.AddTab("Status", "divStatus", "")
        Tabs.AddTab("Edit", "divEdit", "")
        divStatus.Style.Item("display") = "none"
        divEdit.Style.Item("display") = "none"

        ' The query string is read only on the first GET. The lookup buttons redirect back here,
        ' so every lookup arrives through this path, while postbacks keep their text boxes from
        ' view state.
        If Not Page.IsPostBack Then
            txtCity.Text = Request.QueryString("s_City")
            txtCS.Text = Request.QueryString("s_CS")
            txtSubscriber.Text = Request.QueryString("s_Subscriber")
            txtDeviceID.Text = Request.QueryString("s_DeviceID")
            ' Back from an edit control's Exit: the session's device is shown again.
            If Request.QueryString("s_City") & Request.QueryString("s_CS") & Request.QueryString("s_Subscriber") & txtDeviceID.Text = "" Then
                txtCity.Text = CStr(Session("s_City"))
                txtCS.Text = CStr(Session("s_CS"))
                txtSubscriber.Text = CStr(Session("s_Subscriber"))
            End If
            If Request.QueryString("tabid") <> "" Then Tabs.SetSelectedTabByContainerId(Request.QueryString("tabid"))

            ' When both kinds of key are present, the device ID wins and the account fields are
            ' ignored.
            If txtDeviceID.Text <> "" Then
                ShowStatus(True)
            ElseIf txtCity.Text <> "" Or txtCS.Text <> "" Or txtSubscriber.Text <> "" Then
                ShowStatus(False)
            End If
        End If

        ' This reads the session, not the lookup result. ShowStatus clears s_DeviceID first, so a
        ' failed or not-found lookup hides the result panel.
        pnlResult.Visible = CStr(Session("s_DeviceID")) <> ""
        ' These strings must match exactly the DeviceType text that TornezoDeviceData gives
        ' AccountStatus 100–199 and 200–299. Any other type, including no device, shows the
        ' subscriber editor.
        EditReceiver1.Visible = Session("s_DeviceType") = "7810PC Receiver" Or Session("s_DeviceType") = "7810PC Supervisor"
        EditSubscriber1.Visible = Not EditReceiver1.Visible
        ' The selected tab is recorded on every request, postbacks included.
        Session("DSTabid") = Tabs.getSelectedContainerId()
    End Sub

    Private Sub btnAccount_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAccount.Click
        ' The page redirects instead of searching in the postback, so the lookup runs through
        ' Page_Load's query-string path. The values are URL-encoded so characters such as & can't
        ' split the query.
        Response.Redirect("DeviceStatus.aspx?s_City=" & Server.UrlEncode(txtCity.Text.Trim) & "&s_CS=" & Server.UrlEncode(txtCS.Text.Trim) & _
                          "&s_Subscriber=" & Server.UrlEncode(txtSubscriber.Text.Trim))
    End Sub

    Private Sub btnDevice_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDevice.Click
        Response.Redirect("DeviceStatus.aspx?s_DeviceID=" & Server.UrlEncode(txtDeviceID.Text.Trim))
    End Sub

    ''' <summary>
    ''' Looks the device up by its ID or by City, CS and Subscriber and shows its status. A device
    ''' that is found becomes the session's device for the edit controls and their Exit.
    ''' </summary>
    Private Sub ShowStatus(ByVal ByDeviceID As Boolean)
        ' The keys are cleared before the lookup, so an exception or a not-found result leaves no
        ' earlier device in the session.
        Dim Status As TornezoStatus = Nothing
        For Each key As String In DeviceSessionKeys
            Session.Remove(key)
        Next

        Try
            If ByDeviceID Then
                Status = New TornezoStatus(txtDeviceID.Text.Trim, CInt(Val(Session("BCID"))), CStr(Session("AuthLevel")), CStr(Session("glbConnection")))
            Else
                Status = New TornezoStatus(txtCity.Text.Trim, txtCS.Text.Trim, txtSubscriber.Text.Trim, CInt(Val(Session("BCID"))), CStr(Session("AuthLevel")), CStr(Session("glbConnection")))
            End If

            ' TornezoDeviceData sets DeviceID only when the stored procedure returns a row, so an
            ' empty result leaves it Nothing.
            If Status.DeviceID Is Nothing OrElse Status.DeviceID = "" Then
                lblNotFound.Text = "Device not found."
                Exit Sub
            End If

            lblAccount.Text = Status.City & "-" & Status.CS & "-" & Status.Subscriber
            lblDeviceType.Text = Status.DeviceType
            lblDeviceID.Text = Status.DeviceID
            lblDeviceStatus.Text = Status.DeviceStatus
            lblLastHeard.Text = Status.LastHeardDate & " " & Status.LastheardTime
            lblSupervision.Text = Status.SupervisionRate
            lblCurrentStatus.Text = Status.CurrentStatus
            lblStatusDetail.Text = Status.StatusDetail
            lblSoftwareVersion.Text = Status.SoftwareVersion
            lblLastIP.Text = Status.LastIP
            lblHostName.Text = Status.HostName

            ' The session keys are written only after the labels are filled, on the success path.
            Session("s_City") = Status.City
            Session("s_CS") = Status.CS
            Session("s_Subscriber") = Status.Subscriber
            Session("s_DeviceID") = Status.DeviceID
            Session("s_DeviceType") = Status.DeviceType
            Session("s_SubscriberId") = Status.SubscriberID
            Session("LastPage") = "DS"
        Catch ex As Exception
            ' Any failure, from input validation or the database, reaches the user as a browser
            ' alert with the exception text.
            Say(ex.Message)
        Finally
            ' Dispose runs on every path, including the early Exit Sub for a device that isn't
            ' found.
            If Status IsNot Nothing Then Status.Dispose()
        End Try
    End Sub

    Public Sub Say(ByVal Message As String)
        ' The text goes into a single-quoted JavaScript literal, so quotes are escaped and line
        ' breaks are rewritten. For example, "It's" + CR + LF + "x" becomes "It\'s\nx".
        Message = Message.Replace("'", "\'")
        Message = Message.Replace(Convert.ToChar(10), "\n")
        Message = Message.Replace(Convert.ToChar(13), "")
        ltlAlert.Text = "alert('" & Message & "')"
    End Sub

End Class
