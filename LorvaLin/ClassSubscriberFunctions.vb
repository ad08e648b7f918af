' Looks up subscriber device records and their stored INI-style configuration text in SQL Server
' through stored procedures, and writes status changes, configuration files and queued session
' requests back. GetReceiverInfo7810PC is the read path: it finds the device row by hex city, CS
' and account keys, maps it with PopulateCustomerInfoFromSqlDataReader7810PC, and, when asked,
' loads the configuration text with GetDeviceConfigurationFileBySubscriberId and parses it into
' the Configuration object. UpdateSubscriberInfo7810PC is the write path: it merges the
' Configuration values back into the stored text, saves it as a file, then queues a
' change-configuration session through UpdateSessionRequest. Each database method opens its own
' connection from the passed connection string and closes it in its Finally block, so no
' connection is shared between calls.
Imports Microsoft.VisualBasic
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports System.Configuration


''' <summary>
''' Every member is Shared and the class keeps no fields, so each call stands alone and the
''' connection string must be passed in every time.
''' </summary>
Public Class ClassSubscriberFunctions

    ''' <summary>
    ''' Reads one device record by its city, CS and account keys and, when GetConfig is True, also
    ''' loads and parses its configuration text; returns Nothing when no row matches, and DeviceType
    ''' only matters when GetConfig is True.
    ''' </summary>
    Public Shared Function GetReceiverInfo7810PC(ByVal Key_City As String, ByVal Key_CS As String, ByVal Key_Sub As String, ByVal glbConnection As String, ByVal GetConfig As Boolean, ByVal DeviceType As String) As ClassSubscriberInfo
        Dim strAcct As String
        Dim CN As SqlConnection
        Dim CMD As SqlCommand
        Dim dr As SqlDataReader
        Dim oSubscriberInfo As ClassSubscriberInfo = Nothing
        Dim ConfigurationData As String

        ' These checks sit outside the Try, so a caller gets a plain ArgumentNullException here
        ' instead of the raised error built in the Catch below.
        If Key_City Is Nothing Then
            Throw New System.ArgumentNullException("Key_City", "GetReceiverInfo7810PC")
        End If
        If Key_CS Is Nothing Then
            Throw New System.ArgumentNullException("Key_CS", "GetReceiverInfo7810PC")
        End If
        If Key_Sub Is Nothing Then
            Throw New System.ArgumentNullException("Key_Sub", "GetReceiverInfo7810PC")
        End If
        If glbConnection Is Nothing Then
            Throw New System.ArgumentNullException("glbConnection", "GetReceiverInfo7810PC")
        End If
        
        Try
            Dim lSubscriberID As Double
            strAcct = Key_City & "-" & Key_CS & "-" & Key_Sub
            CN = New SqlConnection(glbConnection)
            ' use 7810 stored procedure
            If (Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT) Then
                CMD = New SqlCommand("sp_GetDeviceRecordByAccount2TenDigit", CN)
            Else
                CMD = New SqlCommand("sp_GetDeviceRecordByAccount2", CN)
            End If
            CMD.CommandType = CommandType.StoredProcedure

            CMD.Parameters.Add("@AcctStr", Key_Sub) ' input
            ' City and CS arrive as hex text and are sent as integers, e.g. "1a" is upper-cased to
            ' "1A" and parsed as 26; text that is not valid hex throws inside the Try and so
            ' surfaces as the raised error.
            CMD.Parameters.Add("@CityStr", Convert.ToInt32(Key_City.ToUpper(), 16)) 'input
            CMD.Parameters.Add("@CSStr", Convert.ToInt32(Key_CS.ToUpper(), 16)) 'input
            CMD.CommandTimeout = 60

            CN.Open()
            dr = CMD.ExecuteReader()

            ' Only the first row is used; if the procedure returns no rows oSubscriberInfo stays
            ' Nothing and is returned as such.
            If dr.Read Then
                oSubscriberInfo = PopulateCustomerInfoFromSqlDataReader7810PC(dr)
            End If

            If oSubscriberInfo IsNot Nothing Then
                lSubscriberID = oSubscriberInfo.SubscriberID
                ' The raw text is stored on the Configuration before it is parsed, so a later
                ' UpdateSubscriberInfo7810PC can merge edited values back into the same text.
                If GetConfig = True Then
                    ConfigurationData = GetDeviceConfigurationFileBySubscriberId(lSubscriberID, glbConnection, DeviceType)
                    oSubscriberInfo.Configuration.ConfigurationFileData = ConfigurationData
                    PopulateDeviceConfigurationFromConfigFile(ConfigurationData, oSubscriberInfo)
                End If
                
            End If

            Return oSubscriberInfo
        Catch ex As Exception
            ' Any failure, including a bad hex key or a SQL error, is re-raised as error number
            ' vbObjectError + 44 carrying only the original message, so the original exception
            ' type is not passed on.
            Dim sMessage As String = ex.Message
            Err.Raise(vbObjectError + 44, Nothing, sMessage)
        Finally
            ' Runs on both success and failure; each object is checked for Nothing because a
            ' failure can occur before the connection, command or reader was created.
            If CN IsNot Nothing AndAlso CN.State = ConnectionState.Open Then
                CN.Close()
            End If
            If CN IsNot Nothing Then
                CN.Dispose()
            End If
            If CN IsNot Nothing Then
                CN = Nothing
            End If
            If CMD IsNot Nothing Then
                CMD.Dispose()
            End If
            If CMD IsNot Nothing Then
                CMD = Nothing
            End If
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If dr IsNot Nothing Then
                dr = Nothing
            End If
            If oSubscriberInfo IsNot Nothing Then
                oSubscriberInfo.Dispose()
            End If
            If oSubscriberInfo IsNot Nothing Then
                oSubscriberInfo = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Runs the same lookup with GetConfig False, so no configuration file is fetched; True means
    ''' the lookup returned a row, and lookup errors are raised rather than turned into False.
    ''' </summary>
    Public Shared Function Check_Exists_GetSubscriberInfo(ByVal Key_City As String, ByVal Key_CS As String, ByVal Key_Sub As String, ByVal glbConnection As String) As Boolean
        Dim fRet As Boolean = GetReceiverInfo7810PC(Key_City, Key_CS, Key_Sub, glbConnection, False, Nothing) IsNot Nothing
        Return fRet

    End Function

    ''' <summary>
    ''' Saves a session request row for a subscriber and its MAC address through
    ''' sp_SaveSessionRequest; returns 0 when the procedure runs and rethrows any failure.
    ''' </summary>
    Public Shared Function UpdateSessionRequest(ByVal SubscriberID As String, ByVal MACaddress As String, ByVal glbConnection As String, ByVal command_type As Integer, ByVal SessionData As String) As Integer
        Dim CMD As SqlCommand
        Dim CN As SqlConnection
        Dim SessionRequestDateAndTime As DateTime = Now

        ' The expiration type is fixed at 0 here, so the expiration date is always sent as SQL
        ' NULL.
        Dim NewExpirationType As Integer = 0  ' default 
        Dim NewExpirationDate As SqlTypes.SqlDateTime
        If (NewExpirationType = 0) Then
            NewExpirationDate = SqlDateTime.Null
        End If
        Dim pSessionStatus As Integer = 0
        Dim SessionDataId As Integer = 0

        Try
            CN = New SqlConnection(glbConnection)
            CMD = New SqlCommand("sp_SaveSessionRequest", CN)
            CMD.CommandType = CommandType.StoredProcedure
            ' The @SessionID output parameter is declared for the procedure but its value is not
            ' read back after execution.
            CMD.Parameters.Add("@SessionID", SqlDbType.BigInt).Direction = ParameterDirection.Output
            CMD.Parameters.Add("@SubId", SubscriberID)
            CMD.Parameters.Add("@MACAddress", MACaddress)
            CMD.Parameters.Add("@Action", command_type)
            CMD.Parameters.Add("@SessionData", SessionData)
            CMD.Parameters.Add("@SessionDataId", SessionDataId)
            CMD.Parameters.Add("@ExpirationType", NewExpirationType)
            CMD.Parameters.Add("@ExpirationDate", NewExpirationDate)
            CMD.Parameters.Add("@SessionStatus", pSessionStatus)
            ' The request time is taken from the local clock when the method starts, not from the
            ' database.
            CMD.Parameters.Add("@SessionRequestDateTime", SessionRequestDateAndTime)
            CMD.CommandTimeout = 60
            CN.Open()
            CMD.ExecuteNonQuery()
            UpdateSessionRequest = 0

        Catch ex As Exception
            Throw ex
        Finally
            If (CN IsNot Nothing AndAlso CN.State = ConnectionState.Open) Then CN.Close()
            If (CN IsNot Nothing) Then
                CN.Dispose()
            End If
            If (CMD IsNot Nothing) Then
                CMD.Dispose()
            End If
            If (CN IsNot Nothing) Then
                CN = Nothing
            End If
            If (CMD IsNot Nothing) Then
                CMD = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Builds a comma-separated command string of eight fields in the order primary IP, primary
    ''' port, secondary IP, secondary port, city, CS, account and supervision, putting "-" in place
    ''' of any field that is missing or invalid. Returns False and leaves SubCommandString unchanged
    ''' when none of the six checked values is usable.
    ''' </summary>
    Public Shared Function CreateSubscriberConfigSessionString(ByVal mSupvString As String, ByVal mPriCsIpString As String, ByVal mPriCsPortString As String, ByVal _
    mSecCsIpString As String, ByVal mSecCsPortString As String, ByVal mCityString As String, ByVal mCSString As String, ByVal mAcctNoString As String, ByRef SubCommandString As String) As Boolean

        Dim fAddressValue As Boolean = False
        Dim fPortValue As Boolean = False
        Dim fSecondaryAddressValue As Boolean = False
        Dim fSecondaryPortValue As Boolean = False
        Dim fAcctValue As Boolean = False
        Dim fSupervisionValue As Boolean = False
        Dim fRet As Boolean

        If Common_Code.IsValidIP(mSecCsIpString) Then
            ' valid internet address
            fSecondaryAddressValue = True
        End If
        If Common_Code.IsValidIP(mPriCsIpString) Then
            ' valid internet address
            fAddressValue = True
        End If

        If Common_Code.IsValidPort(mPriCsPortString) Then
            fPortValue = True
        End If
        If Common_Code.IsValidPort(mSecCsPortString) Then
            fSecondaryPortValue = True
        End If
        ' VB string comparison treats Nothing as equal to "", so a Nothing supervision string
        ' counts as not set.
        If mSupvString <> "" Then
            fSupervisionValue = True
        End If

        ' An account made only of spaces counts as not set, but a valid account is appended
        ' untrimmed.
        If (Not mAcctNoString Is Nothing) Then
            If mAcctNoString.Trim() <> "" Then
                fAcctValue = True
            End If
        End If

        ' City and CS are not part of this test, so a call that supplies only those two still
        ' returns False.
        If Not fAddressValue And Not fPortValue And Not fSecondaryAddressValue And Not fSecondaryPortValue And Not fAcctValue And Not fSupervisionValue Then
            ' no value set by user. flag this. 
            fRet = False
        Else
            ' The output is reset only on this branch, so a caller must check the return value
            ' before using SubCommandString.
            SubCommandString = ""

            If fAddressValue Then
                SubCommandString &= mPriCsIpString & ","
            Else
                SubCommandString &= "-,"
            End If

            If fPortValue Then
                SubCommandString &= mPriCsPortString & ","
            Else
                SubCommandString &= "-,"
            End If

            If fSecondaryAddressValue Then
                SubCommandString &= mSecCsIpString & ","
            Else
                SubCommandString &= "-,"
            End If

            If (fSecondaryPortValue) Then
                SubCommandString &= mSecCsPortString & ","
            Else
                SubCommandString &= "-,"
            End If

            ' City and CS are copied without validation; Nothing compares equal to "" and becomes
            ' "-". For example, with only account "123", city "01" and CS "02" the result is
            ' "-,-,-,-,01,02,123,-,-,-".
            If (mCityString = "") Then
                SubCommandString &= "-,"
            Else
                SubCommandString &= mCityString & ","
            End If

            If (mCSString = "") Then
                SubCommandString &= "-,"
            Else
                SubCommandString &= mCSString & ","
            End If


            If (fAcctValue) Then
                SubCommandString &= mAcctNoString & ","
            Else
                SubCommandString &= "-,"
            End If

            ' The supervision string is appended last with no trailing comma; when it is missing,
            ' three "-" placeholders take its place, so it is expected to carry three
            ' comma-separated fields itself.
            If (fSupervisionValue) Then
                SubCommandString &= mSupvString
            Else
                SubCommandString &= "-,-,-"
            End If

            fRet = True
        End If

        Return fRet
    End Function

    Public Shared Function UpdateSubscriberConfiguration()

        Dim fAddressValue As Boolean = False
        Dim lPortValue As Long = -1
        Dim fSecondaryAddressValue As Boolean = False
        Dim fAcctValue As Boolean = False

        If Not fAcctValue Then
        End If

    End Function

    ''' <summary>
    ''' Sets the account status of the subscriber matched by MAC address through
    ''' sp_UpdateSubscriberStatusByMAC; returns 0 when the procedure runs and rethrows any failure.
    ''' </summary>
    Public Shared Function UpdateSubscriberStatus(ByVal MACaddress As String, ByVal AccountStatus As Short, ByVal glbConnection As String) As Integer
        Dim CMD As SqlCommand
        Dim CN As SqlConnection
        Dim NoError As Integer = 0

        Try
            CN = New SqlConnection(glbConnection)
            CMD = New SqlCommand("sp_UpdateSubscriberStatusByMAC", CN)
            CMD.CommandType = CommandType.StoredProcedure

            CMD.Parameters.Add("@MACStr", MACaddress)
            CMD.Parameters.Add("@AccountStatus", AccountStatus)
            CMD.CommandTimeout = 60
            CN.Open()
            CMD.ExecuteNonQuery()
            Return NoError

        Catch ex As Exception
            Throw ex
        Finally
            If (CN IsNot Nothing AndAlso CN.State = ConnectionState.Open) Then CN.Close()
            If (CN IsNot Nothing) Then
                CN.Dispose()
            End If
            If (CMD IsNot Nothing) Then
                CMD.Dispose()
            End If
            If (CN IsNot Nothing) Then
                CN = Nothing
            End If
            If (CMD IsNot Nothing) Then
                CMD = Nothing
            End If

        End Try
    End Function
    ''' <summary>
    ''' Runs the same status procedure as UpdateSubscriberStatus with a fixed status and the given
    ''' MAC address, and returns 0 when it completes.
    ''' </summary>
    Public Shared Function SetSessionRequest(ByVal SubscriberId As Long, ByVal MacAddress As String, ByVal InAction As Short, ByVal InData As Short, ByVal CommandString As String, ByVal glbConnection As String) As Long
        Dim CMD As SqlCommand
        Dim CN As SqlConnection
        ' Sets the allow-substitute account status through the same stored procedure as
        ' UpdateSubscriberStatus.
        Dim AccountStatus As Short = Common_Code.ACCOUNT_STATUS_ALLOW_SUBSTITUTE

        Dim NoError As Integer = 0

        ' For a negative SubscriberId nothing runs and the function returns its default value of
        ' 0.
        If (SubscriberId >= 0) Then


            Try
                CN = New SqlConnection(glbConnection)
                CMD = New SqlCommand("sp_UpdateSubscriberStatusByMAC", CN)
                CMD.CommandType = CommandType.StoredProcedure

                CMD.Parameters.Add("@MACStr", MacAddress)
                CMD.Parameters.Add("@AccountStatus", AccountStatus)
                CMD.CommandTimeout = 60
                CN.Open()
                CMD.ExecuteNonQuery()
                SetSessionRequest = NoError

            Catch ex As Exception
                Throw ex
            Finally
                If (CN IsNot Nothing AndAlso CN.State = ConnectionState.Open) Then CN.Close()
                If (CN IsNot Nothing) Then
                    CN.Dispose()
                End If
                If (CMD IsNot Nothing) Then
                    CMD.Dispose()
                End If
                If (CN IsNot Nothing) Then
                    CN = Nothing
                End If
                If (CMD IsNot Nothing) Then
                    CMD = Nothing
                End If
            End Try
        End If

    End Function
    ''' <summary>
    ''' Writes the subscriber's Configuration values back into its stored configuration text, saves
    ''' that text as the device's INI file and then queues a change-configuration session for the
    ''' device.
    ''' </summary>
    Public Shared Function UpdateSubscriberInfo7810PC(ByVal ObjSubscriberInfo As ClassSubscriberInfo, ByVal glbConnection As String, ByVal DeviceType As String) As Integer
        Dim cmd As SqlCommand
        Dim cn As SqlConnection
        ' The merge starts from the text loaded earlier by GetReceiverInfo7810PC, so keys this
        ' class does not map are kept as they were.
        Dim ConfigurationData As String = ObjSubscriberInfo.Configuration.ConfigurationFileData

        CreateConfigFileFromDeviceConfiguration(ConfigurationData, ObjSubscriberInfo)
        ObjSubscriberInfo.Configuration.ConfigurationFileData = ConfigurationData
        Dim bytes() As Byte
        Dim SessionType As Integer
        Dim SessionTypeString As String
        Dim ConfigurationFilename As String
        Dim sConfigFileType As String
        Dim sRequestDateTime As DateTime

        Try
            cn = New SqlConnection(glbConnection)
            cmd = New SqlCommand("sp_SaveFile", cn)
            cmd.CommandType = CommandType.StoredProcedure
            ' The file name depends on the device type, matching the names
            ' GetDeviceConfigurationFileBySubscriberId reads from.
            If (DeviceType = "7810PC Supervisor") Then
                ConfigurationFilename = "7810PCSupv.ini"
            Else
                ConfigurationFilename = "7810PC.ini"
            End If

            sConfigFileType = "ini"
            sRequestDateTime = Now
            cmd.Parameters.Add("@SubscriberID", ObjSubscriberInfo.SubscriberID)
            cmd.Parameters.Add("@Filename", ConfigurationFilename)
            cmd.Parameters.Add("@FileType", sConfigFileType)
            ' The text is trimmed of leading and trailing spaces and stored as UTF-8 bytes.
            bytes = System.Text.Encoding.UTF8.GetBytes(Trim(ConfigurationData))

            cmd.Parameters.Add("@FileData", bytes) '@BINfileData
            cmd.CommandTimeout = 60

            cn.Open()
            cmd.ExecuteNonQuery()
            ' The session is queued only after the file save succeeds; if sp_SaveFile throws, the
            ' exception skips this call and no session is queued.
            SessionType = Common_Code.PCSQUEUE_ACTION_CHANGESUBCONFIG
            SessionTypeString = ""
            UpdateSessionRequest(ObjSubscriberInfo.SubscriberID, ObjSubscriberInfo.MACAddress, glbConnection, SessionType, SessionTypeString)

        Catch ex As Exception
            Throw ex
        Finally
            If (cn IsNot Nothing AndAlso cn.State = ConnectionState.Open) Then cn.Close()
            If (cn IsNot Nothing) Then
                cn.Dispose()
            End If
            If (cmd IsNot Nothing) Then
                cmd.Dispose()
            End If
            If (cn IsNot Nothing) Then
                cn = Nothing
            End If
            If (cmd IsNot Nothing) Then
                cmd = Nothing
            End If
            If (ObjSubscriberInfo IsNot Nothing) Then
                ObjSubscriberInfo.Dispose()
            End If
            If (ObjSubscriberInfo IsNot Nothing) Then
                ObjSubscriberInfo = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Copies the current row of the reader into a new ClassSubscriberInfo and closes the reader
    ''' before returning, so the caller can read only this one row.
    ''' </summary>
    Private Shared Function PopulateCustomerInfoFromSqlDataReader7810PC(ByVal dr As SqlDataReader) As ClassSubscriberInfo
        Dim cInfo As New ClassSubscriberInfo

        Try
            With cInfo
                .SubscriberID = dr("SubscriberID").ToString
                .MACAddress = dr("MACAddress").ToString
                ' City and CS numbers are written back as two-digit upper-case hex, e.g. 10
                ' becomes "0A" and 26 becomes "1A", matching the form the lookup keys are parsed
                ' from.
                .Key_City = String.Format("{0:X2}", dr("CityNumber"))
                .Key_CS = String.Format("{0:X2}", dr("CSNumber"))
                .Key_Sub = dr("AccountNumber").ToString
                .ReceiverNumber = dr("ReceiverNumber").ToString
                .GroupNumber = dr("GroupNumber").ToString
                .CustName = dr("SubscriberName").ToString
                .SoftwareVersion = dr("LastSoftVer").ToString
                .LastIP = dr("LastIP").ToString
                .MonitorPort = dr("MonitorPort").ToString
                .SubscriberID = dr("SubscriberId").ToString
                Return cInfo
            End With
        Catch ex As Exception
            Throw ex
        Finally
            ' Closing the reader here also ends its result set, which is why the caller reads only
            ' the first row.
            If (Not dr.IsClosed) Then dr.Close()
            If (dr IsNot Nothing) Then
                dr = Nothing
            End If
            If (cInfo IsNot Nothing) Then
                cInfo.Dispose()
            End If
            If (cInfo IsNot Nothing) Then
                cInfo = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Fetches the stored configuration text for a subscriber through the output parameter of
    ''' sp_GetFile, choosing the file name by device type, and falls back to the default
    ''' configuration text when nothing usable is stored.
    ''' </summary>
    Public Shared Function GetDeviceConfigurationFileBySubscriberId(ByVal Key_Sub_Id As Double, ByVal glbConnection As String, ByVal DeviceType As String) As String
        Dim paramInfoFromDB As String
        Dim cn As SqlConnection
        Dim cmd As SqlCommand
        Dim dr As SqlDataReader

        Try
            cn = New SqlConnection(glbConnection)
            cmd = New SqlCommand("sp_GetFile", cn)
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Parameters.Add("@SubscriberId", Key_Sub_Id)
            If (DeviceType = "7810PC Supervisor") Then
                cmd.Parameters.Add("@FileName", "7810PCSUPV.ini")
            Else
                cmd.Parameters.Add("@FileName", "7810PC.ini") 'input
            End If
            ' The output parameter holds at most 8000 characters of VarChar text.
            Dim sqlOBJ As SqlParameter = cmd.Parameters.Add("@FileData", SqlDbType.VarChar, 8000) 'output
            sqlOBJ.Direction = ParameterDirection.Output
            cmd.CommandTimeout = 60
            cn.Open()
            ' The procedure returns its data through the output parameter, so the reader is opened
            ' only to run the command.
            dr = cmd.ExecuteReader()
            ' The output value is set only once the reader is closed.
            dr.Close()

            ' Index 2 is @FileData, the third parameter added above after @SubscriberId and
            ' @FileName.
            If (Not (Convert.IsDBNull(cmd.Parameters(2).Value))) Then
                paramInfoFromDB = Trim(cmd.Parameters(2).Value)
            Else
                paramInfoFromDB = ""
            End If

            ' A NULL or blank stored value both end here, so callers always receive non-empty text
            ' unless the default itself is empty.
            If (paramInfoFromDB = "") Then
                ' if not database defaults provided default both files.
                paramInfoFromDB = ClassReceiverConfiguration._ConfigurationFileDataDefault
            End If

            Return paramInfoFromDB
        Catch ex As Exception
            Dim sMessage As String = ex.Message
            ' Failures are re-raised with the same error number as GetReceiverInfo7810PC, which
            ' catches this one and raises it again with the same message.
            Err.Raise(vbObjectError + 44, Nothing, sMessage)
        Finally
            If (cn IsNot Nothing AndAlso cn.State = ConnectionState.Open) Then cn.Close()
            If (cn IsNot Nothing) Then
                cn.Dispose()
            End If
            If (cn IsNot Nothing) Then
                cn = Nothing
            End If
            If (cmd IsNot Nothing) Then
                cmd.Dispose()
            End If
            If (cmd IsNot Nothing) Then
                cmd = Nothing
            End If
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then
                dr.Close()
            End If
            If dr IsNot Nothing Then
                dr = Nothing
            End If
        End Try

    End Function
    ''' <summary>
    ''' Reads 24 keys from the configuration text into the matching Configuration properties, each
    ''' looked up with the regular-expression option of ClassReceiverConfiguration.GetConfigValue.
    ''' </summary>
    Private Shared Sub PopulateDeviceConfigurationFromConfigFile(ByVal ConfigurationData As String, ByVal ObjectSubscriber As ClassSubscriberInfo)
        Dim useRegEx As Boolean = True

        ObjectSubscriber.Configuration.Automation = ClassReceiverConfiguration.GetConfigValue("ANICSFORMAT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.AutoIPAddress = ClassReceiverConfiguration.GetConfigValue("AUTOLISTEN_IP_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.AutoIPPort = ClassReceiverConfiguration.GetConfigValue("AUTOLISTEN_PORT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.FailToManual = ClassReceiverConfiguration.GetConfigValue("ANICSFAILMAN_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.BaudRate = ClassReceiverConfiguration.GetConfigValue("ANICSBAUD_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.VPN = ClassReceiverConfiguration.GetConfigValue("ANICSVPN_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.RXLine = ClassReceiverConfiguration.GetConfigValue("ANICSRXLINE_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.ReportFormat = ClassReceiverConfiguration.GetConfigValue("ANIREPORTFORMAT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.ListenPort = ClassReceiverConfiguration.GetConfigValue("PCSLISTEN_PORT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.ListenIPAddress = ClassReceiverConfiguration.GetConfigValue("PCSLISTEN_IP_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.CompassPort = ClassReceiverConfiguration.GetConfigValue("PCSCONTROL_SERVER_PORT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.WebPort = ClassReceiverConfiguration.GetConfigValue("WEBPORT_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.CompassIPAddress = ClassReceiverConfiguration.GetConfigValue("PCSCONTROL_SERVER_IP_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.Role = ClassReceiverConfiguration.GetConfigValue("PCSTHISCSROLE_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.SupportSupervision = ClassReceiverConfiguration.GetConfigValue("PCSOPTIONS_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.RoleOther = ClassReceiverConfiguration.GetConfigValue("PCSOTHERCSROLE_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.OtherCSIP = ClassReceiverConfiguration.GetConfigValue("PCSOTHERCSIP_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.GroupNumber = ClassReceiverConfiguration.GetConfigValue("GROUP_NUMBER_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.ReceiverNumber = ClassReceiverConfiguration.GetConfigValue("RECEIVER_NUMBER_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.ReceiveMode = ClassReceiverConfiguration.GetConfigValue("ANICSRECEIVEMODE_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.SuperOpen = ClassReceiverConfiguration.GetConfigValue("ANISUPVOPEN_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.OldAlarmTime = ClassReceiverConfiguration.GetConfigValue("ANIOLDALARM_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.DirectMode = ClassReceiverConfiguration.GetConfigValue("DIRECT_MODE_", ConfigurationData, useRegEx)
        ObjectSubscriber.Configuration.Monitor = ClassReceiverConfiguration.GetConfigValue("MONITOR_", ConfigurationData, useRegEx)

        Try
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Writes 23 Configuration properties into the configuration text in place, passed ByRef so the
    ''' caller gets the updated text back. ANICSAUTO_ is written here but not read by
    ''' PopulateDeviceConfigurationFromConfigFile, while DIRECT_MODE_ and MONITOR_ are read there
    ''' but not written here.
    ''' </summary>
    Private Shared Sub CreateConfigFileFromDeviceConfiguration(ByRef ConfigurationData As String, ByVal ObjectSubscriber As ClassSubscriberInfo)
        ClassReceiverConfiguration.SetConfigValue("ANICSBAUD_", ConfigurationData, ObjectSubscriber.Configuration.BaudRate)
        ClassReceiverConfiguration.SetConfigValue("ANICSVPN_", ConfigurationData, ObjectSubscriber.Configuration.VPN)
        ClassReceiverConfiguration.SetConfigValue("ANICSRXLINE_", ConfigurationData, ObjectSubscriber.Configuration.RXLine)
        ClassReceiverConfiguration.SetConfigValue("ANIREPORTFORMAT_", ConfigurationData, ObjectSubscriber.Configuration.ReportFormat)
        ClassReceiverConfiguration.SetConfigValue("AUTOLISTEN_PORT_", ConfigurationData, ObjectSubscriber.Configuration.AutoIPPort)
        ClassReceiverConfiguration.SetConfigValue("AUTOLISTEN_IP_", ConfigurationData, ObjectSubscriber.Configuration.AutoIPAddress)
        ClassReceiverConfiguration.SetConfigValue("ANICSFORMAT_", ConfigurationData, ObjectSubscriber.Configuration.Automation)
        ClassReceiverConfiguration.SetConfigValue("ANICSAUTO_", ConfigurationData, ObjectSubscriber.Configuration.AutoMode)
        ClassReceiverConfiguration.SetConfigValue("ANICSFAILMAN_", ConfigurationData, ObjectSubscriber.Configuration.FailToManual)
        ClassReceiverConfiguration.SetConfigValue("PCSLISTEN_PORT_", ConfigurationData, ObjectSubscriber.Configuration.ListenPort)
        ClassReceiverConfiguration.SetConfigValue("PCSLISTEN_IP_", ConfigurationData, ObjectSubscriber.Configuration.ListenIPAddress)
        ClassReceiverConfiguration.SetConfigValue("PCSCONTROL_SERVER_PORT_", ConfigurationData, ObjectSubscriber.Configuration.CompassPort)
        ClassReceiverConfiguration.SetConfigValue("PCSCONTROL_SERVER_IP_", ConfigurationData, ObjectSubscriber.Configuration.CompassIPAddress)
        ClassReceiverConfiguration.SetConfigValue("WEBPORT_", ConfigurationData, ObjectSubscriber.Configuration.WebPort)
        ClassReceiverConfiguration.SetConfigValue("PCSTHISCSROLE_", ConfigurationData, ObjectSubscriber.Configuration.Role)
        ClassReceiverConfiguration.SetConfigValue("PCSOPTIONS_", ConfigurationData, ObjectSubscriber.Configuration.SupportSupervision)
        ClassReceiverConfiguration.SetConfigValue("PCSOTHERCSROLE_", ConfigurationData, ObjectSubscriber.Configuration.RoleOther)
        ClassReceiverConfiguration.SetConfigValue("PCSOTHERCSIP_", ConfigurationData, ObjectSubscriber.Configuration.OtherCSIP)
        ClassReceiverConfiguration.SetConfigValue("GROUP_NUMBER_", ConfigurationData, ObjectSubscriber.Configuration.GroupNumber)
        ClassReceiverConfiguration.SetConfigValue("RECEIVER_NUMBER_", ConfigurationData, ObjectSubscriber.Configuration.ReceiverNumber)
        ClassReceiverConfiguration.SetConfigValue("ANICSRECEIVEMODE_", ConfigurationData, ObjectSubscriber.Configuration.ReceiveMode)
        ClassReceiverConfiguration.SetConfigValue("ANISUPVOPEN_", ConfigurationData, ObjectSubscriber.Configuration.SuperOpen)
        ClassReceiverConfiguration.SetConfigValue("ANIOLDALARM_", ConfigurationData, ObjectSubscriber.Configuration.OldAlarmTime)

        Try
        Catch ex As Exception
            Throw ex
        Finally
        End Try
    End Sub

End Class
