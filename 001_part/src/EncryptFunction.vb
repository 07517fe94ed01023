''' <summary>Encrypts and decrypts whole files with AES, the key and IV derived from a key string.</summary>
Public Class EncryptFunction

    Public Shared Sub EncryptFile(ByVal source As String, ByVal target As String, ByVal key As String)
        Crypt(source, target, key, True)
    End Sub

    Public Shared Sub DecryptFile(ByVal source As String, ByVal target As String, ByVal key As String)
        Crypt(source, target, key, False)
    End Sub

    ''' <summary>
    ''' Both public methods run through here and differ only in the transform chosen, so any file
    ''' encrypted with a key string is decrypted with the same key string.
    ''' </summary>
    Private Shared Sub Crypt(ByVal source As String, ByVal target As String, ByVal key As String, ByVal encrypt As Boolean)
        ' The salt is fixed, so one key string always yields the same key and IV.
        Dim salt As Byte() = System.Text.Encoding.UTF8.GetBytes("Foxtable.data.bak")
        Using kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(key, salt, 1000), alg As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
            ' The key takes the first 32 derived bytes and the IV the next 16; swapping these
            ' calls would break decryption of existing files.
            alg.Key = kdf.GetBytes(32)
            alg.IV = kdf.GetBytes(16)
            Dim transform = If(encrypt, alg.CreateEncryptor(), alg.CreateDecryptor())
            ' Disposal runs in reverse order, so crypto writes its final padded block before
            ' output closes.
            Using input As System.IO.FileStream = System.IO.File.OpenRead(source), output As System.IO.FileStream = System.IO.File.Create(target), crypto As New System.Security.Cryptography.CryptoStream(output, transform, System.Security.Cryptography.CryptoStreamMode.Write)
                input.CopyTo(crypto)
            End Using
        End Using
    End Sub

End Class
