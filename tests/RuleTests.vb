' The rules that the jobs rest on: Common_Code, ValidateUserInputs, the receiver configuration text,
' the communicator command string, Encrypt and the accounts data set.
Public Class CommonCodeTests

    <Fact>
    Public Sub IpAndPortRules()
        ' Refused are an octet over 255, a leading zero, an IPv6 form, the all-255 address and an
        ' empty string.
        Assert.True(Common_Code.IsValidIP("192.0.2.1"))
        Assert.False(Common_Code.IsValidIP("256.1.1.1"))
        Assert.False(Common_Code.IsValidIP("01.2.3.4"))
        Assert.False(Common_Code.IsValidIP("::1"))
        Assert.False(Common_Code.IsValidIP("255.255.255.255"))
        Assert.False(Common_Code.IsValidIP(""))
        ' Ports run from 0 to 65534; 65535 and non-numbers are refused.
        Assert.True(Common_Code.IsValidPort("0"))
        Assert.True(Common_Code.IsValidPort("65534"))
        Assert.False(Common_Code.IsValidPort("65535"))
        Assert.False(Common_Code.IsValidPort("port"))
    End Sub

    <Fact>
    Public Sub AccountAndDialerHexRules()
        ' Four characters pass; five, or none, are refused.
        Assert.True(Common_Code.IsValidAccount4("0042"))
        Assert.False(Common_Code.IsValidAccount4("10000"))
        Assert.False(Common_Code.IsValidAccount4(""))
        ' A lower-case letter inside the ten is accepted, an upper-case letter at the end is
        ' refused, and nine characters are too few.
        Assert.True(Common_Code.IsValidAccount10("12345b7890"))
        Assert.False(Common_Code.IsValidAccount10("123456789A"))
        Assert.False(Common_Code.IsValidAccount10("123456789"))
        ' Only upper-case hex letters pass.
        Assert.True(Common_Code.ValidateDialerHex("F"))
        Assert.False(Common_Code.ValidateDialerHex("a"))
        ' Nothing throws ArgumentNullException rather than returning False.
        Assert.Throws(Of ArgumentNullException)(Function() Common_Code.IsValidAccount10(Nothing))
    End Sub

    <Fact>
    Public Sub TenDigitCityRules()
        ' The city is prefixed with "80", so "12" becomes "8012"; an empty city stays empty.
        Assert.Equal("8012", Common_Code.SaveTenDigitCityValue("12"))
        Assert.Equal("", Common_Code.SaveTenDigitCityValue(""))
        ' Of these cases, only the "80"-prefixed city counts as ten-digit.
        Assert.True(Common_Code.CheckCityStringForTenDigit("8012"))
        Assert.False(Common_Code.CheckCityStringForTenDigit("0012"))
        Assert.False(Common_Code.CheckCityStringForTenDigit(""))
    End Sub

    <Fact>
    Public Sub DisplayCityAndCsFollowTheEnterpriseMode()
        ' With no mode or mode 0 set, the mode reads 0.
        Assert.Equal(0, Common_Code.GetEnterpriseModeFromRegistry())
        Assert.Equal("12", Common_Code.DisplayCity("0012"))
        Assert.Equal("7", Common_Code.DisplayCS("7", True))
        ' In mode 2 "8012" displays as "12" but "0012" as "00", and DisplayCS pads to four digits
        ' when its flag is True but gives "0000" when it is False.
        InEnterpriseMode(2, Sub()
                                Assert.Equal(2, Common_Code.GetEnterpriseModeFromRegistry())
                                Assert.Equal("12", Common_Code.DisplayCity("8012"))
                                Assert.Equal("00", Common_Code.DisplayCity("0012"))
                                Assert.Equal("0007", Common_Code.DisplayCS("7", True))
                                Assert.Equal("0000", Common_Code.DisplayCS("7", False))
                            End Sub)
        ' A mode outside the handled ones, here 5, reads as 0.
        InEnterpriseMode(5, Sub() Assert.Equal(0, Common_Code.GetEnterpriseModeFromRegistry()))
    End Sub

    <Fact>
    Public Sub AuthorizationNeedsTheLevelBetweenCommas()
        ' The level must appear with a comma on each side: ",3,7," grants 7, "3,7" lacks the
        ' commas, and ",17," does not grant 7 because the whole token must match.
        Assert.True(Common_Code.Authorization(",3,7,", 7))
        Assert.False(Common_Code.Authorization("3,7", 7))
        Assert.False(Common_Code.Authorization(",17,", 7))
        Assert.False(Common_Code.Authorization("", 1))
    End Sub

