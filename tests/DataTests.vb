' The data classes against the started SQL Server stand-in (seed data in stubs/SqlServer/seed.tsv).
Public Class DatabaseTesterTests

    ''' <summary>
    ''' All four connection probes are expected to report 1 against the seeded database;
    ''' TestConnect2 differs in handing back a DataSet whose "TestConnectResults" table carries the
    ''' answer in RetVal of its first row.
    ''' </summary>
    <Fact>
    Public Sub ConnectionChecksAnswer()
        ' CInt lets the comparison accept whatever form TestConnect returns, so long as it
        ' converts to the number 1.
        Assert.Equal(1, CInt(ClassDatabaseTester.TestConnect(Connection)))
        Dim ds As DataSet = ClassDatabaseTester.TestConnect2(Connection)
        Assert.Equal(1, CInt(ds.Tables("TestConnectResults").Rows(0)("RetVal")))
        Assert.Equal(1, ClassDatabaseTester.Check_Database_OK(Connection))
        Assert.Equal(1, ClassDatabaseTester.Check_Database_OK_ODBC(Connection))
    End Sub

    <Fact>
    Public Sub ClosedPortRaisesTheError()
        ' Port 1 on the loopback host is the closed port; Connect Timeout=2 keeps the failed
        ' attempt short, and Pooling=False makes each attempt open a new connection rather than
        ' take one from a pool.
        Dim closed As String = "Data Source=127.0.0.1,1;User ID=x;Password=x;Connect Timeout=2;Pooling=False"
        ' ThrowsAny accepts any exception type, so the test holds whichever exception the failed
        ' connection surfaces as.
        Assert.ThrowsAny(Of Exception)(Function() ClassDatabaseTester.Check_Database_OK(closed))
    End Sub

End Class

Public Class DeviceMessageTests

    ''' <summary>
    ''' Reads MessageDateTime of every row in table order, so comparing the result with its own
    ''' descending sort checks that the rows arrive newest first; equal times pass in either order.
    ''' </summary>
    Private Shared Function Times(ByVal t As DataTable) As DateTime()
        Return t.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("MessageDateTime"))).ToArray()
    End Function

    <Fact>
    Public Sub LastTenAgainstLastMonthByDevice()
        ' The first argument picks the span: 0 is expected to give the last ten messages of the
        ' device and 1 the last month, which for this device in the seed data is 12 rows.
        Dim ten As DataTable = ClassQueryDeviceMessage.GetAllPC7810Alarms(0, Connection, "1760000103").Tables("RadioSignals2")
        Dim month As DataTable = ClassQueryDeviceMessage.GetAllPC7810AlarmsDirect(1, Connection, "1760000103").Tables("RadioSignals2")
        Assert.Equal(10, ten.Rows.Count)
        Assert.Equal(12, month.Rows.Count)
        Assert.Equal(Times(ten).OrderByDescending(Function(d) d).ToArray(), Times(ten))
        Assert.Equal("1760000103", ten.Rows(0)("RadioID"))
        Assert.Equal("Burglary zone 1", ten.Rows(0)("RadioMessageDescription"))
        ' RadioHeardDate is compared with MessageDateTime's ToString text, so the two must agree
        ' under the current culture's date format.
        Assert.Equal(ten.Rows(0)("MessageDateTime").ToString(), ten.Rows(0)("RadioHeardDate"))
        ' The count column must be held in the DataTable as an Integer, not as its text.
        Assert.IsType(Of Integer)(ten.Rows(0)("RadioMessageNOO"))
    End Sub

    <Fact>
    Public Sub MessagesByAccount()
        ' City, central station and account go in as three separate strings; the first row's
        ' network column is expected to read "GSM".
        Dim ten As DataTable = ClassQueryDeviceMessage.GetAllPC7810AlarmsByCityCSAcctDirect(0, Connection, "12", "34", "1234").Tables("RadioSignals2")
        Assert.Equal(10, ten.Rows.Count)
        Assert.Equal("GSM", ten.Rows(0)("RadioNetWorkOrgin"))
        ' An unknown account gives an empty table rather than an error, while a non-numeric city
        ' ("XY") is expected to throw, so the two failures are told apart by the caller.
        Assert.Equal(0, ClassQueryDeviceMessage.GetAllPC7810AlarmsByCityCSAcctDirect(1, Connection, "12", "34", "9999").Tables("RadioSignals2").Rows.Count)
        Assert.ThrowsAny(Of Exception)(Function() ClassQueryDeviceMessage.GetAllPC7810AlarmsByCityCSAcctDirect(0, Connection, "XY", "34", "1234"))
    End Sub

    <Fact>
    Public Sub AlarmDetailAndDeviceType()
        ' The detail query is keyed by the message row number 15 and returns its table as
        ' "MessageDetail"; the raw data column is compared as stored text.
        Dim detail As DataTable = ClassQueryDeviceMessage.GetAlarmDetail(Connection, 15).Tables("MessageDetail")
        Assert.Equal("1750000101", detail.Rows(0)("RadioID"))
        Assert.Equal("0x18 0x17 0x00 0x63 R602", detail.Rows(0)("RadioMessageRawData"))
        ' An unknown device gives the type number 0 rather than an exception.
        Assert.Equal(3, ClassQueryDeviceMessage.GetTornezoIDeviceTypeID("1760000103", Connection))
        Assert.Equal(0, ClassQueryDeviceMessage.GetTornezoIDeviceTypeID("1769999999", Connection))
    End Sub

End Class

Public Class QosTests

    ''' <summary>
    ''' Flattens one QOS row into space-separated text in a fixed column order, so the whole table
    ''' can be compared as one array of strings.
    ''' </summary>
    Private Shared Function Row(ByVal r As DataRow) As String
        Return String.Join(" ", r("MinSigStrength"), r("MaxSigStrength"), r("ReceiverLevel"), r("LineVoltageDec"), r("BatteryVoltageDec"), r("SignalQualityLevelStr"), r("QOSMessageTypeStr"))
    End Function

    <Fact>
    Public Sub SeedRowsAreAdjustedByType()
        ' With True the device's QOS query is expected to give 8 rows; with False the next test
        ' expects 9.
        Dim q As DataTable = ClassQueryDeviceMessage.GetQOSDataByDeviceID(True, Connection, "1760000103").Tables("QOS")
        ' Rows are compared in table order and the last column is the message type text; whether
        ' the voltage and quality columns hold numbers or N/A changes with it, e.g. the 2G rows
        ' carry both voltages, the 3G row shows N/A for both, and only the LTE row shows a quality
        ' of 15.
        Assert.Equal(New String() {
            "-85 -60 -70 13.8 12.5 N/A 2G",
            "0 -5 0 0.000 0.000 N/A 2G",
            "-90 -75 -80 N/A N/A N/A 3G",
            "-95 -80 -85 N/A N/A N/A CDMA",
            "-92 -78 -81 N/A 12 N/A CDMA",
            "-100 -88 -90 N/A N/A 15 LTE",
            "-101 -89 -91 N/A N/A N/A CDMA",
            "-102 -90 -92 N/A N/A N/A N/A"}, q.Rows.Cast(Of DataRow)().Select(AddressOf Row).ToArray())
    End Sub

    <Fact>
    Public Sub SummaryByAccountAndLastMonths()
        Assert.Equal(9, ClassQueryDeviceMessage.GetQOSDataByDeviceID(False, Connection, "1760000103").Tables("QOS").Rows.Count)
        ' The account query takes the same True flag; its first row's LineVoltageDec is compared
        ' as the text "13.8", so that column holds formatted text.
        Dim byAccount As DataTable = ClassQueryDeviceMessage.GetQOSDataByAcct(True, Connection, "12", "34", "1234").Tables("QOS")
        Assert.Equal(8, byAccount.Rows.Count)
        Assert.Equal("13.8", byAccount.Rows(0)("LineVoltageDec"))
    End Sub

End Class

Public Class SubscriberDataTests

    <Fact>
    Public Sub ReceiverInfoCarriesItsStoredOrDefaultConfiguration()
        ' Account 0063 has a stored configuration file, 0065 has none and falls back to the
        ' defaults, and 0999 does not exist; the last argument names the device type being read.
        Dim stored As ClassSubscriberInfo = ClassSubscriberFunctions.GetReceiverInfo7810PC("18", "17", "0063", Connection, True, "7810PC Receiver")
        Assert.Equal("1750000101", stored.MACAddress)
        Assert.Equal("18", stored.Key_City)
        Assert.Equal("2", stored.Configuration.RXLine)
        Assert.Equal("192.0.2.20", stored.Configuration.OtherCSIP)
        Dim defaults As ClassSubscriberInfo = ClassSubscriberFunctions.GetReceiverInfo7810PC("18", "17", "0065", Connection, True, "7810PC Receiver")
        ' The defaults case compares the whole configuration text with the class's default
        ' constant and then expects BaudRate 600 to be taken from it.
        Assert.Equal(ClassReceiverConfiguration._ConfigurationFileDataDefault, defaults.Configuration.ConfigurationFileData)
        Assert.Equal("600", defaults.Configuration.BaudRate)
        ' An unknown account returns Nothing rather than throwing.
        Assert.Null(ClassSubscriberFunctions.GetReceiverInfo7810PC("18", "17", "0999", Connection, True, "7810PC Receiver"))
    End Sub

    <Fact>
    Public Sub SupervisorUpdateIsReadBack()
        Dim info As ClassSubscriberInfo = ClassSubscriberFunctions.GetReceiverInfo7810PC("18", "17", "0064", Connection, True, "7810PC Supervisor")
        info.Configuration.RXLine = "4"
        ' The log is appended to by every test, so its length is taken first and only the lines
        ' written by this update are searched.
        Dim before As Integer = LogLines().Length
        Assert.Equal(0, ClassSubscriberFunctions.UpdateSubscriberInfo7810PC(info, Connection, "7810PC Supervisor"))
        ' The update is expected to save the supervisor's file for subscriber 2 with the changed
        ' RX line key in its text.
        Assert.Contains(LogLines().Skip(before), Function(l) l.Contains("SaveFile SubscriberId=2 FileName=7810PCSupv.ini") AndAlso l.Contains("ANICSRXLINE_=4"))
        ' Reading the device again shows the new RXLine while BaudRate keeps 1200, so the update
        ' leaves the other keys as they were.
        Dim again As ClassSubscriberInfo = ClassSubscriberFunctions.GetReceiverInfo7810PC("18", "17", "0064", Connection, True, "7810PC Supervisor")
        Assert.Equal("4", again.Configuration.RXLine)
        Assert.Equal("1200", again.Configuration.BaudRate)
    End Sub

    <Fact>
    Public Sub StatusIsSetAndNegativeIdSendsNothing()
        ' Status 1 is expected to show as "A" when the device is read back through
        ' TornezoDeviceData.
        Assert.Equal(0, ClassSubscriberFunctions.UpdateSubscriberStatus("1760000104", 1, Connection))
        Assert.Equal("A", New TornezoDeviceData("1760000104", Connection).DeviceStatus)
        Dim before As Integer = LogLines().Length
        ' A session request with action 6 returns 0 and also moves the device to status "S",
        ' logged as AccountStatus=3.
        Assert.Equal(0L, ClassSubscriberFunctions.SetSessionRequest(4, "1760000104", 6, 0, "", Connection))
        Assert.Equal("S", New TornezoDeviceData("1760000104", Connection).DeviceStatus)
        Assert.Contains(LogLines().Skip(before), Function(l) l.Contains("SubscriberStatus MACAddress=1760000104 AccountStatus=3"))
        before = LogLines().Length
        ' A negative id still returns 0 but writes nothing to the log.
        Assert.Equal(0L, ClassSubscriberFunctions.SetSessionRequest(-1, "1760000104", 6, 0, "", Connection))
        Assert.Empty(LogLines().Skip(before))
    End Sub

    <Fact>
    Public Sub ExistsOnlyForAKnownAccount()
        ' Only the seeded account 1234 exists under city 12 and central station 34.
        Assert.True(ClassSubscriberFunctions.Check_Exists_GetSubscriberInfo("12", "34", "1234", Connection))
        Assert.False(ClassSubscriberFunctions.Check_Exists_GetSubscriberInfo("12", "34", "4321", Connection))
    End Sub

End Class
