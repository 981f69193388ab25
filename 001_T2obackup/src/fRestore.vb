' Lists the backups kept for the licensed user on an SFTP server and starts a restore from the one
' the user picks. On load, the form reads the license key from the current user's registry and
' decodes it into a user name, from which it derives a password. It then connects, checks the
' remote expiration value, lists the backup folders and disconnects before the user acts. Only the
' remote folder path of the chosen backup is handed to the download dialog. Startup failures end
' the whole process through Environment.Exit, not just this form.
Imports System.Text
Imports Microsoft.Win32
Imports System.IO
Imports Rebex.Net
Imports ICSharpCode.SharpZipLib.Zip
Imports ICSharpCode.SharpZipLib.Core

Public Class fRestore
    Private SftpCon As Sftp
    Private LicenseKey As String
    Private UserName As String
    Private UserPassword As String
    ''' <summary>
    ''' The %UserName% placeholder is replaced once in the Load handler, so this holds the per-user
    ''' path only after loading.
    ''' </summary>
    Private BkRemoteDirectory As String = "/home/%UserName%/t2obackup"

    ''' <summary>
    ''' Downloads a remote file to a temporary local file and returns its first line, or an empty
    ''' string when the remote file does not exist. The temporary file is deleted in both cases, and
    ''' SftpCon must already be connected.
    ''' </summary>
    Private Function sftpGetVal(ByVal path As String) As String
        Dim strVal As String
        Dim tmpFileName As String

        tmpFileName = System.IO.Path.GetTempFileName()
        If SftpCon.FileExists(path) Then
            SftpCon.GetFile(path, tmpFileName)
            Dim sr As New StreamReader(tmpFileName)
            strVal = sr.ReadLine
            sr.Close()
        Else
            strVal = ""
        End If
        File.Delete(tmpFileName)

        Return strVal
    End Function

    Private Sub fRestore_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim regkey As Microsoft.Win32.RegistryKey
        Dim strVal As String

        Try
            ' If the key is missing, OpenSubKey returns Nothing and GetValue throws, so the Catch
            ' leaves LicenseKey empty and the length check below stops the program.
            regkey = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            LicenseKey = regkey.GetValue("LicenseKey").ToString
            regkey.Close()
        Catch ex As Exception
            LicenseKey = ""
        End Try

        'ライセンスキーの検証
        If LicenseKey.Length = 0 Then
            strMsg = "ライセンスキーが入力されていません。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If
        ' Dashes are stripped before decoding, so keys entered with or without separators decode
        ' the same.
        UserName = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))
        ' Each # in the pattern matches one digit, so "t2b01234" passes while "t2b1234" or
        ' "t2bABCDE" fails.
        If Not UserName Like "t2b#####" Then
            strMsg = "ライセンスキーに問題があります。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If
        ' The login password is derived from the decoded user name, not read from the registry.
        UserPassword = EncryptString(UserName, "t2b-UserPw")

        BkRemoteDirectory = BkRemoteDirectory.Replace("%UserName%", UserName)

        'バックアップサーバーに接続
        Try
            SftpCon = New Sftp()
            ' Code page 932, the Windows Japanese code page, is used for remote file and folder
            ' names.
            SftpCon.Encoding = Encoding.GetEncoding(932)
            SftpCon.Timeout = Timeout
            SftpCon.Connect(ServerAddress, ServerPort)
            SftpCon.Login(UserName, UserPassword)
        Catch ex As Exception
            strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" & Environment.NewLine & Environment.NewLine &
                "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End Try

        strVal = sftpGetVal(BkRemoteDirectory & "/expiration")
        ' A missing or empty expiration file becomes "0", so it is treated as expired. For
        ' example, sftpGetVal returns "", which becomes "0" and closes the form.
        If strVal.Length = 0 Then
            strVal = CStr(0)
        End If
        If strVal = "0" Then
            strMsg = "ライセンス有効期間が終了しました。バックアップから復元を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップから復元の中止",
            MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Exit Sub is needed because Close does not stop the rest of this handler from
            ' running.
            Me.Close()
            Exit Sub
        End If

        ' サーバー上にバックアップ用のディレクトリがない場合は作成する
        If Not SftpCon.DirectoryExists(BkRemoteDirectory) Then
            SftpCon.CreateDirectory(BkRemoteDirectory)
        End If

        '過去のバックアップファイルをリストアップ
        Try
            Dim lvitemArr(1) As String
            Dim lvitem As ListViewItem
            Dim bkList As SftpItemCollection
            Dim dt As DateTime

            bkList = SftpCon.GetList(BkRemoteDirectory)
            For Each item As SftpItem In bkList
                'if item Is Directory and name is manual-##
                If item.IsDirectory And item.Name Like "manual-##" Then
                    If SftpCon.FileExists(BkRemoteDirectory & "/" & item.Name & "/info") Then
                        ' The info file's first line must parse as a date. If it does not, Parse
                        ' throws and the Catch below ends the program.
                        dt = DateTime.Parse(sftpGetVal(BkRemoteDirectory & "/" & item.Name & "/info"))
                        lvitemArr(0) = dt.ToString("yyyy-MM-dd HH:mm:ss")
                        ' The hidden second column holds the full remote folder path, which
                        ' btnRestore_Click passes to the download dialog.
                        lvitemArr(1) = BkRemoteDirectory & "/" & item.Name
                        lvitem = New ListViewItem(lvitemArr)
                        lvitem.Group = lvBackupList.Groups(0)
                        lvBackupList.Items.Add(lvitem)
                    End If
                End If
            Next
            For Each item As SftpItem In bkList
                'if item Is Directory and name is ####-##-##
                If item.IsDirectory And item.Name Like "####-##-##" Then
                    If SftpCon.FileExists(BkRemoteDirectory & "/" & item.Name & "/info") Then
                        Dim dtAuto As DateTime = DateTime.Parse(sftpGetVal(BkRemoteDirectory & "/" & item.Name & "/info"))
                        lvitemArr(0) = dtAuto.ToString("yyyy-MM-dd HH:mm:ss")
                        lvitemArr(1) = BkRemoteDirectory & "/" & item.Name
                        lvitem = New ListViewItem(lvitemArr)
                        lvitem.Group = lvBackupList.Groups(1)
                        lvBackupList.Items.Add(lvitem)
                    End If
                End If
            Next
            lvBackupList.Sort()
            ' Hiding and reshowing the list after sorting makes it redraw with the new order.
            lvBackupList.Visible = False
            lvBackupList.Visible = True
        Catch ex As Exception
            strMsg = "バックアップファイル情報の取得に失敗しました。処理を中止します。" & Environment.NewLine & Environment.NewLine &
                "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End Try

        ' バックアップサーバーから切断
        Try
            ' A failed disconnect is ignored, because the listing is already complete.
            SftpCon.Disconnect()
        Catch ex As Exception
        End Try

        ' Owner must be set by the caller, or this line throws.
        Me.Location = Owner.Location
    End Sub

    Private Sub fRestore_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        ' Hands this form's position back to the owner and shows it again, whether the form closed
        ' after a restore, an expired license or the Close button.
        Owner.Location = Me.Location
        Owner.Show()
        Owner.Refresh()
    End Sub

    Private Sub btnRestore_Click(sender As Object, e As EventArgs) Handles btnRestore.Click
        If lvBackupList.SelectedItems.Count = 0 Then
            strMsg = "復元を行なう対象のバックアップファイルを選択してください。"
            MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK,
                MessageBoxIcon.Information)
            Exit Sub
        End If

        strMsg = "「" & lvBackupList.SelectedItems(0).Text & "」のバックアップファイルから擔雪Ⅱのデータファイルを復元しますか？" &
            Environment.NewLine &
            "擔雪Ⅱのデータファイルを復元すると既存のデータファイルは削除されますので十分ご注意ください。"
        ' Button2 makes "No" the default, because a restore deletes the existing data files.
        If MessageBox.Show(strMsg, "確認", MessageBoxButtons.YesNo,
        MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
            Me.Hide()

            Dim dl As New fDownloading
            dl.BkRemoteDirectory = lvBackupList.SelectedItems(0).SubItems(1).Text
            ' Only OK and Cancel are handled. On OK the form closes, which triggers FormClosed to
            ' reshow the owner. On Cancel this form is shown again so another backup can be
            ' picked.
            Select Case dl.ShowDialog(Me)
                Case DialogResult.OK
                    strMsg = "データファイルの復元を完了しました。"
                    MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dl.Dispose()
                    Me.Close()
                    Exit Sub
                Case DialogResult.Cancel
                    strMsg = "データファイルの復元を中止しました。"
                    MessageBox.Show(strMsg, "確認", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    dl.Dispose()
                    Me.Show()
                    Me.Refresh()
                    Exit Sub
            End Select
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

End Class
