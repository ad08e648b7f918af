Imports System.Text
Imports System.IO
Imports System.Security.Cryptography

''' <summary>
''' Provides a matching pair of Triple DES string methods: EncryptString returns Base64 ciphertext
''' that DecryptString turns back into text. Both must get the same Base64 key and IV. The key must
''' decode to 16 or 24 bytes and the IV to 8 bytes, or creating the transform throws. The provider's
''' default CBC mode and PKCS7 padding apply.
''' </summary>
Public Class Encrypt

	' decrypt string
	Function DecryptString( _
	   ByVal Value As String, _
	   ByVal glb_Key As String, _
	   ByVal glb_IV As String) As String
		' These locals start as Nothing, so the Finally block can test each one when an earlier
		' step throws before it is assigned.
		Dim Decryptor As ICryptoTransform
		Dim Result As String
		Dim Decrypted() As Byte
		Dim Provider As SymmetricAlgorithm = _
		   New TripleDESCryptoServiceProvider()
		Dim Stream As MemoryStream
		Dim EncryptStream As CryptoStream

		Try
			' get decrytor
			Decryptor = Provider.CreateDecryptor(Convert.FromBase64String(glb_Key.Trim), Convert.FromBase64String(glb_IV.Trim))

			' get bytes for string
			Decrypted = Convert.FromBase64String(Value)

			' create memory stream
			Stream = New MemoryStream

			' decrypt
			EncryptStream = New CryptoStream(Stream, Decryptor, CryptoStreamMode.Write)
			' In Write mode the CryptoStream decrypts what is written to it and pushes the
			' plaintext into the MemoryStream underneath.
			EncryptStream.Write(Decrypted, 0, Decrypted.Length)
			' FlushFinalBlock processes the last block and strips its padding. A wrong key, wrong
			' IV or damaged ciphertext usually fails here with a CryptographicException.
			EncryptStream.FlushFinalBlock()
			EncryptStream.Close()
			EncryptStream.Clear()

			' MemoryStream.ToArray still works after closing the CryptoStream has closed the
			' MemoryStream, so the plaintext can be read here.
			Result = Encoding.UTF8.GetString(Stream.ToArray)
			Stream.Close()
			' EncryptString lowercases and trims before encrypting, so a round trip of "  Hello "
			' gives back "hello", not the original casing or spacing.
			Return LCase(Result.Trim)

		Catch ex As Exception
			' The exception goes on to the caller, and the Finally block still runs first.
			Throw ex
		Finally
			' clean up
			If Not Provider Is Nothing Then
				' Clear wipes the provider's key material from memory.
				Provider.Clear()
				Provider = Nothing
			End If
			If Not Stream Is Nothing Then
				Stream = Nothing
			End If
			' On the success path the stream is already closed. This branch matters when a failure
			' happens after the CryptoStream was created.
			If Not EncryptStream Is Nothing Then
				EncryptStream.Close()
				EncryptStream.Clear()
			End If
			If Not EncryptStream Is Nothing Then
				EncryptStream = Nothing
			End If
			' The transform is disposed separately from the provider that created it.
			If Not Decryptor Is Nothing Then Decryptor.Dispose()
		End Try

	End Function

	' encrypt string
	Function EncryptString( _
	   ByVal Value As String, _
	   ByVal glb_Key As String, _
	   ByVal glb_IV As String) As String
		' Uses the same unassigned-local pattern as DecryptString, so the Finally checks stay
		' valid on early failure.
		Dim Encryptor As ICryptoTransform
		Dim Result As String
		Dim Encrypted() As Byte
		Dim Provider As SymmetricAlgorithm = _
		   New TripleDESCryptoServiceProvider()
		Dim Stream As MemoryStream
		Dim EncryptStream As CryptoStream

		Try
			' get encrytor
			Encryptor = Provider.CreateEncryptor(Convert.FromBase64String(glb_Key.Trim), Convert.FromBase64String(glb_IV.Trim))

			' get bytes for string
			Encrypted = Encoding.UTF8.GetBytes(LCase(Value.Trim))

			' create memory stream
			Stream = New MemoryStream

			' encrypt
			EncryptStream = New CryptoStream(Stream, Encryptor, CryptoStreamMode.Write)
			' The plaintext bytes are UTF-8 of the trimmed, lowercased input. For example, "ABC "
			' becomes "abc", which is 3 bytes. Padding fills this to one 8-byte block, and its
			' Base64 form is 12 characters.
			EncryptStream.Write(Encrypted, 0, Encrypted.Length)
			' FlushFinalBlock adds the padding and writes the final block. Without it the
			' ciphertext would be missing its last block and DecryptString would fail.
			EncryptStream.FlushFinalBlock()
			EncryptStream.Close()
			EncryptStream.Clear()

			' get encrypted string
			Result = Convert.ToBase64String(Stream.ToArray)
			Stream.Close()
			' This Base64 text is the form DecryptString expects in its Value argument.
			Return Result.Trim
		Catch ex As Exception
			Throw ex
		Finally
			' clean up
			If Not Provider Is Nothing Then
				Provider.Clear()
				Provider = Nothing
			End If
			If Not Stream Is Nothing Then
				Stream = Nothing
			End If
			If Not EncryptStream Is Nothing Then
				EncryptStream.Close()
				EncryptStream.Clear()
			End If
			If Not EncryptStream Is Nothing Then
				EncryptStream = Nothing
			End If
			If Not Encryptor Is Nothing Then Encryptor.Dispose()
		End Try

	End Function
