' Stand-in for SQL Server: the tables loaded from the seed file and the stored procedures that the
' portal calls. Changes stay in memory for the run; each one is also written as a line to the log.
Public Class ProcedureParameter
    Public Name As String
    Public Value As Object
    Public IsOutput As Boolean
    Public Ordinal As Integer
    Public Type As TdsType
End Class

Public Class ProcedureCall
    Public ReadOnly Name As String
    Public ReadOnly Parameters As New List(Of ProcedureParameter)

    Public Sub New(ByVal name As String)
        Dim parts As String() = name.Split("."c)
        ' Only the part after the last dot is kept, with its brackets trimmed, so any database or
        ' schema prefix is ignored and dbo.x and other.x reach the same case, whereas SQL Server
        ' resolves the name in the database and schema given.
        Me.Name = parts(parts.Length - 1).Trim("["c, "]"c)
    End Sub

    Public Sub Add(ByVal name As String, ByVal value As Object, ByVal isOutput As Boolean, ByVal ordinal As Integer, ByVal type As TdsType)
        Parameters.Add(New ProcedureParameter With {.Name = name, .Value = value, .IsOutput = isOutput, .Ordinal = ordinal, .Type = type})
    End Sub

    ''' <summary>The parameter's value, DBNull when it is NULL or was not sent.</summary>
    Public Function Item(ByVal name As String) As Object
        For Each p As ProcedureParameter In Parameters
            If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then Return p.Value
        Next
        Return DBNull.Value
    End Function

    Public Sub SetOutput(ByVal name As String, ByVal value As Object)
        For Each p As ProcedureParameter In Parameters
            If String.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase) Then p.Value = value
        Next
    End Sub
End Class

Public Class ResultSet
    Public Columns As New List(Of Column)
    Public Rows As New List(Of Object())
End Class

Public Class ProcedureResult
    Public Sets As New List(Of ResultSet)
End Class

''' <summary>A table of the seed file: typed columns and rows keyed by column name.</summary>
Public Class Table
    Public Columns As New List(Of Column)
    Public Rows As New List(Of Dictionary(Of String, Object))

    Public Function Select_(ByVal rows As IEnumerable(Of Dictionary(Of String, Object)), ByVal names As String) As ResultSet
        Dim rs As New ResultSet()
        For Each n As String In names.Split(","c)
            rs.Columns.Add(Columns.Find(Function(c) String.Equals(c.Name, n.Trim(), StringComparison.OrdinalIgnoreCase)))
        Next
        For Each row As Dictionary(Of String, Object) In rows
            Dim values(rs.Columns.Count - 1) As Object
            For i As Integer = 0 To rs.Columns.Count - 1
                values(i) = row(rs.Columns(i).Name)
            Next
            rs.Rows.Add(values)
        Next
        Return rs
    End Function
End Class

