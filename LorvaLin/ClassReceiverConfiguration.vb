Imports System.IO
''' <summary>
''' Class that represents the data for a receiver configuration
''' </summary>

Public Class ClassReceiverConfiguration
    Implements IDisposable
    'The configuration file
    '[NETWORKCFG]
    'LOCALE_ID_= 1033
    'ANICSAUTO_= 1
    'ANICSRXLINE_= 2
    'ANIREPORTFORMAT_= 0
    'Security_=
    'ANICSVPN_= 1
    'ANICSFAILMAN_= 1
    'ANICSBAUD_= 4800
    'ANICOMMPORT_= 1
    'ANICSFORMAT_= 1
    'ANICSRECEIVEMODE_= 1
    'DATASOURCE_PRIMARY_= PC7810
    'PCSLISTEN_PORT_= 2001
    'WEBPORT_= SSL
    'CODEPORT_= 2002
    'AUTOLISTEN_PORT_= 2000
    'PCSTHISCSROLE_= 1
    'PCSOTHERCSROLE_= 0
    'PCSOTHERCSIP_= 128.128.128.128
    'PCSCONTROL_SERVER_PORT_= 7777
    'ANIINSTALLKEY_= 0000000000
    'PCSOPTIONS_= 0
    'ANIPACCOUNT_= 0063
    'ANIPCS_= 0017
    'ANIPCITY_= 0018
    'ANISACCOUNT_= FFFF
    'ANISCITY_= FFFF
    'ANISCS_= FFFF
    'GROUP_NUMBER_= AA
    'RECEIVER_NUMBER_= AA
    'ANIREGISTERED_= 0
    'ANISUPVCLOSE_= 000 00 00
    'ANISUPVOPEN_= 000 00 00
    'ANIOLDALARM_= 000 10 00
    'PCSLISTEN_IP_= 0.0.0.0
    'AUTOLISTEN_IP_= 0.0.0.0
    'PCSCONTROL_SERVER_IP_= 0.0.0.0
    'ANISECOND_= 0
    'RECV_SUPER_= 0 
    'AUTO_ACK_MODE_ = 1
    'DIRECT_MODE_ = 1

    Public Shared _ConfigurationFileDataDefault As String = _
     "[NETWORKCFG]" & vbNewLine & _
        "LOCALE_ID_= 1033" & vbNewLine & _
        "ANICSAUTO_= 1" & vbNewLine & _
        "ANICSRXLINE_= 1" & vbNewLine & _
        "ANIREPORTFORMAT_= 0" & vbNewLine & _
        "ANICSVPN_= 1" & vbNewLine & _
        "ANICSFAILMAN_= 1" & vbNewLine & _
        "ANICSBAUD_= 600" & vbNewLine & _
        "ANICOMMPORT_= 1" & vbNewLine & _
        "ANICSFORMAT_= 1" & vbNewLine & _
        "ANICSRECEIVEMODE_= 1" & vbNewLine & _
        "DATASOURCE_PRIMARY_= PC7810" & vbNewLine & _
        "SECURITY_= 2" & vbNewLine & _
        "PCSLISTEN_PORT_= 80" & vbNewLine & _
        "WEBPORT_= 443" & vbNewLine & _
        "CODEPORT_= 8001" & vbNewLine & _
        "AUTOLISTEN_PORT_= 2000" & vbNewLine & _
        "PCSTHISCSROLE_= 1" & vbNewLine & _
        "PCSOTHERCSROLE_= 0" & vbNewLine & _
        "PCSOTHERCSIP_= 255.255.255.255" & vbNewLine & _
        "PCSCONTROL_SERVER_PORT_= 7777" & vbNewLine & _
        "ANIINSTALLKEY_= 0000000000" & vbNewLine & _
        "PCSOPTIONS_= 0" & vbNewLine & _
        "ANIPACCOUNT_= FFFF" & vbNewLine & _
        "ANIPCS_= FFFF" & vbNewLine & _
        "ANIPCITY_= FFFF" & vbNewLine & _
        "ANISACCOUNT_= FFFF" & vbNewLine & _
        "ANISCITY_=FFFF" & vbNewLine & _
        "ANISCS_= FFFF" & vbNewLine & _
        "GROUP_NUMBER_= 000" & vbNewLine & _
        "RECEIVER_NUMBER_=00" & vbNewLine & _
        "ANIREGISTERED_= 0" & vbNewLine & _
        "ANISUPVCLOSE_=024 00 00" & vbNewLine & _
        "ANISUPVOPEN_= 024 00 00" & vbNewLine & _
        "ANIOLDALARM_= 000 10 00" & vbNewLine & _
        "PCSLISTEN_IP_=0.0.0.0" & vbNewLine & _
        "AUTOLISTEN_IP_=0.0.0.0" & vbNewLine & _
        "PCSCONTROL_SERVER_IP_=0.0.0.0" & vbNewLine & _
        "ANISECOND_= 0" & vbNewLine & _
        "AUTO_ACK_MODE_= 1" & vbNewLine & _
        "DIRECT_MODE_= 0" & vbNewLine & _
        "MONITOR_= 0" & vbNewLine & _
        "RECV_SUPER_= 0"

    ''' <summary>
    ''' Every field starts as an empty string, never Nothing, so a fresh instance reports empty
    ''' values rather than the defaults.
    ''' </summary>
    Private _SubscriberID As String = System.String.Empty 'Subscriber ID (anipaccount,anipcs,anipcity combined)
    Private _Key_City As String = System.String.Empty  'Key to City of Subscriber that has this receiver
    Private _Key_CS As String = System.String.Empty   'Key to Central Station of Subscriber that has this receiver
    Private _Key_Sub As String = System.String.Empty 'Key to Subscriber that has this receiver
    Private _ReceiverNumber As String = System.String.Empty  'receiver number on configuration
    Private _GroupNumber As String = System.String.Empty  'group number on configuration
    Private _Automation As String = System.String.Empty  'to store the value for the ANICSAUTO
    Private _AutoMode As String = System.String.Empty  'to store the mode derived from ANICSAUTO
    Private _BaudRate As String = System.String.Empty  'to store the value for the ANICSBAUD
    Private _VPN As String = System.String.Empty  ' to store the VPN settings
    Private _RXLine As String = System.String.Empty   'to store the value for the ANICSRXLINE_
    Private _ReportFormat As String = System.String.Empty   'to store the value for the format ANIREPORTFORMAT_
    Private _Security As String = System.String.Empty   'to store the value for the SECURITY_
    Private _ListenPort As String = System.String.Empty   'to store the value for the Listening Port PCSLISTEN_PORT_
    Private _CompassPort As String = System.String.Empty 'to store the value for the CODEPORT_
    Private _WebPort As String = System.String.Empty 'to store the value for the WEBPORT_
    Private _Role As String = System.String.Empty   'to store the value for the PCSTHISCSROLE_
    Private _RoleOther As String = System.String.Empty   'to store the value for the PCSOTHERCSROLE_
    Private _OtherCSIP As String = System.String.Empty   'to store the value for the PCSOTHERCSIP_
    Private _DirectMode As String = System.String.Empty   'to store the value for the  DIRECT_MODE_
    Private _AutoIPPort As String = System.String.Empty  'to store the value for the Auto Port selected (AUTOLISTEN_PORT_)
    Private _FailToManual As String = System.String.Empty  'to store the value of the ANIFAILMAN
    Private _SupportSupervision As String = System.String.Empty   'to store the value of the ANISUPVCLOSE_
    Private _ReceiveMode As String = System.String.Empty  'to store the value of the RECEIVER MODE ANICSRECEIVEMODE_
    Private _SuperOpen As String = System.String.Empty  'to store the value of the Super AM Open/Close  SUPER OPEN/CLOSE:, RECV_SUPER_
    Private _OldAlarmTime As String = System.String.Empty   'to store the value of the OLD ALARM TIME ANIOLDALARM_ 
    Private _CompassIPAddress As String = System.String.Empty  'to store the value for the Compass IP Address on Connect mode
    Private _AutoIPAddress As String = System.String.Empty  'to store the value for the autolisten mode address
    Private _ListenIPAddress As String = System.String.Empty  'to store the value for the Listen mode IP Address
    Private _Monitor As String = String.Empty
    ''' <summary>
    ''' The properties and this text are kept apart. Setting a property does not rewrite
    ''' ConfigurationFileData, and setting ConfigurationFileData does not fill the properties.
    ''' </summary>
    Private _ConfigurationFileData As String = System.String.Empty
    ''' <summary>
    ''' Receive Mode (ANICSRECEIVEMODE_)
    '''0 = Interate 
    '''1 = Hierarchical 
    '''2 = Independent
    ''' </summary>
    ''' 
    Public Property ReceiveMode() As String
        Get
            Return _ReceiveMode
        End Get
        Set(ByVal Value As String)
            _ReceiveMode = Value
        End Set
    End Property

    ''' <summary>
    ''' RECV_SUPER_ SUPER OPEN/CLOSE
    ''' </summary>
    ''' 
    Public Property SuperOpen() As String
        Get
            Return _SuperOpen
        End Get
        Set(ByVal Value As String)
            _SuperOpen = Value
        End Set
    End Property

    ''' <summary>
    ''' ANIOLDALARM_= 000 10 00 TIME
    ''' </summary>
    ''' 
    Public Property OldAlarmTime() As String
        Get
            Return _OldAlarmTime
        End Get
        Set(ByVal Value As String)
            _OldAlarmTime = Value
        End Set
    End Property

    ''' <summary>
    ''' This instance accessor reads and writes a Shared field. Setting it on any instance changes
    ''' the default for every instance and for the fallback in GetConfigValue.
    ''' </summary>
    Public Property ConfigurationFileDataDefault() As String

        Get
            Return _ConfigurationFileDataDefault
        End Get
        Set(ByVal Value As String)
            _ConfigurationFileDataDefault = Value
        End Set
    End Property


    '(ANIFAILMAN_)
    ''' <remarks>1=ON 
    '''  0=OFF (Default)</remarks>
    Public Property FailToManual() As String
        Get
            Return _FailToManual


        End Get
        Set(ByVal Value As String)
            _FailToManual = Value
        End Set
    End Property
    ''' <summary>
    ''' (ANISUPVCLOSE_) SUPERVISION CLOSING (Default 24 00 00)
    ''' </summary>
    Public Property SupportSupervision() As String
        Get
            Return _SupportSupervision


        End Get
        Set(ByVal Value As String)
            _SupportSupervision = Value
        End Set
    End Property
    'Can containone value between 1031 and 65535.
    'Autoreceive port number.
    '(AUTOLISTEN_PORT_)
    Public Property AutoIPPort() As String
        Get
            Return _AutoIPPort

        End Get
        Set(ByVal Value As String)
            ' No range check is made here; any text is stored as given.
            _AutoIPPort = Value
        End Set
    End Property

    '(AUTOLISTEN_IP_)
    Public Property AutoIPAddress() As String
        Get
            Return _AutoIPAddress


        End Get
        Set(ByVal Value As String)
            _AutoIPAddress = Value
        End Set
    End Property

    '(PCSLISTEN_IP_)  In Hs-03 
    Public Property ListenIPAddress() As String
        Get
            Return _ListenIPAddress
        End Get
        Set(ByVal Value As String)
            _ListenIPAddress = Value
        End Set
    End Property


    '(PCSCONTROL_SERVER_IP_)
    Public Property CompassIPAddress() As String
        Get
            Return _CompassIPAddress
        End Get
        Set(ByVal Value As String)
            _CompassIPAddress = Value
        End Set
    End Property
 
    '(SECURITY_)
    Public Property Security() As String
        Get
            Return _Security


        End Get
        Set(ByVal Value As String)
            _Security = Value
        End Set
    End Property
    '(PCSLISTEN_PORT_)
    Public Property ListenPort() As String
        Get
            Return _ListenPort
        End Get
        Set(ByVal Value As String)
            _ListenPort = Value
        End Set
    End Property

    '(CODEPORT_)
    Public Property CompassPort() As String
        Get
            Return _CompassPort
        End Get
        Set(ByVal Value As String)
            _CompassPort = Value
        End Set
    End Property

    '(WEBPORT_)
    Public Property WebPort() As String
        Get
            Return _WebPort


        End Get
        Set(ByVal Value As String)
            _WebPort = Value
        End Set
    End Property

    '(DIRECT_MODE_)
    Public Property DirectMode() As String
        Get
            Return _DirectMode
        End Get
        Set(ByVal Value As String)
            _DirectMode = Value
        End Set
    End Property

    '(PCSTHISCSROLE_)
    Public Property Role() As String
        Get
            Return _Role


        End Get
        Set(ByVal Value As String)
            _Role = Value
        End Set
    End Property
    '(PCSOTHERCSROLE_)
    Public Property RoleOther() As String
        Get
            Return _RoleOther


        End Get
        Set(ByVal Value As String)
            _RoleOther = Value
        End Set
    End Property
    '(PCSOTHERCSIP_)
    Public Property OtherCSIP() As String
        Get
            Return _OtherCSIP
        End Get
        Set(ByVal Value As String)
            _OtherCSIP = Value
        End Set
    End Property

    '(ANIREPORTFORMAT_)
    Public Property ReportFormat() As String
        Get
            Return _ReportFormat
        End Get
        Set(ByVal Value As String)
            _ReportFormat = Value
        End Set
    End Property

    '(ANICSAUTO_)
    Public Property Automation() As String
        Get
            Return _Automation
        End Get
        Set(ByVal Value As String)
            _Automation = Value
            ' The string is compared with numbers, so it is converted to a number first. Empty or
            ' non-numeric text throws InvalidCastException. Or evaluates both sides. Example: "1"
            ' or "2" gives AutoMode "1", and "0" gives "0".
            If (_Automation = 2 Or _Automation = 1) Then
                AutoMode = 1
            Else
                AutoMode = 0
            End If
        End Set
    End Property
    ''' <summary>
    ''' This value is derived from Automation. Anything set here is overwritten the next time
    ''' Automation is set.
    ''' </summary>
    Public Property AutoMode() As String
        Get
            Return _AutoMode
        End Get
        Set(ByVal Value As String)
            _AutoMode = Value
        End Set
    End Property
    '(ANICSBAUD_)
    Public Property BaudRate() As String
        Get
            Return _BaudRate
        End Get
        Set(ByVal Value As String)
            _BaudRate = Value
        End Set
    End Property


    '(ANICSVPN_)
    Public Property VPN() As String
        ' 0=None
        ' 1=AlphaNet/Vista
        Get
            Return _VPN
        End Get
        Set(ByVal Value As String)
            _VPN = Value
        End Set
    End Property

    '(ANICSRXLINE_)
    Public Property RXLine() As String
        Get
            Return _RXLine
        End Get
        Set(ByVal Value As String)
            _RXLine = Value
        End Set
    End Property
    ''' <summary>
    ''' Original ANI (Account-PCS-City)
    ''' </summary>
    ''' 
    Public Property SubscriberID() As String
        Get
            Return _SubscriberID
        End Get
        Set(ByVal Value As String)
            _SubscriberID = Value
        End Set
    End Property

    Public Property Key_City() As String
        Get
            Return _Key_City
        End Get
        Set(ByVal Value As String)
            _Key_City = Value
        End Set
    End Property

    Public Property Key_CS() As String
        Get
            Return _Key_CS
        End Get
        Set(ByVal Value As String)
            _Key_CS = Value
        End Set
    End Property

    Public Property Key_Sub() As String
        Get
            Return _Key_Sub
        End Get
        Set(ByVal Value As String)
            _Key_Sub = Value
        End Set
    End Property


    Public Property ReceiverNumber() As String
        Get
            Return _ReceiverNumber
        End Get
        Set(ByVal Value As String)
            _ReceiverNumber = Value
        End Set
    End Property
    ''' <summary>
    ''' This is the TEXT of the configuration file
    ''' for the RECEIVER
    ''' </summary>
    Public Property ConfigurationFileData() As String
        Get
            Return _ConfigurationFileData
        End Get
        Set(ByVal Value As String)
            _ConfigurationFileData = Value
        End Set
    End Property

    Public Property GroupNumber() As String
        Get
            Return _GroupNumber
        End Get
        Set(ByVal Value As String)
            _GroupNumber = Value
        End Set
    End Property

    Public Property Monitor() As String
        Get
            Return _Monitor
        End Get
        Set(ByVal Value As String)
            _Monitor = Value
        End Set
    End Property

    ''' <summary>
    ''' No return type is declared, so the result is an Object holding a String. Nothing for
    ''' ConfigurationData throws ArgumentNullException before any lookup. Only lines split by
    ''' exactly one '=' count, so the section header and any line with a second '=' are skipped. Key
    ''' and value are trimmed, the key match is case-sensitive, and the first matching line with a
    ''' non-empty value wins. Example: "ANISCITY_=FFFF" and "ANISCS_= FFFF" both yield "FFFF".
    ''' </summary>
    Public Shared Function GetConfigValue(ByVal InKey As String, ByVal ConfigurationData As String, ByVal OrDefault As Boolean)
        ' Returns Value of Key=Value found in a ConfigurationData
        Dim reader As TextReader = New StringReader(ConfigurationData)

        Try
            Dim sKey As String, sVal As String, _
                LineRead As String, _
                arr() As String

            ' Peek returns -1 at the end of the text. A line starting with a NUL character also
            ' stops the scan.
            Do While reader.Peek() > 0
                LineRead = reader.ReadLine()

                arr = LineRead.Split("="c)

                If arr.Length = 2 Then
                    sKey = arr(0).Trim()
                    sVal = arr(1).Trim()
                    ' An empty value counts as missing, so a line such as "SECURITY_=" falls
                    ' through to the default when OrDefault is True.
                    If sKey = InKey AndAlso sVal.Length > 0 Then
                        ' Leaving here still runs Finally, so the reader is closed.
                        GetConfigValue = sVal
                        Exit Function
                    End If
                End If
            Loop

        Catch e As Exception
            Throw e
        Finally
            reader.Close()
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
            reader = Nothing
        End Try
        ' Get the default 
        If OrDefault Then
            ' The fallback goes one level only: the default text is searched with OrDefault False,
            ' so a key absent there too yields "Not Found".
            GetConfigValue = GetConfigValue(InKey, _ConfigurationFileDataDefault, False)
        Else
            ' This is a plain string result, so a stored value of "Not Found" looks the same to
            ' the caller.
            GetConfigValue = "Not Found"
        End If
    End Function

    ''' <summary>
    ''' The whole text is rewritten. Every line whose key matches is replaced, not only the first,
    ''' and lines with empty values are replaced too. The key match is case-sensitive. NewValue is
    ''' written as given, and an '=' or line break in it makes the line unreadable to
    ''' GetConfigValue. Nothing for ConfigurationData throws ArgumentNullException.
    ''' </summary>
    Public Shared Sub SetConfigValue(ByVal InKey As String, ByRef ConfigurationData As String, ByVal NewValue As String)
        ' Sets Value of key=(Replace with) NewValue found in a ConfigurationData
        Dim reader As TextReader = New StringReader(ConfigurationData)
        Dim writer As TextWriter = New StringWriter()
        Dim sKey As String
        Dim LineRead As String
        Dim arr() As String
        Dim Changed As Boolean = False

        Try
            Do While reader.Peek() > 0
                LineRead = reader.ReadLine()

                arr = LineRead.Split("="c)

                If arr.Length = 2 Then
                    sKey = arr(0).Trim()

                    If sKey = InKey Then
                        ' The rewritten line loses the spacing around '='. Example: "ANICSBAUD_=
                        ' 600" with NewValue "4800" becomes "ANICSBAUD_=4800".
                        LineRead = (sKey & "=" & NewValue)
                        Changed = True
                    End If

                End If

                ' a 2 part string, key=value
                ' If the first part is (sKey) will replace with =  NewValue 
                ' If the key cannot be found it passes thru unaffected, the key is not in the data 
                ' if the key value is not replaced then it does not exist - See bottom of function 
                writer.NewLine = vbNewLine
                ' Blank lines are not copied, so the output never contains the input's empty
                ' lines. Each kept line ends with vbNewLine, including the last.
                If LineRead.Length > 0 Then writer.WriteLine(LineRead)
            Loop

            ' A key with no matching line is appended at the end of the text. This includes a key
            ' that appears only on a line with a second '='.
            If Not Changed Then
                LineRead = (InKey.Trim() & "=" & NewValue)
                writer.WriteLine(LineRead)
            End If

            writer.Close()
            reader.Close()

            ' The caller's string is replaced only after the whole text is written; an exception
            ' leaves it unchanged.
            ConfigurationData = writer.ToString
        Catch e As Exception
            Throw e
        Finally
            If Not writer Is Nothing Then
                writer.Dispose()
            End If
            writer = Nothing
            If Not reader Is Nothing Then
                reader.Dispose()
            End If
            reader = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The class holds no resources, so there is nothing to release.
    ''' </summary>
    Public Overridable Overloads Sub Dispose() Implements IDisposable.Dispose

    End Sub
End Class
