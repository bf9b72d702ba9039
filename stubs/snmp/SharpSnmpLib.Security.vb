' Replacement for the members of Lextm.SharpSnmpLib.Security that 003_SMNP/src/Module1.vb calls:
' MD5/SHA1/SHA256/SHA384/SHA512AuthenticationProvider(OctetString) and
' AESPrivacyProvider/DESPrivacyProvider/AES256PrivacyProvider(OctetString, IAuthenticationProvider).
' User-based security model: password to key and key localisation (RFC 3414 A.2, RFC 7860), HMAC authentication,
' DES-CBC (RFC 3414 8.1) and AES-CFB128 (RFC 3826; 256-bit keys extended as net-snmp does when the hash is short).
Imports System.Security.Cryptography
Imports Lextm.SharpSnmpLib

Namespace Lextm.SharpSnmpLib.Security

    ''' <summary>
    ''' This interface and IPrivacyProvider declare no members in this stub, unlike SharpSnmpLib,
    ''' where they expose the provider's hashing, key and cipher members; here that work is reached
    ''' only through the Friend Core properties.
    ''' </summary>
    Public Interface IAuthenticationProvider
    End Interface

    Public Interface IPrivacyProvider
    End Interface

    Friend Interface IAuthCore
        ReadOnly Property Core As AuthCore
    End Interface

    Friend Interface IPrivCore
        ReadOnly Property Core As PrivCore
    End Interface

    Friend NotInheritable Class AuthCore
        Private ReadOnly _name As String
        Private ReadOnly _password As Byte()
        Friend ReadOnly MacLength As Integer
        Private ReadOnly _ku As New Dictionary(Of String, Byte())

        Friend Sub New(name As String, macLength As Integer, password As OctetString)
            If password Is Nothing Then Throw New ArgumentNullException(NameOf(password))
            _name = name
            Me.MacLength = macLength
            _password = password.Raw
        End Sub

        Friend Function Hash(data As Byte()) As Byte()
            Using h = HashAlgorithm.Create(_name)
                Return h.ComputeHash(data)
            End Using
        End Function

        ' RFC 3414 A.2: hash 1 MiB of the repeated password, then Kul = H(Ku | engineID | Ku).
        Friend Function LocalizedKey(password As Byte(), engineId As Byte()) As Byte()
            Dim kuKey = Convert.ToBase64String(password)
            Dim ku As Byte() = Nothing
            SyncLock _ku
                If Not _ku.TryGetValue(kuKey, ku) Then
                    If password.Length = 0 Then Throw New ArgumentException("Empty password.")
                    Dim buf(1048575) As Byte
                    For i = 0 To buf.Length - 1
                        buf(i) = password(i Mod password.Length)
                    Next
                    ku = Hash(buf)
                    _ku(kuKey) = ku
                End If
            End SyncLock
            Return Hash(SnmpWire.Ber.Join(ku, engineId, ku))
        End Function

        Friend Function AuthKey(engineId As Byte()) As Byte()
            Return LocalizedKey(_password, engineId)
        End Function

        Friend Function Mac(key As Byte(), message As Byte()) As Byte()
            Dim h As HMAC
            Select Case _name
                Case "MD5" : h = New HMACMD5(key)
                Case "SHA1" : h = New HMACSHA1(key)
                Case "SHA256" : h = New HMACSHA256(key)
                Case "SHA384" : h = New HMACSHA384(key)
                Case Else : h = New HMACSHA512(key)
            End Select
            Using h
                Return h.ComputeHash(message).Take(MacLength).ToArray()
            End Using
        End Function
    End Class

    ''' <summary>What the five authentication providers share: the hash they name and its MAC length.</summary>
    Public MustInherit Class AuthenticationProviderBase
        Implements IAuthenticationProvider, IAuthCore
        Private ReadOnly _core As AuthCore
        Friend Sub New(name As String, macLength As Integer, phrase As OctetString)
            _core = New AuthCore(name, macLength, phrase)
        End Sub
        Friend ReadOnly Property Core As AuthCore Implements IAuthCore.Core
            Get
                Return _core
            End Get
        End Property
    End Class

    Public NotInheritable Class MD5AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New("MD5", 12, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA1AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New("SHA1", 12, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA256AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New("SHA256", 24, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA384AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New("SHA384", 32, phrase)
        End Sub
    End Class

    Public NotInheritable Class SHA512AuthenticationProvider
        Inherits AuthenticationProviderBase
        Public Sub New(phrase As OctetString)
            MyBase.New("SHA512", 48, phrase)
        End Sub
    End Class

    Friend NotInheritable Class PrivCore
        Friend ReadOnly Auth As AuthCore
        Private ReadOnly _password As Byte()
        Private ReadOnly _keyLength As Integer   ' 8 = DES, 16 = AES-128, 32 = AES-256
        Private Shared _salt As Long = New Random().Next()

        Friend Sub New(phrase As OctetString, auth As IAuthenticationProvider, keyLength As Integer)
            If phrase Is Nothing Then Throw New ArgumentNullException(NameOf(phrase))
            If auth Is Nothing Then Throw New ArgumentNullException(NameOf(auth))
            Me.Auth = DirectCast(auth, IAuthCore).Core
            _password = phrase.Raw
            _keyLength = keyLength
        End Sub

        Private Function Key(engineId As Byte()) As Byte()
            Dim k = Auth.LocalizedKey(_password, engineId)
            Dim need = If(_keyLength = 8, 16, _keyLength)
            While k.Length < need
                k = SnmpWire.Ber.Join(k, Auth.Hash(k))
            End While
            Return k
        End Function

        Private Shared Function BE32(v As Integer) As Byte()
            Return New Byte() {CByte((v >> 24) And &HFF), CByte((v >> 16) And &HFF), CByte((v >> 8) And &HFF), CByte(v And &HFF)}
        End Function

        Friend Function Encrypt(plain As Byte(), engineId As Byte(), boots As Integer, time As Integer, ByRef privParams As Byte()) As Byte()
            Dim k = Key(engineId)
            Dim s = Threading.Interlocked.Increment(_salt)
            If _keyLength = 8 Then
                privParams = SnmpWire.Ber.Join(BE32(boots), BE32(CInt(s And &H7FFFFFFF)))
                Dim padded(((plain.Length + 7) \ 8) * 8 - 1) As Byte
                Array.Copy(plain, padded, plain.Length)
                Return Des(k, privParams, padded, True)
            End If
            privParams = SnmpWire.Ber.Join(BE32(CInt(s >> 32)), BE32(CInt(s And &HFFFFFFFFL)))
            Return AesCfb(k, SnmpWire.Ber.Join(BE32(boots), BE32(time), privParams), plain, True)
        End Function

        Friend Function Decrypt(cipher As Byte(), engineId As Byte(), boots As Integer, time As Integer, privParams As Byte()) As Byte()
            Dim k = Key(engineId)
            If _keyLength = 8 Then Return Des(k, privParams, cipher, False)
            Return AesCfb(k, SnmpWire.Ber.Join(BE32(boots), BE32(time), privParams), cipher, False)
        End Function

        Private Shared Function Des(k As Byte(), salt As Byte(), data As Byte(), encrypt As Boolean) As Byte()
            Dim iv(7) As Byte
            For i = 0 To 7
                iv(i) = k(8 + i) Xor salt(i)
            Next
            Using d As New DESCryptoServiceProvider With {.Mode = CipherMode.CBC, .Padding = PaddingMode.None}
                Dim t = If(encrypt, d.CreateEncryptor(k.Take(8).ToArray(), iv), d.CreateDecryptor(k.Take(8).ToArray(), iv))
                Using t
                    Return t.TransformFinalBlock(data, 0, data.Length - data.Length Mod 8)
                End Using
            End Using
        End Function

        Private Function AesCfb(k As Byte(), iv As Byte(), data As Byte(), encrypt As Boolean) As Byte()
            Dim result(data.Length - 1) As Byte
            Using a = Aes.Create()
                a.Mode = CipherMode.ECB
                a.Padding = PaddingMode.None
                a.Key = k.Take(_keyLength).ToArray()
                Using e = a.CreateEncryptor()
                    Dim feedback = iv
                    Dim stream(15) As Byte
                    For off = 0 To data.Length - 1 Step 16
                        e.TransformBlock(feedback, 0, 16, stream, 0)
                        Dim n = Math.Min(16, data.Length - off)
                        For i = 0 To n - 1
                            result(off + i) = data(off + i) Xor stream(i)
                        Next
                        feedback = New Byte(15) {}
                        Array.Copy(If(encrypt, result, data), off, feedback, 0, n)
                    Next
                End Using
            End Using
            Return result
        End Function
    End Class

    ''' <summary>What the three privacy providers share: the key length of their cipher.</summary>
    Public MustInherit Class PrivacyProviderBase
        Implements IPrivacyProvider, IPrivCore
        Private ReadOnly _core As PrivCore
        Friend Sub New(phrase As OctetString, auth As IAuthenticationProvider, keyLength As Integer)
            _core = New PrivCore(phrase, auth, keyLength)
        End Sub
        Friend ReadOnly Property Core As PrivCore Implements IPrivCore.Core
            Get
                Return _core
            End Get
        End Property
    End Class

    Public NotInheritable Class DESPrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(phrase, auth, 8)
        End Sub
    End Class

    Public NotInheritable Class AESPrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(phrase, auth, 16)
        End Sub
    End Class

    Public NotInheritable Class AES256PrivacyProvider
        Inherits PrivacyProviderBase
        Public Sub New(phrase As OctetString, auth As IAuthenticationProvider)
            MyBase.New(phrase, auth, 32)
        End Sub
    End Class
End Namespace
