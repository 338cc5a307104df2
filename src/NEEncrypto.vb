Imports System.Security
Imports System.Security.Cryptography
Imports System.IO
Imports System.Text

''' <summary>
''' Both methods set up the cipher the same way, so text from AES_Encrypt decrypts only through
''' AES_Decrypt called with the same pass string.
''' </summary>
Public Class NEEncrypto
    Public Shared Function AES_Encrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New System.Security.Cryptography.RijndaelManaged
        AES.KeySize = 256
        AES.BlockSize = 128
        AES.Mode = CipherMode.CBC
        AES.Padding = PaddingMode.PKCS7

        Try
            ' The IV is 16 bytes to match the 128-bit block size and is never filled in, so the
            ' same input and pass always give the same Base64 output, and AES_Decrypt must build
            ' the identical IV.
            Dim IV(15) As Byte
            Dim Key(31) As Byte


            ' Copy the password to the key byte array.
            Dim keybytes As Byte() = System.Text.Encoding.UTF8.GetBytes(pass)
            ' Only the first 32 UTF-8 bytes of pass become the key. A 10-byte pass fills key bytes
            ' 0 to 9 and leaves the rest at their initial values, and two passes that share their
            ' first 32 bytes give the same key.
            Dim keylength As Integer = keybytes.Length
            If keylength > Key.Length Then
                keylength = Key.Length
            End If
            Array.Copy(keybytes, 0, Key, 0, keylength)
            AES.Key = Key
            AES.IV = IV


            Dim EncryptorTransform As System.Security.Cryptography.ICryptoTransform = AES.CreateEncryptor()
            Dim PlainText() As Byte = System.Text.Encoding.UTF8.GetBytes(input)
            Dim MemStream As New System.IO.MemoryStream
            Dim CryptoStream As New System.Security.Cryptography.CryptoStream(MemStream, EncryptorTransform, System.Security.Cryptography.CryptoStreamMode.Write)
            CryptoStream.Write(PlainText, 0, PlainText.Length)
            CryptoStream.FlushFinalBlock()
            ' PKCS7 pads to the next 16-byte block, so 5 plaintext bytes become 16 ciphertext
            ' bytes (24 Base64 characters), and exactly 16 bytes become 32.
            Return Convert.ToBase64String(MemStream.ToArray)
        Catch ex As Exception
            ' Any failure, including a Nothing input or pass, returns Nothing instead of throwing.
            Return Nothing
        End Try
    End Function

    Public Shared Function AES_Decrypt(ByVal input As String, ByVal pass As String) As String
        Dim AES As New System.Security.Cryptography.RijndaelManaged
        AES.KeySize = 256
        AES.BlockSize = 128
        AES.Mode = CipherMode.CBC
        AES.Padding = PaddingMode.PKCS7

        Try
            Dim IV(15) As Byte
            Dim Key(31) As Byte


            ' Copy the password to the key byte array.
            Dim keybytes As Byte() = System.Text.Encoding.UTF8.GetBytes(pass)
            Dim keylength As Integer = keybytes.Length
            If keylength > Key.Length Then
                keylength = Key.Length
            End If
            Array.Copy(keybytes, 0, Key, 0, keylength)
            AES.Key = Key
            AES.IV = IV


            Dim DecryptorTransform As System.Security.Cryptography.ICryptoTransform = AES.CreateDecryptor()
            ' Text that is not Base64 throws here and goes to the catch.
            Dim encrypted() As Byte = Convert.FromBase64String(input)
            Dim MemStream As New System.IO.MemoryStream
            Dim CryptoStream As New System.Security.Cryptography.CryptoStream(MemStream, DecryptorTransform, System.Security.Cryptography.CryptoStreamMode.Write)
            CryptoStream.Write(encrypted, 0, encrypted.Length)
            ' Finishing the stream checks the PKCS7 padding, which a wrong pass usually breaks, so
            ' an exception is raised.
            CryptoStream.FlushFinalBlock()
            Return System.Text.Encoding.UTF8.GetString(MemStream.ToArray)
        Catch ex As Exception
            ' On failure the caller gets its own input back unchanged, so a result equal to the
            ' input can mean decryption failed.
            Return input
        End Try
    End Function

End Class
