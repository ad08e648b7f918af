' Stand-in for SQL Server: one client connection, its TDS packets, requests and token replies.
Public Class TdsSession

    Private Const PKT_BATCH As Byte = &H1
    Private Const PKT_RPC As Byte = &H3
    Private Const PKT_REPLY As Byte = &H4
    Private Const PKT_ATTENTION As Byte = &H6
    Private Const PKT_LOGIN7 As Byte = &H10
    Private Const PKT_PRELOGIN As Byte = &H12

    ' Latin1 General, case-insensitive, as SQL Server's default collation.
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Private ReadOnly Stream As Stream
    Private PacketSize As Integer = 4096

    Public Sub New(ByVal stream As Stream)
        Me.Stream = stream
    End Sub

    Public Sub Run()
        Do
            Dim type As Byte
            Dim message As Byte() = ReadMessage(type)
            If message Is Nothing Then Exit Sub
            ' Other packet types, such as transaction manager requests, get no reply, so the
            ' client waits, where SQL Server answers them.
            Select Case type
                Case PKT_PRELOGIN
                    SendMessage(PreLoginReply())
                Case PKT_LOGIN7
                    SendMessage(LoginReply(message))
                Case PKT_RPC
                    SendMessage(RpcReply(message))
                Case PKT_BATCH
                    SendMessage(BatchReply(message))
                Case PKT_ATTENTION
                    Dim w As New TdsWriter()
                    w.Done(&HFD, &H20, 0)
                    SendMessage(w.ToArray())
            End Select
        Loop
    End Sub

    Private Function ReadExact(ByVal count As Integer) As Byte()
        Dim buffer(count - 1) As Byte
        Dim offset As Integer = 0
        While offset < count
            Dim n As Integer = Stream.Read(buffer, offset, count - offset)
            If n <= 0 Then Return Nothing
            offset += n
        End While
        Return buffer
    End Function

    ''' <summary>Reads packets up to the one marked end of message; Nothing when the client closed.</summary>
    Private Function ReadMessage(ByRef type As Byte) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim header As Byte() = ReadExact(8)
            If header Is Nothing Then Return Nothing
            type = header(0)
            Dim length As Integer = CInt(header(2)) * 256 + header(3)
            If length > 8 Then
                Dim data As Byte() = ReadExact(length - 8)
                If data Is Nothing Then Return Nothing
                body.Write(data, 0, data.Length)
            End If
            If (header(1) And 1) = 1 Then Return body.ToArray()
        Loop
    End Function

    Private Sub SendMessage(ByVal payload As Byte())
        Dim offset As Integer = 0
        Dim packetId As Integer = 1
        Do
            Dim chunk As Integer = Math.Min(PacketSize - 8, payload.Length - offset)
            Dim packet(chunk + 7) As Byte
            packet(0) = PKT_REPLY
            packet(1) = If(offset + chunk >= payload.Length, CByte(1), CByte(0))
            packet(2) = CByte((chunk + 8) >> 8)
            packet(3) = CByte((chunk + 8) And &HFF)
            ' The SPID bytes stay zero, while SQL Server sends the session's id there.
            packet(6) = CByte(packetId And &HFF)
            Array.Copy(payload, offset, packet, 8, chunk)
            Stream.Write(packet, 0, packet.Length)
            offset += chunk
            packetId += 1
        Loop While offset < payload.Length
        Stream.Flush()
    End Sub

    ''' <summary>Version, encryption not supported, no instance, thread id, no MARS.</summary>
    Private Function PreLoginReply() As Byte()
        Dim options As Byte()() = {
            New Byte() {&HF, &H0, &H7, &HD0, &H0, &H0},
            New Byte() {&H2},
            New Byte() {&H0},
            New Byte() {&H0, &H0, &H0, &H0},
            New Byte() {&H0}}
        Dim ms As New MemoryStream()
        Dim offset As Integer = options.Length * 5 + 1
        For i As Integer = 0 To options.Length - 1
            ms.WriteByte(CByte(i))
            ms.WriteByte(CByte(offset >> 8)) : ms.WriteByte(CByte(offset And &HFF))
            ms.WriteByte(0) : ms.WriteByte(CByte(options(i).Length))
            offset += options(i).Length
        Next
        ms.WriteByte(&HFF)
        For Each o As Byte() In options
            ms.Write(o, 0, o.Length)
        Next
        Return ms.ToArray()
    End Function

    ''' <summary>Any user is accepted; the client's packet size is kept.</summary>
    Private Function LoginReply(ByVal login As Byte()) As Byte()
        Dim asked As Integer = BitConverter.ToInt32(login, 8)
        If asked >= 512 AndAlso asked <= 32767 Then PacketSize = asked
        Dim w As New TdsWriter()
        ' Always reports master, whatever database the login named, where SQL Server switches to
        ' that database.
        w.EnvChange(1, "PC7810", "master")
        w.EnvChangeBytes(7, Collation)
        w.EnvChange(4, PacketSize.ToString(), PacketSize.ToString())
        w.LoginAck("SQL Server stand-in")
        w.Done(&HFD, 0, 0)
        Return w.ToArray()
    End Function

    Private Shared Function SkipAllHeaders(ByVal r As BinaryReader) As BinaryReader
        Dim total As UInteger = r.ReadUInt32()
        r.BaseStream.Position = total
        Return r
    End Function

    Private Function RpcReply(ByVal message As Byte()) As Byte()
        Dim r As BinaryReader = SkipAllHeaders(New BinaryReader(New MemoryStream(message)))
        Dim nameLength As UShort = r.ReadUInt16()
        Dim name As String
        If nameLength = &HFFFF Then
            ' A call by id, such as 10 for sp_executesql, becomes a name like #10 that no
            ' procedure matches, where SQL Server runs the built-in procedure.
            name = "#" & r.ReadUInt16()
        Else
            name = Encoding.Unicode.GetString(r.ReadBytes(nameLength * 2))
        End If
        r.ReadUInt16()
        Dim request As New ProcedureCall(name)
        Dim ordinal As Integer = 0
        While r.BaseStream.Position < r.BaseStream.Length
            Dim b As Integer = message(CInt(r.BaseStream.Position))
            ' Only the first call runs and the calls after a batch separator are dropped, whereas
            ' SQL Server runs every call of a batched RPC request.
            If b = &H80 OrElse b = &HFF OrElse b = &HFE Then Exit While
            Dim paramName As String = Encoding.Unicode.GetString(r.ReadBytes(r.ReadByte() * 2))
            Dim status As Byte = r.ReadByte()
            Dim type As TdsType = TdsType.Read(r)
            Dim value As Object = type.ReadValue(r)
            request.Add(paramName, value, (status And 1) = 1, ordinal, type)
            ordinal += 1
        End While
        Return Reply(request)
    End Function

    ''' <summary>A batch of the form EXEC name, or the name alone as SQL Server allows for a batch's first statement, runs that procedure; any other batch is answered empty.</summary>
    Private Function BatchReply(ByVal message As Byte()) As Byte()
        Dim r As BinaryReader = SkipAllHeaders(New BinaryReader(New MemoryStream(message)))
        Dim text As String = Encoding.Unicode.GetString(r.ReadBytes(CInt(r.BaseStream.Length - r.BaseStream.Position)))
        Dim m As RegularExpressions.Match = RegularExpressions.Regex.Match(text, "^\s*(\{\s*call\s+|exec(ute)?\s+)?([\w\.\[\]]+)\s*\}?\s*;?\s*$", RegularExpressions.RegexOptions.IgnoreCase)
        If m.Success Then Return Reply(New ProcedureCall(m.Groups(3).Value))
        Dim w As New TdsWriter()
        w.Done(&HFD, 0, 0)
        Return w.ToArray()
    End Function

    Private Shared Function Reply(ByVal c As ProcedureCall) As Byte()
        Dim w As New TdsWriter()
        Dim result As ProcedureResult
        Try
            result = Database.Execute(c)
        Catch ex As Exception
            w.ErrorToken(ex.Message)
            w.Done(&HFE, &H2, 0)
            Return w.ToArray()
        End Try
        For Each rs As ResultSet In result.Sets
            w.ColMetadata(rs.Columns)
            For Each row As Object() In rs.Rows
                w.Row(rs.Columns, row)
            Next
            w.Done(&HFF, &H11, rs.Rows.Count)
        Next
        ' Always 0, where SQL Server sends the procedure's own return value.
        w.ReturnStatus(0)
        For Each p As ProcedureParameter In c.Parameters
            If p.IsOutput Then w.ReturnValue(p)
        Next
        w.Done(&HFE, 0, 0)
        Return w.ToArray()
    End Function

End Class