End Class

''' <summary>
''' Holds one subscriber's details in settable properties. Every string field starts as String.Empty
''' rather than Nothing, so callers can read any field before it is set without a null check.
''' </summary>
Public Class ClassSubscriberInfo : Implements IDisposable
	Private _CustName As String = String.Empty
	Private _Address1 As String = String.Empty
	Private _City As String = String.Empty
	Private _State As String = String.Empty
	Private _Zip As String = String.Empty
	Private _PhoneNumber As String = String.Empty
	Private _SubscriberID As String = String.Empty
	Private _Key_City As String = String.Empty
	Private _Key_CS As String = String.Empty
	Private _Key_Sub As String = String.Empty
	Private _MACAddress As String = String.Empty
	Private _SoftwareVersion As String = String.Empty
	Private _LastIP As String = String.Empty
	Private _ReceiverNumber As String = String.Empty
	Private _GroupNumber As String = String.Empty
	Private _StatusDetail As String = String.Empty
	Private _MonitorPort As String = String.Empty
	Private _HostName As String = String.Empty
	''' <summary>
	''' The constructor replaces this Nothing with a new instance, so a fresh object always has a
	''' Configuration until a caller assigns Nothing.
	''' </summary>
	Private _Configuration As ClassReceiverConfiguration = Nothing

	Public Property CustName() As String
		Get
			Return _CustName
		End Get
		Set(ByVal Value As String)
			_CustName = Value
		End Set
	End Property
	Public Property HostName() As String
		Get
			Return _HostName
		End Get
		Set(ByVal Value As String)
			_HostName = Value
		End Set
	End Property

	Public Property MACAddress() As String
		Get
			Return _MACAddress
		End Get
		Set(ByVal Value As String)
			_MACAddress = Value
		End Set
	End Property
	Public Property Address1() As String
		Get
			Return _Address1
		End Get
		Set(ByVal Value As String)
			_Address1 = Value
		End Set
	End Property
	Public Property City() As String
		Get
			Return _City
		End Get
		Set(ByVal Value As String)
			_City = Value
		End Set
	End Property
	Public Property State() As String
		Get
			Return _State
		End Get
		Set(ByVal Value As String)
			_State = Value
		End Set
	End Property
	Public Property Zip() As String
		Get
			Return _Zip
		End Get
		Set(ByVal Value As String)
			_Zip = Value
		End Set
	End Property
	Public Property PhoneNumber() As String
		Get
			Return _PhoneNumber
		End Get
		Set(ByVal Value As String)
			_PhoneNumber = Value
		End Set
	End Property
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
	Public Property LastIP() As String
		Get
			Return _LastIP
		End Get
		Set(ByVal Value As String)
			_LastIP = Value
		End Set
	End Property
	Public Property SoftwareVersion() As String
		Get
			Return _SoftwareVersion
		End Get
		Set(ByVal Value As String)
			_SoftwareVersion = Value
		End Set
	End Property
	Public Property MonitorPort() As String
		Get
			Return _MonitorPort
		End Get
		Set(ByVal Value As String)
			_MonitorPort = Value
		End Set
	End Property
	Public Property StatusDetail() As String
		Get
			Return _StatusDetail
		End Get
		Set(ByVal Value As String)
			_StatusDetail = Value
		End Set
	End Property
	Public Property Configuration() As ClassReceiverConfiguration
		Get
			Return _Configuration
		End Get
		Set(ByVal Value As ClassReceiverConfiguration)
			_Configuration = Value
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
	''' <summary>
	''' Dispose releases nothing itself. It is Overridable, so a derived class can add its own
	''' cleanup.
	''' </summary>
	Public Overridable Sub Dispose() Implements System.IDisposable.Dispose

	End Sub
	''' <summary>
	''' Sets the property rather than the field, so any logic later added to the Configuration
	''' setter also runs here.
	''' </summary>
	Public Sub New()
		Configuration = New ClassReceiverConfiguration()
	End Sub
End Class
