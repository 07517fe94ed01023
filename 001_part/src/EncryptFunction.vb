''' <summary>Encrypts and decrypts whole files with AES, the key and IV derived from a key string.</summary>
Public Class EncryptFunction

    Public Shared Sub EncryptFile(ByVal source As String, ByVal target As String, ByVal key As String)
        Dim salt As Byte() = System.Text.Encoding.UTF8.GetBytes("Foxtable.data.bak")
        Using kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(key, salt, 1000)
            Using alg As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                alg.Key = kdf.GetBytes(32)
                alg.IV = kdf.GetBytes(16)
                ' The database may be open, so it is read with sharing allowed.
                Using input As New System.IO.FileStream(source, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite)
                    Using output As New System.IO.FileStream(target, System.IO.FileMode.Create, System.IO.FileAccess.Write)
                        Using crypto As New System.Security.Cryptography.CryptoStream(output, alg.CreateEncryptor(), System.Security.Cryptography.CryptoStreamMode.Write)
                            input.CopyTo(crypto)
                        End Using
                    End Using
                End Using
            End Using
        End Using
    End Sub

    Public Shared Sub DecryptFile(ByVal source As String, ByVal target As String, ByVal key As String)
        Dim salt As Byte() = System.Text.Encoding.UTF8.GetBytes("Foxtable.data.bak")
        Using plain As New System.IO.MemoryStream
            Using kdf As New System.Security.Cryptography.Rfc2898DeriveBytes(key, salt, 1000)
                Using alg As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                    alg.Key = kdf.GetBytes(32)
                    alg.IV = kdf.GetBytes(16)
                    Using input As New System.IO.FileStream(source, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.Read)
                        Using crypto As New System.Security.Cryptography.CryptoStream(input, alg.CreateDecryptor(), System.Security.Cryptography.CryptoStreamMode.Read)
                            crypto.CopyTo(plain)
                        End Using
                    End Using
                End Using
            End Using
            ' The target is written only after the whole file decrypted, so a wrong key or a
            ' damaged backup throws here and leaves the target as it was.
            System.IO.File.WriteAllBytes(target, plain.ToArray())
        End Using
    End Sub

End Class
