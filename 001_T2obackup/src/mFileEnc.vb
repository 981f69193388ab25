''' <summary>
''' File encryption with AES. The key and IV are derived from the password with PBKDF2 and a random
''' salt, which leads the encrypted file.
''' </summary>
Module mFileEnc

    Public Sub EncryptFile(ByVal inPath As String, ByVal outPath As String, ByVal password As String)
        Dim salt(15) As Byte
        Using random As New RNGCryptoServiceProvider()
            random.GetBytes(salt)
        End Using
        Using input As FileStream = File.OpenRead(inPath), output As FileStream = File.Create(outPath)
            output.Write(salt, 0, salt.Length)
            ' Disposing the CryptoStream writes the final padded block, so the ciphertext is only
            ' complete once this Using ends; the salt must already be written before it,
            ' unencrypted.
            Using crypto As New CryptoStream(output, CreateAes(password, salt).CreateEncryptor(), CryptoStreamMode.Write)
                input.CopyTo(crypto)
            End Using
        End Using
    End Sub

    Public Sub DecryptFile(ByVal inPath As String, ByVal outPath As String, ByVal password As String)
        Dim salt(15) As Byte
        Using input As FileStream = File.OpenRead(inPath), output As FileStream = File.Create(outPath)
            ' The first 16 bytes are the salt that EncryptFile wrote, so the CryptoStream that
            ' follows starts decrypting at byte 16.
            input.Read(salt, 0, salt.Length)
            Using crypto As New CryptoStream(input, CreateAes(password, salt).CreateDecryptor(), CryptoStreamMode.Read)
                crypto.CopyTo(output)
            End Using
        End Using
    End Sub

    Private Function CreateAes(ByVal password As String, ByVal salt As Byte()) As SymmetricAlgorithm
        ' The key (32 bytes) and then the IV (16 bytes) come from one PBKDF2 stream with 10000
        ' iterations. EncryptFile and DecryptFile share this order, so changing the order or the
        ' count would make existing files unreadable.
        Dim derived As New Rfc2898DeriveBytes(password, salt, 10000)
        Dim aes As New RijndaelManaged()
        aes.Key = derived.GetBytes(32)
        aes.IV = derived.GetBytes(16)
        Return aes
    End Function

End Module
