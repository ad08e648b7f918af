' Helpers for the tests: where the started site and the SQL Server stand-in are, and a browser-like
' session with cookies and the last page's form.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module Site
    ''' <summary>
    ''' Found once when the module is first used, by walking up from the test binaries.
    ''' </summary>
    Public ReadOnly Root As String = FindRoot()
    ''' <summary>
    ''' Each port comes from an environment variable, with a fallback when it is unset.
    ''' </summary>
    Public ReadOnly BaseUrl As String = "http://127.0.0.1:" & Setting("LORVALIN_PORT", "8080") & "/TornezoDirect/"
    ''' <summary>
    ''' Pooling=False opens a new connection for each call instead of reusing a pooled one.
    ''' </summary>
    Public ReadOnly Connection As String = "Data Source=127.0.0.1," & Setting("LORVALIN_SQL_PORT", "14330") & ";Initial Catalog=PC7810;User ID=TornezoApp;Password=TornezoApp;Encrypt=False;Pooling=False"

    Private Function Setting(ByVal name As String, ByVal fallback As String) As String
        Dim value As String = Environment.GetEnvironmentVariable(name)
        ' An empty variable is treated as unset.
        Return If(String.IsNullOrEmpty(value), fallback, value)
    End Function

    Private Function FindRoot() As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        ' Climbs one folder at a time until start.sh is found; trimming the trailing "/" makes
        ' GetDirectoryName go to the parent instead of just dropping the slash, and if no folder
        ' has the file the climb reaches Nothing and Path.Combine throws.
        While Not File.Exists(Path.Combine(d, "start.sh"))
            d = Path.GetDirectoryName(d.TrimEnd("/"c))
        End While
        Return d
    End Function

    ''' <summary>The lines of the SQL Server stand-in's log of changes.</summary>
    Public Function LogLines() As String()
        ' Read fresh on each call, so tests can compare its length before and after an action.
        Return File.ReadAllLines(Path.Combine(Root, "run", "sqlserver.log"))
    End Function

    ''' <summary>Runs the action with ENTERPRISE_MODE_ set in this process's registry, then sets it back to 0.</summary>
    Public Sub InEnterpriseMode(ByVal mode As Integer, ByVal action As Action)
        Dim key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("SOFTWARE\\HONEYWELL\\7810PC")
        ' The mode is written as text.
        key.SetValue("ENTERPRISE_MODE_", mode.ToString())
        Try
            action()
        Finally
            ' Set back to "0" whatever it was before, so the mode after the action is always 0,
            ' even if the action throws.
            key.SetValue("ENTERPRISE_MODE_", "0")
        End Try
    End Sub
End Module

Public Class Browser
    ''' <summary>
    ''' The container is given to every request, so the sign-in cookie carries through later gets
    ''' and posts.
    ''' </summary>
    Public ReadOnly Cookies As New CookieContainer()
    Public Html As String = ""
    Public Url As String = ""
    Public Status As Integer
    ''' <summary>
    ''' The form values the last page would post, rebuilt after every response.
    ''' </summary>
    Private Fields As New Dictionary(Of String, String)

    Public Function [Get](ByVal page As String) As String
        ' A page name is resolved against BaseUrl; a Nothing body makes Send do a GET.
        Return Send(New Uri(New Uri(BaseUrl), page).ToString(), Nothing)
    End Function

    Private Function Send(ByVal address As String, ByVal body As String) As String
        Dim request As HttpWebRequest = CType(WebRequest.Create(address), HttpWebRequest)
        request.CookieContainer = Cookies
        request.AllowAutoRedirect = True
        If body IsNot Nothing Then
            request.Method = "POST"
            request.ContentType = "application/x-www-form-urlencoded"
            Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
            request.ContentLength = bytes.Length
            request.GetRequestStream().Write(bytes, 0, bytes.Length)
        End If
        Dim response As HttpWebResponse
        Try
            response = CType(request.GetResponse(), HttpWebResponse)
        Catch ex As WebException When ex.Response IsNot Nothing
            response = CType(ex.Response, HttpWebResponse)
        End Try
        Using response
            Status = CInt(response.StatusCode)
            ' Holds the final address after any redirects, which later posts resolve the form
            ' action against.
            Url = response.ResponseUri.ToString()
            Html = New StreamReader(response.GetResponseStream()).ReadToEnd()
        End Using
        ReadForm()
        Return Html
    End Function

    Private Shared Function Attr(ByVal tag As String, ByVal name As String) As String
        ' Only double-quoted attributes preceded by whitespace are found, and the value is
        ' HTML-decoded.
        Dim m As Match = Regex.Match(tag, "\s" & name & "=""([^""]*)""", RegexOptions.IgnoreCase)
        Return If(m.Success, WebUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>What a browser would post from the page's form: enabled inputs, checked boxes, selected options.</summary>
    Private Sub ReadForm()
        Fields = New Dictionary(Of String, String)
        For Each m As Match In Regex.Matches(Html, "<input[^>]*>", RegexOptions.IgnoreCase)
            Dim name As String = Attr(m.Value, "name")
            ' An input without a type counts as text.
            Dim type As String = If(Attr(m.Value, "type"), "text").ToLower()
            ' Disabled inputs and submit buttons are left out; Click adds only the button that was
            ' pressed.
            If name Is Nothing OrElse Attr(m.Value, "disabled") IsNot Nothing OrElse type = "submit" Then Continue For
            If type = "checkbox" Then
                ' A checked box posts "on" and an unchecked one is left out, as a browser does.
                If Attr(m.Value, "checked") IsNot Nothing Then Fields(name) = "on"
            Else
                ' Hidden inputs, such as ASP.NET's view state, are carried back this way.
                Fields(name) = If(Attr(m.Value, "value"), "")
            End If
        Next
        For Each m As Match In Regex.Matches(Html, "(<select[^>]*>)(.*?)</select>", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            Dim name As String = Attr(m.Groups(1).Value, "name")
            If name Is Nothing OrElse Attr(m.Groups(1).Value, "disabled") IsNot Nothing Then Continue For
            ' Takes the first option with "selected" anywhere in its tag, or else the first
            ' option, as a browser posts.
            Dim selected As Match = Regex.Match(m.Groups(2).Value, "<option[^>]*selected[^>]*>", RegexOptions.IgnoreCase)
            If Not selected.Success Then selected = Regex.Match(m.Groups(2).Value, "<option[^>]*>", RegexOptions.IgnoreCase)
            If selected.Success Then Fields(name) = Attr(selected.Value, "value")
        Next
    End Sub

    Private Function FullName(ByVal id As String) As String
        For Each name As String In Fields.Keys
            ' A control id matches the full name or the part after a "$" naming-container prefix;
            ' the first match in the dictionary wins.
            If name = id OrElse name.EndsWith("$" & id) Then Return name
        Next
        ' Names not in the form, such as disabled or unchecked inputs, are looked up in the page;
        ' failing that the id is used as it is.
        Dim m As Match = Regex.Match(Html, "name=""([^""]*\$)?" & Regex.Escape(id) & """")
        Return If(m.Success, m.Groups(1).Value & id, id)
    End Function

    ''' <summary>Sets a field of the form by its control id; Nothing unchecks a box.</summary>
    Public Sub SetField(ByVal id As String, ByVal value As String)
        Dim name As String = FullName(id)
        ' Nothing removes the field, so it is not posted at all.
        If value Is Nothing Then Fields.Remove(name) Else Fields(name) = value
    End Sub

    ''' <summary>The value the form would post, or the value of a disabled input.</summary>
    Public Function Field(ByVal id As String) As String
        Dim value As String = Nothing
        If Fields.TryGetValue(FullName(id), value) Then Return value
        ' Falls back to the input's value attribute in the page, which covers disabled inputs;
        ' Nothing if there is none.
        Return Attr(Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(FullName(id)) & """[^>]*>").Value, "value")
    End Function

    ''' <summary>Posts the form back as a click of the button, or as the change of an AutoPostBack control.</summary>
    Public Function Click(ByVal id As String, Optional ByVal button As Boolean = True) As String
        ' Posts a copy, so a click never changes Fields before the next page replaces it.
        Dim posted As New Dictionary(Of String, String)(Fields)
        Dim name As String = FullName(id)
        If button Then
            Dim tag As Match = Regex.Match(Html, "<input[^>]*name=""" & Regex.Escape(name) & """[^>]*>")
            ' A button click posts the button's name with its value, as the pressed submit button
            ' would.
            posted(name) = Attr(tag.Value, "value")
        Else
            ' A non-button change is posted the way ASP.NET's __doPostBack does, naming the
            ' control as the event target.
            posted("__EVENTTARGET") = name
            posted("__EVENTARGUMENT") = ""
        End If
        Dim body As New StringBuilder()
        For Each pair As KeyValuePair(Of String, String) In posted
            ' The trailing "&" is left on the body.
            body.Append(Uri.EscapeDataString(pair.Key)).Append("="c).Append(Uri.EscapeDataString(pair.Value)).Append("&"c)
        Next
        Dim action As String = Attr(Regex.Match(Html, "<form[^>]*>").Value, "action")
        ' The form's action is resolved against the current page's address.
        Return Send(New Uri(New Uri(Url), action).ToString(), body.ToString())
    End Function

    ''' <summary>Signs in through Login.aspx.</summary>
    Public Function SignIn(ByVal name As String, ByVal password As String) As String
        [Get]("Login.aspx")
        SetField("txtUserName", name)
        SetField("txtPassword", password)
        Return Click("btnLogin")
    End Function

    ''' <summary>The text of the alert that the page's Say wrote, or Nothing.</summary>
    Public Function Alert() As String
        ' Takes the first alert('...') on the page, allowing backslash escapes inside it, and
        ' unescapes only "\'".
        Dim m As Match = Regex.Match(Html, "alert\('((?:[^'\\]|\\.)*)'\)")
        Return If(m.Success, m.Groups(1).Value.Replace("\'", "'"), Nothing)
    End Function
End Class
