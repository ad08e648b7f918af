' Validates account and device identifiers typed by users. Each check returns 0 when the input is
' accepted and otherwise raises a VB error whose message names the field to re-enter.
' IsValidCityCsAccount takes its length rules from the enterprise mode in the registry, then
' checks character classes with regular expressions. The device checks combine a length test with
' a pattern of known prefixes. Each check raises at the first failure, so callers must catch the
' error to read the message.
Imports System.Text.RegularExpressions

Public Class ValidateUserInputs


    ''' <summary>
    ''' In ten-digit mode each of the three fields needs four characters. Other modes need a
    ''' two-character City, a two- or three-character CS and a four-character Subscriber. Len of
    ''' Nothing is 0, so a missing field fails here.
    ''' </summary>
    Public Function IsValidCityCsAccount(ByVal City As String, ByVal CS As String, ByVal Subscriber As String) As Integer
        Try
            If Common_Code.GetEnterpriseModeFromRegistry = Common_Code.ENT_TEN_DIGIT Then
                If Len(City) <> 4 Or Len(CS) <> 4 Or Len(Subscriber) <> 4 Then
                    Err.Raise(&H80040009, , "Please re-enter City, Central Station and Subscriber Information")
                End If
            Else
                If Len(City) <> 2 Or (Len(CS) > 3 Or Len(CS) < 2) Or Len(Subscriber) <> 4 Then
                    Err.Raise(&H80040009, , "Please re-enter City, Central Station and Subscriber Information")
                End If
            End If
            ' City and CS are anchored, so every character must match; the lengths are bounded by
            ' the checks above, and ToUpper lets lowercase hex through.
            If Not System.Text.RegularExpressions.Regex.IsMatch(City, "^[0-9]{2,4}$") Then
                Err.Raise(&H80040009, , "Please re-enter City Information (2 Decimal Digits)")
            End If
            If Not System.Text.RegularExpressions.Regex.IsMatch(CS.ToUpper(), "^[0-9A-F]{2,4}$") Then
                Err.Raise(&H80040009, , "Please re-enter Central Station Information (2-3 Hexadecimal Digits)")
            End If
            ' This pattern is not anchored, but Subscriber is already exactly four characters
            ' long, so any match must cover all of it.
            If Not System.Text.RegularExpressions.Regex.IsMatch(Subscriber.ToUpper(), "[0-9A-F]{4}") Then
                Err.Raise(&H80040009, , "Please re-enter Subscriber Information (4 Hexadecimal Digits)")
            End If
            Return 0
        Catch ex As Exception
            ' Err.Raise inside the Try also throws, so this passes the raised number and message
            ' on to the caller.
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Requires ten characters: 175 or 176 followed by seven digits. "1751234567" passes and
    ''' "1771234567" does not. The pattern is unanchored, but a match is ten characters long, which
    ''' the length test already fixes, so it spans the whole value.
    ''' </summary>
    Public Function IsValidDevice(ByVal DeviceId As String) As Integer
        Try
            If Len(DeviceId) <> 10 Then
                Err.Raise(&H80040009, , "Re-enter Device Information (10 Decimal Digits)<br>C Devices Only!")
            End If
            If Not System.Text.RegularExpressions.Regex.IsMatch(DeviceId, "((175)|(176))[0-9]{7}") Then
                Err.Raise(&H80040009, , "Re-enter Device Information (10 Decimal Digits)<br>C Devices Only!")
            End If
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    ''' <summary>
    ''' Accepts only lengths 8, 10 and 12. An 8-character ID must be all digits, and a 10-character
    ''' ID follows the same 175/176 rule as IsValidDevice. Errors here use number &amp;H80040022
    ''' rather than IsValidDevice's number.
    ''' </summary>
    Public Function IsValidManMinMac(ByVal DeviceId As String) As Integer
        'Manufacturer (2) + Model(3) + Unique Id(3)
        'Manufacturer (3) + Unique Id(7)
        'Manufacturer (3) + Model(3) + Unique Id(6)
        Try
            If Not (Len(DeviceId) = 8 Or Len(DeviceId) = 10 Or Len(DeviceId) = 12) Then
                Err.Raise(&H80040022, , "Invalid Device ID")
            End If
            If Len(DeviceId) = 8 Then
                If Not System.Text.RegularExpressions.Regex.IsMatch(DeviceId, "[0-9]{8}") Then
                    Err.Raise(&H80040022, , "Invalid Device ID")
                End If
            End If
            If Len(DeviceId) = 10 Then
                If Not System.Text.RegularExpressions.Regex.IsMatch(DeviceId, "((175)|(176))[0-9]{7}") Then
                    Err.Raise(&H80040022, , "Invalid Device ID")
                End If
            End If
            If Len(DeviceId) = 12 Then
                'are all valid???
            End If
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function

End Class
