' Provides helpers for a web front end. They check the format of IP addresses, ports and account
' numbers, and encode and display city and central-station values, whose handling depends on an
' enterprise mode read from the registry. They also log in through a native library and test
' permissions against a comma-separated list. SaveTenDigitCityValue sets bit 0x8000 to encode a
' ten-digit city, and CheckCityStringForTenDigit and DisplayCity read that bit back, so all three
' must agree on the mask. Login either binds the native entry point statically through Win32, or
' loads the library at call time with NativeMethods and calls it through the Cdecl delegates. The
' display functions re-read the registry on every call.
Imports System
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Text
Imports System.Security.Principal
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports System.Net
Imports System.Text.StringBuilder
Imports System.Web.HttpContext
Imports System.Web.HttpRequest

Public Module Common_Code
    ''' <summary>
    ''' These are the enterprise modes as stored in the registry. GetEnterpriseModeFromRegistry
    ''' falls back to ENT_STANDARD for any value outside 0 to 2.
    ''' </summary>
    Public Const ENT_STANDARD As Integer = 0
    Public Const ENT_ENTERPRISE As Integer = 1
    Public Const ENT_TEN_DIGIT As Integer = 2
    Public Const PCSQUEUE_ACTION_FORCETESTALARM As Integer = 4
    Public Const PCSQUEUE_ACTION_CHANGESUBCONFIG As Integer = 6

    'Note: ACCOUNT_STATUS_ENABLED doesn't take into account whether the panel is OK to dial.
    '			See the 2-byte Status State (ENABLE, DISABLE, ALLOW_SUBSTITUTE)
    Public Const ACCOUNT_STATUS_ENABLED As Short = 1
    Public Const ACCOUNT_STATUS_ALLOW_SUBSTITUTE As Short = 3
    ''' <summary>
    ''' Returns the text of _builder, to which nothing is appended. builderA and builderB do not
    ''' affect the result.
    ''' </summary>
    Public Function HelloWorld() As [String]
        Dim _builder As New StringBuilder(256)
        Dim _theString As [String] = _builder.ToString()

        Dim builderA, builderB As StringBuilder
        builderA = New StringBuilder
        builderB = New StringBuilder
        builderA.Append("ann")
        builderB.Append("bob")
        Return _theString
    End Function 'HelloWorld

    ' Checks to see if a passed string in an IP address
    Public Function IsValidIP(ByVal inIpAddressString As String) As [Boolean]
        Dim bDone As [Boolean]
        Dim DotCount As Integer              ' dot count variable
        Dim n As Integer                     ' length of string
        Dim address As IPAddress = Nothing   ' container for verifying valid addresses

        ' Under VB string comparison Nothing equals an empty string, so a Nothing argument also
        ' returns False here.
        If inIpAddressString = "" Or IsDBNull(inIpAddressString) = True Then
            Return False
        Else
            ' First way to test is using System
            bDone = IPAddress.TryParse(inIpAddressString, address)
            If bDone Then
                If address.ToString().CompareTo(inIpAddressString) <> 0 Then
                    Return False    ' A conversion happened, meaning an invalid IP was used    
                Else
                    address = Nothing
                End If
            Else
                Return False
            End If

            ' Then we number crunch the address

            ' Or matching local loopback "localhost", "loopback"
            If inIpAddressString = "localhost" Or inIpAddressString = "loopback" Then
                Return True
            End If

            ' Carry out character, length and dot count checks
            n = inIpAddressString.Length
            If n < 7 Or n > 15 Then
                Return False
            End If

            ' For one, not all characters in an IP address are numeric
            For i As Integer = 0 To n - 1
                ' IPv6 text such as ::1 can survive the round trip above, so this character check
                ' is what keeps colons and hex letters out.
                If InStr(".0123456789", inIpAddressString.Chars(i)) = 0 Then    ' found illegal character
                    Return False
                End If
            Next i

            ' IP address must have three dots, no more, no less
            DotCount = 0
            For k As Integer = 0 To n - 1
                ' count the number of dots
                If inIpAddressString.Chars(k) = "." Then
                    DotCount += 1
                End If
            Next k
            If DotCount <> 3 Then   ' Verify periods
                Return False
            Else
                ' Not valid IP, local network address
                If inIpAddressString = "255.255.255.255" Then     ' tests for specific case - called from list box
                    Return False
                Else
                    Return True
                End If
            End If
        End If    ' if got something to test
    End Function

    ''' <summary>
    ''' Accepts whole numbers from 0 to 65534. Int32.TryParse allows surrounding spaces and a
    ''' leading sign, so "+80" passes as 80.
    ''' </summary>
    Public Function IsValidPort(ByVal inPortString As String) As [Boolean]
        Dim portVal As Integer

        If inPortString = "" Or IsDBNull(inPortString) = True Then
            Return False
        ElseIf Int32.TryParse(inPortString, portVal) AndAlso (portVal >= 0 And portVal < 65535) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Parses the city as hexadecimal, sets bit 0x8000 to mark it as ten-digit, and returns four
    ''' uppercase hex digits. For example, "12" becomes 0x12, then 0x8012, then "8012". Empty input
    ''' gives an empty result, Nothing throws, and non-hex text makes Convert throw.
    ''' </summary>
    Public Function SaveTenDigitCityValue(ByVal inCityString As String) As String
        Dim MSB As Integer = &H8000
        Dim outval As String = ""
        Dim intval As Integer
        If inCityString Is Nothing Then
            Throw New ArgumentNullException("inCityString", "SaveTenDigitCityValue")
        End If
        If Not inCityString = "" And Not inCityString Is Nothing Then
            intval = Convert.ToUInt32(inCityString.Trim.ToUpper, 16)
            intval = intval Or MSB
            outval = String.Format("{0:X4}", intval)
        End If

        Return (outval)
    End Function

    ''' <summary>
    ''' Reads ENTERPRISE_MODE_ under the fixed key in HKEY_LOCAL_MACHINE and returns it as an
    ''' integer. It returns 0 when the key or value is missing, or when the value is outside
    ''' ENT_STANDARD to ENT_TEN_DIGIT.
    ''' </summary>
    Public Function GetEnterpriseModeFromRegistry() As Integer
        Dim sKey As String, iMode As Integer, sMode As String, reg As Microsoft.Win32.RegistryKey
        sKey = "SOFTWARE\\HONEYWELL\\7810PC"
        iMode = 0
        sMode = "0"

        Try
            reg = Microsoft.Win32.Registry.LocalMachine
            If reg Is Nothing = False AndAlso reg.OpenSubKey(sKey) Is Nothing = False AndAlso reg.OpenSubKey(sKey).GetValue("ENTERPRISE_MODE_") Is Nothing = False Then
                sMode = reg.OpenSubKey(sKey).GetValue("ENTERPRISE_MODE_")
                ' TryParse writes 0 into iMode when it fails, so a non-numeric value also yields
                ' ENT_STANDARD.
                If Int32.TryParse(sMode, iMode) Then
                    If iMode < ENT_STANDARD Or iMode > ENT_TEN_DIGIT Then
                        iMode = 0
                    End If
                End If
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return iMode

    End Function
    ''' <summary>
    ''' Tests the 0x8000 bit that SaveTenDigitCityValue sets. "8012" gives True, while "0012" or
    ''' "12" gives False. Empty input or Nothing gives False without any parsing.
    ''' </summary>
    Public Function CheckCityStringForTenDigit(ByVal inCityString As String) As Boolean
        Dim MSB As Integer = &H8000
        Dim outval As Boolean = False
        Dim intval As Integer

        If Not inCityString = "" And Not inCityString Is Nothing Then
            intval = Convert.ToUInt32(inCityString.Trim.ToUpper, 16)
            If (intval And MSB) = MSB Then
                outval = True
            End If
        End If
        Return (outval)
    End Function
    ''' <summary>
    ''' A city longer than two characters is shown as its last two characters. In ten-digit mode, a
    ''' city without the 0x8000 bit is shown as "00" instead. In ten-digit mode "8012" gives "12"; a
    ''' one- or two-character city is returned unchanged.
    ''' </summary>
    Public Function DisplayCity(ByVal inCityString As String) As String
        Dim outval As String
        outval = ""
        If inCityString Is Nothing Then
            Throw New ArgumentNullException("inCityString", "DisplayCity")
        End If
        If Not inCityString = "" And Not inCityString Is Nothing Then
            If inCityString.Length > 2 Then
                If GetEnterpriseModeFromRegistry() = ENT_TEN_DIGIT Then
                    If CheckCityStringForTenDigit(inCityString) Then
                        outval = inCityString.Substring(inCityString.Length - 2, 2)
                    Else
                        outval = "00"
                    End If
                Else
                    outval = inCityString.Substring(inCityString.Length - 2, 2)
                End If
            Else
                outval = inCityString
            End If
        End If
        Return outval

    End Function


    ''' <summary>
    ''' In ten-digit mode, a ten-digit account's central station is left-padded with zeros to four
    ''' characters ("A1" becomes "00A1"), and other accounts show "0000". In any other mode the
    ''' value is returned unchanged and bTenDigitAccount is not consulted.
    ''' </summary>
    Public Function DisplayCS(ByVal inCSString As String, ByVal bTenDigitAccount As Boolean) As String
        Dim outval As String
        outval = ""
        If inCSString Is Nothing Then
            Throw New ArgumentNullException("inCSString", "DisplayCS")
        End If
        If Not inCSString = "" And Not inCSString Is Nothing Then
            If GetEnterpriseModeFromRegistry() = ENT_TEN_DIGIT Then
                If bTenDigitAccount Then
                    outval = inCSString.PadLeft(4, "0"c)
                Else
                    outval = "0000"
                End If
            Else
                outval = inCSString
            End If
        End If
        Return outval

    End Function

    ''' <summary>
    ''' Accepts integers 0 through 9999 as read by Int32.TryParse, so leading zeros ("0042") and
    ''' surrounding spaces are allowed. Nothing throws instead of returning False.
    ''' </summary>
    Public Function IsValidAccount4(ByVal inAcctString As String) As [Boolean]
        If inAcctString Is Nothing Then
            Throw New ArgumentNullException("inAcctString", "IsValidAccount4")
        End If
        Dim acctVal As Integer
        If inAcctString = "" Or IsDBNull(inAcctString) = True Then
            Return False
        ElseIf Int32.TryParse(inAcctString, acctVal) AndAlso (acctVal >= 0 And acctVal <= 9999) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Requires exactly ten characters, each accepted by ValidateDialerHex. The loop stops at the
    ''' first rejected character.
    ''' </summary>
    Public Function IsValidAccount10(ByVal inAcctString As String) As [Boolean]
        Dim nCount As Integer
        Dim bVal As Boolean = True
        If inAcctString Is Nothing Then
            Throw New ArgumentNullException("inAcctString", "IsValidAccount10")
        End If
        If inAcctString = "" Or IsDBNull(inAcctString) = True Then
            Return False
        ElseIf inAcctString.Length <> 10 Then
            Return False
        Else
            For nCount = 0 To inAcctString.Length - 1
                If ValidateDialerHex(inAcctString(nCount)) = False Then
                    bVal = False
                    Exit For
                End If
            Next

            Return bVal
        End If
    End Function

    ''' <summary>
    ''' Checks, after uppercasing, that Key occurs in the set of digits plus B to F. Lowercase
    ''' letters therefore pass and A does not. InStr searches for Key as a substring, so it is meant
    ''' for a single character, which is how IsValidAccount10 calls it.
    ''' </summary>
    Public Function ValidateDialerHex(ByVal Key As String) As Boolean
        Dim bRC As Boolean
        Dim strTest As String
        bRC = True
        strTest = "0123456789BCDEF"
        Key = Key.ToUpper
        If InStr(strTest, Key) <= 0 Then
            bRC = False
        End If
        Return bRC
    End Function

    ''' <summary>
    ''' Copies the name and password into StringBuilders for the LPWStr marshalling of
    ''' Win32._NewLogin and returns the native code unchanged. The native call fills userID and
    ''' UserLevel through ByRef.
    ''' </summary>
    Public Function VerifyLogin(ByVal Name As String, ByVal Password As String, ByRef userID As Double, ByRef UserLevel As Integer) As Integer
        Dim TestString As String
        TestString = HelloWorld()
        Dim NameSB As StringBuilder = New StringBuilder()
        Dim PasswordSB As StringBuilder = New StringBuilder()

        NameSB.Append(Name)
        PasswordSB.Append(Password)
        Dim rc As Integer
        Try
            rc = Win32._NewLogin(NameSB, PasswordSB, userID, UserLevel)
        Catch ex As Exception
            Throw ex
        End Try
        Return rc
    End Function 'VerifyLogin

    ''' <summary>
    ''' Loads the login library from the web application's bin folder at call time instead of
    ''' through the static import. Returns -99 when that file does not exist.
    ''' </summary>
    Public Function VerifyLoginDynamic(ByVal Name As String, ByVal Password As String, ByRef userID As Double, ByRef UserLevel As Integer) As Integer
        Dim NameSB As StringBuilder = New StringBuilder()
        Dim PasswordSB As StringBuilder = New StringBuilder()

        NameSB.Append(Name)
        PasswordSB.Append(Password)
        Dim rc As Integer
        Try
            Dim sDLLPath As String
            ' MapPath needs the current request's HttpContext, so this call fails outside a web
            ' request.
            sDLLPath = System.Web.HttpContext.Current.Server.MapPath(Nothing)
            sDLLPath = sDLLPath & "\bin\7810PCLogin.dll"
            If File.Exists(sDLLPath) Then
                Dim ModuleHandle As IntPtr = NativeMethods.LoadLibrary(sDLLPath)
                Dim ptr As IntPtr = NativeMethods.GetProcAddress(ModuleHandle, "_NewLogin")
                If ptr = IntPtr.Zero Then
                    rc = Err.LastDllError
                End If

                Dim dgNewLoginDynamic As NewLoginDynamic
                ' The delegate type fixes the Cdecl calling convention and the parameter
                ' marshalling used for the native entry point.
                dgNewLoginDynamic = Marshal.GetDelegateForFunctionPointer(ptr, GetType(NewLoginDynamic))

                rc = dgNewLoginDynamic(NameSB, PasswordSB, userID, UserLevel)

                ' The library is freed right after the call, so the delegate must not be kept or
                ' called again afterwards.
                NativeMethods.FreeLibrary(ModuleHandle)
            Else
                rc = -99
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return rc
    End Function 'VerifyLoginDynamic

    ''' <summary>
    ''' Follows the same load, look up, call and free sequence as VerifyLoginDynamic, here for
    ''' _DllFileTest in a library at a fixed absolute path. If the file is absent, rc keeps its
    ''' default of 0 and that is returned.
    ''' </summary>
    Public Function DllTestDynamic(ByRef TestValue As Integer) As Integer
        Dim rc As Integer
        Try
            Dim sDLLPath As String
            sDLLPath = "D:\LorvaLin2\bin\7810PCLogin42.dll"
            If File.Exists(sDLLPath) Then
                Dim ModuleHandle As IntPtr = NativeMethods.LoadLibrary(sDLLPath)
                Dim ptr As IntPtr = NativeMethods.GetProcAddress(ModuleHandle, "_DllFileTest")
                If ptr = IntPtr.Zero Then
                    rc = Err.LastDllError
                End If

                Dim dgNewLoginDynamic As DllFileTestDynamic
                dgNewLoginDynamic = Marshal.GetDelegateForFunctionPointer(ptr, GetType(DllFileTestDynamic))

                rc = dgNewLoginDynamic(TestValue)

                NativeMethods.FreeLibrary(ModuleHandle)
            End If
        Catch ex As Exception
            Throw ex
        End Try
        Return rc
    End Function 'DllTestDynamic


    ''' <summary>
    ''' Binds _NewLogin statically. The library is resolved by the normal DLL search the first time
    ''' the method is called.
    ''' </summary>
    Public Class Win32
        <DllImport("7810PCLogin.dll", CharSet:=CharSet.Auto, SetLastError:=True)> _
        Public Shared Function _NewLogin(<MarshalAs(UnmanagedType.LPWStr)> ByVal Name As StringBuilder, <MarshalAs(UnmanagedType.LPWStr)> ByVal PassWord As StringBuilder, ByRef UserID As Double, ByRef UserLevel As Integer) As Integer
        End Function
    End Class

    ' This is a class used to build the top menu (tabbed) navigation.
    '  It is a data structure that holds a the name and URL for a single item
    '  in the menu.
    Public Class MenuItem
        Public TargetName As String, Name As String, URL As String
        Public ImageURL As String, Title As String, TagColor As String

        ' Constructor that assigns the items.
        Sub New(ByVal TargetNameIn As String, ByVal NameIn As String, ByVal URLIn As String, _
                ByVal ImageURLIn As String, ByVal TitleIn As String, ByVal TagColorIn As String)
            TargetName = TargetNameIn
            Name = NameIn
            URL = URLIn
            ImageURL = ImageURLIn
            Title = TitleIn
            TagColor = TagColorIn
        End Sub

    End Class
    ''' <summary>
    ''' Cdecl lets GetDelegateForFunctionPointer build calls that match the exports looked up by
    ''' name in VerifyLoginDynamic and DllTestDynamic.
    ''' </summary>
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Function NewLoginDynamic(<MarshalAs(UnmanagedType.LPWStr)> ByVal Name As StringBuilder, <MarshalAs(UnmanagedType.LPWStr)> ByVal PassWord As StringBuilder, ByRef UserID As Double, ByRef UserLevel As Integer) As Integer
    <UnmanagedFunctionPointer(CallingConvention.Cdecl)> _
    Public Delegate Function DllFileTestDynamic(ByRef TestVal As Integer) As Integer

    ''' <summary>
    ''' Treats strAuth as a comma-separated list that must begin and end with a comma. For
    ''' ",1,5,12," and 5, the search finds ",5," and returns True. ",15," does not match 5, and in
    ''' "1,5" the 1 is not found because it has no leading comma.
    ''' </summary>
    Public Function Authorization(ByVal strAuth As String, ByVal strcompare As Integer) As Boolean
        ' Str puts a leading space before non-negative numbers, and Trim removes it so the search
        ' text is ",5," rather than ", 5,".
        If InStr(strAuth, "," + Trim(Str(strcompare)) + ",") > 0 And Len(strAuth) > 0 Then
            Authorization = True
        Else
            Authorization = False
        End If

    End Function

End Module

''' <summary>
''' Imports kernel32 functions for loading a library, finding an export by name and unloading it.
''' With the default character set, string arguments are passed as ANSI.
''' </summary>
Friend Module NativeMethods

    <DllImport("kernel32.dll", EntryPoint:="LoadLibrary")> _
    Public Function LoadLibrary(ByVal dllToLoad As String) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="GetProcAddress")> _
    Public Function GetProcAddress(ByVal ModuleHandle As IntPtr, ByVal FunctionName As String) As IntPtr
    End Function

    <DllImport("kernel32.dll", EntryPoint:="FreeLibrary")> _
    Public Function FreeLibrary(ByVal ModuleHandle As IntPtr) As Boolean
    End Function

End Module
