' Lets an operator edit one subscriber's configuration (supervision choice, two IP/port pairs and
' an account number) and queue the change, using the subscriber identity held in Session. On the
' first load, GetSubscriberInfo builds the account label from the session city, CS and subscriber
' values and resets the inputs. The length of the account box depends on the enterprise mode and
' the city. The update button validates the inputs, then UpdateSubscriberCommand splits the
' account number, builds a request string and queues it. Each outcome is shown through Say as a
' browser alert, and the exit button returns to the page recorded in Session("LastPage").
Partial Public Class EditSubscriber
    Inherits System.Web.UI.UserControl


    Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#Region " Code Behind Variables "

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    Private designerPlaceholderDeclaration As System.Object

#End Region

    ''' <summary>
    ''' Form setup runs only on the first request, so postbacks keep what the user typed. The tab id
    ''' and the key filters are set on every request.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        btnUpdate.Visible = True

        If Not (Page.IsPostBack) Then

            ' Under late binding a missing session value compares equal to an empty string, so
            ' city, CS and subscriber must all be present. The excluded receiver device type skips
            ' the form setup.
            If Session("s_City") <> "" And Session("s_CS") <> "" And Session("s_Subscriber") <> "" Then
                If Not (Session("s_DeviceType") = "7810PC Receiver") Then
                    GetSubscriberInfo()
                End If
            End If
        End If

        ' The hidden tab id is reread on every request so GoBack can build its return links from
        ' it.
        TabId.Value = Request.QueryString("tabid")
        ' DSTabid, when stored, replaces the query-string value; otherwise that value stays.
        If Not (Session("DSTabid") Is Nothing) Then
            TabId.Value = CStr(Session("DSTabid"))
        End If

        ' Attaches a client-side keypress filter that matches the account length rule: the
        ' ten-digit check in ten-digit enterprise mode, and the shorter check otherwise.
        If Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT Then
            txtEditAccountNumber.Attributes.Add("onkeypress", "javascript:return CheckAccountInputTenDigit();")
        Else
            txtEditAccountNumber.Attributes.Add("onkeypress", "javascript:return CheckAccountInput();")
        End If
    End Sub

    ''' <summary>
    ''' Chooses the return page from Session("LastPage") and clears or changes that flag before
    ''' leaving, so a later visit does not reuse it. Any exception raised here is shown as an alert.
    ''' </summary>
    Private Sub GoBack()

        Try
            ' This must go to the originating page
            Dim i_Temp As Object
            i_Temp = Session("LastPage") ' reset in the treeview

            If i_Temp = "DP" Then

                ' This is our flag, means we came from the sites page for a subscriber history open
                If Session("LastPage") = "DP" Then
                    Session("LastPage") = "EDIT"
                    Response.Redirect("DeviceProgramming.aspx?LastPage=EDIT")
                Else

                    ' from device status
                    Session("LastPage") = ""

                    Response.Redirect("DeviceStatus.aspx?tabid=" & TabId.Value)

                End If

            ElseIf i_Temp = "DS" Then
                ' Coming from device status, the return tab is the stored DSTabid rather than the
                ' hidden field. With none stored, the tab id is empty.
                Dim s_Tabid As String

                If Not (Session("DSTabid") Is Nothing) Then
                    s_Tabid = CStr(Session("DSTabid"))
                Else
                    s_Tabid = ""
                End If


                Session("LastPage") = ""

                Response.Redirect("DeviceStatus.aspx?tabid=" & s_Tabid)

            ElseIf i_Temp = "popup" Then
                Session("LastPage") = ""

                ' For a popup origin no redirect happens. A script opens device status in a new
                ' window, passing the city, CS, subscriber and device id from session in the query
                ' string.
                Response.Write("<script>" & _
                    "var winds = window.open('DeviceStatus.aspx?popup_flag=1&TabsOff=1&s_City=" + _
                    Session("s_City") + "&s_CS=" + Session("s_CS") + _
                    "&s_Subscriber=" + Session("s_Subscriber") + _
                    "&s_DeviceID=" + Session("s_DeviceID") + _
                    "','DS1','scrollbars=no,height=493,left=300,top=25,width=545,location=no,menubar=no,resizable=yes,status=yes,titlebar=no,toolbar=no');" & _
                "</script>")

            ElseIf i_Temp = "SS" Then

                Session("LastPage") = ""

                Response.Redirect("Sites.aspx?tabid=" & TabId.Value)

            Else
                ' Any other or missing flag falls back to device status with the current tab id.
                Session("LastPage") = ""
                Response.Redirect("DeviceStatus.aspx?tabid=" & TabId.Value)
            End If

        Catch ex As Exception

            Say(ex.Message)
        End Try

    End Sub

    Private Sub btnExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExit.Click

        GoBack() ' goback

    End Sub

    ''' <summary>
    ''' Rebuilds the account label from session values and sets every edit field to empty and
    ''' enabled. No field is filled with current values, so the user enters the new values in full.
    ''' </summary>
    Sub GetSubscriberInfo()
        Dim vsPowerOf10 As Boolean = False

        Try
            ' Whether the city string is ten-digit changes how DisplayCS formats the CS part of
            ' the label.
            vsPowerOf10 = Common_Code.CheckCityStringForTenDigit(CType(Session("s_City"), String))

            ' Rebuild it from the session
            lbl_Account.Text = Common_Code.DisplayCity(CType(Session("s_City"), String)) & "-" & Common_Code.DisplayCS(CType(Session("s_CS"), String), vsPowerOf10) & _
                    "-" & Trim(CType(Session("s_Subscriber"), String))

            txtEditCSPort1.Text = ""
            txtEditCSPort1.Enabled = True
            txtEditCSIP1.Text = ""
            txtEditCSIP1.Enabled = True
            txtEditCSPort2.Enabled = True
            txtEditCSPort2.Text = ""
            txtEditCSIP2.Text = ""
            txtEditCSIP2.Enabled = True
            DropDownEditSupervision.SelectedValue = ""

            txtEditAccountNumber.Enabled = True
            txtEditAccountNumber.Text = ""

            ' There are three cases. Ten-digit mode with a ten-digit city takes 10 characters.
            ' Ten-digit mode with another city takes 4 and shows the padding label, matching the
            ' zero padding added in btnUpdate_Click. Any other mode takes 4 with no padding label.
            ' UpdateSubscriberCommand later reads MaxLength to decide how to split the account.
            If Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT Then
                If Common_Code.CheckCityStringForTenDigit(CType(Session("s_City"), String)) Then
                    txtEditAccountNumber.MaxLength = 10
                    txtEditAccountNumber.Width = 96
                    lblEditAccountPadding.Visible = False
                Else
                    txtEditAccountNumber.MaxLength = 4
                    txtEditAccountNumber.Width = 64
                    lblEditAccountPadding.Visible = True
                End If
            Else
                txtEditAccountNumber.MaxLength = 4
                txtEditAccountNumber.Width = 64
                lblEditAccountPadding.Visible = False
            End If


        Catch ex As Exception
            Say(ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Escapes single quotes and line feeds and drops carriage returns so the text fits in a
    ''' single-quoted JavaScript string; for example, it's becomes alert('it\'s'). Each call
    ''' replaces the literal's text, so only the last message of a request is shown.
    ''' </summary>
    Public Sub Say(ByVal Message As String)
        Message = Message.Replace("'", "\'")
        Message = Message.Replace(Convert.ToChar(10), "\n")
        Message = Message.Replace(Convert.ToChar(13), "")
        ltlAlert.Text = "alert('" + Message + "')"
    End Sub

    ''' <summary>
    ''' Returns True only when the request string is built and queueing returns 0. Any other path,
    ''' including an exception, leaves it False.
    ''' </summary>
    Private Function UpdateSubscriberCommand() As Boolean
        Dim Result As Boolean = False

        Dim s_Request As String = ""
        Dim b_Flag As Boolean
        Dim i_Value As Integer

        Dim vsAREAcode As String = ""
        Dim vsSEQNUMBER As String
        Dim vsACCOUNTCODE As String = ""

        Try

            Dim vs_SupervisionIndex As String
            Dim vs_CSIP1 As String
            Dim vs_CSPort1 As String
            Dim vs_CSPort2 As String
            Dim vs_CSIP2 As String
            Dim vs_SubAcct As String

            vs_SupervisionIndex = DropDownEditSupervision.SelectedValue

            vs_CSPort1 = txtEditCSPort1.Text.Trim
            vs_CSIP1 = txtEditCSIP1.Text.Trim

            vs_CSPort2 = txtEditCSPort2.Text.Trim
            vs_CSIP2 = txtEditCSIP2.Text.Trim

            vs_SubAcct = txtEditAccountNumber.Text.Trim

            ' With an empty account, the sequence number stays Nothing and both codes stay empty.
            If vs_SubAcct <> "" Then
                If txtEditAccountNumber.MaxLength = 10 Then
                    vs_SubAcct = txtEditAccountNumber.Text.Trim

                    ' A ten-digit account is split by position: for 1234567890 the sequence number
                    ' is 7890, the area code is 3456, and the account code is 80 followed by 12,
                    ' giving 8012. A shorter string makes Substring throw, which the Catch below
                    ' reports.
                    vsSEQNUMBER = vs_SubAcct.Substring(6, 4)
                    vsAREAcode = vs_SubAcct.Substring(2, 4)
                    vsACCOUNTCODE = "80" & vs_SubAcct.Substring(0, 2)

                Else
                    ' A short account is sent whole as the sequence number, with no area or
                    ' account code.
                    vsSEQNUMBER = vs_SubAcct
                    vsAREAcode = ""
                    vsACCOUNTCODE = ""
                End If
            End If

            ' The request string comes back through s_Request. A False result skips queueing and
            ' shows nothing here.
            b_Flag = ClassSubscriberFunctions.CreateSubscriberConfigSessionString(vs_SupervisionIndex, vs_CSIP1, vs_CSPort1, vs_CSIP2, vs_CSPort2, vsACCOUNTCODE, vsAREAcode, vsSEQNUMBER, s_Request)

            If b_Flag = True Then

                ' Queues the request against the session's subscriber id, device id and connection
                ' string with the change-configuration action. A return of 0 means the request was
                ' queued.
                i_Value = ClassSubscriberFunctions.UpdateSessionRequest(CType(Session("s_SubscriberID"), String), CType(Session("s_deviceID"), String), CType(Session("glbConnection"), String), Common_Code.PCSQUEUE_ACTION_CHANGESUBCONFIG, s_Request)

                If i_Value = 0 Then
                    Say("Change configuration command successfully queued up.  This may take up to 90 seconds.")
                    Result = True
                Else
                    Say("Error sending Change configuration  command.")
                End If

            End If

        Catch ex As Exception
            Say(ex.Message)
        Finally

        End Try

        Return Result
    End Function

    ''' <summary>
    ''' Blank IP fields are allowed, but a filled one must pass IsValidIP. All checks run before
    ''' anything is sent, and any failure stops the update.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim InputInvalid As Boolean = False

        If Not ((txtEditCSIP1.Text.Trim = "") OrElse (Common_Code.IsValidIP(txtEditCSIP1.Text))) Then
            InputInvalid = True
        End If

        If Not ((txtEditCSIP2.Text.Trim = "") OrElse (Common_Code.IsValidIP(txtEditCSIP2.Text))) Then
            InputInvalid = True
        End If

        Dim sAccount As String = txtEditAccountNumber.Text.Trim
        If sAccount <> "" Then
            If Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT Then
                If Not Common_Code.CheckCityStringForTenDigit(CType(Session("s_City"), String)) Then
                    ' In ten-digit mode, a short-city account is zero-padded to ten characters
                    ' before checking; for example, 1234 becomes 0000001234. The padding is used
                    ' only for validation, and UpdateSubscriberCommand reads the raw text again.
                    sAccount = "000000" & sAccount
                End If
                If Not Common_Code.IsValidAccount10(sAccount) Then
                    InputInvalid = True
                End If
            Else
                If Not Common_Code.IsValidAccount4(sAccount) Then
                    InputInvalid = True
                End If
            End If
        End If


        If Not (InputInvalid) Then
            ' On success, UpdateSubscriberCommand has already set a message, and this one replaces
            ' it.
            If UpdateSubscriberCommand() Then
                Say("Change configuration command successfully queued up.  This may take up to 90 seconds.")
            Else
                Say("Update not performed. Error submitting update.")
            End If
        Else
            Say("Update not performed, invalid parameters!")
        End If

    End Sub

    ''' <summary>
    ''' No work is done on unload.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Unload
    End Sub

End Class
