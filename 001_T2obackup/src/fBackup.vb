' Lists, creates and deletes manual backups kept in a per-user folder on an SFTP server. On load
' it reads a license key from the current user's registry and derives the login name and password
' from it. It then connects, checks an expiration marker file, makes sure the backup folder
' exists, and fills the list with each valid backup folder. The connection is closed after
' loading, so the delete handler repeats the license and login steps before it removes a folder
' recursively. Uploading is handed to the fUploading dialog while this form is hidden, and the
' form must have an Owner, whose position it takes on load and gives back on close.
Imports Rebex.Net
Imports Microsoft.Win32

Public Class fBackup

    ''' <summary>
    ''' Shared by sftpGetVal and sftpRmDir, which both expect it to be connected and logged in; each
    ''' handler that connects assigns a new instance.
    ''' </summary>
    Dim SftpCon As Sftp
    Dim LicenseKey As String
    Dim UserName As String
    Dim UserPassword As String
    ''' <summary>
    ''' The placeholder is replaced once the user name is known, e.g. t2b12345 gives
    ''' /home/t2b12345/t2obackup; later Replace calls find no placeholder and leave it unchanged.
    ''' </summary>
    Dim BkRemoteDirectory As String = "/home/%UserName%/t2obackup"

    ''' <summary>
    ''' Downloads the remote file to a temporary local file and returns only its first line; a
    ''' missing remote file yields an empty string, and the temporary file is deleted in both cases.
    ''' </summary>
    Private Function sftpGetVal(ByVal path As String) As String
        Dim f As String = System.IO.Path.GetTempFileName()

        If SftpCon.FileExists(path) Then
            SftpCon.GetFile(path, f)

            Dim r As New IO.StreamReader(f)
            sftpGetVal = r.ReadLine()
            r.Close()
        Else
            sftpGetVal = ""
        End If
        System.IO.File.Delete(f)
    End Function

    ''' <summary>
    ''' Works depth first, deleting files and descending into subfolders before RemoveDirectory, so
    ''' the folder is emptied before it is removed.
    ''' </summary>
    Private Function sftpRmDir(ByVal path As String) As Boolean
        For Each i As Rebex.Net.SftpItem In SftpCon.GetList(path)
            If i.IsDirectory Then
                sftpRmDir(path & "/" & i.Name)
            Else
                SftpCon.DeleteFile(path & "/" & i.Name)
            End If
        Next

        SftpCon.RemoveDirectory(path)
    End Function

    Private Sub fBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Opened read-only; a missing key makes OpenSubKey return Nothing, and the resulting
            ' exception is caught below, leaving the license key empty.
            Dim InfoKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            LicenseKey = InfoKey.GetValue("LicenseKey").ToString()
            InfoKey.Close()
        Catch ex As Exception
            LicenseKey = ""
        End Try

        If LicenseKey.Length = 0 Then
            strMsg = "ライセンスキーが入力されていません。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Environment.Exit ends the whole process, not only this form.
            System.Environment.Exit(0)
        End If

        ' Hyphens are stripped before decoding, and the result must be t2b followed by exactly
        ' five digits: t2b01234 passes, t2b1234 fails.
        UserName = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))
        If Not UserName Like "t2b#####" Then
            strMsg = "ライセンスキーに問題があります。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            System.Environment.Exit(0)
        End If

        ' The password is derived from the user name, so both come from the license key alone.
        UserPassword = EncryptString(UserName, "t2b-UserPw")
        BkRemoteDirectory = BkRemoteDirectory.Replace("%UserName%", UserName)

        Try
            SftpCon = New Sftp
            ' Code page 932 is used to encode remote file and folder names.
            SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
            SftpCon.Timeout = Timeout
            SftpCon.Connect(ServerAddress, ServerPort)
            SftpCon.Login(UserName, UserPassword)
        Catch ex As Exception
            strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" & System.Environment.NewLine & _
                System.Environment.NewLine & "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            System.Environment.Exit(0)
        End Try

        ' A missing or empty expiration file becomes "0" and counts as expired; any other content
        ' lets loading continue.
        Dim ExpirationDate As String = sftpGetVal(BkRemoteDirectory & "/expiration")
        If ExpirationDate.Length = 0 Then
            ExpirationDate = 0
        End If
        If ExpirationDate = "0" Then
            strMsg = "ライセンス有効期間が終了しました。バックアップを作成を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップを作成の中止", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Exit Sub stops the remaining load steps, so the list is not filled.
            Me.Close()
            Exit Sub
        End If

        If Not SftpCon.DirectoryExists(BkRemoteDirectory) Then
            SftpCon.CreateDirectory(BkRemoteDirectory)
        End If

        Try
            Dim strItem(1) As String
            Dim lvItem As ListViewItem

            For Each i As Rebex.Net.SftpItem In SftpCon.GetList(BkRemoteDirectory)
                ' Only folders named manual- plus two digits are listed: manual-03 passes,
                ' manual-3 does not.
                If (i.IsDirectory And i.Name Like "manual-##") Then
                    If SftpCon.FileExists(BkRemoteDirectory & "/" & i.Name & "/info") Then
                        ' The info file's first line must parse as a date; if it does not, the
                        ' exception reaches the Catch below and the program ends.
                        Dim BkDateTime As Date = Date.Parse(sftpGetVal(BkRemoteDirectory & "/" & i.Name & "/info"))

                        strItem(0) = BkDateTime.ToString("yyyy-MM-dd HH:mm:ss")
                        ' The second column holds the full remote path, which btnDelete_Click
                        ' reads through SubItems(1) to find the folder to delete.
                        strItem(1) = BkRemoteDirectory & "/" & i.Name

                        lvItem = New ListViewItem(strItem)
                        lvBackupList.Items.Add(lvItem)
                    End If
                End If
            Next
        Catch ex As Exception
            strMsg = "バックアップファイル情報の取得に失敗しました。処理を中止します。" & System.Environment.NewLine & _
                System.Environment.NewLine & "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            System.Environment.Exit(0)
        End Try

        Try
            ' Errors on disconnect are ignored; no connection stays open while the form is idle.
            SftpCon.Disconnect()
        Catch ex As Exception
        End Try

        ' Uses Me.Owner, so the form must be shown with an owner.
        Me.Location = Me.Owner.Location
    End Sub

    Private Sub fBackup_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Passes the final position back so the owner reappears where this form was.
        Me.Owner.Location = Me.Location
        Me.Owner.Show()
        Me.Owner.Refresh()
    End Sub

    Private Sub btnBackup_Click(sender As Object, e As EventArgs) Handles btnBackup.Click
        strMsg = "擔雪Ⅱのデータファイルをバックアップしますか？" & System.Environment.NewLine & _
            "バックアップが5件を越えた場合は、一番古いバックアップが削除されます。"
        If MessageBox.Show(strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Me.Hide()
            Dim fUploading As New fUploading

            ' An OK result closes this form, which shows the owner again through FormClosed;
            ' Cancel shows this form again.
            Select Case fUploading.ShowDialog(Me)
                Case DialogResult.OK
                    strMsg = "データファイルのバックアップを完了しました。"
                    MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    fUploading.Dispose()
                    Me.Close()

                Case DialogResult.Cancel
                    strMsg = "データファイルのバックアップを中止しました。"
                    MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    fUploading.Dispose()
                    Me.Show()
                    Me.Refresh()

                Case Else
            End Select
        End If
    End Sub

    Private Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        ' Only the first selected item is acted on.
        If lvBackupList.SelectedItems.Count = 0 Then
            strMsg = "削除を行なう対象のバックアップファイルを選択してください。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        strMsg = "「" & lvBackupList.SelectedItems(0).Text & "」のバックアップファイルを削除しますか？" & System.Environment.NewLine & _
            "一度削除すると元に戻すことはできませんので十分ご注意ください。"
        If MessageBox.Show(strMsg, "確認", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            ' Repeats the load-time license check and login, because the load handler closed its
            ' connection.
            Try
                Dim InfoKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
                LicenseKey = InfoKey.GetValue("LicenseKey").ToString()
                InfoKey.Close()
            Catch ex As Exception
                LicenseKey = ""
            End Try

            If LicenseKey.Length = 0 Then
                strMsg = "ライセンスキーが入力されていません。処理を中止します。"
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                System.Environment.Exit(0)
            End If

            UserName = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))
            If Not UserName Like "t2b#####" Then
                strMsg = "ライセンスキーに問題があります。処理を中止します。"
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                System.Environment.Exit(0)
            End If

            UserPassword = EncryptString(UserName, "t2b-UserPw")
            BkRemoteDirectory = BkRemoteDirectory.Replace("%UserName%", UserName)

            Try
                SftpCon = New Sftp
                SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
                SftpCon.Timeout = Timeout
                SftpCon.Connect(ServerAddress, ServerPort)
                SftpCon.Login(UserName, UserPassword)
            Catch ex As Exception
                strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" & System.Environment.NewLine & _
                    System.Environment.NewLine & "エラー内容：" & ex.Message
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                System.Environment.Exit(0)
            End Try

            ' Deletes the folder whose path was stored in the second column at load time.
            sftpRmDir(lvBackupList.SelectedItems(0).SubItems(1).Text)

            Try
                SftpCon.Disconnect()
            Catch ex As Exception
            End Try

            ' The list is updated locally; the server is not listed again.
            lvBackupList.SelectedItems(0).Remove()
        End If
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub
End Class
