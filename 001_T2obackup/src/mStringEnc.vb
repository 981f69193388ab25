Module mStringEnc

    ''' <summary>
    ''' Encrypts text with AES under a key and IV hashed from key, as Base64. The same input always
    ''' gives the same output, so the passwords are derived with it.
    ''' </summary>
    Public Function EncryptString(ByVal text As String, ByVal key As String) As String
        Dim keyBytes As Byte() = System.Text.Encoding.UTF8.GetBytes(key)
        Dim data As Byte() = System.Text.Encoding.UTF8.GetBytes(text)
        Using aes As New RijndaelManaged()
            aes.Key = New SHA256Managed().ComputeHash(keyBytes)
            aes.IV = New MD5CryptoServiceProvider().ComputeHash(keyBytes)
            Return Convert.ToBase64String(aes.CreateEncryptor().TransformFinalBlock(data, 0, data.Length))
        End Using
    End Function

End Module
