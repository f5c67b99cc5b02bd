''' <summary>
''' The sign-in service's answers are read with EncryptDecrypt: what AESEncrypt writes, AESDecrypt
''' reads back with the same key and salt, and not with another key.
''' </summary>
Public Class SignInTests
    <Fact>
    Public Sub AnswerDecryptsOnlyWithTheSameKey()
        Dim cipher As String = EncryptDecrypt.AESEncrypt("Server=127.0.0.1;Database=alronix", "key", "salt-of-8")
        Assert.Equal("Server=127.0.0.1;Database=alronix", EncryptDecrypt.AESDecrypt(cipher, "key", "salt-of-8"))
        Assert.ThrowsAny(Of Security.Cryptography.CryptographicException)(Function() EncryptDecrypt.AESDecrypt(cipher, "other", "salt-of-8"))
    End Sub
End Class
