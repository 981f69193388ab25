Imports Rebex.Net
Imports System.IO
Imports Microsoft.Win32

''' <summary>
''' Main menu form: on load it checks the license, reads server status and the remaining days, then
''' opens the backup, restore and auto-backup forms.
''' </summary>
Public Class fMenu
    Private SftpCon As Sftp
    ''' <summary>
    ''' The %UserName% placeholder is replaced during Load, once the license key yields a user name;
    ''' every remote path is built from this field afterwards.
    ''' </summary>
    Private BkRemoteDirectory As String = "/home/%UserName%/t2obackup"

    ''' <summary>
    ''' Downloads the remote file to a fresh temp file and returns only its first line, or an empty
    ''' string when the remote file does not exist; it needs SftpCon to be connected and logged in.
    ''' </summary>
    Private Function sftpGetVal(ByVal remotePath As String) As String
        Dim localpath As String = Path.GetTempFileName
        Dim val As String

        If SftpCon.FileExists(remotePath) Then
            SftpCon.GetFile(remotePath, localpath)
            Dim sr As StreamReader = New StreamReader(localpath)
            val = sr.ReadLine
            sr.Close()
        Else
            val = ""
        End If
        ' Runs in both branches because GetTempFileName already created an empty file on disk,
        ' even when nothing was downloaded.
        File.Delete(localpath)

        Return val
    End Function

    ''' <summary>
    ''' Order matters: migrate settings, read them, force a license key, derive the user name and
    ''' password, query server status, then connect over SFTP only to read the expiration before
    ''' disconnecting.
    ''' </summary>
    Private Sub fMenu_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim OnlineMode As Boolean = True
        Dim AutoBackup As Boolean
        Dim LicenseKey As String

        '旧レジストリキー(HKLM)から移行
        Try
            Dim key As RegistryKey
            key = Registry.LocalMachine.OpenSubKey("Software\Norrador\T2obackup", False)
            ' If the old key is absent, key is Nothing and this line throws, so the empty Catch
            ' skips both the migration and the deletion below.
            Dim oldAutoBackup = key.GetValue("AutoBackup").ToString
            Dim oldLicenseKey = key.GetValue("LicenseKey").ToString
            key.Close()
            '現在の設定(HKCU)があれば上書きしない（旧キーを削除できない場合も毎回上書きしないため）
            If Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False) Is Nothing Then
                key = Registry.CurrentUser.CreateSubKey("Software\Norrador\T2obackup")
                key.SetValue("AutoBackup", oldAutoBackup)
                key.SetValue("LicenseKey", oldLicenseKey)
                key.Close()
            End If
            ' This runs only after the old values were read and copied. If deletion fails, for
            ' example for lack of rights, the error is swallowed and migration is tried again on
            ' the next start, which is why existing current-user settings are never overwritten.
            Registry.LocalMachine.DeleteSubKeyTree("Software\Norrador\T2obackup")
        Catch
        End Try

        ' The minor number is padded to two digits, so version 1.5 shows as "Ver 1.05".
        lblVer.Text = "Ver " & My.Application.Info.Version.Major & "." & Format(My.Application.Info.Version.Minor, "00")

        ErrorProvider1.SetIconPadding(tbxAutoBackup, 5)
        ErrorProvider1.SetIconPadding(tbxExpiration, 25)

        '自動バックアップの状態を取得
        Try
            Dim key As RegistryKey
            key = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            ' A missing key, a missing value or text that is not "True"/"False" throws, and the
            ' Catch falls back to auto backup off and an empty license key.
            AutoBackup = Boolean.Parse(key.GetValue("AutoBackup").ToString)
            LicenseKey = key.GetValue("LicenseKey").ToString
            key.Close()
        Catch ex As Exception
            AutoBackup = False
            LicenseKey = ""
        End Try

        '自動バックアップの状態を表示
        If AutoBackup = True Then
            tbxAutoBackup.Text = "有効"
            lblBackupInfo.Visible = False
            ErrorProvider1.SetError(tbxAutoBackup, "")
        Else
            tbxAutoBackup.Text = "無効"
            lblBackupInfo.Visible = True
            ErrorProvider1.SetError(tbxAutoBackup, lblBackupInfo.Text)
        End If

        ' Cancelling the key dialog ends the whole process; on OK the key is saved before it is
        ' checked, so an invalid key is still stored.
        If LicenseKey.Length = 0 Then
            'ライセンスキーが未設定の場合 ライセンスキー入力画面を表示
            Dim fInputKey As New fInputKey
            Dim rslt As DialogResult = fInputKey.ShowDialog(Me)
            If rslt = Windows.Forms.DialogResult.OK Then
                LicenseKey = fInputKey.mtbLicenseKey.Text
                Dim key As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Norrador\T2obackup")
                key.SetValue("LicenseKey", LicenseKey)
                key.Close()
            Else
                Environment.Exit(0)
            End If
            fInputKey.Dispose()
        End If

        tbxLicenseKey.Text = LicenseKey

        'ライセンスキーの整合性を確認
        Dim UserName As String = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))

        ' The pattern needs "t2b" plus exactly five digits: "t2b00123" passes, while "t2b123" or a
        ' failed decode stops the program.
        If Not UserName Like "t2b#####" Then
            '不正なライセンスキーの場合は中止
            strMsg = "ライセンスキーに問題があります。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If

        'ユーザーパスワードを取得
        Dim UserPw As String = EncryptString(UserName, "t2b-UserPw")

        BkRemoteDirectory = BkRemoteDirectory.Replace("%UserName%", UserName)

        Dim status As String = ""
        Dim message As String = ""
        'サーバー状況を問い合わせ
        Try
            Dim objBrowser As New WebBrowser
            ' The timestamp query parameter makes each request URL unique, so a cached status page
            ' is not reused.
            objBrowser.Navigate(StatusAddress & "?dummy=" & DateTime.Now.ToString("yyyyMMddHHmmss"))
            ' Pumps messages while it polls every 100 ms; there is no time limit, so the loop
            ' waits until the page reports Complete.
            While objBrowser.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            End While
            If objBrowser.Document.Title = "t2obk-status" Then
                If objBrowser.Document.All("status").InnerText IsNot Nothing Then
                    status = objBrowser.Document.All("status").InnerText
                End If
                If objBrowser.Document.All("message").InnerText IsNot Nothing Then
                    message = objBrowser.Document.All("message").InnerText
                End If
            End If
            objBrowser = Nothing
        Catch ex As Exception
            status = ""
            message = ""
        End Try

        ' Any non-empty server message switches to offline mode. The status text becomes the
        ' dialog title, and "<br />" becomes a line break.
        If message.Length > 0 Then
            'サーバーにメッセージがある場合は表示
            strMsg = message.Replace("<br />", Environment.NewLine)
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：" & status, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            OnlineMode = False
        End If

        'sftp接続
        If OnlineMode Then
            Try
                SftpCon = New Sftp
                ' Code page 932 is used for remote file names and paths.
                SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
                SftpCon.Timeout = Timeout
                SftpCon.Connect(ServerAddress, ServerPort)
                SftpCon.Login(UserName, UserPw)
            Catch ex As Exception
                strMsg = "バックアップサーバーの接続に失敗しました。" & Environment.NewLine & Environment.NewLine & _
                            "エラー内容：" & ex.Message
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                OnlineMode = False
            End Try
        End If

        If OnlineMode Then
            '有効期限を取得
            Dim Expiration As String = sftpGetVal(BkRemoteDirectory & "/expiration")
            ' An empty result (file missing) becomes 0 so that Integer.Parse succeeds and the
            ' expired warning is shown.
            If Expiration.Length = 0 Then Expiration = 0
            ' Shown with thousands separators, e.g. 1234 becomes "1,234".
            tbxExpiration.Text = String.Format("{0:#,##0}", Integer.Parse(Expiration))
            ' For example, 0 or a negative value shows the expired error, 1 to 15 shows the
            ' expiring-soon warning, and 16 or more clears the error.
            If Integer.Parse(Expiration) <= 0 Then
                strMsg = "有効期限が切れました。有効期限の延長を行なってください。"
                ErrorProvider1.SetError(tbxExpiration, strMsg)
            ElseIf Integer.Parse(Expiration) <= 15 Then
                strMsg = "まもなく有効期限が切れます。有効期限の延長を行なってください。"
                ErrorProvider1.SetError(tbxExpiration, strMsg)
            Else
                ErrorProvider1.SetError(tbxExpiration, "")
            End If
        Else
            '有効期限を確認できない場合
            tbxExpiration.Text = "-"
            strMsg = "有効期限を確認できませんでした。"
            ErrorProvider1.SetError(tbxExpiration, strMsg)
            'バックアップ、復元をできなくする
            btnBackup.Enabled = False
            btnRestore.Enabled = False
        End If

        ' The empty Catch also absorbs the case where no connection was ever made, since SftpCon
        ' is then Nothing or not connected.
        Try
            SftpCon.Disconnect()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnAutoBackup_Click(sender As Object, e As EventArgs) Handles btnAutoBackup.Click

        Cursor.Current = Cursors.WaitCursor

        ' Owner is set before Show so that Owner.Hide hides this menu while the child form is
        ' open; the same pattern is used for backup and restore.
        Dim fAutoBackup As New fAutoBackup
        fAutoBackup.Owner = Me

        fAutoBackup.Show()
        fAutoBackup.Owner.Hide()

    End Sub

    Private Sub btnBackup_Click(sender As Object, e As EventArgs) Handles btnBackup.Click

        Cursor.Current = Cursors.WaitCursor

        Dim fBackup As New fBackup
        fBackup.Owner = Me

        fBackup.Show()
        fBackup.Owner.Hide()

    End Sub

    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click

        Cursor.Current = Cursors.WaitCursor

        Dim fRestore As New fRestore
        fRestore.Owner = Me

        fRestore.Show()
        fRestore.Owner.Hide()

    End Sub

    Private Sub lnkRequest_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkRequest.LinkClicked
        ' The link target is taken from the control's Tag rather than from the link text.
        Process.Start(lnkRequest.Tag.ToString())
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
