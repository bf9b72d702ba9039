Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Encrypts the secrets kept in the store (config KEY, credentials, events) with a password.
''' AES-256-CBC, key = SHA-256 of the password, IV = MD5 of the password, output Base64.
''' The cipher text is the same for the same text and password: callers look rows up by an
''' encrypted value (e.g. GetCredentiaByTpy(AES_Encrypt(type, key))).
''' A value that does not decrypt with the password (wrong key, plain text, garbage) gives "".
''' </summary>
Public Class AES_Encryptor

    Public Function AES_Encrypt(text, password) As String
        Using aes As Aes = Aes.Create()
            aes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(password)))
            aes.IV = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(password)))
            Return Transform(aes.CreateEncryptor(), CStr(text))
        End Using
    End Function

    Public Function AES_Decrypt(text, password) As String
        Using aes As Aes = Aes.Create()
            aes.Key = SHA256.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(password)))
            aes.IV = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(password)))
            Return Untransform(aes.CreateDecryptor(), CStr(text))
        End Using
    End Function

    ''' <summary>
    ''' The older scheme that UpdateDB rewrites: AES-128-CBC, key = MD5 of the password, IV of zeros.
    ''' </summary>
    Public Function AES_Decrypt_old(text, password) As String
        Using aes As Aes = Aes.Create()
            aes.Key = MD5.Create().ComputeHash(Encoding.UTF8.GetBytes(CStr(password)))
            aes.IV = New Byte(15) {}
            Return Untransform(aes.CreateDecryptor(), CStr(text))
        End Using
    End Function

    Private Shared Function Transform(t As ICryptoTransform, text As String) As String
        Dim data As Byte() = Encoding.UTF8.GetBytes(text)
        Return Convert.ToBase64String(t.TransformFinalBlock(data, 0, data.Length))
    End Function

    Private Shared Function Untransform(t As ICryptoTransform, text As String) As String
        If String.IsNullOrEmpty(text) Then Return ""
        Try
            Dim data As Byte() = Convert.FromBase64String(text)
            Return Encoding.UTF8.GetString(t.TransformFinalBlock(data, 0, data.Length))
        Catch ex As Exception
            Return ""
        End Try
    End Function

End Class
