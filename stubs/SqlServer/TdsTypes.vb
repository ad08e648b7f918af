' Stand-in for SQL Server: TDS data types read from RPC parameters and written in replies.
Public Class TdsType
    Public Code As Byte
    Public Length As Integer
    Public Scale As Byte

    Public Const INTN As Byte = &H26
    Public Const FLTN As Byte = &H6D
    Public Const DATETIMN As Byte = &H6F
    Public Const NVARCHAR As Byte = &HE7
    Public Const BIGVARCHR As Byte = &HA7
    Public Const BIGVARBIN As Byte = &HA5

    Public Shared Function Read(ByVal r As BinaryReader) As TdsType
        Dim t As New TdsType()
        t.Code = r.ReadByte()
        Select Case t.Code
            Case &H26, &H6D, &H68, &H6F, &H6E, &H24
                t.Length = r.ReadByte()
            Case &H2A, &H29, &H2B
                t.Scale = r.ReadByte()
            Case &H28
            Case &H6A, &H6C
                t.Length = r.ReadByte()
                r.ReadByte()
                t.Scale = r.ReadByte()
            Case &HA7, &HAF, &HE7, &HEF
                t.Length = r.ReadUInt16()
                r.ReadBytes(5)
            Case &HA5, &HAD
                t.Length = r.ReadUInt16()
            Case &H30, &H32 : t.Length = 1
            Case &H34 : t.Length = 2
            Case &H38, &H3B, &H3A, &H7A : t.Length = 4
            Case &H7F, &H3E, &H3D, &H3C : t.Length = 8
            Case &H1F : t.Length = 0
            ' Other types, such as xml, sql_variant, text, image or table-valued parameters, throw
            ' here, while SQL Server accepts them as RPC parameters.
            Case Else
                Throw New NotSupportedException("TDS type " & t.Code)
        End Select
        Return t
    End Function

    Private ReadOnly Property IsFixed As Boolean
        Get
            Return Array.IndexOf(New Byte() {&H30, &H32, &H34, &H38, &H3B, &H3A, &H7A, &H7F, &H3E, &H3D, &H3C, &H1F}, Code) >= 0
        End Get
    End Property

    Private ReadOnly Property IsLong As Boolean
        Get
            Return Array.IndexOf(New Byte() {&HA7, &HAF, &HE7, &HEF, &HA5, &HAD}, Code) >= 0
        End Get
    End Property

    ''' <summary>Reads one value of this type; DBNull for NULL.</summary>
    Public Function ReadValue(ByVal r As BinaryReader) As Object
        Dim data As Byte()
        If IsFixed Then
            data = r.ReadBytes(Length)
        ElseIf IsLong AndAlso Length = &HFFFF Then
            Dim total As ULong = r.ReadUInt64()
            If total = ULong.MaxValue Then Return DBNull.Value
            Dim ms As New MemoryStream()
            Do
                Dim chunk As Integer = CInt(r.ReadUInt32())
                If chunk = 0 Then Exit Do
                ms.Write(r.ReadBytes(chunk), 0, chunk)
            Loop
            data = ms.ToArray()
        ElseIf IsLong Then
            Dim n As UShort = r.ReadUInt16()
            If n = &HFFFF Then Return DBNull.Value
            data = r.ReadBytes(n)
        Else
            Dim n As Byte = r.ReadByte()
            If n = 0 Then Return DBNull.Value
            data = r.ReadBytes(n)
        End If
        If Code = &H1F Then Return DBNull.Value
        Select Case Code
            Case &H26, &H30, &H34, &H38, &H7F
                Select Case data.Length
                    Case 1 : Return CLng(data(0))
                    Case 2 : Return CLng(BitConverter.ToInt16(data, 0))
                    Case 4 : Return CLng(BitConverter.ToInt32(data, 0))
                    Case Else : Return BitConverter.ToInt64(data, 0)
                End Select
            Case &H6D, &H3B, &H3E
                If data.Length = 4 Then Return CDbl(BitConverter.ToSingle(data, 0))
                Return BitConverter.ToDouble(data, 0)
            Case &H68, &H32
                Return data(0) <> 0
            Case &H6F, &H3D, &H3A
                If data.Length = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(data, 0)).AddMinutes(BitConverter.ToUInt16(data, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(data, 0)).AddMilliseconds(BitConverter.ToUInt32(data, 4) * 10 / 3)
            Case &HE7, &HEF
                Return Encoding.Unicode.GetString(data)
            ' Varchar bytes are decoded as UTF-8 whatever the collation, while SQL Server reads
            ' them in the collation's code page.
            Case &HA7, &HAF
                Return Encoding.UTF8.GetString(data)
            Case &H6A, &H6C
                Dim magnitude As Decimal = 0
                For i As Integer = data.Length - 1 To 1 Step -1
                    magnitude = magnitude * 256 + data(i)
                Next
                magnitude /= CDec(Math.Pow(10, Scale))
                Return If(data(0) = 1, magnitude, -magnitude)
            Case Else
                ' Values of date, time, datetime2, datetimeoffset, money and uniqueidentifier
                ' types come back as their raw bytes, unlike SQL Server, which reads them as
                ' values of those types.
                Return data
        End Select
    End Function

End Class

''' <summary>The column kinds that the stand-in's tables hold.</summary>
Public Enum ColumnKind
    Int
    BigInt
    Float
    Str
    DateTime
