' Wraps stored-procedure calls that read device alarm messages, one alarm's detail, a device type
' and QOS summaries, and returns the results as DataSets. Most public methods first reject Nothing
' arguments. Each then builds a SqlDataAdapter from a connection string and a procedure name,
' which a flag selects in most methods, and fills a named table. The message queries then append
' alias expression columns. The two QOS queries pass their table through AdjustQOSData, which
' rewrites values and fills four text columns row by row. All members are Shared and keep no state
' between calls, and most failures are re-raised through Err.Raise with only the original message
' carried over.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web.Caching
Imports System.Data.SqlClient

Public Class ClassQueryDeviceMessage

    ''' <summary>
    ''' Message type codes compared against the QOSMessageType column in AdjustQOSData; the simple
    ''' and detail code of each network are always tested together, so both codes of a pair get
    ''' identical treatment.
    ''' </summary>
    Const QOS_TYPE_SIMPLE_2G As Integer = 2
    Const QOS_TYPE_DETAIL_2G As Integer = 3
    Const QOS_TYPE_INFO_REQ As Integer = 4
    Const QOS_TYPE_SIMPLE_3G As Integer = 8
    Const QOS_TYPE_DETAIL_3G As Integer = 9
    Const QOS_TYPE_SIMPLE_CDMA As Integer = 18
    Const QOS_TYPE_DETAIL_CDMA As Integer = 19
    Const QOS_TYPE_SIMPLE_4GLTE As Integer = 20
    Const QOS_TYPE_DETAIL_4GLTE As Integer = 21
    Const QOS_TYPE_SIMPLE_WIFI As Integer = 22

    ''' <summary>
    ''' Reads alarm messages for one account identified by city, CS and account strings.
    ''' GetAllMessages equal to 1 selects the last-month procedure; any other value, including 0 or
    ''' a negative number, selects the last-ten procedure. City and CS must parse as hexadecimal,
    ''' otherwise the conversion fails inside the Try and surfaces through Err.Raise.
    ''' </summary>
    Public Shared Function GetAllPC7810AlarmsByCityCSAcctDirect(ByVal GetAllMessages As Integer, ByVal conn As String, ByVal City As String, ByVal CS As String, ByVal Acct As String) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstMessages As New DataSet
        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetAllPC7810AlarmsByCityCSAcctDirect")
        End If

        If (City Is Nothing) Then
            Throw New ArgumentNullException("City", "GetAllPC7810AlarmsByCityCSAcctDirect")
        End If

        If (CS Is Nothing) Then
            Throw New ArgumentNullException("cs", "GetAllPC7810AlarmsByCityCSAcctDirect")
        End If

        If (Acct Is Nothing) Then
            Throw New ArgumentNullException("Acct", "GetAllPC7810AlarmsByCityCSAcctDirect")
        End If
        Try
            If GetAllMessages = 1 Then
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastMonthByCityCSAcctDirect", conn)
            Else
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastTenByCityCSAcctDirect", conn)
            End If
            dadGet.SelectCommand.Parameters.Add("@AcctStr", Acct)
            ' City is trimmed and uppercased before parsing in base 16, so "1a" becomes 26; CS is
            ' only uppercased, not trimmed.
            dadGet.SelectCommand.Parameters.AddWithValue("@CityStr", Convert.ToInt32(City.Trim.ToUpper, 16))
            dadGet.SelectCommand.Parameters.AddWithValue("@CSStr", Convert.ToInt32(CS.ToUpper, 16))
            ' The 60-second timeout replaces ADO.NET's default of 30 seconds for the Fill below.
            dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
            dadGet.SelectCommand.CommandTimeout = 60
            ' Fill creates the table RadioSignals2 from the procedure's result, and the alias
            ' columns below look it up by that exact name, so both spellings must stay in step.
            dadGet.Fill(dstMessages, "RadioSignals2")

            ' Each added column is an expression column that mirrors a source column converted to
            ' the given type; if the procedure stops returning a referenced column such as Orgdev
            ' or NOO, the Add throws and the whole call fails. RadioHeardDate and RadioHeardTime
            ' share one expression, so both hold the same string form of MessageDateTime.
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageParsed", GetType(String), "Message")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioNetWorkOrgin", GetType(String), "Orgdev")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioID", GetType(String), "MACAddress")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardDate", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardTime", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageDescription", GetType(String), "Description")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageId", GetType(String), "MessageId")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageNOO", GetType(Integer), "NOO")
            Return dstMessages
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            Err.Raise(vbObjectError + 38, , ErrorMessage)
        Finally
            ' dadGet is assigned only inside the Try, so if the adapter constructor throws it is
            ' still Nothing and this block does nothing.
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstMessages.Dispose()
            End If
        End Try
    End Function


    Public Shared Function GetAllPC7810Alarms(ByVal GetAllMessages As Integer, ByVal conn As String, ByVal DeviceID As String) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstMessages As New DataSet
        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetAllPC7810Alarms")
        End If

        If (DeviceID Is Nothing) Then
            Throw New ArgumentNullException("DeviceID", "GetAllPC7810Alarms")
        End If
        Try
            If GetAllMessages = 1 Then
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastMonthByMAC", conn)
            Else
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastTenByMAC", conn)
            End If
            dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
            dadGet.SelectCommand.Parameters.Add("@MACStr", DeviceID)
            dadGet.SelectCommand.CommandTimeout = 60
            dadGet.Fill(dstMessages, "RadioSignals2")

            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageParsed", GetType(String), "Message")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioNetWorkOrgin", GetType(String), "Orgdev")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioID", GetType(String), "MACAddress")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardDate", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardTime", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageDescription", GetType(String), "Description")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageId", GetType(String), "MessageId")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageNOO", GetType(Integer), "NOO")
            Return dstMessages
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            Err.Raise(vbObjectError + 38, , ErrorMessage)
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstMessages.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same flow and result shape as GetAllPC7810Alarms, differing only in calling the procedures
    ''' with the Direct suffix. A change to the alias columns must be repeated in all three message
    ''' methods to keep their tables alike.
    ''' </summary>
    Public Shared Function GetAllPC7810AlarmsDirect(ByVal GetAllMessages As Integer, ByVal conn As String, ByVal DeviceID As String) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstMessages As New DataSet
        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetAllPC7810AlarmsDirect")
        End If

        If (DeviceID Is Nothing) Then
            Throw New ArgumentNullException("DeviceID", "GetAllPC7810AlarmsDirect")
        End If
        Try
            If GetAllMessages = 1 Then
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastMonthByMACDirect", conn)
            Else
                dadGet = New SqlClient.SqlDataAdapter("sp_GetMessagesLastTenByMACDirect", conn)
            End If
            dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
            dadGet.SelectCommand.Parameters.Add("@MACStr", DeviceID)
            dadGet.SelectCommand.CommandTimeout = 60
            dadGet.Fill(dstMessages, "RadioSignals2")

            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageParsed", GetType(String), "Message")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioNetWorkOrgin", GetType(String), "Orgdev")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioID", GetType(String), "MACAddress")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardDate", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioHeardTime", GetType(String), "MessageDateTime")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageDescription", GetType(String), "Description")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageId", GetType(String), "MessageId")
            dstMessages.Tables("RadioSignals2").Columns.Add("RadioMessageNOO", GetType(Integer), "NOO")
            Return dstMessages
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            Err.Raise(vbObjectError + 38, , ErrorMessage)
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstMessages.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Reads one message's detail into table MessageDetail. Unlike the list methods, it adds
    ''' RadioMessageRawData from AlarmData and has no RadioMessageId alias. It uses the same error
    ''' number as the message lists.
    ''' </summary>
    Public Shared Function GetAlarmDetail(ByVal conn As String, ByVal MessageId As Double) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstMessage As New DataSet

        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetAlarmDetail")
        End If
        Try
            dadGet = New SqlClient.SqlDataAdapter("sp_GetMessageDetail", conn)

            If (dadGet Is Nothing) Then
                Throw New ArgumentNullException("dadGet", "GetAlarmDetail")
            End If

            dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
            ' MessageId is passed as a Double, so the parameter's SQL type is inferred from that
            ' value.
            dadGet.SelectCommand.Parameters.Add("@MessageId", MessageId)
            dadGet.SelectCommand.CommandTimeout = 60
            dadGet.Fill(dstMessage, "MessageDetail")

            dstMessage.Tables("MessageDetail").Columns.Add("RadioMessageParsed", GetType(String), "Message")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioID", GetType(String), "MACAddress")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioHeardDate", GetType(String), "MessageDateTime")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioHeardTime", GetType(String), "MessageDateTime")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioMessageDescription", GetType(String), "Description")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioMessageRawData", GetType(String), "AlarmData")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioNetWorkOrgin", GetType(String), "Orgdev")
            dstMessage.Tables("MessageDetail").Columns.Add("RadioMessageNOO", GetType(Integer), "NOO")
            Return dstMessage
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            Err.Raise(vbObjectError + 38, , ErrorMessage)
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstMessage.Dispose()
            End If
        End Try
    End Function
    ''' <summary>
    ''' Returns the DeviceTypeID of the first row the procedure yields for a MAC. The arguments are
    ''' not checked here. A null or bad connection, an empty result or a DBNull DeviceTypeID is each
    ''' caught and turns into 0, so this method reports no errors to its caller.
    ''' </summary>
    Public Shared Function GetTornezoIDeviceTypeID(ByVal MAC As String, ByVal conn As String) As Integer
        Dim DeviceTypeId As Integer = 0
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstDevice As New DataSet
        Try
            dadGet = New SqlClient.SqlDataAdapter("proc_TornezoDirect_GetDeviceType_V1", conn)
            dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
            dadGet.SelectCommand.Parameters.Add("@MAC", MAC)
            dadGet.SelectCommand.CommandTimeout = 60
            dadGet.Fill(dstDevice)
            If Not dstDevice Is Nothing Then
                ' Only row 0 is read, so when several rows match a MAC the first in result order
                ' wins. An empty result throws here and the Catch turns it into 0, and the
                ' Object-to-Integer narrowing relies on VB's loose typing.
                DeviceTypeId = dstDevice.Tables(0).Rows(0).Item("DeviceTypeID")
            Else
                DeviceTypeId = 0
            End If
        Catch ex As Exception
            DeviceTypeId = 0
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstDevice.Dispose()
            End If
        End Try
        Return DeviceTypeId 'if the query fails return DevcieType 0 which should get the default
    End Function

    ''' <summary>
    ''' Reads QOS summaries for one MAC. GetAllQOS True picks the last-months procedure, and False
    ''' picks the summary-by-subscriber-or-MAC one; both receive the same five parameters. Fixed
    ''' values fill the non-MAC parameters (-1 for the subscriber id and 0 for city, CS and
    ''' account), so DeviceID is the only caller-supplied filter.
    ''' </summary>
    Public Shared Function GetQOSDataByDeviceID(ByVal GetAllQOS As Boolean, ByVal conn As String, ByVal DeviceID As String) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstQOSData As New DataSet
        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetQOSDataByDeviceID")
        End If

        If (DeviceID Is Nothing) Then
            Throw New ArgumentNullException("DeviceID", "GetQOSDataByDeviceID")
        End If
        Try
            If GetAllQOS Then
                dadGet = New SqlClient.SqlDataAdapter("sp_GetQOSSummaryLastMonths", conn)
            Else
                dadGet = New SqlClient.SqlDataAdapter("sp_GetQOSSummaryBySubIDorMAC", conn)
            End If
            If (dadGet Is Nothing) Then
                Throw New ArgumentNullException("dadGet", "GetQOSDataByDeviceID")
            End If

            If dadGet IsNot Nothing Then
                dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
                dadGet.SelectCommand.Parameters.Add("@SubscriberId", -1)
                dadGet.SelectCommand.Parameters.Add("@MACstr", DeviceID)
                dadGet.SelectCommand.Parameters.Add("@CityNumber", 0)
                dadGet.SelectCommand.Parameters.Add("@CSNumber", 0)
                dadGet.SelectCommand.Parameters.Add("@AccountNumberstr", 0)
                dadGet.SelectCommand.CommandTimeout = 60
                ' AdjustQOSData needs the table named QOS that this Fill creates. It must run only
                ' once per table, because it adds columns under fixed names and a second call
                ' would throw a duplicate-column error.
                dadGet.Fill(dstQOSData, "QOS")
                Call AdjustQOSData(dstQOSData)
            End If
            Return dstQOSData
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            ' Offset 42 here and 41 in GetQOSDataByAcct keep the two QOS entry points' error
            ' numbers apart from each other and from the message methods' 38.
            Err.Raise(vbObjectError + 42, , ErrorMessage)
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstQOSData.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Rewrites a filled QOS table in place. It adds four string columns, then for each row negates
    ''' positive signal readings, scales voltages and fills the text columns according to
    ''' QOSMessageType and RAT. It reads MinSigStrength, MaxSigStrength, ReceiverLevel,
    ''' QOSMessageType, RAT, SignalQualityLevel, LineVoltage and BatteryVoltage. A missing QOS table
    ''' leaves dt Nothing, so the first Columns.Add throws and the caller's Catch reports it.
    ''' </summary>
    Private Shared Sub AdjustQOSData(ByRef dstMessage As DataSet)

        Dim MessageType, MinSigStrength, MaxSigStrength, ReceiverLevel, SignalQualityLevel As Integer
        Dim temp_MinSigStrength, temp_MaxSigStrength, temp_ReceiverLevel, temp_SignalQualityLevel As Integer
        Dim i As Integer
        Dim LineVoltage, BatteryVoltage As Decimal
        Dim convLineVoltage, convBatteryVoltage As Decimal
        Dim dColumn As DataColumn
        Dim dt As DataTable

        If (dstMessage Is Nothing) Then
            Throw New ArgumentNullException("dstMessage", "AdjustQOSData")
        End If

        If dstMessage IsNot Nothing Then
            dt = dstMessage.Tables("QOS")

            dColumn = New DataColumn
            ' The new columns are String so that a single column can hold both scaled numbers and
            ' the text "N/A"; the rewritten source columns keep their original types.
            dColumn.DataType = System.Type.GetType("System.String")
            dColumn.ColumnName = "LineVoltageDec"
            dt.Columns.Add(dColumn)

            dColumn = New DataColumn
            dColumn.DataType = System.Type.GetType("System.String")
            dColumn.ColumnName = "BatteryVoltageDec"
            dt.Columns.Add(dColumn)

            dColumn = New DataColumn
            dColumn.DataType = System.Type.GetType("System.String")
            dColumn.ColumnName = "SignalQualityLevelStr"
            dt.Columns.Add(dColumn)

            dColumn = New DataColumn
            dColumn.DataType = System.Type.GetType("System.String")
            dColumn.ColumnName = "QOSMessageTypeStr"
            dt.Columns.Add(dColumn)

            ' Each row runs in its own Try, so one bad row does not stop the rest. On an empty
            ' table, only the four new columns are added.
            For i = 0 To dt.Rows.Count - 1
                Try
                    Dim RAT As Long
                    ' Positive readings are stored as their negative, so 85 becomes -85, while
                    ' zero and already negative values stay as they are. A DBNull in any of the
                    ' three signal columns fails the Integer conversion and sends the row to the
                    ' Catch defaults.
                    temp_MinSigStrength = dt.Rows(i).Item("MinSigStrength")
                    If (temp_MinSigStrength > 0) Then
                        MinSigStrength = 0 - temp_MinSigStrength
                        dt.Rows(i).Item("MinSigStrength") = MinSigStrength
                    End If
                    temp_MaxSigStrength = dt.Rows(i).Item("MaxSigStrength")
                    If (temp_MaxSigStrength > 0) Then
                        MaxSigStrength = 0 - temp_MaxSigStrength
                        dt.Rows(i).Item("MaxSigStrength") = MaxSigStrength
                    End If
                    temp_ReceiverLevel = dt.Rows(i).Item("ReceiverLevel")
                    If (temp_ReceiverLevel > 0) Then
                        ReceiverLevel = 0 - temp_ReceiverLevel
                        dt.Rows(i).Item("ReceiverLevel") = ReceiverLevel
                    End If

                    MessageType = dt.Rows(i).Item("QOSMessageType")
                    If Not IsDBNull(dt.Rows(i).Item("RAT")) Then
                        RAT = dt.Rows(i).Item("RAT")
                    Else
                        ' A missing RAT becomes 4294967295, which matches none of the RAT values
                        ' 0, 1, 3 or 4 tested below. Such rows therefore get N/A for the signal
                        ' quality text and, for LTE message types, for the type text too.
                        RAT = &HFFFFFFFFUI
                    End If
                    If Not IsDBNull(dt.Rows(i).Item("SignalQualityLevel")) Then
                        temp_SignalQualityLevel = dt.Rows(i).Item("SignalQualityLevel")
                        ' Signal quality is shown only for LTE message types 20 or 21 with RAT 4;
                        ' VB converts the string "4" to a number for this comparison. For example,
                        ' type 21 with RAT 4 and level 12 gives "12", while type 21 with RAT 1
                        ' gives N/A.
                        If ((MessageType = QOS_TYPE_SIMPLE_4GLTE Or MessageType = QOS_TYPE_DETAIL_4GLTE) And RAT = "4") Then
                            SignalQualityLevel = temp_SignalQualityLevel
                            dt.Rows(i).Item("SignalQualityLevelStr") = SignalQualityLevel

                        Else
                            dt.Rows(i).Item("SignalQualityLevelStr") = "N/A"
                        End If
                    Else
                        dt.Rows(i).Item("SignalQualityLevelStr") = "N/A"
                    End If

                    ' Line voltage arrives in thousandths, so for 2G types 12500 becomes 12.5 and
                    ' zero becomes the literal "0.000". 3G, CDMA and LTE rows get N/A, and any
                    ' other type, such as 4 or 22, gets "0.000".
                    If (MessageType = QOS_TYPE_SIMPLE_2G Or MessageType = QOS_TYPE_DETAIL_2G) Then
                        LineVoltage = dt.Rows(i).Item("LineVoltage")
                        If LineVoltage <> 0 Then
                            convLineVoltage = LineVoltage / 1000
                            dt.Rows(i).Item("LineVoltageDec") = convLineVoltage
                        Else
                            dt.Rows(i).Item("LineVoltageDec") = "0.000"
                        End If
                    ElseIf (MessageType = QOS_TYPE_SIMPLE_3G Or MessageType = QOS_TYPE_DETAIL_3G Or MessageType = QOS_TYPE_SIMPLE_CDMA Or MessageType = QOS_TYPE_DETAIL_CDMA Or MessageType = QOS_TYPE_SIMPLE_4GLTE Or MessageType = QOS_TYPE_DETAIL_4GLTE) Then
                        dt.Rows(i).Item("LineVoltageDec") = "N/A"
                    Else
                        dt.Rows(i).Item("LineVoltageDec") = "0.000"
                    End If

                    ' CDMA rows holding the all-ones value get N/A. Other CDMA rows and all 2G
                    ' rows are scaled by 1000, so 3700 becomes 3.7, while remaining 3G and LTE
                    ' rows get N/A and unknown types get "0.000".
                    BatteryVoltage = dt.Rows(i).Item("BatteryVoltage")
                    'For CDMA 4294967295
                    If ((MessageType = QOS_TYPE_SIMPLE_CDMA Or MessageType = QOS_TYPE_DETAIL_CDMA) And BatteryVoltage = CDec(&HFFFFFFFFUI)) Then
                        dt.Rows(i).Item("BatteryVoltageDec") = "N/A"

                    ElseIf (MessageType = QOS_TYPE_SIMPLE_2G Or MessageType = QOS_TYPE_DETAIL_2G Or MessageType = QOS_TYPE_SIMPLE_CDMA Or MessageType = QOS_TYPE_DETAIL_CDMA) Then
                        If BatteryVoltage <> 0 Then
                            convBatteryVoltage = BatteryVoltage / 1000
                            dt.Rows(i).Item("BatteryVoltageDec") = convBatteryVoltage
                        Else
                            dt.Rows(i).Item("BatteryVoltageDec") = "0.000"
                        End If
                    ElseIf (MessageType = QOS_TYPE_SIMPLE_3G Or MessageType = QOS_TYPE_DETAIL_3G Or MessageType = QOS_TYPE_SIMPLE_CDMA Or MessageType = QOS_TYPE_DETAIL_CDMA Or MessageType = QOS_TYPE_SIMPLE_4GLTE Or MessageType = QOS_TYPE_DETAIL_4GLTE) Then
                        dt.Rows(i).Item("BatteryVoltageDec") = "N/A"
                    Else
                        dt.Rows(i).Item("BatteryVoltageDec") = "0.000"
                    End If

                    ' For 2G, 3G and CDMA message types the label follows the type alone. For LTE
                    ' types the RAT value decides, so a 4G-typed message may be labelled 2G, 3G or
                    ' CDMA.
                    If (MessageType = QOS_TYPE_SIMPLE_2G Or MessageType = QOS_TYPE_DETAIL_2G) Then
                        dt.Rows(i).Item("QOSMessageTypeStr") = "2G"
                    ElseIf (MessageType = QOS_TYPE_SIMPLE_3G Or MessageType = QOS_TYPE_DETAIL_3G) Then
                        dt.Rows(i).Item("QOSMessageTypeStr") = "3G"
                    ElseIf (MessageType = QOS_TYPE_SIMPLE_CDMA Or MessageType = QOS_TYPE_DETAIL_CDMA) Then
                        dt.Rows(i).Item("QOSMessageTypeStr") = "CDMA"
                    ElseIf (MessageType = QOS_TYPE_SIMPLE_4GLTE Or MessageType = QOS_TYPE_DETAIL_4GLTE) Then
                        If (RAT = 4) Then
                            dt.Rows(i).Item("QOSMessageTypeStr") = "LTE"
                        ElseIf (RAT = 3) Then
                            dt.Rows(i).Item("QOSMessageTypeStr") = "CDMA"
                        ElseIf (RAT = 1) Then
                            dt.Rows(i).Item("QOSMessageTypeStr") = "3G"
                        ElseIf (RAT = 0) Then
                            dt.Rows(i).Item("QOSMessageTypeStr") = "2G"
                        Else
                            dt.Rows(i).Item("QOSMessageTypeStr") = "N/A"
                        End If

                    Else
                        dt.Rows(i).Item("QOSMessageTypeStr") = "N/A"
                    End If
                Catch ex As Exception
                    dt.Rows(i).Item("MinSigStrength") = -1
                    dt.Rows(i).Item("MaxSigStrength") = -1
                    dt.Rows(i).Item("ReceiverLevel") = -1
                    dt.Rows(i).Item("LineVoltageDec") = "N/A"
                    dt.Rows(i).Item("BatteryVoltageDec") = "N/A"
                    dt.Rows(i).Item("SignalQualityLevelStr") = "N/A"
                    dt.Rows(i).Item("QOSMessageTypeStr") = "N/A"
                End Try
            Next
        End If
    End Sub

    Public Shared Function GetQOSDataByAcct(ByVal GetAllQOS As Boolean, ByVal conn As String, ByVal city As String, ByVal CS As String, ByVal Subscriber As String) As DataSet
        Dim dadGet As SqlClient.SqlDataAdapter
        Dim dstQOSData As New DataSet
        If (conn Is Nothing) Then
            Throw New ArgumentNullException("conn", "GetQOSDataByAcct")
        End If

        If (city Is Nothing) Then
            Throw New ArgumentNullException("city", "GetQOSDataByAcct")
        End If

        If (CS Is Nothing) Then
            Throw New ArgumentNullException("CS", "GetQOSDataByAcct")
        End If

        If (Subscriber Is Nothing) Then
            Throw New ArgumentNullException("Subscriber", "GetQOSDataByAcct")
        End If
        Try
            If GetAllQOS Then
                dadGet = New SqlClient.SqlDataAdapter("sp_GetQOSSummaryLastMonths", conn)
            Else
                dadGet = New SqlClient.SqlDataAdapter("sp_GetQOSSummaryBySubIDorMAC", conn)
            End If
            If (dadGet Is Nothing) Then
                Throw New ArgumentNullException("dadGet", "GetQOSDataByAcct")
            End If
            If dadGet IsNot Nothing Then
                dadGet.SelectCommand.CommandType = CommandType.StoredProcedure
                dadGet.SelectCommand.Parameters.Add("@SubscriberId", -1)
                dadGet.SelectCommand.Parameters.Add("@MACstr", DBNull.Value)
                dadGet.SelectCommand.Parameters.Add("@CityNumber", Convert.ToInt32(city.Trim.ToUpper, 16))
                dadGet.SelectCommand.Parameters.Add("@CSNumber", Convert.ToInt32(CS.ToUpper, 16))
                dadGet.SelectCommand.Parameters.Add("@AccountNumberstr", Subscriber)
                dadGet.SelectCommand.CommandTimeout = 60
                dadGet.Fill(dstQOSData, "QOS")
                Call AdjustQOSData(dstQOSData)
            End If
            Return dstQOSData
        Catch ex As Exception
            Dim ErrorMessage As String
            ErrorMessage = ex.Message
            Err.Raise(vbObjectError + 41, , ErrorMessage)
        Finally
            If dadGet IsNot Nothing Then
                dadGet.Dispose()
                dstQOSData.Dispose()
            End If
        End Try
    End Function
End Class
