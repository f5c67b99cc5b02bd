' Encrypts and decrypts strings with AES in CBC mode, using a key derived from a password and a
' salt, and returns the result as Base64 text. AESEncrypt and AESDecrypt share the same fixed IV,
' so a value decrypts correctly only when both get the same password and salt. The Encryption
' converter connects these functions to XPO persistence, so a property is stored encrypted in a
' string column and decrypted when it is loaded.
Imports System.Security.Cryptography
Imports System.IO
Imports DevExpress.Xpo.Metadata
Imports System
Imports System.ComponentModel
Imports DevExpress.ExpressApp
Imports DevExpress.ExpressApp.DC
Imports DevExpress.Data.Filtering
Imports DevExpress.Persistent.Base
Imports DevExpress.Persistent.BaseImpl
Imports DevExpress.Persistent.Validation

Public Module EncryptDecrypt

    Public Function AESEncrypt(ByVal PlainText As String, ByVal Password As String, ByVal salt As String) As String
        If String.IsNullOrEmpty(PlainText) Then Return ""

        ' Both functions use this same IV, and it must be 16 bytes long to match RijndaelManaged's
        ' default 128-bit block size.
        Dim IV As Byte() = System.Text.Encoding.ASCII.GetBytes("IV-PLACEHOLDER16")
        Dim saltBuffer As Byte() = System.Text.Encoding.ASCII.GetBytes(salt)
        Dim plainBuffer As Byte() = System.Text.Encoding.UTF8.GetBytes(PlainText)
        ' Two SHA1 iterations run over the password and salt, and taking 32 bytes gives a 256-bit
        ' key, so the cipher runs as AES-256.
        Dim Key As New PasswordDeriveBytes(Password, saltBuffer, "SHA1", 2)
        Dim secretKey As Byte() = Key.GetBytes(32)
        Dim RM As New RijndaelManaged
        RM.Mode = CipherMode.CBC
        Dim CipherBytes() As Byte = Nothing
        Using encryptor As ICryptoTransform = RM.CreateEncryptor(secretKey, IV)
            Using cipherStream As New System.IO.MemoryStream()
                Using crpytostream As New CryptoStream(cipherStream, encryptor, CryptoStreamMode.Write)
                    crpytostream.Write(plainBuffer, 0, plainBuffer.Length)
                    crpytostream.FlushFinalBlock()
                    CipherBytes = cipherStream.ToArray()
                    cipherStream.Close()
                    crpytostream.Close()
                End Using
            End Using
        End Using
        RM.Clear()
        Return Convert.ToBase64String(CipherBytes)
    End Function

    Public Function AESDecrypt(ByVal CipherText As String, ByVal password As String, ByVal salt As String) As String
        ' Turns off any active error handler, so Base64 or padding failures reach the caller as
        ' exceptions.
        On Error GoTo 0
        If String.IsNullOrEmpty(CipherText) Then Return ""
        Dim IV As Byte() = System.Text.Encoding.ASCII.GetBytes("IV-PLACEHOLDER16")
        Dim saltBuffer As Byte() = System.Text.Encoding.ASCII.GetBytes(salt)

        Dim cipherBuffer As Byte() = Convert.FromBase64String(CipherText)
        Dim key As New PasswordDeriveBytes(password, saltBuffer, "SHA1", 2)
        Dim secretKey() As Byte = key.GetBytes(32)

        Dim rm As New RijndaelManaged
        rm.Mode = CipherMode.CBC
        ' CBC padding only makes data longer, so the plaintext always fits in a buffer the size of
        ' the ciphertext; ByteCount trims it, so the 16 cipher bytes made from "abc" read back as
        ' 3 bytes.
        Dim plainBuffer() As Byte = New Byte(cipherBuffer.Length - 1) {}
        Dim ByteCount As Integer = 0
        Using decryptor As ICryptoTransform = rm.CreateDecryptor(secretKey, IV)
            Using cipherstream As New MemoryStream(cipherBuffer)
                Using crpyostream As New CryptoStream(cipherstream, decryptor, CryptoStreamMode.Read)
                    ByteCount = crpyostream.Read(plainBuffer, 0, plainBuffer.Length)
                    cipherstream.Close()
                    crpyostream.Close()
                End Using
            End Using
        End Using
        rm.Clear()
        Return System.Text.Encoding.UTF8.GetString(plainBuffer, 0, ByteCount)
    End Function

End Module

Public Class Encryption
    Inherits ValueConverter

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' A value of Nothing stays Nothing, and an empty string is stored as an empty string because
    ''' AESEncrypt returns it unchanged.
    ''' </summary>
    Public Overrides Function ConvertToStorageType(ByVal value As Object) As Object

        If value IsNot Nothing Then

            Return AESEncrypt(value.ToString(), "ENCRYPTION_PASSWORD_PLACEHOLDER", "ENCRYPTION_SALT_PLACEHOLDER")
        End If
        Return Nothing
    End Function

    Public Overrides Function ConvertFromStorageType(ByVal value As Object) As Object
        If value Is Nothing Then Return Nothing

        Return AESDecrypt(value.ToString(), "ENCRYPTION_PASSWORD_PLACEHOLDER", "ENCRYPTION_SALT_PLACEHOLDER")


    End Function

    Public Overrides ReadOnly Property StorageType() As Type

        Get
            Return GetType(String)
        End Get
    End Property
End Class
