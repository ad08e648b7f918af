Imports System.Data.SqlClient

''' <summary>
''' Holds one device record. A constructor runs the lookup at once, and
''' PopulateDeviceInfoFromSqlDataReader fills the fields from the first row returned. The lookup is
''' by device (MAC) or by City/CS/account.
''' </summary>
Public Class TornezoDeviceData : Implements IDisposable

	Private m_City As String
	Private m_CS As String
	Private m_Subscriber As String

	Private m_DeviceType As String
	Private m_DeviceID As String
	Private m_DeviceStatus As String
	Private m_FirstRegisterDate As String
	Private m_FirstRegisterTime As String
	Private m_LastHeardDate As String
	Private m_LastheardTime As String
	Private m_LastHeardTimeWS As String
	Private m_SupervisionRate As String
	Private m_SupervisionRateWS As String
	Private m_SupervisionRate_RawData As String
	Private m_NextHeardDate As String
	Private m_NextHeardTime As String
	Private m_NextHeardTimeWS As String
	Private m_LastStatus As String
	Private m_CurrentStatus As String
	Private m_CurrentStatusWS As String
	Private m_CurrentStatus_RawData As String
	Private m_LastAlarm As String
	Private m_LastAlarmDate As String
	Private m_LastAlarmTime As String
	Private m_LastAlarmTimeWS As String
	Private m_SoftwareVersion As String
	Private m_LastIP As String
	Private m_Configuration As String
	Private m_StatusDetail As String
	''' <summary>
	''' Starts at -1 and keeps that value until a row is read. The String property converts in both
	''' directions, so a stored 42 reads back as "42".
	''' </summary>
	Private m_SubscriberID As Double = -1
	Private m_HostName As String

	Public Property City() As String
		Get
			Return m_City
		End Get
		Set(ByVal Value As String)
			m_City = Value
		End Set
	End Property

	Public Property CS() As String
		Get
			Return m_CS
		End Get
		Set(ByVal Value As String)
			m_CS = Value
		End Set
	End Property

	Public Property Subscriber() As String
		Get
			Return m_Subscriber
		End Get
		Set(ByVal Value As String)
			m_Subscriber = Value
		End Set
	End Property

	Public Property SubscriberID() As String
		Get
			Return m_SubscriberID
		End Get
		Set(ByVal Value As String)
			m_SubscriberID = Value
		End Set
	End Property

	Public Property DeviceType() As String
		Get
			Return m_DeviceType
		End Get
		Set(ByVal Value As String)
			m_DeviceType = Value
		End Set
	End Property

	Public Property SoftwareVersion() As String
		Get
			Return m_SoftwareVersion
		End Get
		Set(ByVal Value As String)
			m_SoftwareVersion = Value
		End Set
	End Property

	Public Property LastIP() As String
		Get
			Return m_LastIP
		End Get
		Set(ByVal Value As String)
			m_LastIP = Value
		End Set
	End Property

	Public Property HostName() As String
		Get
			Return m_HostName
		End Get

		Set(ByVal Value As String)
			m_HostName = Value
		End Set
	End Property

	Public Property DeviceID() As String
		Get
			Return m_DeviceID
		End Get
		Set(ByVal Value As String)
			m_DeviceID = Value
		End Set
	End Property

	Public Property DeviceStatus() As String
		Get
			Return m_DeviceStatus
		End Get
		Set(ByVal Value As String)
			m_DeviceStatus = Value
		End Set
	End Property

	Public Property FirstRegisterDate() As String
		Get
			Return m_FirstRegisterDate
		End Get
		Set(ByVal Value As String)
			m_FirstRegisterDate = Value
		End Set
	End Property

	Public Property FirstRegisterTime() As String
		Get
			Return m_FirstRegisterTime
		End Get
		Set(ByVal Value As String)
			m_FirstRegisterTime = Value
		End Set
	End Property

	Public Property LastHeardDate() As String
		Get
			Return m_LastHeardDate
		End Get
		Set(ByVal Value As String)
			m_LastHeardDate = Value
		End Set
	End Property

	Public Property LastheardTime() As String
		Get
			Return m_LastheardTime
		End Get
		Set(ByVal Value As String)
			m_LastheardTime = Value
		End Set
	End Property

	Public Property LastHeardTimeWS() As String
		Get
			Return m_LastHeardTimeWS
		End Get
		Set(ByVal Value As String)
			m_LastHeardTimeWS = Value
		End Set
	End Property

	Public Property SupervisionRate() As String
		Get
			Return m_SupervisionRate
		End Get
		Set(ByVal Value As String)
			m_SupervisionRate = Value
		End Set
	End Property

	Public Property SupervisionRateWS() As String
		Get
			Return m_SupervisionRateWS
		End Get
		Set(ByVal Value As String)
			m_SupervisionRateWS = Value
		End Set
	End Property

	Public Property SupervisionRate_RawData() As String
		Get
			Return m_SupervisionRate_RawData
		End Get
		Set(ByVal Value As String)
			m_SupervisionRate_RawData = Value
		End Set
	End Property

	Public Property NextHeardDate() As String
		Get
			Return m_NextHeardDate
		End Get
		Set(ByVal Value As String)
			m_NextHeardDate = Value
		End Set
	End Property

	Public Property NextHeardTime() As String
		Get
			Return m_NextHeardTime
		End Get
		Set(ByVal Value As String)
			m_NextHeardTime = Value
		End Set
	End Property

	Public Property NextHeardTimeWS() As String
		Get
			Return m_NextHeardTimeWS
		End Get
		Set(ByVal Value As String)
			m_NextHeardTimeWS = Value
		End Set
	End Property

	Public Property LastStatus() As String
		Get
			Return m_LastStatus
		End Get
		Set(ByVal Value As String)
			m_LastStatus = Value
		End Set
	End Property

	Public Property CurrentStatus() As String
		Get
			Return m_CurrentStatus
		End Get
		Set(ByVal Value As String)
			m_CurrentStatus = Value
		End Set
	End Property

	Public Property Configuration() As String
		Get
			Return m_Configuration
		End Get
		Set(ByVal Value As String)
			m_Configuration = Value
		End Set
	End Property

	Public Property StatusDetail() As String
		Get
			Return m_StatusDetail
		End Get
		Set(ByVal Value As String)
			m_StatusDetail = Value
		End Set
	End Property

	Public Property CurrentStatusWS() As String
		Get
			Return m_CurrentStatusWS
		End Get
		Set(ByVal Value As String)
			m_CurrentStatusWS = Value
		End Set
	End Property

	Public Property CurrentStatusRawData() As String
		Get
			Return m_CurrentStatus_RawData
		End Get
		Set(ByVal Value As String)
			m_CurrentStatus_RawData = Value
		End Set
	End Property

	Public Property LastAlarm() As String
		Get
			Return m_LastAlarm
		End Get
		Set(ByVal Value As String)
			m_LastAlarm = Value
		End Set
	End Property

	Public Property LastAlarmDate() As String
		Get
			Return m_LastAlarmDate
		End Get
		Set(ByVal Value As String)
			m_LastAlarmDate = Value
		End Set
	End Property

	Public Property LastAlarmTime() As String
		Get
			Return m_LastAlarmTime
		End Get
		Set(ByVal Value As String)
			m_LastAlarmTime = Value
		End Set
	End Property

	Public Property LastAlarmTimeWS() As String
		Get
			Return m_LastAlarmTimeWS
		End Get
		Set(ByVal Value As String)
			m_LastAlarmTimeWS = Value
		End Set
	End Property

	''' <summary>
	''' Calls sp_GetDeviceRecordByMAC2 with the MAC text unchanged. When no row comes back, every
	''' field stays unset.
	''' </summary>
	Sub GetDeviceInfoByMAC(ByVal Key_MAC As String, ByVal glbConnection As String)
		Dim objCmd As SqlCommand
		Dim objConnection As SqlClient.SqlConnection
		Dim sqlrData As SqlDataReader

		Try
			'Define DB Objects
			objConnection = New SqlConnection(glbConnection)
			objCmd = New SqlCommand("sp_GetDeviceRecordByMAC2", objConnection)
			objCmd.CommandType = System.Data.CommandType.StoredProcedure
			objCmd.Parameters.Add("@MACStr", Key_MAC)
			objCmd.CommandTimeout = 60

			'Open sql Connection
			objConnection.Open()
			sqlrData = objCmd.ExecuteReader()
			
			' Only the first row is used. Any further rows are ignored.
			If sqlrData.Read Then
				PopulateDeviceInfoFromSqlDataReader(sqlrData)
			End If
		Catch x As Exception
			Dim str_ex As String = x.Message
			' Every failure, whether connecting, executing or mapping the row, is re-raised with
			' code vbObjectError + 44 and only the original message.
			Err.Raise(vbObjectError + 44, , str_ex)
		Finally
			'dispose all objects
			If Not objConnection Is Nothing AndAlso objConnection.State = ConnectionState.Open Then
				objConnection.Close()
			End If

			If Not objConnection Is Nothing Then
				objConnection.Dispose()
				objConnection = Nothing
			End If

			If Not objCmd Is Nothing Then
				objCmd.Dispose()
				objCmd = Nothing
			End If

			' When a row was read, PopulateDeviceInfoFromSqlDataReader has already closed the
			' reader. This covers the no-row and failure paths.
			If Not sqlrData Is Nothing AndAlso Not sqlrData.IsClosed Then
				sqlrData.Close()
			End If

			If Not sqlrData Is Nothing Then
				sqlrData = Nothing
			End If
		End Try
	End Sub

	Sub GetDeviceInfoByAccount(ByVal Key_City As String, ByVal Key_CS As String, ByVal Key_Sub As String, ByVal glbConnection As String)
		Dim objCmd As SqlCommand
		Dim objConnection As SqlClient.SqlConnection
		Dim sqlrData As SqlDataReader
		Dim str_ex As String

		Dim recordNumber As Int16
		' This runs before the Try. A CS that isn't hexadecimal, or that needs more than four hex
		' digits, throws straight to the caller instead of going through Err.Raise.
		recordNumber = Convert.ToInt16(Key_CS.ToUpper(), 16)

		Try
			'Define DB Objects
			objConnection = New SqlConnection(glbConnection)
			' The enterprise mode picks which stored procedure is called. The same check later
			' decides how City and CS are formatted back.
			If Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT Then
				objCmd = New SqlCommand("sp_GetDeviceRecordByAccount2TenDigit", objConnection)
			Else
				objCmd = New SqlCommand("sp_GetDeviceRecordByAccount2", objConnection)
			End If
			objCmd.CommandType = System.Data.CommandType.StoredProcedure
			' The account goes in as text, while City and CS are parsed from hexadecimal into
			' integers. For example, City "1a" is uppercased to "1A" and sent as 26.
			objCmd.Parameters.Add("@AcctStr", Key_Sub)
			objCmd.Parameters.Add("@CityStr", Convert.ToInt32(Key_City.ToUpper(), 16))
			objCmd.Parameters.Add("@CSStr", Convert.ToInt32(Key_CS.ToUpper(), 16))
			objCmd.CommandTimeout = 60

			'Open sql Connection
			objConnection.Open()
			sqlrData = objCmd.ExecuteReader()
			
			If sqlrData.Read Then
				PopulateDeviceInfoFromSqlDataReader(sqlrData)
			End If
		Catch x As Exception
			str_ex = x.Message
			Err.Raise(vbObjectError + 44, , str_ex)
		Finally
			'dispose all objects
			If Not objConnection Is Nothing AndAlso objConnection.State = ConnectionState.Open Then
				objConnection.Close()
			End If

			If Not objConnection Is Nothing Then
				objConnection.Dispose()
				objConnection = Nothing
			End If

			If Not objCmd Is Nothing Then
				objCmd.Dispose()
				objCmd = Nothing
			End If

			If Not sqlrData Is Nothing AndAlso Not sqlrData.IsClosed Then
				sqlrData.Close()
			End If

			If Not sqlrData Is Nothing Then
				sqlrData = Nothing
			End If
		End Try
	End Sub

	''' <summary>
	''' Each constructor does the database lookup immediately, so an exception here means no object
	''' is created.
	''' </summary>
	Sub New(ByVal City As String, ByVal CS As String, ByVal AcctNumber As String, ByVal glbConnection As String)
		GetDeviceInfoByAccount(City, CS, AcctNumber, glbConnection)
	End Sub

	Sub New(ByVal MAC As String, ByVal glbConnection As String)
		GetDeviceInfoByMAC(MAC, glbConnection)
	End Sub

	''' <summary>
	''' Turns the supervision period in seconds into an HTML label, rewriting m_SupervisionRate in
	''' place. For example, 3600 becomes "1&amp;nbsp;HOUR". A value not listed, such as 600, stays
	''' as "600". Non-numeric text makes CInt throw.
	''' </summary>
	Sub CreateSupervisionRateString(ByRef super As String)
		Dim XupRate As Integer
		XupRate = CInt(m_SupervisionRate)
		Select Case XupRate
			'90 sec
            Case 90
                m_SupervisionRate = "UL&nbsp;90&nbsp;SEC"
            Case 75
                m_SupervisionRate = "CN UL&nbsp;Lvl 5&nbsp;"
            Case 180
                m_SupervisionRate = "CN UL&nbsp;Lvl 3&nbsp;"
			'5 min
            Case 300
                m_SupervisionRate = "US&nbsp;UL&nbsp;6&nbsp;MIN"
            Case 3600
                m_SupervisionRate = "1&nbsp;HOUR"
            Case 86400
                m_SupervisionRate = "24&nbsp;HOURS"
            Case 2592000
                m_SupervisionRate = "30&nbsp;DAYS"
            Case 0
                m_SupervisionRate = "NO&nbsp;SUPERVISION"
		End Select
	End Sub

	Sub PopulateDeviceInfoFromSqlDataReader(ByVal dr As SqlDataReader)
		Dim LastHeardString As String
		' These two reads sit outside the Try, so the reader-closing Finally below doesn't cover
		' them. The caller's Finally closes the reader instead.
		m_LastStatus = dr.Item("LastHeard")
		m_CurrentStatus = "OK"
		m_SubscriberID = dr.Item("SubscriberId")
		Try
			m_DeviceID = dr.Item("MACAddress").ToString().ToUpper()
			m_StatusDetail = dr.Item("StatusDetail").ToString().ToUpper()
			m_Subscriber = dr.Item("AccountNumber").ToString()
			' In ten-digit mode, City and CS are shown as four hex digits, so 26 becomes "001A".
			' If Common_Code rejects the formatted City, both are replaced with "0000".
			If Common_Code.GetEnterpriseModeFromRegistry() = Common_Code.ENT_TEN_DIGIT Then
				m_City = String.Format("{0:X4}", dr.Item("CityNumber"))
				If Common_Code.CheckCityStringForTenDigit(m_City) Then
					m_CS = String.Format("{0:X4}", dr.Item("CSNumber"))
				Else
					m_City = "0000"
					m_CS = "0000"
				End If
			Else
				' Otherwise at least two hex digits are used: 26 gives "1A", and 300 still gives
				' "12C".
				m_City = String.Format("{0:X2}", dr.Item("CityNumber"))
				m_CS = String.Format("{0:X2}", dr.Item("CSNumber"))
			End If

			' CommStatus 0 gives OK and 1 gives Comm Fail. Any other number gives N/A, and a
			' non-numeric value throws.
			Select Case CInt(dr.Item("CommStatus"))
				Case 0
					m_CurrentStatus = "OK"
				Case 1
					m_CurrentStatus = "Comm&nbsp;Fail"
				Case Else
					m_CurrentStatus = "N/A"
			End Select

			' AccountStatus is a number whose hundreds band gives the device type: 1–99
			' Communicator, 100–199 Receiver, 200–299 Supervisor, anything else Unknown. For
			' example, 103 gives "7810PC Receiver".
			m_DeviceStatus = dr.Item("AccountStatus").ToString()
			If CDbl(m_DeviceStatus) >= 1 And CDbl(m_DeviceStatus) < 100 Then
				m_DeviceType = "Communicator"
			ElseIf CDbl(m_DeviceStatus) >= 100 And CDbl(m_DeviceStatus) < 200 Then
				m_DeviceType = "7810PC Receiver"
			ElseIf CDbl(m_DeviceStatus) >= 200 And CDbl(m_DeviceStatus) < 300 Then
				m_DeviceType = "7810PC Supervisor"
			Else
				m_DeviceType = "Unknown"
			End If
			' The band's state digit gives the status: x01 is "A", x03 is "S", and anything else
			' is "U". This must come after the type test, because it overwrites the numeric text
			' the test reads. For example, 103 becomes "S".
			If CDbl(m_DeviceStatus) = 1 Or CDbl(m_DeviceStatus) = 101 Or CDbl(m_DeviceStatus) = 201 Then
				m_DeviceStatus = "A"
			Else
				If CDbl(m_DeviceStatus) = 3 Or CDbl(m_DeviceStatus) = 103 Or CDbl(m_DeviceStatus) = 203 Then
					m_DeviceStatus = "S"
				Else
					m_DeviceStatus = "U"
				End If
			End If

			m_SupervisionRate = dr.Item("Supervision").ToString()
			' The raw seconds are copied before CreateSupervisionRateString replaces
			' m_SupervisionRate with its label.
			m_SupervisionRate_RawData = m_SupervisionRate

			Call CreateSupervisionRateString(m_SupervisionRate)

			LastHeardString = dr.Item("LastHeard").ToString()
			' FormatDateTime converts the text to a Date, so an empty or unparseable LastHeard
			' throws. The time is shown with "&nbsp;ET" appended.
			m_LastHeardDate = FormatDateTime(LastHeardString, DateFormat.ShortDate)
			m_LastheardTime = FormatDateTime(LastHeardString, DateFormat.LongTime) + "&nbsp;ET"

			m_SoftwareVersion = dr.Item("LastSoftVer").ToString
			m_LastIP = dr.Item("LastIP").ToString
			' HostName is filled from the SubscriberName column.
			m_HostName = dr.Item("SubscriberName").ToString


		Catch x As Exception
			Throw x
		Finally
			' The reader is closed here on both success and failure, so the caller's IsClosed
			' check finds it already closed.
			If Not dr.IsClosed Then
				dr.Close()
			End If

			If Not dr Is Nothing Then
				dr = Nothing
			End If
		End Try
	End Sub

	''' <summary>
	''' The device data keeps no connection between calls, since each lookup opens and disposes its
	''' own.
	''' </summary>
	Public Overridable Sub Dispose() Implements System.IDisposable.Dispose

	End Sub
