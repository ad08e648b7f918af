' Device Status, its tabs and the two edit controls, through the started site.
Public Class DeviceStatusTests

    ''' <summary>
    ''' Each test uses its own Browser, so cookies and the chosen device never carry from one test
    ''' to the next.
    ''' </summary>
    Private Shared Function SignedIn() As Browser
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        Return b
    End Function

    Private Shared Function Label(ByVal b As Browser, ByVal id As String) As String
        ' Reads an element's text up to the first "<", so entities stay encoded (hence the
        ' expected "&nbsp;") and a missing id gives an empty string.
        Return Regex.Match(b.Html, "id=""" & id & """>([^<]*)<").Groups(1).Value
    End Function

    <Fact>
    Public Sub ReceiverByAccountShowsItsStatus()
        Dim b As Browser = SignedIn()
        b.Get("DeviceStatus.aspx")
        b.SetField("txtCity", "18")
        b.SetField("txtCS", "17")
        b.SetField("txtSubscriber", "0063")
        ' Clicking btnAccount posts the three account fields together with the rest of the form.
        b.Click("btnAccount")
        Assert.Equal("18-17-0063", Label(b, "lblAccount"))
        Assert.Equal("7810PC Receiver", Label(b, "lblDeviceType"))
        Assert.Equal("1750000101", Label(b, "lblDeviceID"))
        Assert.Equal("A", Label(b, "lblDeviceStatus"))
        Assert.Equal("UL&nbsp;90&nbsp;SEC", Label(b, "lblSupervision"))
        Assert.Equal("RECEIVER-NORTH", Label(b, "lblHostName"))
    End Sub

    <Fact>
    Public Sub CommunicatorByDeviceIdShowsItsStatus()
        Dim b As Browser = SignedIn()
        b.Get("DeviceStatus.aspx")
        b.SetField("txtDeviceID", "1760000105")
        b.Click("btnDevice")
        Assert.Equal("12-34-5678", Label(b, "lblAccount"))
        Assert.Equal("Communicator", Label(b, "lblDeviceType"))
        Assert.Equal("U", Label(b, "lblDeviceStatus"))
        Assert.Equal("Comm&nbsp;Fail", Label(b, "lblCurrentStatus"))
        Assert.Equal("NO&nbsp;SUPERVISION", Label(b, "lblSupervision"))
    End Sub

    <Fact>
    Public Sub InvalidCityAndUnknownAccountAreSaid()
        Dim b As Browser = SignedIn()
        ' The page also takes the account from the query string; a one-digit city is refused with
        ' the alert before any lookup.
        b.Get("DeviceStatus.aspx?s_City=1&s_CS=17&s_Subscriber=0063")
        Assert.Equal("Please re-enter City, Central Station and Subscriber Information", b.Alert())
        b.Get("DeviceStatus.aspx?s_City=18&s_CS=17&s_Subscriber=0999")
        Assert.Contains("Device not found.", b.Html)
        ' For an unknown account the status labels are not rendered at all.
        Assert.DoesNotContain("id=""lblAccount""", b.Html)
    End Sub

    <Fact>
    Public Sub TabIdSelectsItsContainerAndPostbackKeepsTheChoice()
        Dim b As Browser = SignedIn()
        ' On a first visit tabid decides which container is shown and which tab is marked
        ' selected.
        b.Get("DeviceStatus.aspx?s_DeviceID=1760000103&tabid=divEdit")
        Assert.Contains("class=' UnSelectedTab ' href=javascript:tabSelect('Tabs','divStatus') id=tabdivStatus", b.Html)
        Assert.Contains("class=' SelectedTab ' href=javascript:tabSelect('Tabs','divEdit') id=tabdivEdit", b.Html)
        Assert.Contains("id=""divEdit"" style=""display:block;""", b.Html)
        Assert.Contains("id=""divStatus"" style=""display:none;""", b.Html)
        ' ContainerIdList holds every container id, each followed by "|".
        Assert.Equal("divStatus|divEdit|", b.Field("ContainerIdList"))
        b.SetField("SelectedDataContainerId", "divStatus")
        ' Posting back with txtDeviceID as the event target, not a button, shows that the
        ' container named in SelectedDataContainerId wins over the tabid of the first visit.
        b.Click("txtDeviceID", False)
        Assert.Contains("id=""divStatus"" style=""display:block;""", b.Html)
        Assert.Contains("id=""divEdit"" style=""display:none;""", b.Html)
        Assert.Contains("class=' SelectedTab ' href=javascript:tabSelect('Tabs','divStatus')", b.Html)
    End Sub

    <Fact>
    Public Sub IntroductionPageForgetsTheChosenDevice()
        Dim b As Browser = SignedIn()
        b.Get("DeviceStatus.aspx?s_DeviceID=1760000103")
        ' The device chosen on the first visit is still shown when the page is opened again
        ' without parameters.
        b.Get("DeviceStatus.aspx")
        Assert.Equal("1760000103", Label(b, "lblDeviceID"))
        ' Visiting Default.aspx clears that choice, so the next Device Status visit shows no
        ' device.
        b.Get("Default.aspx")
        b.Get("DeviceStatus.aspx")
        Assert.DoesNotContain("id=""lblDeviceID""", b.Html)
    End Sub

End Class
