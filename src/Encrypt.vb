Imports System.Security.Cryptography
Imports System.Text

Public NotInheritable Class Encrypt

    Private Const KeyPrevix As String = "KEY_PLACEHOLDER"

    Public Shared Function EncryptData(Message As String) As String
        Dim Results() As Byte

        Dim UTF8 As New UTF8Encoding()
        Dim HashProvider As New MD5CryptoServiceProvider()
        ' The MD5 of the constant's UTF-8 bytes gives a 16-byte key, so TripleDES runs in its
        ' two-key form and every call derives the same key.
        Dim TDESKey() As Byte = HashProvider.ComputeHash(UTF8.GetBytes(KeyPrevix))
        ' ECB with PKCS7 pads to 8-byte blocks. A 5-byte message becomes 8 bytes and 12 Base64
        ' characters, while an 8-byte message gains a full padding block and becomes 16 bytes and
        ' 24 characters.
        Dim TDESAlgorithm As New TripleDESCryptoServiceProvider() With {.Key = TDESKey, .Mode = CipherMode.ECB, .Padding = PaddingMode.PKCS7}

        Dim DataToEncrypt() As Byte = UTF8.GetBytes(Message)

        Try
            Dim Encryptor As ICryptoTransform = TDESAlgorithm.CreateEncryptor()
            Results = Encryptor.TransformFinalBlock(DataToEncrypt, 0, DataToEncrypt.Length)
        Finally
            ' Clearing in Finally wipes the key material even when the transform throws.
            TDESAlgorithm.Clear()
            HashProvider.Clear()
        End Try

        Return Convert.ToBase64String(Results)

    End Function

    Public Shared Function DecryptString(Message As String) As String
        Dim Results() As Byte

        ' Null or empty input returns an empty string without decrypting. Any other input must be
        ' Base64 produced by EncryptData, or decoding or decryption throws.
        If String.IsNullOrEmpty(Message) Then
            Return String.Empty
        End If

        Dim UTF8 As New UTF8Encoding()
        Dim HashProvider As New MD5CryptoServiceProvider()
        Dim TDESKey() As Byte = HashProvider.ComputeHash(UTF8.GetBytes(KeyPrevix))
        Dim TDESAlgorithm As New TripleDESCryptoServiceProvider() With {.Key = TDESKey, .Mode = CipherMode.ECB, .Padding = PaddingMode.PKCS7}

        Dim DataToDecrypt() As Byte = Convert.FromBase64String(Message)

        Try
            Dim Decryptor As ICryptoTransform = TDESAlgorithm.CreateDecryptor()
            Results = Decryptor.TransformFinalBlock(DataToDecrypt, 0, DataToDecrypt.Length)
        Finally
            TDESAlgorithm.Clear()
            HashProvider.Clear()
        End Try

        ' Trim drops leading and trailing whitespace, so a message with such whitespace does not
        ' round-trip exactly.
        Return UTF8.GetString(Results).Trim

    End Function

End Class