End Class

''' <summary>
''' A read-only view over a TornezoDeviceData. It validates the user's keys before any database
''' work, then builds the data object, which performs the lookup.
''' </summary>
Public Class TornezoStatus : Implements IDisposable
	Protected ObjTornezoData As TornezoDeviceData
	Public ReadOnly Property City() As String
		Get
			Return ObjTornezoData.City
		End Get
	End Property

	Public ReadOnly Property CS() As String
		Get
			Return ObjTornezoData.CS
		End Get
	End Property

	Public ReadOnly Property Subscriber() As String
		Get
			Return ObjTornezoData.Subscriber
		End Get
	End Property

	Public ReadOnly Property DeviceType() As String
		Get
			Return ObjTornezoData.DeviceType
		End Get
	End Property

	Public ReadOnly Property DeviceID() As String
		Get
			Return ObjTornezoData.DeviceID
		End Get
	End Property

	Public ReadOnly Property DeviceStatus() As String
		Get
			Return ObjTornezoData.DeviceStatus
		End Get
	End Property

	Public ReadOnly Property FirstRegisterDate() As String
		Get
			Return ObjTornezoData.FirstRegisterDate
		End Get
	End Property

	Public ReadOnly Property FirstRegisterTime() As String
		Get
			Return ObjTornezoData.FirstRegisterTime
		End Get
	End Property

	Public ReadOnly Property LastHeardDate() As String
		Get
			Return ObjTornezoData.LastHeardDate
		End Get
	End Property

	Public ReadOnly Property LastheardTime() As String
		Get
			Return ObjTornezoData.LastheardTime
		End Get
	End Property

	Public ReadOnly Property LastHeardTimeWS() As String
		Get
			Return ObjTornezoData.LastHeardTimeWS
		End Get
	End Property

	Public ReadOnly Property SupervisionRate() As String
		Get
			Return ObjTornezoData.SupervisionRate
		End Get
	End Property

	Public ReadOnly Property SupervisionRateWS() As String
		Get
			Return ObjTornezoData.SupervisionRateWS
		End Get
	End Property

	Public ReadOnly Property SupervisionRate_RawData() As String
		Get
			Return ObjTornezoData.SupervisionRate_RawData
		End Get
	End Property

	Public ReadOnly Property NextHeardDate() As String
		Get
			Return ObjTornezoData.NextHeardDate
		End Get
	End Property

	Public ReadOnly Property NextHeardTime() As String
		Get
			Return ObjTornezoData.NextHeardTime
		End Get
	End Property

	Public ReadOnly Property NextHeardTimeWS() As String
		Get
			Return ObjTornezoData.NextHeardTimeWS
		End Get
	End Property

	Public ReadOnly Property LastStatus() As String
		Get
			Return ObjTornezoData.LastStatus
		End Get
	End Property

	Public ReadOnly Property LastIP() As String
		Get
			Return ObjTornezoData.LastIP
		End Get
	End Property

	Public ReadOnly Property HostName() As String
		Get
			Return ObjTornezoData.HostName
		End Get
	End Property

	Public ReadOnly Property SoftwareVersion() As String
		Get
			Return ObjTornezoData.SoftwareVersion
		End Get
	End Property

	Public ReadOnly Property CurrentStatus() As String
		Get
			Return ObjTornezoData.CurrentStatus
		End Get
	End Property

	Public ReadOnly Property Configuration() As String
		Get
			Return ObjTornezoData.Configuration
		End Get
	End Property

	Public ReadOnly Property StatusDetail() As String
		Get
			Return ObjTornezoData.StatusDetail
		End Get
	End Property

	Public ReadOnly Property SubscriberID() As String
		Get
			Return ObjTornezoData.SubscriberID
		End Get
	End Property

	Public ReadOnly Property CurrentStatusWS() As String
		Get
			Return ObjTornezoData.CurrentStatusWS
		End Get
	End Property

	Public ReadOnly Property CurrentStatus_RawData() As String
		Get
			Return ObjTornezoData.CurrentStatusRawData
		End Get
	End Property

	Public ReadOnly Property LastAlarm() As String
		Get
			Return ObjTornezoData.LastAlarm
		End Get
	End Property

	Public ReadOnly Property LastAlarmDate() As String
		Get
			Return ObjTornezoData.LastAlarmDate
		End Get
	End Property

	Public ReadOnly Property LastAlarmTime() As String
		Get
			Return ObjTornezoData.LastAlarmTime
		End Get
	End Property

	Public ReadOnly Property LastAlarmTimeWS() As String
		Get
			Return ObjTornezoData.LastAlarmTimeWS
		End Get
	End Property

	''' <summary>
	''' Passes Dispose on to the wrapped data object, which is Nothing only if construction failed.
	''' </summary>
	Public Overridable Sub Dispose() Implements IDisposable.Dispose
		Try
			If Not ObjTornezoData Is Nothing Then
				ObjTornezoData.Dispose()
			End If
		Catch x As Exception
			Throw x
		End Try
	End Sub

	Sub New(ByVal City As String, ByVal CS As String, ByVal Subscriber As String, ByVal UserID As Integer, ByVal str_AuthLevel As String, ByVal glbConnection As String)
		Dim ValidateClass As ValidateUserInputs
		Try

			'verify the valid input
			ValidateClass = New ValidateUserInputs
			' If this validation throws, the lookup below never runs and the exception reaches the
			' caller unchanged.
			ValidateClass.IsValidCityCsAccount(City, CS, Subscriber)

			ObjTornezoData = New TornezoDeviceData(City, CS, Subscriber, glbConnection)

		Catch x As Exception
			Throw x
		Finally
			If Not ValidateClass Is Nothing Then
				ValidateClass = Nothing
			End If
		End Try
	End Sub

	Sub New(ByVal DeviceID As String, ByVal UserID As Integer, ByVal str_AuthLevel As String, ByVal glbConnection As String)
		Dim ValidateClass As ValidateUserInputs
		Try

			'verify the valid input
			ValidateClass = New ValidateUserInputs
			' The device ID is checked with IsValidManMinMac before it is passed to the MAC
			' lookup.
			ValidateClass.IsValidManMinMac(DeviceID)

			ObjTornezoData = New TornezoDeviceData(DeviceID, glbConnection)

		Catch x As Exception
			Throw x
		Finally
			If Not ValidateClass Is Nothing Then
				ValidateClass = Nothing
			End If
		End Try
	End Sub
End Class
