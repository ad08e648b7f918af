' The request guard, sign-in and the introduction page, through the started site.
Public Class SiteTests

    <Fact>
    Public Sub BackslashInPathIsNotFoundWhileDefaultPageIsServed()
        ' Each test builds its own Browser, so cookies and sign-in state never carry over from one
        ' test to another.
        Dim b As New Browser()
        b.Get("Default.aspx")
        Assert.Equal(200, b.Status)
        ' %5C is a percent-encoded backslash, and the page is the same one that was just served
        ' with 200, so the 404 comes from the form of the path alone.
        b.Get("sub%5CDefault.aspx")
        Assert.Equal(404, b.Status)
    End Sub

    <Fact>
    Public Sub LevelOneUserSeesGreetingAndFullMenu()
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        Assert.EndsWith("/TornezoDirect/Default.aspx", b.Url)
        Assert.Contains(">admin.</span>", b.Html)
        Dim items As New List(Of String)
        ' Group 1 takes the whole class name and group 2 the link text, so each entry reads like
        ' "LFnavHDsel:&gt;Introduction".
        For Each m As Match In Regex.Matches(b.Html, "<a class=""(LFnavHD\w*)""[^>]*>([^<]*)</a>")
            items.Add(m.Groups(1).Value & ":" & m.Groups(2).Value)
        Next
        ' Assert.Equal compares the arrays element by element, so a reordered menu also fails, and
        ' only the first item may carry the sel class.
        Assert.Equal(New String() {"LFnavHDsel:&gt;Introduction", "LFnavHD:Device Status", "LFnavHD:View Accounts",
                                   "LFnavHD:View Receivers", "LFnavHD:View Supervisors", "LFnavHD:Logout"}, items.ToArray())
    End Sub

    <Fact>
    Public Sub OtherLevelSeesIntroductionAndLogoutOnly()
        Dim b As New Browser()
        b.SignIn("viewer", "viewer7810")
        Assert.Contains(">viewer.</span>", b.Html)
        ' The pattern stops at the class prefix, so it counts plain and selected links alike,
        ' which are Introduction and Logout.
        Assert.Equal(2, Regex.Matches(b.Html, "class=""LFnavHD").Count)
        Assert.Contains(">Logout</a>", b.Html)
        Assert.DoesNotContain("Device Status", b.Html)
    End Sub

    <Fact>
    Public Sub WrongPasswordAndEmptyNameAreRefused()
        Dim b As New Browser()
        b.SignIn("admin", "wrong")
        Assert.Contains("The user name or password is wrong.", b.Html)
        b.SignIn("", "admin7810")
        Assert.Contains("Please enter your user name.", b.Html)
        ' Neither refused attempt may leave a session, so the introduction page must still send
        ' this Browser to Login.aspx.
        b.Get("Default.aspx")
        Assert.Contains("Login.aspx", b.Url)
    End Sub

    <Fact>
    Public Sub LogoutLeadsToLoginAndDefaultIsOutOfReach()
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        b.Get("UserLogout.aspx")
        Assert.Contains("/TornezoDirect/Login.aspx", b.Url)
        b.Get("Default.aspx")
        ' ReturnUrl shows that the guard turned away an anonymous request, rather than the page
        ' having been opened directly.
        Assert.Contains("/TornezoDirect/Login.aspx?ReturnUrl=", b.Url)
    End Sub

    ''' <summary>The ticket holds 127.0.0.1; the same cookies sent from 127.0.0.2 count as anonymous.</summary>
    <Fact>
    Public Sub TicketOfAnotherClientAddressIsAnonymous()
        Dim b As New Browser()
        b.SignIn("admin", "admin7810")
        Dim address As New Uri(BaseUrl & "Default.aspx")
        Dim cookies As String = b.Cookies.GetCookieHeader(address)
        Assert.StartsWith("HTTP/1.1 200", RawGet(address, cookies, "127.0.0.1"))
        Dim other As String = RawGet(address, cookies, "127.0.0.2")
        Assert.StartsWith("HTTP/1.1 302", other)
        Assert.Contains("Location: /TornezoDirect/Login.aspx", other)
    End Sub

    Private Shared Function RawGet(ByVal address As Uri, ByVal cookies As String, ByVal from As String) As String
        ' Binding the local end to the given address with port 0 picks the source IP that the
        ' server sees and leaves the port to the system. Any 127.x address is loopback.
        Using client As New Sockets.TcpClient(New IPEndPoint(IPAddress.Parse(from), 0))
            client.Connect("127.0.0.1", address.Port)
            ' Connection: close makes the server end the stream after one response, so ReadToEnd
            ' returns.
            Dim request As Byte() = Encoding.ASCII.GetBytes("GET " & address.PathAndQuery & " HTTP/1.1" & vbCrLf &
                "Host: " & address.Authority & vbCrLf & "Cookie: " & cookies & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
            client.GetStream().Write(request, 0, request.Length)
            Return New StreamReader(client.GetStream()).ReadToEnd()
        End Using
    End Function

    <Fact>
    Public Sub VerifyLoginCallsTheSignInLibrary()
        ' VerifyLogin fills id and level, and a zero result means the name and password were
        ' accepted.
        Dim id As Double, level As Integer
        Assert.Equal(0, Common_Code.VerifyLogin("viewer", "viewer7810", id, level))
        Assert.Equal(2.0, id)
        Assert.Equal(2, level)
        Assert.NotEqual(0, Common_Code.VerifyLogin("viewer", "admin7810", id, level))
    End Sub

End Class
