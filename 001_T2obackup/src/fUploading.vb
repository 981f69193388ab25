Imports System.IO
Imports System.Text
Imports Microsoft.Win32
Imports ICSharpCode.SharpZipLib.Zip
Imports Rebex.Net

Public Class fUploading

    ''' <summary>
    ''' Opened in the Load handler and used by every remote helper below. The Cancel button
    ''' disconnects it, so calls made during an upload then throw.
    ''' </summary>
    Private SftpCon As Sftp

    Private LicenseKey As String
    Private UserName, UserPassword, EncPassword As String

    Private BkLocalDirectory As String
    ''' <summary>
    ''' The %UserName% placeholder is replaced in Load with the derived user name, so remote paths
    ''' are only valid after Load has run.
    ''' </summary>
    Private BkRemoteDirectory As String = "/home/%UserName%/t2obackup"
    ''' <summary>
    ''' The system temp path without its trailing separator, so that the code can append "\" plus a
    ''' name itself.
    ''' </summary>
    Private BkTempDirectory As String = IO.Path.GetTempPath.Substring(0, IO.Path.GetTempPath.Length - 1)
    ''' <summary>
    ''' GetTempFileName creates an empty file. It is reused as scratch space for each zip archive
    ''' and deleted after the upload loop.
    ''' </summary>
    Private BkTempFile As String = IO.Path.GetTempFileName

    ''' <summary>
    ''' One entry per local file. LocalDir and RemoteDir are the matching folders, and BkFlg is True
    ''' when the file must be uploaded rather than skipped.
    ''' </summary>
    Private Structure FileList
        Dim Name As String
        Dim LocalDir As String
        Dim RemoteDir As String
        Dim Length As Long
        Dim LastWriteTime As Date
        Dim BkFlg As Boolean
    End Structure
    ''' <summary>
    ''' Holds FileList values in the order the recursive scan finds them. Shown walks it twice: once
    ''' to upload and once to rename the finished uploads.
    ''' </summary>
    Private BKLocalFileList As New ArrayList

    ''' <summary>
    ''' Totals for all listed files, used as the progress denominator.
    ''' </summary>
    Private BkLocalFileCount As Integer
    Private BkLocalFileSize As Long
    ''' <summary>
    ''' Count and bytes of the files already handled, uploaded or skipped. CurrentFileSize is the
    ''' original size of the file now in transfer.
    ''' </summary>
    Private BkRemoteFileCount As Integer
    Private BkRemoteFileSize As Long
    Private CurrentFileSize As Long

    ' sftpファイルの内容を読み込む関数
    Private Function sftpGetVal(ByVal path As String) As String

        Dim tmpFileName As String = IO.Path.GetTempFileName
        Dim val As String

        If SftpCon.FileExists(path) Then
            SftpCon.GetFile(path, tmpFileName)
            Dim sr As New StreamReader(tmpFileName)
            val = sr.ReadLine
            sr.Close()
        Else
            val = ""
        End If
        IO.File.Delete(tmpFileName)

        Return val

    End Function

    ''' <summary>
    ''' Adds up file lengths recursively through all subfolders. A missing folder gives 0.
    ''' </summary>
    Private Function GetDirectorySize(ByVal path As String) As Long
        Dim sz As Long = 0
        Dim di As IO.DirectoryInfo

        If IO.Directory.Exists(path) Then
            di = New IO.DirectoryInfo(path)

            For Each fl As IO.FileInfo In di.GetFiles()
                sz += fl.Length
            Next
            For Each deep As IO.DirectoryInfo In di.GetDirectories()
                sz += GetDirectorySize(deep.FullName)
            Next

        End If

        Return sz

    End Function

    ''' <summary>
    ''' Creates a local folder and its missing parents by recursing on the part before the last "\".
    ''' The Length &gt; 2 test stops at a drive root such as "C:". The path must contain a "\".
    ''' </summary>
    Private Function MkDir(ByVal path As String) As Boolean

        If IO.Directory.Exists(path) Then
            Return True
        Else
            Dim up As String = path.Substring(0, path.LastIndexOf("\"))
            If up.Length > 2 Then
                If MkDir(up) = False Then
                    Return False
                End If
            End If
            Try
                IO.Directory.CreateDirectory(path)
            Catch ex As Exception
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Remote counterpart of MkDir that recurses on the part before the last "/". For "/home" the
    ''' parent is "", so recursion stops at the root. Any CreateDirectory failure gives False.
    ''' </summary>
    Private Function sftpMkDir(ByVal path As String) As Boolean

        If SftpCon.DirectoryExists(path) Then
            Return True
        Else
            Dim up As String = path.Substring(0, path.LastIndexOf("/"))
            If up.Length > 0 Then
                If sftpMkDir(up) = False Then
                    Return False
                End If
            End If
            Try
                SftpCon.CreateDirectory(path)
            Catch ex As Exception
                Return False
            End Try
        End If

        Return True

    End Function

    ''' <summary>
    ''' Deletes every file, then recurses into subfolders, so a directory is emptied before
    ''' RemoveDirectory is called on it.
    ''' </summary>
    Private Function sftpRmDir(ByVal path As String) As Boolean

        Dim items As SftpItemCollection = SftpCon.GetList(path)
        For Each item As SftpItem In items
            If item.IsDirectory Then
                sftpRmDir(path & "/" & item.Name)
            Else
                SftpCon.DeleteFile(path & "/" & item.Name)
            End If
        Next
        SftpCon.RemoveDirectory(path)

    End Function

    ''' <summary>
    ''' Walks the local tree and the matching remote tree in parallel, adding one FileList per local
    ''' file. A file is marked for upload unless a remote file of the same name has the same write
    ''' time, compared as formatted strings.
    ''' </summary>
    Private Sub GetBKLocalFileList(ByVal localDirectory As String, ByVal remoteDirectory As String)

        Dim fl As FileList

        If IO.Directory.Exists(localDirectory) = False Then
            Exit Sub
        End If

        Dim remoteItems As SftpItemCollection
        ' When the remote folder does not exist yet, remoteItems stays Nothing and every file in
        ' this folder is uploaded.
        If SftpCon.DirectoryExists(remoteDirectory) Then
            remoteItems = SftpCon.GetList(remoteDirectory)
        Else
            remoteItems = Nothing
        End If

        Dim localFilestamp, remoteFilestamp As Date
        Dim di As New IO.DirectoryInfo(localDirectory)
        For Each fi As IO.FileInfo In di.GetFiles()
            fl.Name = fi.Name
            fl.LocalDir = localDirectory
            fl.RemoteDir = remoteDirectory
            fl.Length = fi.Length
            fl.LastWriteTime = fi.LastWriteTime
            fl.BkFlg = True
            If remoteItems IsNot Nothing Then
                If remoteItems.GetFiles(fi.Name).Length > 0 Then
                    localFilestamp = IO.File.GetLastWriteTime(localDirectory & "\" & fi.Name)
                    remoteFilestamp = remoteItems(remoteDirectory & "/" & fi.Name).Modified
                    If localFilestamp.ToString = remoteFilestamp.ToString Then
                        fl.BkFlg = False
                    End If
                End If
            End If
            BKLocalFileList.Add(fl)
        Next
        For Each dr As IO.DirectoryInfo In di.GetDirectories()
            ' Subfolder paths are built with "\" locally and "/" remotely, keeping the two trees
            ' aligned at each depth.
            GetBKLocalFileList(localDirectory & "\" & dr.Name, remoteDirectory & "/" & dr.Name)
        Next

    End Sub

    ''' <summary>
    ''' Prunes the remote tree so that it mirrors the local one. It removes remote files with no
    ''' local counterpart and remote files whose timestamp differs from the local copy. Subfolders
    ''' are handled first, so they are emptied before the second pass tries to remove them.
    ''' </summary>
    Private Function sftpDeleteItems(ByVal localDirectory As String, ByVal remoteDirectory As String) As Boolean

        Dim remoteItems As SftpItemCollection = SftpCon.GetList(remoteDirectory)

        ' localDirectoryに存在しないディレクトリのファイルをremoteDirectoryから削除する
        For Each remoteItem As SftpItem In remoteItems
            If remoteItem.IsDirectory Then
                sftpDeleteItems(localDirectory & "\" & remoteItem.Name, remoteDirectory & "/" & remoteItem.Name)
            End If
        Next

        ' localDirectory内のファイルを確認
        Dim localFilestamp, remoteFilestamp As Date
        For Each remoteItem As SftpItem In remoteItems
            If remoteItem.IsDirectory Then
                If IO.Directory.Exists(localDirectory & "\" & remoteItem.Name) = False Then
                    ' remoteにのみディレクトリが存在する場合、remoteから削除
                    SftpCon.RemoveDirectory(remoteDirectory & "/" & remoteItem.Name)
                End If
            Else
                If IO.File.Exists(localDirectory & "\" & remoteItem.Name) = False Then
                    ' remoteにのみファイルが存在する場合、remoteから削除
                    SftpCon.DeleteFile(remoteDirectory & "/" & remoteItem.Name)
                Else
                    ' localとremoteに共通のファイルが存在する場合タイムスタンプを確認し、差がある場合remoteから削除
                    localFilestamp = IO.File.GetLastWriteTime(localDirectory & "\" & remoteItem.Name)
                    remoteFilestamp = remoteItem.Modified
                    ' Write times are compared through ToString, so they match only when their
                    ' formatted text is identical.
                    If localFilestamp.ToString <> remoteFilestamp.ToString Then
                        SftpCon.DeleteFile(remoteDirectory & "/" & remoteItem.Name)
                    End If
                End If
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' Returns True as soon as any file in the tree cannot be opened for reading, which is taken to
    ''' mean another program has it in use.
    ''' </summary>
    Private Function CheckBKLocalFileUsing(ByVal path As String) As Boolean

        Dim di As IO.DirectoryInfo

        If IO.Directory.Exists(path) Then
            di = New IO.DirectoryInfo(path)

            For Each fl As IO.FileInfo In di.GetFiles()
                Try
                    Dim sr As New IO.StreamReader(fl.FullName)
                    sr.Close()
                Catch ex As Exception
                    Return True
                End Try
            Next
            For Each deep As IO.DirectoryInfo In di.GetDirectories()
                If CheckBKLocalFileUsing(path & "\" & deep.Name) = True Then
                    Return True
                End If
            Next

        End If

        Return False

    End Function

    ''' <summary>
    ''' Moves the bar by bytes rather than file count. For example, with 300 bytes done, a 100-byte
    ''' current file half sent, a 1000-byte total and Maximum 100, the value is
    ''' 100*(300+100*50/100)/1000 = 35. Both divisors are checked first to avoid dividing by zero.
    ''' </summary>
    Public Sub UpdateProgress(ByVal LocalPath As String, ByVal BytesTotal As Long, ByVal BytesTransferred As Long, ByVal BytesPerSecond As Long)

        If BytesTotal > 0 AndAlso BkLocalFileSize > 0 Then
            pbar.Value = pbar.Maximum * (BkRemoteFileSize + CurrentFileSize * BytesTransferred / BytesTotal) / BkLocalFileSize
        End If
        Label2.Text = String.Format("{0:#,##0} ファイル 中の {1:#,##0} ファイル をコピーしています...", BkLocalFileCount, BkRemoteFileCount + 1)
        Label3.Text = System.IO.Path.GetFileName(LocalPath)
        If BytesPerSecond = 0 Then
            Label4.Text = ""
        Else
            Label4.Text = String.Format("{0:#,##0} KB/s", BytesPerSecond / 1024)
        End If
        ' DoEvents keeps the form, including the Cancel button, responsive while the transfer runs
        ' on this thread.
        Application.DoEvents()

    End Sub

    Private Sub SftpCon_TransferProgress(sender As Object, e As SftpTransferProgressEventArgs)

        ' Transfers of the info, expiration and sizelimit bookkeeping files are kept out of the
        ' progress display.
        If e.LocalPath <> BkTempDirectory & "\info" And e.RemotePath <> BkRemoteDirectory & "/expiration" And e.RemotePath <> BkRemoteDirectory & "/sizelimit" Then
            UpdateProgress(e.LocalPath, e.BytesTotal, e.BytesTransferred, e.BytesPerSecond)
        End If

    End Sub

    ''' <summary>
    ''' Runs the whole backup after Load has connected. First it lists the files and totals their
    ''' sizes. Then it uploads each changed file under a ".filepart" name. Next it swaps those in
    ''' and prunes deleted files. Finally it writes the info timestamp and rotates the manual-##
    ''' directories.
    ''' </summary>
    Private Sub fUpLoading_Shown(sender As Object, e As EventArgs) Handles Me.Shown

        ' バックアップ対象のファイル・フォルダをリストアップ
        GetBKLocalFileList(BkLocalDirectory, BkRemoteDirectory & "/manual-00/BACKUP")
        BkLocalFileCount = 0
        BkLocalFileSize = 0
        For Each item As FileList In BKLocalFileList
            BkLocalFileCount += 1
            BkLocalFileSize += item.Length
        Next

        ' SFTPバックアップ領域にローカルのファイルをコピー
        sftpMkDir(BkRemoteDirectory & "/manual-00/BACKUP")

        For Each item As FileList In BKLocalFileList
            If item.BkFlg Then

                ' CurrentFileSize is zeroed so that this call shows only the bytes already
                ' finished, not the file about to be sent.
                CurrentFileSize = 0
                UpdateProgress(item.Name, item.Length, item.Length, 0)

                ' ZIPファイルを作成
                Dim fzip As New FastZip
                fzip.Password = EncPassword
                ' The pattern requires a path separator before the name and the end of the string
                ' after it, so that only this one file in LocalDir is zipped. Non-recursive mode
                ' keeps it out of subfolders. Several regex metacharacters in the name are escaped
                ' first.
                fzip.CreateZip(BkTempFile, item.LocalDir, False, "[\\/]" & item.Name.Replace("$", "\$").Replace("(", "\(").Replace(")", "\)").Replace("+", "\+").Replace("[", "\[").Replace("^", "\^") & "$", Nothing)

                ' ZIPファイルを暗号化
                EncryptFile(BkTempFile, BkTempDirectory & "\" & item.Name, EncPassword)

                ' ファイル転送
                Try
                    ' A leftover ".filepart" from an earlier interrupted run is removed before the
                    ' new upload.
                    If SftpCon.FileExists(item.RemoteDir & "/" & item.Name & ".filepart") Then
                        SftpCon.DeleteFile(item.RemoteDir & "/" & item.Name & ".filepart")
                    End If

                    sftpMkDir(item.RemoteDir)
                    ' Set before PutFile so that TransferProgress events scale this file's
                    ' fraction by its original size.
                    CurrentFileSize = item.Length

                    ' The upload goes to a temporary name. Existing remote files stay untouched
                    ' until every upload has succeeded and the rename pass runs.
                    SftpCon.PutFile(BkTempDirectory & "\" & item.Name, item.RemoteDir & "/" & item.Name & ".filepart")
                    SftpCon.SetFileDateTime(item.RemoteDir & "/" & item.Name & ".filepart", item.LastWriteTime)
                Catch ex As System.InvalidOperationException When DialogResult = Windows.Forms.DialogResult.Cancel
                    ' コネクションがクローズ状態でない場合に発生する
                    Exit Sub
                Catch ex As Rebex.Net.SftpException When DialogResult = Windows.Forms.DialogResult.Cancel
                    ' 中止ボタンでコネクションがクローズされた場合のみ、ここで終了する（インターネット接続の切断などは下で報告する）
                    Exit Sub
                Catch ex As Exception
                    strMsg = "ファイルのアップロードに失敗しました。処理を中止します。" & Environment.NewLine & Environment.NewLine & "エラー内容：" & ex.Message
                    MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    ' On any other failure the session is closed and the form ends with Cancel, so
                    ' the rename and rotation steps never run.
                    SftpCon.Disconnect()
                    DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End Try
                ' The encrypted copy is deleted only after a successful upload. The earlier Exit
                ' Sub paths leave it behind.
                IO.File.Delete(BkTempDirectory & "\" & item.Name)

                BkRemoteFileCount += 1
                BkRemoteFileSize += item.Length
                Application.DoEvents()
            Else
                ' SftpConの表示を行わないファイルについて
                CurrentFileSize = item.Length
                UpdateProgress(item.Name, item.Length, item.Length, 0)

                System.Threading.Thread.Sleep(1)    ' ないとUIが更新されない

                ' 転送をスキップする場合は各ファイルのサイズ分加算しないとパーセンテージでおかしくなる
                BkRemoteFileCount += 1
                BkRemoteFileSize += item.Length
                Application.DoEvents()
            End If
            ' 中止ボタンでコネクションが切断された場合は終了する
            If DialogResult = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Next
        ' Reached only when no upload was cancelled or failed.
        IO.File.Delete(BkTempFile)

        ' Setting Maximum to 1 makes the remaining bookkeeping transfers unable to move the bar
        ' away from a nearly full value.
        pbar.Maximum = 1
        ' infoファイルを削除
        If SftpCon.FileExists(BkRemoteDirectory & "/manual-00/info") Then
            SftpCon.DeleteFile(BkRemoteDirectory & "/manual-00/info")
        End If

        For Each item As FileList In BKLocalFileList
            If item.BkFlg Then
                If SftpCon.FileExists(item.RemoteDir & "/" & item.Name) Then
                    SftpCon.DeleteFile(item.RemoteDir & "/" & item.Name)
                End If
                ' Any older remote copy is deleted first so that the rename does not collide with
                ' an existing name.
                SftpCon.Rename(item.RemoteDir & "/" & item.Name & ".filepart", item.RemoteDir & "/" & item.Name)
            End If
        Next

        ' remote で localDirectory内に存在しないファイルを削除
        sftpDeleteItems(BkLocalDirectory, BkRemoteDirectory & "/manual-00/BACKUP")

        ' バックアップ日時を記録
        Dim sw As New StreamWriter(BkTempDirectory & "\info", False)
        sw.Write(Now.ToString("yyyy-MM-dd HH:mm:ss"))
        sw.Close()
        SftpCon.PutFile(BkTempDirectory & "\info", BkRemoteDirectory & "/manual-00/info")

        ' manual-## 形式のディレクトリを一覧に取得し、一時的な名前にリネーム
        Dim lst As New ArrayList
        Dim items As SftpItemCollection = SftpCon.GetList(BkRemoteDirectory)
        For Each item As SftpItem In items
            If item.IsDirectory And item.Name Like "manual-##" Then
                lst.Add(item.Name)
            End If
        Next
        For Each item As SftpItem In items
            If item.IsDirectory And item.Name Like "manual-##" Then
                ' The ".rename" suffix frees every manual-NN name before renumbering, so no rename
                ' below clashes with a directory that still exists.
                SftpCon.Rename(BkRemoteDirectory & "/" & item.Name, BkRemoteDirectory & "/" & item.Name & ".rename")
            End If
        Next

        ' manual-## 形式のディレクトリが 5 つ作られているかチェックし、超えている場合古いものから削除
        lst.Sort()
        While lst.Count > 5
            ' For example, with manual-00 to manual-05 (six entries), manual-05.rename is removed,
            ' leaving five.
            sftpRmDir(BkRemoteDirectory & "/" & lst(lst.Count - 1).ToString & ".rename")
            lst.RemoveAt(lst.Count - 1)
        End While

        ' manual-## 形式のディレクトリ名を左詰めに再付番
        While lst.Count > 0
            ' Renumbering starts from the end and uses the current count. For [00,01,02], 02
            ' becomes manual-03, 01 becomes manual-02 and 00 becomes manual-01, which leaves
            ' manual-00 free. At most five backups remain, numbered 01 to 05.
            SftpCon.Rename(BkRemoteDirectory & "/" & lst(lst.Count - 1).ToString & ".rename", BkRemoteDirectory & "/" & "manual-" & lst.Count.ToString("00"))
            lst.RemoveAt(lst.Count - 1)
        End While

        Try
            ' Disconnect errors are ignored because the backup has already finished.
            SftpCon.Disconnect()
        Catch ex As Exception
        End Try

        btnCancel.Enabled = False

        Label2.Text = "オンラインバックアップを完了しました。"
        Label3.Text = ""
        Label4.Text = ""
        pbar.Value = pbar.Maximum
        ' The timer later closes the form with OK, giving the completion text time to be seen.
        Timer1.Enabled = True

    End Sub

    ' Load
    Private Sub fUpLoading_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Holds the size limit in MB as read from the server's sizelimit file.
        Dim strSizeLimit As String

        ' 初期画面
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""

        ' レジストリからライセンスキーを取得
        Try
            Dim regkey As Microsoft.Win32.RegistryKey

            regkey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            ' Any failure, such as a missing key or value, leaves LicenseKey empty instead of
            ' stopping the form.
            LicenseKey = regkey.GetValue("LicenseKey").ToString
            regkey.Close()
        Catch ex As Exception
            LicenseKey = ""
        End Try

        ' ライセンスキーからオンラインバックアップで使用する「ユーザー名」「ユーザーパスワード」「バックアップ暗号化パスワード」を生成
        UserName = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))
        UserPassword = EncryptString(UserName, "t2b-UserPw")
        BkRemoteDirectory = BkRemoteDirectory.Replace("%UserName%", UserName)
        EncPassword = EncryptString(UserName, "t2b-EncPw")

        ' バックアップ元ディレクトリの存在チェック
        BkLocalDirectory = Application.StartupPath.Substring(0, Application.StartupPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) & "\DATA"

        ' バックアップ元ディレクトリが存在しない場合「C:\Tansetu2\DATA」(デフォルト)として処理続行
        If IO.Directory.Exists(BkLocalDirectory) = False Then
            BkLocalDirectory = "C:\Tansetu2\DATA"
        End If

        ' ファイル使用中チェック（サイズチェックを行うときにファイルを使用中だと困るため）
        If CheckBKLocalFileUsing(BkLocalDirectory) Then
            strMsg = "バックアップ対象に使用中のファイルがあるのでバックアップ処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップ処理の中止", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If

        Label2.Text = "バックアップサーバーに接続しています..."

        ' バックアップサーバーに接続
        Try
            SftpCon = New Sftp()
            SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
            ' Timeout, ServerAddress and ServerPort are used as they stand. The progress handler
            ' is attached only after a successful login.
            SftpCon.Timeout = Timeout
            SftpCon.Connect(ServerAddress, ServerPort)
            SftpCon.Login(UserName, UserPassword)
            AddHandler SftpCon.TransferProgress, AddressOf SftpCon_TransferProgress
        Catch ex As Exception
            strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" & Environment.NewLine & Environment.NewLine & "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        End Try

        ' サーバー上のバックアップ容量制限値を取得
        strSizeLimit = sftpGetVal(BkRemoteDirectory & "/sizelimit")
        ' ファイルが存在しない場合はデフォルトとして「100」を設定
        If strSizeLimit.Length = 0 Then
            strSizeLimit = 100         ' バックアップの保持上限サイズ（デフォルト：100MB）
        End If

        ' バックアップサイズチェック
        If GetDirectorySize(BkLocalDirectory) / 1024 / 1024 > Integer.Parse(strSizeLimit) Then
            strMsg = String.Format("バックアップ対象のファイルサイズが制限値（ {0:#,##0} MB ）を越えているのでバックアップ処理を中止します。" & Environment.NewLine & _
                                   Environment.NewLine & _
                                   "制限値の変更や対処方法については、擔雪サポート係までお問い合わせください。", Integer.Parse(strSizeLimit))
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップ処理の中止", MessageBoxButtons.OK, MessageBoxIcon.Error)
            DialogResult = Windows.Forms.DialogResult.Cancel
            ' Closing here, with Cancel set, ends the dialog before any upload has started.
            Me.Close()
        End If

    End Sub

    ' バックアップの中止
    Private Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click

        ' Disconnecting makes an upload that is in progress throw. The Cancel result set here lets
        ' the catch filters in Shown exit quietly.
        SftpCon.Disconnect()
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    ' Timer1
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        ' Fires only after the Shown handler has finished and enabled the timer, so OK marks a
        ' completed backup.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

End Class
