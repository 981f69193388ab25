' A desktop form that copies a local data folder to an SFTP server as a per-file backup. On Load
' it moves the stored settings into the current user's registry and reads them, derives the login
' and archive credentials from the license key, checks a status page, checks that no data file is
' locked, connects over SFTP, and reads the expiry and size limit from the server; any failed
' check ends the process. On Shown it compares each local file with the remote copy by timestamp.
' It zips, encrypts and uploads the changed files under a ".filepart" name, then renames them all
' and prunes stale remote items. Finally it writes an "info" timestamp file and closes itself
' through Timer1. The SFTP connection and the byte and file counters are shared by all steps and
' drive the progress bar.
Imports System
Imports System.Collections
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports Microsoft.Win32
Imports ICSharpCode.SharpZipLib.Zip
Imports Rebex
Imports Rebex.IO
Imports Rebex.Net

Public Class fUploading

    ''' <summary>
    ''' Created and logged in by the Load handler, then used by every remote helper and by the Shown
    ''' handler. It is disconnected at the end of the run or when an upload fails.
    ''' </summary>
    Private SftpCon As Rebex.Net.Sftp

    Private AutoBackup As Boolean
    Private LicenseKey As String
    Private UserName As String
    Private UserPassword As String
    ''' <summary>
    ''' Derived in Load from UserName. It is used as the zip password and is passed to
    ''' mFileEnc.EncryptFile for every uploaded file.
    ''' </summary>
    Private EncPassword As String

    Private BkLocalDirectory As String
    ''' <summary>
    ''' The %UserName% placeholder is replaced in Load. That must happen before any remote path is
    ''' built, because the progress filter and all of Shown build their paths from this value.
    ''' </summary>
    Private BkRemoteDirectory As String = "/home/%UserName%/t2obackup"
    ''' <summary>
    ''' GetTempPath returns a path with a trailing separator, and this drops that last character so
    ''' later joins with "\" don't double it, e.g. "C:\Temp\" becomes "C:\Temp".
    ''' </summary>
    Private BkTempDirectory As String = _
        System.IO.Path.GetTempPath().Substring(0, System.IO.Path.GetTempPath().Length - 1)
    ''' <summary>
    ''' GetTempFileName creates an empty file here. It is reused as the zip target for each uploaded
    ''' file and deleted after the upload loop.
    ''' </summary>
    Private BkTempFile As String = _
        System.IO.Path.GetTempFileName()

    ''' <summary>
    ''' Filled once by GetBKLocalFileList and walked three times in Shown: to total sizes, to
    ''' upload, and to rename.
    ''' </summary>
    Private BKLocalFileList As New ArrayList
    ''' <summary>
    ''' BkFlg True means the file must be uploaded. False means the remote copy already carries the
    ''' same timestamp.
    ''' </summary>
    Private Structure FileList
        Dim Name As String
        Dim LocalDir As String
        Dim RemoteDir As String
        Dim Length As Long
        Dim LastWriteTime As DateTime
        Dim BkFlg As Boolean
    End Structure

    ''' <summary>
    ''' BkLocalFile* hold totals for the whole list. BkRemoteFile* are running totals of files
    ''' already handled, whether uploaded or skipped.
    ''' </summary>
    Private BkLocalFileCount As Integer
    Private BkLocalFileSize As Long
    Private BkRemoteFileCount As Integer
    Private BkRemoteFileSize As Long
    ''' <summary>
    ''' Size of the file currently being handled. UpdateProgress scales the transfer fraction by it.
    ''' </summary>
    Private CurrentFileSize As Long


    ''' <summary>
    ''' SFTP-GET 簡易メソッド
    ''' </summary>
    ''' <param name="path">リモートファイルパス</param>
    Private Function sftpGetVal(ByVal path As String) As String
        ' Downloads the remote file to a temporary file and returns only its first line. A missing
        ' remote file yields "". The temporary file is deleted either way.
        Dim TmpFile As String = System.IO.Path.GetTempFileName()
        If SftpCon.FileExists(path) Then
            SftpCon.GetFile(path, TmpFile)
            Dim sr As New System.IO.StreamReader(TmpFile)
            sftpGetVal = sr.ReadLine()
            sr.Close()
        Else
            sftpGetVal = ""
        End If
        System.IO.File.Delete(TmpFile)
    End Function


    ''' <summary>
    ''' ディレクトリのサイズを再帰的に取得
    ''' </summary>
    ''' <param name="path">ディレクトリパス</param>
    ''' <returns>ディレクトリのサイズ[byte]</returns>
    Private Function GetDirectorySize(ByVal path As String) As Long
        ' Sums file lengths, recursing into every subdirectory. A path that doesn't exist gives 0.
        GetDirectorySize = 0
        If System.IO.Directory.Exists(path) Then
            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
            For Each fi As System.IO.FileInfo In di.GetFiles
                GetDirectorySize += fi.Length
            Next
            For Each d As System.IO.DirectoryInfo In di.GetDirectories
                GetDirectorySize += GetDirectorySize(d.FullName)
            Next
        End If
    End Function


    ''' <summary>
    ''' ローカルディレクトリを再帰的に生成するメソッド
    ''' </summary>
    ''' <param name="path">ディレクトリパス</param>
    ''' <returns>true=生成成功</returns>
    Private Function MkDir(ByVal path As String) As Boolean
        If System.IO.Directory.Exists(path) = False Then
            ' The parent is found by cutting at the last backslash, and the Length > 2 test stops
            ' recursion at a drive root, e.g. "C:\A\B" gives "C:\A" and then "C:", where it stops.
            Dim parent As String = path.Substring(0, path.LastIndexOf("\"))
            If parent.Length > 2 AndAlso MkDir(parent) = False Then
                Return False
            End If
            Try
                System.IO.Directory.CreateDirectory(path)
            Catch ex As Exception
                Return False
            End Try
        End If
        Return True
    End Function

    ''' <summary>
    ''' SFTPディレクトリを再帰的に生成するメソッド
    ''' </summary>
    ''' <param name="path">ディレクトリパス</param>
    ''' <returns>true=生成成功</returns>
    Private Function sftpMkDir(ByVal path As String) As Boolean
        If SftpCon.DirectoryExists(path) = False Then
            ' Creates parents first. For an absolute path the recursion ends at "", e.g.
            ' "/home/u/x" checks "/home/u", then "/home", then stops. Any failure along the chain
            ' returns False.
            Dim parent As String = path.Substring(0, path.LastIndexOf("/"))
            If parent.Length > 0 AndAlso sftpMkDir(parent) = False Then
                Return False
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
    ''' バックアップ作成元ファイルリストを再帰的に取得するメソッド
    ''' </summary>
    ''' <param name="localDirectory">Localディレクトリ</param>
    ''' <param name="remoteDirectory">Remoteディレクトリ</param>
    Private Sub GetBKLocalFileList(ByVal localDirectory As String, _
                                   ByVal remoteDirectory As String)
        ' Lists the remote directory once per local directory rather than once per file. If the
        ' remote directory is missing, every file in this subtree is flagged for upload.
        If System.IO.Directory.Exists(localDirectory) Then
            Dim fl As FileList
            Dim remoteItems As SftpItemCollection
            If SftpCon.DirectoryExists(remoteDirectory) Then
                remoteItems = SftpCon.GetList(remoteDirectory)
            Else
                remoteItems = Nothing
            End If
            Dim di As System.IO.DirectoryInfo = _
                New System.IO.DirectoryInfo(localDirectory)
            For Each fi As System.IO.FileInfo In di.GetFiles()
                fl.Name = fi.Name
                fl.LocalDir = localDirectory
                fl.RemoteDir = remoteDirectory
                fl.Length = fi.Length
                fl.LastWriteTime = fi.LastWriteTime
                fl.BkFlg = True
                ' A file is skipped only when the remote side has the same name and the two
                ' timestamps format to the same string. Upload later sets the remote time to the
                ' local write time, so an unchanged file matches on the next run.
                If remoteItems IsNot Nothing AndAlso remoteItems.GetFiles(fi.Name).Length > 0 Then
                    Dim lt As DateTime = _
                        System.IO.File.GetLastWriteTime(localDirectory & "\" & fi.Name)
                    Dim rt As DateTime = _
                        remoteItems(remoteDirectory & "/" & fi.Name).Modified
                    If lt.ToString = rt.ToString Then
                        fl.BkFlg = False
                    End If
                End If
                Me.BKLocalFileList.Add(fl)
            Next
            ' Recursion runs after this directory's files are added, so the list holds a
            ' directory's own files before those of its subdirectories, depth-first.
            For Each d As System.IO.DirectoryInfo In di.GetDirectories
                GetBKLocalFileList(localDirectory & "\" & d.Name, _
                                   remoteDirectory & "/" & d.Name)
            Next
        End If
    End Sub


    ''' <summary>
    ''' 不要なSFTPファイルリストを再帰的に削除するメソッド
    ''' </summary>
    ''' <param name="localDirectory">Localディレクトリ</param>
    ''' <param name="remoteDirectory">Remoteディレクトリ</param>
    Private Function sftpDeleteItems(ByVal localDirectory As String, _
                                     ByVal remoteDirectory As String) As Boolean
        ' The first pass recurses so that subdirectories are emptied before the second pass tries
        ' RemoveDirectory on any without a local counterpart. The second pass deletes remote files
        ' that have no local file or whose timestamp string differs. The result is True whenever
        ' it returns.
        Dim remoteItems As SftpItemCollection = SftpCon.GetList(remoteDirectory)
        Dim remoteItem As SftpItem
        For Each remoteItem In remoteItems
            If remoteItem.IsDirectory Then
                sftpDeleteItems(localDirectory & "\" & remoteItem.Name, _
                                remoteDirectory & "/" & remoteItem.Name)
            End If
        Next
        For Each remoteItem In remoteItems
            If remoteItem.IsDirectory Then
                If System.IO.Directory.Exists(localDirectory & "\" & remoteItem.Name) = False Then
                    SftpCon.RemoveDirectory(remoteDirectory & "/" & remoteItem.Name)
                End If
            Else
                If System.IO.File.Exists(localDirectory & "\" & remoteItem.Name) = False Then
                    SftpCon.DeleteFile(remoteDirectory & "/" & remoteItem.Name)
                Else
                    Dim lt As DateTime = _
                        System.IO.File.GetLastWriteTime(localDirectory & "\" & remoteItem.Name)
                    Dim rt As DateTime = _
                        remoteItem.Modified
                    ' Files renamed into place this run were given the local write time, so they
                    ' match here and survive. Only copies that are out of date or orphaned are
                    ' removed.
                    If lt.ToString <> rt.ToString Then
                        SftpCon.DeleteFile(remoteDirectory & "/" & remoteItem.Name)
                    End If
                End If
            End If
        Next
        Return True
    End Function


    ''' <summary>
    ''' バックアップ対象ファイルのArchive Bitをチェックして
    ''' バックアップ中の他プロセスがないか確認するメソッド
    ''' </summary>
    ''' <param name="path">Localディレクトリ</param>
    ''' <returns>true=バックアップ中のプロセスがある</returns>
    Private Function CheckBKLocalFileUsing(ByVal path As String) As Boolean
        ' Opens and closes each file for reading. Any exception, such as a lock held by another
        ' process, counts as "in use" and stops the search at the first such file.
        If System.IO.Directory.Exists(path) Then
            Dim di As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(path)
            For Each fi As System.IO.FileInfo In di.GetFiles()
                Try
                    Dim sr As System.IO.StreamReader = _
                        New System.IO.StreamReader(fi.FullName)
                    sr.Close()
                Catch ex As Exception
                    Return True
                End Try
            Next
            For Each d As System.IO.DirectoryInfo In di.GetDirectories
                If CheckBKLocalFileUsing(path & "\" & d.Name) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' フォームの進捗情報更新メソッド
    ''' </summary>
    ''' <param name="LocalPath">LocalPath</param>
    ''' <param name="BytesTotal">BytesTotal</param>
    ''' <param name="BytesTransferred">BytesTransferred</param>
    ''' <param name="BytesPerSecond">BytesPerSecond</param>
    Public Sub UpdateProgress(ByVal LocalPath As String, ByVal BytesTotal As Long, ByVal BytesTransferred As Long, ByVal BytesPerSecond As Long)

        ' Fraction done = (bytes of finished files + CurrentFileSize × transferred/total) / all
        ' bytes. Example: Maximum 100, total 1000 bytes, 400 done, current 200-byte file half
        ' sent: 100 × (400 + 100) / 1000 = 50. The guard avoids division by zero.
        If BytesTotal > 0 AndAlso BkLocalFileSize > 0 Then
            Me.pbar.Value = Me.pbar.Maximum * (BkRemoteFileSize + CurrentFileSize * BytesTransferred / BytesTotal) / BkLocalFileSize
        End If

        ' The second number is files handled plus one, i.e. the file now in progress.
        Me.Label2.Text = String.Format("{0:#,##0} ファイル 中の {1:#,##0} ファイル をコピーしています...", BkLocalFileCount, BkRemoteFileCount + 1)
        Me.Label3.Text = System.IO.Path.GetFileName(LocalPath)
        ' For a Long, Nothing is 0, so a zero rate clears the speed label.
        If BytesPerSecond = Nothing Then
            Me.Label4.Text = String.Empty
        Else
            Me.Label4.Text = String.Format("{0:#,##0} KB/s", BytesPerSecond / 1024)
        End If

        ' Transfers run synchronously on the UI thread. This lets the form repaint and the Cancel
        ' click be handled during an upload.
        System.Windows.Forms.Application.DoEvents()
    End Sub


    ''' <summary>
    ''' SFTPプロトコル進捗情報イベント
    ''' </summary>
    Private Sub SftpCon_TransferProgress(ByVal sender As System.Object, _
                                         ByVal e As Rebex.Net.SftpTransferProgressEventArgs)
        ' The handler is attached before Load reads expiration and sizelimit, and info is uploaded
        ' at the end. Those transfers are filtered out so they don't move the bar or the labels.
        If e.LocalPath <> BkTempDirectory & "\info" And _
           e.RemotePath <> BkRemoteDirectory & "/expiration" And _
           e.RemotePath <> BkRemoteDirectory & "/sizelimit" Then
            UpdateProgress(e.LocalPath, e.BytesTotal, e.BytesTransferred, e.BytesPerSecond)
        End If
    End Sub


    ''' <summary>
    ''' フォームが表示された時に発生します。
    ''' </summary>
    Private Sub fUpLoading_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown

        ' Order matters: build the list, total it, make sure the remote backup root exists, upload
        ' flagged files as ".filepart", and only then rename all of them, prune, and write info.
        Me.GetBKLocalFileList(Me.BkLocalDirectory, BkRemoteDirectory & "/0000-00-00/BACKUP")
        Me.BkLocalFileCount = 0
        Me.BkLocalFileSize = 0
        Dim f As FileList
        For Each f In Me.BKLocalFileList
            Me.BkLocalFileCount += 1
            Me.BkLocalFileSize += f.Length
        Next
        sftpMkDir(BkRemoteDirectory & "/0000-00-00/BACKUP")
        For Each f In Me.BKLocalFileList
            If f.BkFlg Then
                Dim Compressor As New ICSharpCode.SharpZipLib.Zip.FastZip
                Compressor.Password = EncPassword
                ' With CurrentFileSize at 0, this call shows the file name and the bytes of files
                ' already finished while compression runs.
                Me.CurrentFileSize = 0
                Me.UpdateProgress(f.Name, f.Length, f.Length, 0)
                ' The FastZip file filter is a regular expression. Anchoring on a separator and "$" and
                ' escaping these characters makes it match this one file name in this directory
                ' only, without recursion.
                Compressor.CreateZip(Me.BkTempFile, f.LocalDir, _
                    False, "[\\/]" & f.Name _
                    .Replace("$", "\$") _
                    .Replace("(", "\(") _
                    .Replace(")", "\)") _
                    .Replace("+", "\+") _
                    .Replace("[", "\[") _
                    .Replace("^", "\^") _
                    & "$", Nothing)
                ' The encrypted output is written to the temp directory under the original file
                ' name, and that file is what gets uploaded.
                mFileEnc.EncryptFile(Me.BkTempFile, Me.BkTempDirectory & "\" & f.Name, EncPassword)
                Try
                    ' A ".filepart" left by an earlier interrupted run is removed before the new
                    ' upload.
                    If SftpCon.FileExists(f.RemoteDir & "/" & f.Name & ".filepart") Then
                        SftpCon.DeleteFile(f.RemoteDir & "/" & f.Name & ".filepart")
                    End If
                    sftpMkDir(f.RemoteDir)
                    ' Set just before PutFile so the progress events scale this file's transfer
                    ' fraction by its local size. The fraction is the same whatever the encrypted
                    ' file's own size.
                    CurrentFileSize = f.Length
                    SftpCon.PutFile(Me.BkTempDirectory & "\" & f.Name, _
                                           f.RemoteDir & "/" & f.Name & ".filepart")
                    ' Giving the remote file the local write time is what lets GetBKLocalFileList
                    ' and sftpDeleteItems treat it as current later.
                    SftpCon.SetFileDateTime(f.RemoteDir & "/" & f.Name & ".filepart", _
                                           f.LastWriteTime)
                Catch ex2 As InvalidOperationException When Me.DialogResult = DialogResult.Cancel
                    ' Only a cancelled run ends here silently; any other failure is reported below.
                    Exit Sub
                Catch ex3 As Rebex.Net.SftpException When Me.DialogResult = DialogResult.Cancel
                    Exit Sub
                Catch ex As Exception
                    ' On any other failure the renames below have not run yet, so remote files
                    ' under their final names are left as they were. FormClosed then ends the
                    ' process, and nothing after this point executes.
                    strMsg = "ファイルのアップロードに失敗しました。処理を中止します。" _
                             & System.Environment.NewLine _
                             & System.Environment.NewLine _
                             & "エラー内容：" & ex.Message
                    MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", _
                           MessageBoxButtons.OK, MessageBoxIcon.Error)
                    SftpCon.Disconnect()
                    Me.DialogResult = DialogResult.Cancel
                    Me.Close()
                    Exit Sub
                End Try
                ' The encrypted temp copy is deleted only after a successful upload.
                System.IO.File.Delete(Me.BkTempDirectory & "\" & f.Name)
                Me.BkRemoteFileCount += 1
                Me.BkRemoteFileSize += f.Length
                System.Windows.Forms.Application.DoEvents()
            Else
                ' Skipped files still count toward the progress totals. The short sleep and
                ' DoEvents let the label change show.
                CurrentFileSize = f.Length
                Me.UpdateProgress(f.Name, f.Length, f.Length, 0)
                System.Threading.Thread.Sleep(1)
                Me.BkRemoteFileCount += 1
                Me.BkRemoteFileSize += f.Length
                System.Windows.Forms.Application.DoEvents()
            End If
        Next

        System.IO.File.Delete(Me.BkTempFile)
        ' ProgressBar を完了状態にします
        Me.pbar.Maximum = 1

        ' The info file is removed before the commit phase and written again only after renames
        ' and pruning have finished.
        If SftpCon.FileExists(BkRemoteDirectory & "/0000-00-00/info") Then
            SftpCon.DeleteFile(BkRemoteDirectory & "/0000-00-00/info")
        End If
        ' Commit phase: for each uploaded file, the old copy is removed and the ".filepart" is
        ' renamed to the final name.
        For Each f In Me.BKLocalFileList
            If f.BkFlg Then
                If SftpCon.FileExists(f.RemoteDir & "/" & f.Name) Then
                    SftpCon.DeleteFile(f.RemoteDir & "/" & f.Name)
                End If
                SftpCon.Rename(f.RemoteDir & "/" & f.Name & ".filepart", _
                               f.RemoteDir & "/" & f.Name)
            End If
        Next
        ' Runs after the renames, so the freshly committed files carry matching timestamps and are
        ' kept.
        sftpDeleteItems(BkLocalDirectory, BkRemoteDirectory & "/0000-00-00/BACKUP")

        ' The local completion time is written to a temp "info" file and uploaded. The progress
        ' filter ignores this transfer.
        Dim sw As New StreamWriter(BkTempDirectory & "\info", False)
        sw.Write(Now().ToString("yyyy-MM-dd HH:mm:ss"))
        sw.Close()
        SftpCon.PutFile(BkTempDirectory & "\info", _
                               BkRemoteDirectory & "/0000-00-00/info")

        ' The backup is already committed here, so disconnect errors are ignored.
        Try
            SftpCon.Disconnect()
        Catch ex As System.Exception

        End Try

        ' Cancel is disabled once the run is complete, and Timer1's tick closes the form, which
        ' ends the process.
        btnCancel.Enabled = False
        Me.Label2.Text = "オンラインバックアップを完了しました。"
        Me.Label3.Text = ""
        Me.Label4.Text = ""
        Me.pbar.Value = Me.pbar.Maximum
        Timer1.Enabled = True

    End Sub


    ''' <summary>
    ''' フォームの初期表示処理
    ''' </summary>
    Private Sub fUpLoading_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MyBase.Load
        ' Each guard below calls Environment.Exit, so the process stops before the form is ever
        ' shown when a check fails.
        Dim RegAutoBackup As String
        Dim RegLicenseKey As String

        Try
            ' Moves the settings from HKLM to HKCU, then deletes the HKLM key so this runs only
            ' once. A missing key or a lack of rights throws and is ignored. Settings already in
            ' HKCU are kept, so an HKLM key that can't be deleted doesn't overwrite them each run.
            Dim T2OReg As RegistryKey = My.Computer.Registry.LocalMachine.OpenSubKey("Software\Norrador\T2obackup", False)
            RegAutoBackup = T2OReg.GetValue("AutoBackup").ToString()
            RegLicenseKey = T2OReg.GetValue("LicenseKey").ToString()
            T2OReg.Close()
            ' HKCU values are written only when that key is absent.
            If My.Computer.Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False) Is Nothing Then
                Dim CUT2OReg As RegistryKey = My.Computer.Registry.CurrentUser.CreateSubKey("Software\Norrador\T2obackup")
                CUT2OReg.SetValue("AutoBackup", RegAutoBackup)
                CUT2OReg.SetValue("LicenseKey", RegLicenseKey)
                CUT2OReg.Close()
            End If
            My.Computer.Registry.LocalMachine.DeleteSubKeyTree("Software\Norrador\T2obackup")
        Catch ex As Exception

        End Try

        Me.Label2.Text = ""
        Me.Label3.Text = ""
        Me.Label4.Text = ""

        Try
            Dim T2OReg As RegistryKey = My.Computer.Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            ' A missing key or value, or a value that isn't "True"/"False", sets AutoBackup False
            ' and LicenseKey "", and the guards below then exit.
            Me.AutoBackup = Boolean.Parse(T2OReg.GetValue("AutoBackup").ToString())
            Me.LicenseKey = T2OReg.GetValue("LicenseKey").ToString()
            T2OReg.Close()
        Catch ex As Exception
            Me.AutoBackup = False
            Me.LicenseKey = ""
        End Try

        ' ライセンスキーguard
        If Me.LicenseKey.Length = 0 Then
            strMsg = "ライセンスキーが入力されていません。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If

        ' 自動バックアップ機能guard
        If Me.AutoBackup = False Then
            Environment.Exit(0)
        End If

        ' ユーザー名の作成
        Me.UserName = mBlowfish.BFDecode("t2b-LicenseKey", _
                                         Me.LicenseKey.Replace("-", ""))
        If Me.UserName Like "t2b#####" = False Then
            strMsg = "ライセンスキーに問題があります。処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If

        ' パスワードの作成
        Me.UserPassword = mStringEnc.EncryptString(Me.UserName, "t2b-UserPw")
        Me.BkRemoteDirectory = Me.BkRemoteDirectory.Replace("%UserName%", Me.UserName)
        Me.EncPassword = mStringEnc.EncryptString(Me.UserName, "t2b-EncPw")

        ' システムメンテナンス中でないか確認
        Dim strStatus As String = ""
        Dim strMessage As String = ""
        Try
            ' The timestamp query keeps the page from being served from cache, and the loop pumps
            ' messages until loading completes. Only a page titled "t2obk-status" is read. If no
            ' page is read or an error occurs, both strings stay empty and the run continues.
            Dim wb As New System.Windows.Forms.WebBrowser()
            wb.Navigate(StatusAddress & "?dummy=" & DateTime.Now.ToString("yyyyMMddHHmmss"))
            While wb.ReadyState <> WebBrowserReadyState.Complete
                System.Windows.Forms.Application.DoEvents()
                System.Threading.Thread.Sleep(100)
            End While
            If wb.Document.Title = "t2obk-status" Then
                If wb.Document.All("status").InnerText IsNot Nothing Then
                    strStatus = wb.Document.All("status").InnerText
                End If
                If wb.Document.All("message").InnerText IsNot Nothing Then
                    strMessage = wb.Document.All("message").InnerText
                End If
            End If
            wb = Nothing
        Catch ex As Exception
            strStatus = ""
            strMessage = ""
        End Try
        ' Any non-empty message, such as a maintenance notice, is shown with "<br />" turned into
        ' line breaks, and the run stops.
        If strMessage.Length > 0 Then
            strMsg = strMessage.Replace("<br />", System.Environment.NewLine)
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：" & strStatus, _
                MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Environment.Exit(0)
        End If

        ' アプリケーションパスのチェック
        Me.BkLocalDirectory = System.Windows.Forms.Application.StartupPath.Substring(0, _
                         System.Windows.Forms.Application.StartupPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) _
                         & "\DATA"
        If System.IO.Directory.Exists(Me.BkLocalDirectory) = False Then
            Me.BkLocalDirectory = "C:\Tansetu2\DATA"
        End If

        ' バックアップ中の他プロセスが無いかチェック
        If CheckBKLocalFileUsing(Me.BkLocalDirectory) Then
            strMsg = "バックアップ対象に使用中のファイルがあるのでバックアップ処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップ処理の中止", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If

        Me.Label2.Text = "バックアップサーバーに接続しています..."

        ' コネクト＆ログイン
        Try
            Me.SftpCon = New Rebex.Net.Sftp()
            ' Code page 932 is Shift_JIS, used for remote file names.
            Me.SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
            Me.SftpCon.Timeout = Timeout
            Me.SftpCon.Connect(ServerAddress, ServerPort)
            Me.SftpCon.Login(Me.UserName, Me.UserPassword)
            ' Attached after login, so the sftpGetVal downloads below already raise progress
            ' events.
            AddHandler Me.SftpCon.TransferProgress, AddressOf Me.SftpCon_TransferProgress
        Catch ex As Exception
            strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" _
                     & System.Environment.NewLine _
                     & System.Environment.NewLine _
                     & "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End Try

        ' サーバーの有効期間をチェック
        Dim expiration As String = Me.sftpGetVal(Me.BkRemoteDirectory & "/expiration")
        If expiration.Length = 0 Then
            expiration = 0
        End If
        If expiration = "0" Then
            strMsg = "ライセンス有効期間が終了しました。バックアップ処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップ処理の中止", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        Else
            Me.Label5.Text = String.Format("ライセンス有効期間の残り {0:#,##0} 日", Integer.Parse(expiration))
            If Integer.Parse(expiration) <= 15 Then
                Me.Label5.ForeColor = Color.Red
            Else
                Me.Label5.ForeColor = Color.Black
            End If
        End If

        ' バックアップファイルサイズ制限値を取得
        Dim sizelimit As String = Me.sftpGetVal(Me.BkRemoteDirectory & "/sizelimit")
        If sizelimit.Length = 0 Then
            sizelimit = 100
        End If

        ' バックアップファイルサイズをチェック
        If GetDirectorySize(Me.BkLocalDirectory) / 1024 / 1024 > Integer.Parse(sizelimit) Then
            strMsg = String.Format("バックアップ対象のファイルサイズが制限値（ {0:#,##0} MB ）を越えているのでバックアップ処理を中止します。" _
                                   & System.Environment.NewLine _
                                   & System.Environment.NewLine _
                                   & "制限値の変更や対処方法については、擔雪サポート係までお問い合わせください。", _
                                   Integer.Parse(sizelimit))
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：バックアップ処理の中止", _
                MessageBoxButtons.OK, MessageBoxIcon.Error)
            Environment.Exit(0)
        End If

    End Sub


    ''' <summary>
    ''' フォームが閉じられた時に発生します。
    ''' </summary>
    Private Sub fUpLoading_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) _
        Handles Me.FormClosed
        ' Every way the form closes (Cancel, the final timer, or an upload failure) ends the whole
        ' process here.
        Environment.Exit(0)
    End Sub
    

    ''' <summary>
    ''' バックアップしているファイルを中断するためのイベントリスナー 
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles btnCancel.Click
        ' Because uploads pump messages with DoEvents, this click can be handled in the middle of
        ' a transfer. Closing the form then ends the process through FormClosed.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Timer1 で指定した間隔ごとに発生します。
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles Timer1.Tick
        ' Timer1 is enabled only after a completed run, so this closes the finished form.
        Me.Close()
    End Sub

End Class