End Enum

Public Class Column
    Public Name As String
    Public Kind As ColumnKind

    Public Sub New(ByVal name As String, ByVal kind As ColumnKind)
        Me.Name = name
        Me.Kind = kind
    End Sub
End Class

''' <summary>Builds the token stream of a reply.</summary>
Public Class TdsWriter
    Private ReadOnly ms As New MemoryStream()
    Private ReadOnly w As New BinaryWriter(ms)

    Public Function ToArray() As Byte()
        w.Flush()
        Return ms.ToArray()
    End Function

    Private Shared Function Token(ByVal build As Action(Of BinaryWriter)) As Byte()
        Dim body As New MemoryStream()
        Dim bw As New BinaryWriter(body)
        build(bw)
        bw.Flush()
        Return body.ToArray()
    End Function

    Private Sub WithLength(ByVal tokenType As Byte, ByVal body As Byte())
        w.Write(tokenType)
        w.Write(CUShort(body.Length))
        w.Write(body)
    End Sub

    Public Shared Sub BVarChar(ByVal bw As BinaryWriter, ByVal s As String)
        bw.Write(CByte(s.Length))
        bw.Write(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub EnvChange(ByVal type As Byte, ByVal newValue As String, ByVal oldValue As String)
        WithLength(&HE3, Token(Sub(bw)
                                   bw.Write(type)
                                   BVarChar(bw, newValue)
                                   BVarChar(bw, oldValue)
                               End Sub))
    End Sub

    Public Sub EnvChangeBytes(ByVal type As Byte, ByVal newValue As Byte())
        WithLength(&HE3, Token(Sub(bw)
                                   bw.Write(type)
                                   bw.Write(CByte(newValue.Length))
                                   bw.Write(newValue)
                                   bw.Write(CByte(0))
                               End Sub))
    End Sub

    Public Sub LoginAck(ByVal program As String)
        WithLength(&HAD, Token(Sub(bw)
                                   bw.Write(CByte(1))
                                   bw.Write(New Byte() {&H74, 0, 0, &H4})
                                   BVarChar(bw, program)
                                   bw.Write(New Byte() {15, 0, 7, 208})
                               End Sub))
    End Sub

    Public Sub ErrorToken(ByVal message As String)
        WithLength(&HAA, Token(Sub(bw)
                                   bw.Write(2812)
                                   bw.Write(CByte(1))
                                   bw.Write(CByte(16))
                                   bw.Write(CUShort(message.Length))
                                   bw.Write(Encoding.Unicode.GetBytes(message))
                                   BVarChar(bw, "LORVALIN")
                                   BVarChar(bw, "")
                                   bw.Write(1)
                               End Sub))
    End Sub

    Public Sub Done(ByVal tokenType As Byte, ByVal status As Integer, ByVal count As Long)
        w.Write(tokenType)
        w.Write(CUShort(status))
        w.Write(CUShort(0))
        w.Write(count)
    End Sub

    Public Sub ReturnStatus(ByVal value As Integer)
        w.Write(CByte(&H79))
        w.Write(value)
    End Sub

    Private Sub TypeInfo(ByVal kind As ColumnKind)
        Select Case kind
            Case ColumnKind.Int : w.Write(TdsType.INTN) : w.Write(CByte(4))
            Case ColumnKind.BigInt : w.Write(TdsType.INTN) : w.Write(CByte(8))
            Case ColumnKind.Float : w.Write(TdsType.FLTN) : w.Write(CByte(8))
            Case ColumnKind.DateTime : w.Write(TdsType.DATETIMN) : w.Write(CByte(8))
            Case ColumnKind.Str : w.Write(TdsType.NVARCHAR) : w.Write(CUShort(8000)) : w.Write(TdsSession.Collation)
        End Select
    End Sub

    Private Sub Value(ByVal kind As ColumnKind, ByVal v As Object)
        Dim isNull As Boolean = v Is Nothing OrElse TypeOf v Is DBNull
        Select Case kind
            Case ColumnKind.Int
                If isNull Then w.Write(CByte(0)) Else w.Write(CByte(4)) : w.Write(CInt(v))
            Case ColumnKind.BigInt
                If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CLng(v))
            Case ColumnKind.Float
                If isNull Then w.Write(CByte(0)) Else w.Write(CByte(8)) : w.Write(CDbl(v))
            Case ColumnKind.DateTime
                If isNull Then
                    w.Write(CByte(0))
                Else
                    Dim d As DateTime = CDate(v)
                    Dim base As New DateTime(1900, 1, 1)
                    w.Write(CByte(8))
                    w.Write(CInt((d.Date - base).TotalDays))
                    w.Write(CUInt(Math.Round(d.TimeOfDay.TotalMilliseconds * 3 / 10)))
                End If
            Case ColumnKind.Str
                If isNull Then
                    w.Write(CUShort(&HFFFF))
                Else
                    Dim bytes As Byte() = Encoding.Unicode.GetBytes(CStr(v))
                    w.Write(CUShort(bytes.Length))
                    w.Write(bytes)
                End If
        End Select
    End Sub

    Public Sub ColMetadata(ByVal columns As List(Of Column))
        w.Write(CByte(&H81))
        w.Write(CUShort(columns.Count))
        For Each c As Column In columns
            w.Write(0UI)
            w.Write(CUShort(&H9))
            TypeInfo(c.Kind)
            BVarChar(w, c.Name)
        Next
    End Sub

    Public Sub Row(ByVal columns As List(Of Column), ByVal values As Object())
        w.Write(CByte(&HD1))
        For i As Integer = 0 To columns.Count - 1
            Value(columns(i).Kind, values(i))
        Next
    End Sub

    ''' <summary>An output parameter, returned in the type the client declared it with.</summary>
    Public Sub ReturnValue(ByVal p As ProcedureParameter)
        w.Write(CByte(&HAC))
        w.Write(CUShort(p.Ordinal))
        BVarChar(w, p.Name)
        w.Write(CByte(1))
        w.Write(0UI)
        w.Write(CUShort(&H9))
        Dim isNull As Boolean = p.Value Is Nothing OrElse TypeOf p.Value Is DBNull
        Select Case p.Type.Code
            Case TdsType.BIGVARCHR, &HAF
                w.Write(TdsType.BIGVARCHR) : w.Write(CUShort(8000)) : w.Write(TdsSession.Collation)
                If isNull Then
                    w.Write(CUShort(&HFFFF))
                Else
                    ' Encoded as UTF-8, while SQL Server encodes varchar in the declared
                    ' collation's code page.
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(CStr(p.Value))
                    w.Write(CUShort(bytes.Length))
                    w.Write(bytes)
                End If
            Case TdsType.NVARCHAR, &HEF
                TypeInfo(ColumnKind.Str) : Value(ColumnKind.Str, p.Value)
            Case TdsType.FLTN, &H3B, &H3E
                TypeInfo(ColumnKind.Float) : Value(ColumnKind.Float, p.Value)
            Case TdsType.DATETIMN, &H3D
                TypeInfo(ColumnKind.DateTime) : Value(ColumnKind.DateTime, p.Value)
            Case Else
                ' Every other declared type, such as int, bit, decimal or varbinary, is sent back
                ' as an 8-byte bigint, while SQL Server returns an output parameter in its
                ' declared type.
                TypeInfo(ColumnKind.BigInt) : Value(ColumnKind.BigInt, p.Value)
        End Select
    End Sub

End Class