End Class

Public Class ValidateUserInputsTests

    ''' <summary>
    ''' Runs the check and returns its exception's message; the test fails if nothing is thrown.
    ''' </summary>
    Private Shared Function Message(ByVal check As Action) As String
        Return Assert.ThrowsAny(Of Exception)(check).Message
    End Function

    <Fact>
    Public Sub CityCsAccountLengthsAndDigits()
        Dim v As New ValidateUserInputs()
        ' A three-digit hex central station and a lower-case hex subscriber are accepted, and 0
        ' means valid.
        Assert.Equal(0, v.IsValidCityCsAccount("18", "1A7", "00fF"))
        ' A three-character subscriber gets the general message, not the subscriber one, so
        ' lengths are checked before the single fields.
        Assert.Equal("Please re-enter City, Central Station and Subscriber Information", Message(Sub() v.IsValidCityCsAccount("18", "17", "063")))
        Assert.Equal("Please re-enter City Information (2 Decimal Digits)", Message(Sub() v.IsValidCityCsAccount("1A", "17", "0063")))
        Assert.Equal("Please re-enter Subscriber Information (4 Hexadecimal Digits)", Message(Sub() v.IsValidCityCsAccount("18", "17", "00G3")))
        Assert.Equal("Please re-enter Central Station Information (2-3 Hexadecimal Digits)", Message(Sub() v.IsValidCityCsAccount("18", "1AG", "0063")))
        ' In mode 2 each part takes four characters, so the two-digit form that passes above is
        ' refused with the general message.
        InEnterpriseMode(2, Sub()
                                Assert.Equal(0, v.IsValidCityCsAccount("8012", "3456", "7890"))
                                Assert.Equal("Please re-enter City Information (2 Decimal Digits)", Message(Sub() v.IsValidCityCsAccount("80AB", "3456", "7890")))
                                Assert.Equal("Please re-enter City, Central Station and Subscriber Information", Message(Sub() v.IsValidCityCsAccount("18", "17", "0063")))
                            End Sub)
    End Sub

    <Fact>
    Public Sub DeviceIds()
        Dim v As New ValidateUserInputs()
        Assert.Equal(0, v.IsValidDevice("1750000101"))
        ' A device outside the accepted range is refused with the line-break message, markup
        ' included.
        Assert.Equal("Re-enter Device Information (10 Decimal Digits)<br>C Devices Only!", Message(Sub() v.IsValidDevice("1770000101")))
        ' Ids of 8 and 12 characters pass; 7 and 10 are refused with the same message.
        Assert.Equal(0, v.IsValidManMinMac("12345678"))
        Assert.Equal(0, v.IsValidManMinMac("ABCDEF123456"))
        Assert.Equal("Invalid Device ID", Message(Sub() v.IsValidManMinMac("1234567")))
        Assert.Equal("Invalid Device ID", Message(Sub() v.IsValidManMinMac("1234567890")))
    End Sub

End Class

Public Class ReceiverConfigurationTests

    <Fact>
    Public Sub GetConfigValueReadsTrimmedValuesAndFallsBackToTheDefault()
        ' Lines are CRLF-separated; keys match case-sensitively, values are trimmed, and the flag
        ' lets an empty value fall back to a default, e.g. SECURITY_ gives "2" with it and "Not
        ' Found" without; "A_=1=2" gives "Not Found" even with the flag.
        Dim text As String = "[NETWORKCFG]" & vbCrLf & "ANISCITY_=FFFF" & vbCrLf & "SECURITY_=" & vbCrLf & "A_=1=2" & vbCrLf & "ANICSBAUD_= 4800 "
        Assert.Equal("FFFF", ClassReceiverConfiguration.GetConfigValue("ANISCITY_", text, False))
        Assert.Equal("4800", ClassReceiverConfiguration.GetConfigValue("ANICSBAUD_", text, True))
        Assert.Equal("2", ClassReceiverConfiguration.GetConfigValue("SECURITY_", text, True))
        Assert.Equal("Not Found", ClassReceiverConfiguration.GetConfigValue("SECURITY_", text, False))
        Assert.Equal("Not Found", ClassReceiverConfiguration.GetConfigValue("A_", text, True))
        Assert.Equal("Not Found", ClassReceiverConfiguration.GetConfigValue("anicsbaud_", text, False))
    End Sub

    <Fact>
    Public Sub SetConfigValueRewritesEveryMatchAndAppendsAMissingKey()
        Dim text As String = "[NETWORKCFG]" & vbCrLf & "ANICSBAUD_= 600" & vbCrLf & vbCrLf & "ANICSBAUD_= 1200"
        ' Every line holding the key is rewritten without spaces, the blank line is dropped and
        ' the text ends with CRLF.
        ClassReceiverConfiguration.SetConfigValue("ANICSBAUD_", text, "4800")
        Assert.Equal("[NETWORKCFG]" & vbCrLf & "ANICSBAUD_=4800" & vbCrLf & "ANICSBAUD_=4800" & vbCrLf, text)
        ' A key that is missing is appended at the end followed by CRLF.
        ClassReceiverConfiguration.SetConfigValue("MONITOR_", text, "1")
        Assert.EndsWith("ANICSBAUD_=4800" & vbCrLf & "MONITOR_=1" & vbCrLf, text)
    End Sub

    <Fact>
    Public Sub AutomationSetsAutoMode()
        Dim c As New ClassReceiverConfiguration()
        ' Automation "2" gives AutoMode "1" and "0" gives "0"; an empty string throws
        ' InvalidCastException, so the setter converts the text to a number.
        c.Automation = "2"
        Assert.Equal("1", c.AutoMode)
        c.Automation = "0"
        Assert.Equal("0", c.AutoMode)
        Assert.Throws(Of InvalidCastException)(Sub() c.Automation = "")
    End Sub

End Class

Public Class CommandStringTests

    <Fact>
    Public Sub NothingSetLeavesTheCommandAsGiven()
        Dim command As String = "unchanged"
        ' With nothing usable the function returns False and leaves the command as passed in: the
        ' address and port 70000 are refused, the blank account counts as empty, and city and
        ' central station alone are not enough.
        Assert.False(ClassSubscriberFunctions.CreateSubscriberConfigSessionString("", "not-an-ip", "70000", "", "", "8012", "3456", "  ", command))
        Assert.Equal("unchanged", command)
    End Sub

    <Fact>
    Public Sub FieldsInOrderWithPlaceholders()
        Dim command As String = ""
        Assert.True(ClassSubscriberFunctions.CreateSubscriberConfigSessionString("", "192.0.2.5", "3061", "999.0.0.1", "80", "", "34", "1234", command))
        Assert.Equal("192.0.2.5,3061,-,80,-,34,1234,-,-,-", command)
        ' With the supervision set, city and central station are sent, and the three supervision
        ' parts fill the last slots.
        Assert.True(ClassSubscriberFunctions.CreateSubscriberConfigSessionString("024,00,00", "", "", "", "", "8012", "3456", Nothing, command))
        Assert.Equal("-,-,-,-,8012,3456,-,024,00,00", command)
    End Sub

End Class

Public Class EncryptTests

    <Fact>
    Public Sub DecryptGivesTheLowerCaseTrimmedText()
        ' A 24-byte key and an 8-byte IV, both passed as Base64.
        Dim key As String = Convert.ToBase64String(Encoding.ASCII.GetBytes("0123456789abcdefghijklmn"))
        Dim iv As String = Convert.ToBase64String(Encoding.ASCII.GetBytes("12345678"))
        Dim e As New Encrypt()
        ' Decryption gives back the text trimmed and in lower case, not as it was encrypted; a
        ' different key throws.
        Dim secret As String = e.EncryptString("  Tornezo Direct ", key, iv)
        Assert.NotEqual("tornezo direct", secret)
        Assert.Equal("tornezo direct", e.DecryptString(secret, key, iv))
        Assert.ThrowsAny(Of Exception)(Function() e.DecryptString(secret, Convert.ToBase64String(Encoding.ASCII.GetBytes("nmlkjihgfedcba9876543210")), iv))
    End Sub

End Class

Public Class DatasetTests

    <Fact>
    Public Sub RowsAreFoundByTheirKeyAndAKeyIsUnique()
        Dim ds As New PC7810Dataset()
        ' Rows are keyed by their first three values together.
        ds.Subscribers.AddSubscribersRow(23, 24, "0063", "A", "OK")
        ds.Subscribers.AddSubscribersRow(23, 24, "0064", "U", "Comm Fail")
        Assert.Equal("U", ds.Subscribers.FindByCSCity_Sub(23, 24, "0064").Status)
        ' Swapping the first two key values finds nothing, so the order of the key parts matters.
        Assert.Null(ds.Subscribers.FindByCSCity_Sub(24, 23, "0063"))
        ' Adding a key that is already present throws ConstraintException.
        Assert.Throws(Of ConstraintException)(Function() ds.Subscribers.AddSubscribersRow(23, 24, "0063", "S", "OK"))
    End Sub

End Class
