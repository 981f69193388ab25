Module mBlowfish

    Private Const Base32Chars As String = "ABCDEFGHIJKLMNOPQRSTUVWXYZ234567"

    ''' <summary>
    ''' Decodes licence key text: 13 Base32 characters holding one 8-byte Blowfish block, which is
    ''' decrypted under key into 8 characters. Text that does not decode gives "".
    ''' </summary>
    Public Function BFDecode(ByVal key As String, ByVal text As String) As String
        If text.Length <> 13 Then
            Return ""
        End If

        Dim block(7) As Byte
        Dim bits As Integer = 0
        Dim bitCount As Integer = 0
        Dim index As Integer = 0
        For Each c As Char In text
            Dim value As Integer = Base32Chars.IndexOf(c)
            If value < 0 Then
                Return ""
            End If
            bits = ((bits << 5) Or value) And &HFFF
            bitCount += 5
            ' The 13th character carries one bit past the block, which is dropped.
            If bitCount >= 8 AndAlso index < 8 Then
                bitCount -= 8
                block(index) = CByte((bits >> bitCount) And &HFF)
                index += 1
            End If
        Next

        Dim engine As New Org.BouncyCastle.Crypto.Engines.BlowfishEngine()
        engine.Init(False, New Org.BouncyCastle.Crypto.Parameters.KeyParameter(System.Text.Encoding.ASCII.GetBytes(key)))
        Dim plain(7) As Byte
        engine.ProcessBlock(block, 0, plain, 0)
        Return System.Text.Encoding.ASCII.GetString(plain)
    End Function

End Module
