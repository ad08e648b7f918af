' Receiver and supervisor configuration in Device Status's Edit tab, through the started site.
Public Class EditReceiverTests

    ''' <summary>
    ''' Opens a receiver by account under city 18 and central station 17; the Edit tab's controls
    ''' are named with the "EditReceiver1$" prefix.
    ''' </summary>
    Private Shared Function Receiver(ByVal account As String) As Browser
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        b.Get("DeviceStatus.aspx?s_City=18&s_CS=17&s_Subscriber=" & account)
        Return b
    End Function

    ''' <summary>The selected value of a list, enabled or not.</summary>
    Private Shared Function Selected(ByVal b As Browser, ByVal id As String) As String
        ' Reads the list straight from the page HTML rather than from the posted form, so disabled
        ' lists work too; it relies on selected="selected" coming before value, and gives an empty
        ' string when no option is selected.
        Dim list As String = Regex.Match(b.Html, "<select[^>]*\$" & id & """.*?</select>", RegexOptions.Singleline).Value
        Return Regex.Match(list, "selected=""selected"" value=""([^""]*)""").Groups(1).Value
    End Function

    <Fact>
    Public Sub FormShowsStoredConfigurationOrTheDefaults()
        Dim b As Browser = Receiver("0063")
        Assert.Equal("2", b.Field("txtEditLineNumber"))
        Assert.Equal("2", Selected(b, "DropdownAuto"))
        Assert.Equal("2", Selected(b, "DropDownPCSMode"))
        Assert.Equal("192.0.2.20", b.Field("txtOtherCSIP"))
        Assert.Equal("1", Selected(b, "DropDownTornezo"))
        b = Receiver("0065")
        Assert.Equal("1", b.Field("txtEditLineNumber"))
        Assert.Equal("600", Selected(b, "DropDownBaudRate"))
        Assert.Equal("1", Selected(b, "DropdownAuto"))
        Assert.Equal("255.255.255.255", b.Field("txtOtherCSIP"))
        Assert.Equal("024 00 00", Selected(b, "DropDownSupervision"))
    End Sub

    <Fact>
    Public Sub UpdateSavesTheFileAndQueuesTheRequest()
        Dim b As Browser = Receiver("0063")
        b.SetField("DropDownBaudRate", "4800")
        b.SetField("DropDownReportFormat", "2")
        ' Only log lines written after this point belong to the update.
        Dim before As Integer = LogLines().Length
        b.Click("btnUpdate")
        Assert.Equal("Send Update command successfully queued up.  This may take up to 90 seconds.", b.Alert())
        Dim lines As String() = LogLines().Skip(before).ToArray()
        ' The log writes the file's line breaks as a literal backslash-n, so wrapping each key in
        ' "\n" checks whole lines and not the tail of a longer key.
        Assert.Contains(lines, Function(l) l.Contains("SaveFile SubscriberId=1 FileName=7810PC.ini FileType=ini") AndAlso l.Contains("\nANICSBAUD_=4800\n") AndAlso l.Contains("\nANIREPORTFORMAT_=2\n"))
        ' Besides saving the file, the update queues a session request with action 6 for
        ' subscriber 1.
        Assert.Contains(lines, Function(l) l.Contains("SessionRequest") AndAlso l.Contains(" SubId=1 MACAddress=1750000101 Action=6 "))
        ' A new Browser reloads the page, so the values are read back from storage rather than
        ' from the posted form.
        b = Receiver("0063")
        Assert.Equal("4800", Selected(b, "DropDownBaudRate"))
        Assert.Equal("2", Selected(b, "DropDownReportFormat"))
    End Sub

    <Fact>
    Public Sub OtherReceiverAddressThatIsNotAnIpIsRefused()
        Dim b As Browser = Receiver("0063")
        b.SetField("txtOtherCSIP", "not-an-ip")
        Dim before As Integer = LogLines().Length
        b.Click("btnUpdate")
        Assert.Equal("Update not performed, invalid parameters!", b.Alert())
        ' Nothing at all is logged, so an invalid address stops both the file save and the queued
        ' request.
        Assert.Empty(LogLines().Skip(before))
    End Sub

    <Fact>
    Public Sub PrimaryRoleHereMovesTheOtherReceiverToSecondary()
        Dim b As Browser = Receiver("0063")
        Assert.Equal("1", Selected(b, "DropDownOtherPCSMode"))
        b.SetField("DropDownPCSMode", "1")
        ' Posting with the list as event target acts as its AutoPostBack change.
        b.Click("DropDownPCSMode", False)
        Assert.Equal("1", Selected(b, "DropDownPCSMode"))
        ' Choosing 1 for this receiver's mode moves the other receiver's list to 2.
        Assert.Equal("2", Selected(b, "DropDownOtherPCSMode"))
        ' The lookaheads accept checked and disabled in either attribute order.
        Assert.Matches("<input id=""EditReceiver1_chkSupportSupervision""(?=[^>]*checked=""checked"")(?=[^>]*disabled=""disabled"")", b.Html)
    End Sub

    <Fact>
    Public Sub MonitorModeKeepsFailToManualOffWhenTheAutomationChanges()
        ' Account 0066 is the monitor-mode receiver, where FailToManual is shown checked and
        ' disabled.
        Dim b As Browser = Receiver("0066")
        ' Being disabled, the box is left out of what Browser posts, so its state comes from the
        ' page alone.
        Dim failToManual As String = "<input id=""EditReceiver1_chkFailToManual""(?=[^>]*checked=""checked"")(?=[^>]*disabled=""disabled"")"
        Assert.Matches(failToManual, b.Html)
        b.SetField("DropdownAuto", "1")
        b.Click("DropdownAuto", False)
        Assert.Equal("1", Selected(b, "DropdownAuto"))
        ' The box stays checked and disabled after the automation change posts back.
        Assert.Matches(failToManual, b.Html)
    End Sub

    <Fact>
    Public Sub SupervisorShowsNoRolesNetworkOrPlan()
        Dim b As Browser = Receiver("0064")
        Assert.Equal("7810PC Supervisor", Regex.Match(b.Html, "id=""lblDeviceType"">([^<]*)<").Groups(1).Value)
        Assert.Equal("1200", Selected(b, "DropDownBaudRate"))
        Assert.Contains("EditReceiver1$btnUpdate", b.Html)
        ' Only the role, listen port and Tornezo controls are checked for absence; the Update
        ' button must stay.
        Assert.DoesNotContain("EditReceiver1$DropDownPCSMode", b.Html)
        Assert.DoesNotContain("EditReceiver1$txtEditListenPort", b.Html)
        Assert.DoesNotContain("EditReceiver1$DropDownTornezo", b.Html)
    End Sub

    <Fact>
    Public Sub ExitReturnsToDeviceStatusWithTheKeptTab()
        Dim b As Browser = Receiver("0063")
        ' The tab kept in SelectedDataContainerId is expected to come back as tabid in the
        ' redirect after Exit.
        b.SetField("SelectedDataContainerId", "divEdit")
        b.Click("btnExit")
        Assert.EndsWith("/TornezoDirect/DeviceStatus.aspx?tabid=divEdit", b.Url)
        Assert.Contains("id=""divEdit"" style=""display:block;""", b.Html)
    End Sub

End Class