Public Module Database

    Private ReadOnly Tables As New Dictionary(Of String, Table)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly Gate As New Object()
    Private LogPath As String
    Private NextSessionId As Long = 1

    Private Const DEVICE_COLUMNS As String = "SubscriberId, MACAddress, CityNumber, CSNumber, AccountNumber, ReceiverNumber, GroupNumber, SubscriberName, LastSoftVer, LastIP, MonitorPort, LastHeard, StatusDetail, CommStatus, AccountStatus, Supervision"
    Private Const MESSAGE_COLUMNS As String = "Message, Orgdev, MACAddress, MessageDateTime, Description, MessageId, NOO"
    Private Const QOS_COLUMNS As String = "MinSigStrength, MaxSigStrength, ReceiverLevel, QOSMessageType, RAT, SignalQualityLevel, LineVoltage, BatteryVoltage"

    ''' <summary>
    ''' Seed format: "[Table]", a tab-separated header of Name:kind (int, bigint, float, str,
    ''' datetime), then tab-separated rows. NULL is a null; a datetime "now-3d" (or h, m) is relative
    ''' to the start; "\n" in a str is a line break.
    ''' </summary>
    Public Sub Load(ByVal seedPath As String, ByVal logFile As String)
        LogPath = logFile
        Dim now As DateTime = DateTime.Now
        Dim current As Table = Nothing
        For Each line As String In File.ReadAllLines(seedPath)
            If line.Trim() = "" OrElse line.StartsWith("#") Then Continue For
            If line.StartsWith("[") Then
                current = New Table()
                Tables(line.Trim("["c, "]"c, " "c)) = current
            ElseIf current.Columns.Count = 0 Then
                For Each h As String In line.Split(ControlChars.Tab)
                    Dim parts As String() = h.Split(":"c)
                    current.Columns.Add(New Column(parts(0), CType([Enum].Parse(GetType(ColumnKind), parts(1), True), ColumnKind)))
                Next
            Else
                Dim fields As String() = line.Split(ControlChars.Tab)
                Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                For i As Integer = 0 To current.Columns.Count - 1
                    row(current.Columns(i).Name) = Parse(fields(i), current.Columns(i).Kind, now)
                Next
                current.Rows.Add(row)
            End If
        Next
    End Sub

    Private Function Parse(ByVal text As String, ByVal kind As ColumnKind, ByVal now As DateTime) As Object
        If text = "NULL" Then Return DBNull.Value
        Select Case kind
            Case ColumnKind.Int : Return Integer.Parse(text)
            Case ColumnKind.BigInt : Return Long.Parse(text)
            Case ColumnKind.Float : Return Double.Parse(text, Globalization.CultureInfo.InvariantCulture)
            Case ColumnKind.DateTime
                Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(text, "^now-(\d+)([dhm])$")
                If Not m.Success Then Return DateTime.Parse(text, Globalization.CultureInfo.InvariantCulture)
                Dim n As Integer = Integer.Parse(m.Groups(1).Value)
                Select Case m.Groups(2).Value
                    Case "d" : Return now.AddDays(-n)
                    Case "h" : Return now.AddHours(-n)
                    Case Else : Return now.AddMinutes(-n)
                End Select
            Case Else : Return text.Replace("\n", vbCrLf)
        End Select
    End Function

    Private Sub Log(ByVal text As String)
        File.AppendAllText(LogPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & text & Environment.NewLine)
    End Sub

    Private Function Same(ByVal a As Object, ByVal b As Object) As Boolean
        If a Is Nothing OrElse b Is Nothing OrElse TypeOf a Is DBNull OrElse TypeOf b Is DBNull Then Return False
        If IsNumeric(a) AndAlso IsNumeric(b) Then Return CDec(a) = CDec(b)
        Return String.Equals(CStr(a).Trim(), CStr(b).Trim(), StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function Devices() As Table
        Return Tables("Devices")
    End Function

    Private Function DevicesByAccount(ByVal acct As Object, ByVal city As Object, ByVal cs As Object) As List(Of Dictionary(Of String, Object))
        Return Devices().Rows.FindAll(Function(d) Same(d("AccountNumber"), acct) AndAlso Same(d("CityNumber"), city) AndAlso Same(d("CSNumber"), cs))
    End Function

    Private Function DevicesByMac(ByVal mac As Object) As List(Of Dictionary(Of String, Object))
        Return Devices().Rows.FindAll(Function(d) Same(d("MACAddress"), mac))
    End Function

    Private Function One(ByVal rs As ResultSet) As ProcedureResult
        Dim result As New ProcedureResult()
        result.Sets.Add(rs)
        Return result
    End Function

    ''' <summary>Newest first; the last ten, or those of the last month.</summary>
    Private Function Messages(ByVal devices As List(Of Dictionary(Of String, Object)), ByVal lastMonth As Boolean) As ProcedureResult
        Dim t As Table = Tables("Messages")
        Dim rows As List(Of Dictionary(Of String, Object)) = t.Rows.FindAll(Function(m) devices.Exists(Function(d) Same(d("MACAddress"), m("MACAddress"))))
        rows.Sort(Function(a, b) CDate(b("MessageDateTime")).CompareTo(CDate(a("MessageDateTime"))))
        If lastMonth Then
            rows = rows.FindAll(Function(m) CDate(m("MessageDateTime")) >= DateTime.Now.AddMonths(-1))
        ElseIf rows.Count > 10 Then
            rows = rows.GetRange(0, 10)
        End If
        Return One(t.Select_(rows, MESSAGE_COLUMNS))
    End Function

    ''' <summary>By MAC when one is given, else by SubscriberId when not negative, else by account.</summary>
    Private Function Qos(ByVal c As ProcedureCall, ByVal lastMonths As Boolean) As ProcedureResult
        Dim found As List(Of Dictionary(Of String, Object))
        If Not TypeOf c.Item("@MACstr") Is DBNull Then
            found = DevicesByMac(c.Item("@MACstr"))
        ElseIf CLng(c.Item("@SubscriberId")) >= 0 Then
            found = Devices().Rows.FindAll(Function(d) Same(d("SubscriberId"), c.Item("@SubscriberId")))
        Else
            found = DevicesByAccount(c.Item("@AccountNumberstr"), c.Item("@CityNumber"), c.Item("@CSNumber"))
        End If
        Dim t As Table = Tables("QOS")
        Dim rows As List(Of Dictionary(Of String, Object)) = t.Rows.FindAll(Function(q) found.Exists(Function(d) Same(d("SubscriberId"), q("SubscriberId"))))
        rows.Sort(Function(a, b) CDate(b("MessageDateTime")).CompareTo(CDate(a("MessageDateTime"))))
        If lastMonths Then rows = rows.FindAll(Function(q) CDate(q("MessageDateTime")) >= DateTime.Now.AddMonths(-3))
        Return One(t.Select_(rows, QOS_COLUMNS))
    End Function

    Public Function Execute(ByVal c As ProcedureCall) As ProcedureResult
        ' Every call from every connection runs one at a time under this one lock, whereas SQL
        ' Server runs sessions concurrently, so one slow call here holds up all other clients.
        SyncLock Gate
            Select Case c.Name.ToLowerInvariant()
                Case "sp_testconnect"
                    Dim rs As New ResultSet()
                    rs.Columns.Add(New Column("Output", ColumnKind.Int))
                    rs.Rows.Add(New Object() {1})
                    Return One(rs)
                Case "sp_getdatabaseversioninfo"
                    Return One(Tables("Version").Select_(Tables("Version").Rows, "ScriptVersion, SetupVersion"))
                Case "sp_getdevicerecordbyaccount2", "sp_getdevicerecordbyaccount2tendigit"
                    Return One(Devices().Select_(DevicesByAccount(c.Item("@AcctStr"), c.Item("@CityStr"), c.Item("@CSStr")), DEVICE_COLUMNS))
                Case "sp_getdevicerecordbymac2"
                    Return One(Devices().Select_(DevicesByMac(c.Item("@MACStr")), DEVICE_COLUMNS))
                Case "proc_tornezodirect_getdevicetype_v1"
                    Return One(Devices().Select_(DevicesByMac(c.Item("@MAC")), "DeviceTypeID"))
                Case "sp_getfile"
                    Dim stored As Dictionary(Of String, Object) = Tables("Files").Rows.Find(Function(f) Same(f("SubscriberId"), c.Item("@SubscriberId")) AndAlso Same(f("FileName"), c.Item("@FileName")))
                    c.SetOutput("@FileData", If(stored Is Nothing, DBNull.Value, stored("FileData")))
                    Return New ProcedureResult()
                Case "sp_savefile"
                    Dim text As String = Encoding.UTF8.GetString(CType(c.Item("@FileData"), Byte()))
                    Dim files As Table = Tables("Files")
                    files.Rows.RemoveAll(Function(f) Same(f("SubscriberId"), c.Item("@SubscriberID")) AndAlso Same(f("FileName"), c.Item("@Filename")))
                    Dim row As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
                    row("SubscriberId") = CInt(c.Item("@SubscriberID"))
                    row("FileName") = c.Item("@Filename")
                    row("FileType") = c.Item("@FileType")
                    row("FileData") = text
                    files.Rows.Add(row)
                    Log("SaveFile SubscriberId=" & CStr(c.Item("@SubscriberID")) & " FileName=" & CStr(c.Item("@Filename")) & " FileType=" & CStr(c.Item("@FileType")) & " FileData=" & text.Replace(vbCr, "").Replace(vbLf, "\n"))
                    Return New ProcedureResult()
                Case "sp_savesessionrequest"
                    Dim id As Long = NextSessionId
                    NextSessionId += 1
                    c.SetOutput("@SessionID", id)
                    Log("SessionRequest SessionID=" & id & " SubId=" & CStr(c.Item("@SubId")) & " MACAddress=" & CStr(c.Item("@MACAddress")) & " Action=" & CStr(c.Item("@Action")) & " SessionData=" & CStr(c.Item("@SessionData")) & " SessionStatus=" & CStr(c.Item("@SessionStatus")))
                    Return New ProcedureResult()
                Case "sp_updatesubscriberstatusbymac"
                    For Each d As Dictionary(Of String, Object) In DevicesByMac(c.Item("@MACStr"))
                        d("AccountStatus") = CInt(c.Item("@AccountStatus"))
                    Next
                    Log("SubscriberStatus MACAddress=" & CStr(c.Item("@MACStr")) & " AccountStatus=" & CStr(c.Item("@AccountStatus")))
                    Return New ProcedureResult()
                Case "sp_getmessageslasttenbycitycsacctdirect", "sp_getmessageslastmonthbycitycsacctdirect"
                    Return Messages(DevicesByAccount(c.Item("@AcctStr"), c.Item("@CityStr"), c.Item("@CSStr")), c.Name.ToLowerInvariant().Contains("lastmonth"))
                Case "sp_getmessageslasttenbymac", "sp_getmessageslastmonthbymac", "sp_getmessageslasttenbymacdirect", "sp_getmessageslastmonthbymacdirect"
                    Return Messages(DevicesByMac(c.Item("@MACStr")), c.Name.ToLowerInvariant().Contains("lastmonth"))
                Case "sp_getmessagedetail"
                    Dim t As Table = Tables("Messages")
                    Return One(t.Select_(t.Rows.FindAll(Function(m) Same(m("MessageId"), c.Item("@MessageId"))), MESSAGE_COLUMNS & ", AlarmData"))
                Case "sp_getqossummarybysubidormac"
                    Return Qos(c, False)
                Case "sp_getqossummarylastmonths"
                    Return Qos(c, True)
                Case Else
                    Throw New InvalidOperationException("Could not find stored procedure '" & c.Name & "'.")
            End Select
        End SyncLock
    End Function

End Module
