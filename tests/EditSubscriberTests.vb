' Communicator configuration in Device Status's Edit tab, through the started site.
Public Class EditSubscriberTests

    ''' <summary>
    ''' Opens a communicator by device id; its Edit tab controls carry the "EditSubscriber1$"
    ''' prefix.
    ''' </summary>
    Private Shared Function Communicator(ByVal deviceId As String) As Browser
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        b.Get("DeviceStatus.aspx?s_DeviceID=" & deviceId)
        Return b
    End Function

    Private Shared Function Queued(ByVal before As Integer) As String
        ' Single fails unless exactly one session request was logged since before; the returned
        ' text lies between SessionData= and the last SessionStatus= on the line, since the match
        ' is greedy.
        Dim line As String = LogLines().Skip(before).Single(Function(l) l.Contains(" SessionRequest "))
        Assert.Contains(" Action=6 ", line)
        Return Regex.Match(line, " SessionData=(.*) SessionStatus=").Groups(1).Value
    End Function

    <Fact>
    Public Sub UpdateQueuesTheConfigurationCommand()
        Dim b As Browser = Communicator("1760000103")
        b.SetField("txtEditCSIP1", "192.0.2.50")
        b.SetField("txtEditCSPort1", "3061")
        b.SetField("DropDownEditSupervision", "024,00,00")
        b.SetField("txtEditAccountNumber", "4321")
        Dim before As Integer = LogLines().Length
        b.Click("btnUpdate")
        Assert.Equal("Change configuration command successfully queued up.  This may take up to 90 seconds.", b.Alert())
        Dim expected As String = ""
        ' The expected string is built by the same function with the same inputs, so this checks
        ' that the page passes the form values in this order, not the format of the string itself.
        ClassSubscriberFunctions.CreateSubscriberConfigSessionString("024,00,00", "192.0.2.50", "3061", "", "", "", "", "4321", expected)
        Assert.Equal(expected, Queued(before))
    End Sub

    <Fact>
    Public Sub InvalidAddressAndEmptyFormAreRefused()
        Dim b As Browser = Communicator("1760000103")
        ' An address with only three parts is refused.
        b.SetField("txtEditCSIP1", "192.0.2")
        b.Click("btnUpdate")
        Assert.Equal("Update not performed, invalid parameters!", b.Alert())
        b = Communicator("1760000103")
        Dim before As Integer = LogLines().Length
        ' An untouched form has nothing to send and gets a different message, and no session
        ' request or file is logged.
        b.Click("btnUpdate")
        Assert.Equal("Update not performed. Error submitting update.", b.Alert())
        Assert.Empty(LogLines().Skip(before))
    End Sub

    <Fact>
    Public Sub ExitReturnsToDeviceStatus()
        Dim b As Browser = Communicator("1760000103")
        b.Click("btnExit")
        Assert.Contains("/TornezoDirect/DeviceStatus.aspx?tabid=", b.Url)
        Assert.Contains("1760000103", b.Html)
    End Sub

    ''' <summary>Runs with the site started in enterprise mode 2 (test.sh).</summary>
    <Fact, Trait("Category", "TenDigitSite")>
    Public Sub TenDigitAccountIsSplitIntoCityCsAndAccount()
        Dim b As Browser = Communicator("1760000104")
        ' In the ten-digit mode the account box takes 10 characters.
        Assert.Matches("maxlength=""10""[^>]*name=""EditSubscriber1\$txtEditAccountNumber""", b.Html)
        b.SetField("txtEditAccountNumber", "1234567890")
        Dim before As Integer = LogLines().Length
        b.Click("btnUpdate")
        Assert.Equal("Change configuration command successfully queued up.  This may take up to 90 seconds.", b.Alert())
        ' "1234567890" is split as 12, 3456 and 7890; the city 12 is sent as 8012, the same "80"
        ' form that SaveTenDigitCityValue gives, and the other slots stay "-".
        Assert.Equal("-,-,-,-,8012,3456,7890,-,-,-", Queued(before))
    End Sub

End Class
