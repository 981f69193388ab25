' Checks a license key typed into a masked box and, when it decodes to the expected pattern, saves
' it under the current user's registry key, where the download form reads it back.
Imports Microsoft.Win32
Public Class fInputKey

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' The masked Text keeps its literal dashes and a blank for each empty position, so both are
        ' removed before the length test.
        Dim LicenseKey As String = mtbLicenseKey.Text.Replace("-", "").Trim()
        If LicenseKey.Length = 0 Then
            strMsg = "ライセンスキーを入力してください。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
            Exit Sub
        End If
        ' Like "t2b#####" needs the decoded text to be the literal followed by exactly five
        ' digits, since "#" matches one digit.
        If BFDecode("t2b-LicenseKey", LicenseKey) Like "t2b#####" Then
            Dim reg As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Norrador\T2obackup")
            ' The masked Text is saved with its dashes, which fDownloading strips when it reads
            ' the value.
            reg.SetValue("LicenseKey", mtbLicenseKey.Text)
            ' AutoBackup is given a default only when absent, so entering a key again keeps an
            ' existing setting.
            If reg.GetValue("AutoBackup") Is Nothing Then
                reg.SetValue("AutoBackup", "False")
            End If
            reg.Close()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            strMsg = "入力されたライセンスキーに誤りがあります。" & System.Environment.NewLine &
                     "ライセンスキーをもう一度ご確認ください。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ", MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
