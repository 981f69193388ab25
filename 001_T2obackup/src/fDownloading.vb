' Restores a backup from an SFTP server into the local DATA directory. On load, the form reads the
' stored license key, derives the login name and two passwords from it, refuses to go on if any
' file under DATA is open, and connects. When the form is shown, it lists the remote BACKUP tree,
' then downloads each file into the temp directory, decrypts it into the shared temp file, and
' extracts that ZIP into a mirrored tree under the temp DATA directory. The live DATA directory is
' replaced only after every file has been extracted. A download failure, a failed entry check or a
' Cancel click closes the form with Cancel before that replacement.
Imports Rebex.Net
Imports Microsoft.Win32
Public Class fDownloading

    Private SftpCon As Sftp
    Private LicenseKey As String
    Private UserName, UserPassword As String
    Private EncPassword As String
    Private BkLocalDirectory As String
    Public BkRemoteDirectory As String
    ''' <summary>
    ''' GetTempPath ends with a separator, which is dropped so that paths can be joined with "\";
    ''' for example "C:\Temp\" becomes "C:\Temp".
    ''' </summary>
    Private BkTempDirectory As String = System.IO.Path.GetTempPath().Substring(0, System.IO.Path.GetTempPath().Length - 1)
    ''' <summary>
    ''' One temp file is created at construction and reused: each downloaded file is decrypted into
    ''' it, overwriting the previous one. It is deleted after the last file.
    ''' </summary>
    Private BkTempFile As String = System.IO.Path.GetTempFileName
    ''' <summary>
    ''' One entry per remote backup file; LocalDir is where its archive is extracted, a mirror of
    ''' RemoteDir under the temp DATA directory.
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
    ''' Holds boxed FileList values in discovery order, with each directory's files ahead of its
    ''' subdirectories' files.
    ''' </summary>
    Private BKRemoteFileList As New ArrayList
    ''' <summary>
    ''' The Local counters grow as each file finishes extracting, while the Remote totals are fixed
    ''' before the first download; together they set the progress bar's position.
    ''' </summary>
    Private BkLocalFileCount As Integer
    Private BkLocalFileSize As Long
    Private BkRemoteFileCount As Integer
    Private BkRemoteFileSize As Long
    Private CurrentFileSize As Long

    ''' <summary>
    ''' Creates parents first by cutting at the last "\", and stops recursing once the parent is 2
    ''' characters or fewer, i.e. a drive such as "C:". For "C:\T\DATA\A" it recurses to
    ''' "C:\T\DATA", then "C:\T", then stops at "C:". It returns False if any creation throws.
    ''' </summary>
    Private Function MkDir(ByVal path As String) As Boolean
        '---------- ローカルディレクトリを作成 ----------
        Dim ParentPath As String
        If System.IO.Directory.Exists(path) = False Then
            ParentPath = path.Substring(0, path.LastIndexOf("\"))
            If ParentPath.Length > 2 Then
                If MkDir(ParentPath) = False Then
                    MkDir = False
                    Exit Function
                End If
            End If
            Try
                System.IO.Directory.CreateDirectory(path)
            Catch ex As Exception
                MkDir = False
                Exit Function
            End Try
        End If
        MkDir = True
    End Function

    ''' <summary>
    ''' Rejects empty names, "." and "..", and any name holding a character invalid in a file name,
    ''' directory separators included. A listed remote name therefore cannot climb out of, or add
    ''' levels to, the local path built from it.
    ''' </summary>
    Private Function IsPlainName(ByVal name As String) As Boolean
        '---------- 単一のファイル名・ディレクトリ名かを判定 ----------
        If String.IsNullOrEmpty(name) OrElse name = "." OrElse name = ".." Then
            Return False
        End If
        Return name.IndexOfAny(System.IO.Path.GetInvalidFileNameChars()) < 0
    End Function

    ''' <summary>
    ''' Resolves both paths to absolute form and compares prefixes without regard to case. For base
    ''' "C:\T\DATA", the entry "..\x" resolves to "C:\T\x" and fails. Any exception from path
    ''' resolution counts as outside.
    ''' </summary>
    Private Function IsInsideDirectory(ByVal baseDir As String, ByVal relativeName As String) As Boolean
        '---------- 展開先がベースディレクトリ内に収まるかを判定 ----------
        Try
            ' The trailing separator keeps a sibling such as "C:\T\DATA2" from passing as inside
            ' "C:\T\DATA".
            Dim basePath As String = System.IO.Path.GetFullPath(baseDir).TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
            Dim fullPath As String = System.IO.Path.GetFullPath(System.IO.Path.Combine(baseDir, relativeName))
            Return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Every entry name is checked before anything is extracted, and the first one that would land
    ''' outside targetDir makes the result False. Finally closes the archive on both paths, so the
    ''' file is free for the extraction that follows.
    ''' </summary>
    Private Function ZipEntriesInside(ByVal zipPath As String, ByVal targetDir As String) As Boolean
        '---------- ZIP内の全エントリが展開先に収まるかを判定 ----------
        Dim zf As New ICSharpCode.SharpZipLib.Zip.ZipFile(zipPath)
        Try
            For Each ze As ICSharpCode.SharpZipLib.Zip.ZipEntry In zf
                If IsInsideDirectory(targetDir, ze.Name) = False Then
                    Return False
                End If
            Next
        Finally
            zf.Close()
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Works like MkDir but splits at "/" and stops when the parent is empty, i.e. the root: "/a/b"
    ''' recurses to "/a", then stops.
    ''' </summary>
    Private Function sftpMkDir(ByVal path As String) As Boolean
        '---------- リモートディレクトリを作成 ----------
        Dim ParentPath As String
        If SftpCon.DirectoryExists(path) = False Then
            ParentPath = path.Substring(0, path.LastIndexOf("/"))
            If ParentPath.Length > 0 Then
                If sftpMkDir(ParentPath) = False Then
                    sftpMkDir = False
                    Exit Function
                End If
            End If
            Try
                SftpCon.CreateDirectory(path)
            Catch ex As Exception
                sftpMkDir = False
                Exit Function
            End Try
        End If
        sftpMkDir = True
    End Function

    ''' <summary>
    ''' Two passes over the same listing put a directory's files ahead of everything found in its
    ''' subdirectories. Names matching "*.filepart" are skipped.
    ''' </summary>
    Private Sub GetBKRemoteFileList(ByVal remoteDirectory As String, ByVal localDirectory As String)
        Dim BkListItems As SftpItemCollection = SftpCon.GetList(remoteDirectory)
        Dim fList As FileList
        For Each BkItem As SftpItem In BkListItems
            '---------- ファイルの場合 ----------
            If BkItem.IsFile = True Then
                If BkItem.Name Like "*.filepart" = False AndAlso IsPlainName(BkItem.Name) Then
                    ' fList is one reused Structure, but ArrayList.Add boxes a copy, so earlier
                    ' entries are not overwritten.
                    fList.Name = BkItem.Name
                    fList.RemoteDir = remoteDirectory
                    fList.LocalDir = localDirectory
                    fList.Length = BkItem.Size
                    fList.LastWriteTime = BkItem.Modified
                    BKRemoteFileList.Add(fList)
                End If
            End If
        Next
        For Each BkItem As SftpItem In BkListItems
            '---------- ディレクトリの場合 ----------
            If BkItem.IsDirectory = True AndAlso IsPlainName(BkItem.Name) Then
                '---------- 再帰処理 ----------
                GetBKRemoteFileList(remoteDirectory & "/" & BkItem.Name, localDirectory & "\" & BkItem.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Returns True as soon as any file under path, at any depth, cannot be opened for reading.
    ''' StreamReader shares read access only, so a file held open for writing elsewhere throws. A
    ''' missing directory returns False.
    ''' </summary>
    Private Function CheckBKLocalFileUsing(ByVal path As String) As Boolean
        Dim strFilename As String
        If System.IO.Directory.Exists(path) Then
            Dim DirInfo As New System.IO.DirectoryInfo(path)
            Dim FileInfos As System.IO.FileInfo() = DirInfo.GetFiles()
            '----- チェック：ファイル -----
            For Each FileInfo As System.IO.FileInfo In FileInfos
                strFilename = FileInfo.FullName
                'ファイルを開く（例外の場合はreturn、それ以外はCloseして次へ）
                Try
                    Dim sr As New System.IO.StreamReader(strFilename)
                    sr.Close()
                Catch ex As Exception
                    Return True
                End Try
            Next
            '----- チェック：ディレクトリ -----
            Dim DirInfos As System.IO.DirectoryInfo() = DirInfo.GetDirectories()
            For Each SubDirInfo As System.IO.DirectoryInfo In DirInfos
                If CheckBKLocalFileUsing(path & "\" & SubDirInfo.Name) = True Then
                    Return True
                End If
            Next

        End If
        Return False

    End Function

    ''' <summary>
    ''' Sets the bar to Maximum × (finished bytes + the transferred share of the current file) /
    ''' total bytes. With Maximum 100, 300 bytes in total, 100 finished and half of a 200-byte file
    ''' transferred: (100 + 100) / 300 × 100 ≈ 67. The file count adds 1 because the current file is
    ''' not yet counted.
    ''' </summary>
    Public Sub UpdateProgress(ByVal LocalPath As String, ByVal BytesTotal As Long, ByVal BytesTransferred As Long, ByVal BytesPerSecond As Long)
        pbar.Value = pbar.Maximum * (BkLocalFileSize + ((CurrentFileSize * BytesTransferred) / BytesTotal)) / BkRemoteFileSize
        Label2.Text = String.Format("{0:#,##0} ファイル 中の {1:#,##0} ファイル をコピーしています...", BkRemoteFileCount, BkLocalFileCount + 1)
        Label3.Text = System.IO.Path.GetFileName(LocalPath)
        If BytesPerSecond = 0 Then
            Label4.Text = ""
        Else
            Label4.Text = String.Format("{0:#,##0} KB/s", BytesPerSecond / 1024)
        End If
        ' DoEvents keeps the form responsive during the blocking GetFile, which is what lets
        ' btnCancel be clicked mid-transfer.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Private Sub SftpCon_TransferProgress(ByVal sender As Object, ByVal e As Rebex.Net.SftpTransferProgressEventArgs)
        ' A transfer to the info file in the temp directory does not move the progress bar.
        If e.LocalPath = BkTempDirectory & "\info" Then
        Else
            UpdateProgress(e.LocalPath, e.BytesTotal, e.BytesTransferred, e.BytesPerSecond)
        End If
    End Sub

    Private Sub fDownLoading_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown

        '---------- ファイルリストの作成 ----------
        GetBKRemoteFileList(Me.BkRemoteDirectory & "/BACKUP", BkTempDirectory & "\DATA")
        ' The totals are fixed before any download, so the bar's denominator stays constant for
        ' the whole run.
        BkRemoteFileCount = 0
        BkRemoteFileSize = 0
        For Each oFList As FileList In BKRemoteFileList
            BkRemoteFileCount += 1
            BkRemoteFileSize += oFList.Length
        Next
        '---------- ローカルのキャッシュディレクトリを作成 ----------
        If System.IO.Directory.Exists(BkTempDirectory & "\DATA") Then
            ' Clears any earlier cache so that leftover files cannot be copied into the live DATA
            ' directory.
            System.IO.Directory.Delete(BkTempDirectory & "\DATA", True)
        End If
        For Each oFList As FileList In BKRemoteFileList
            CurrentFileSize = oFList.Length
            '---------- ファイルの読込処理 ----------
            Try
                ' The download lands in the temp root under its plain name, which IsPlainName has
                ' already checked.
                SftpCon.GetFile(oFList.RemoteDir & "/" & oFList.Name, BkTempDirectory & "\" & oFList.Name)
            Catch ioe As InvalidOperationException When Me.DialogResult = Windows.Forms.DialogResult.Cancel
                ' Only a run cancelled by btnCancel ends here silently; any other failure is reported below.
                Exit Sub
            Catch se As SftpException When Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            Catch ex As Exception
                strMsg = "ファイルのダウンロードに失敗しました。処理を中止します。" & System.Environment.NewLine &
                         System.Environment.NewLine &
                         "エラー内容：" & ex.Message
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                ' btnCancel disconnects during GetFile and makes it throw; the When filters above
                ' tell that case apart from a real error, which is shown before closing with
                ' Cancel.
                SftpCon.Disconnect()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Exit Sub
            End Try
            '----- ファイルの復号化 -----
            DecryptFile(BkTempDirectory & "\" & oFList.Name, BkTempFile, EncPassword)
            System.IO.File.Delete(BkTempDirectory & "\" & oFList.Name)
            '---------- ローカルディレクトリを作成 ----------
            MkDir(oFList.LocalDir)
            '----- 一時ファイルの展開 -----
            If ZipEntriesInside(BkTempFile, oFList.LocalDir) = False Then
                strMsg = "ファイルの展開に失敗しました。処理を中止します。"
                MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
                SftpCon.Disconnect()
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
                Exit Sub
            End If
            Dim fz As New ICSharpCode.SharpZipLib.Zip.FastZip
            fz.RestoreAttributesOnExtract = True
            fz.RestoreDateTimeOnExtract = True
            ' The archive is opened with the same EncPassword used to decrypt it, and the Nothing
            ' filter extracts every entry.
            fz.Password = EncPassword
            fz.ExtractZip(BkTempFile, oFList.LocalDir, Nothing)
            ' The archive must hold an entry named like the remote file; its write time is then
            ' set to the remote modification time, replacing the restored one.
            System.IO.File.SetLastWriteTime(oFList.LocalDir & "\" & oFList.Name, oFList.LastWriteTime)
            '---------- プログレスバーの更新 ----------
            BkLocalFileCount += 1
            BkLocalFileSize += oFList.Length
            ' This last DoEvents handles a Cancel click made while the file was being decrypted or
            ' extracted.
            System.Windows.Forms.Application.DoEvents()
            ' btnCancel handled here, as when clicked while the last file was extracted, must not go on
            ' to replace DATA.
            If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then Exit Sub
        Next
        System.IO.File.Delete(BkTempFile)
        '----- プログレスバーの分母を変更 -----
        pbar.Maximum = 1
        '---------- データディレクトリを入れ替える ----------
        If System.IO.Directory.Exists(BkLocalDirectory) Then
            ' The live DATA directory goes to the Recycle Bin rather than being deleted outright,
            ' and only errors raise dialogs.
            My.Computer.FileSystem.DeleteDirectory(BkLocalDirectory, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
        End If
        My.Computer.FileSystem.CopyDirectory(BkTempDirectory & "\DATA", BkLocalDirectory)
        '---------- バックアップサーバーへの接続を切断 ----------
        Try
            ' Disconnect errors are ignored here because the restore has already finished.
            SftpCon.Disconnect()
        Catch ex As Exception

        End Try

        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub fDownLoading_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Label2.Text = ""
        Label3.Text = ""
        Label4.Text = ""

        '---------- レジストリからライセンスキーを取得 ----------
        Try
            ' If the key or value is missing, the failure lands in the Catch, leaving LicenseKey
            ' empty.
            Dim reg As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            LicenseKey = reg.GetValue("LicenseKey").ToString
            reg.Close()
        Catch ex As Exception
            LicenseKey = ""
        End Try
        ' The key is stored with the dashes of the masked box, so they are stripped before
        ' decoding. Both passwords are derived from UserName, each with a different second
        ' argument.
        UserName = BFDecode("t2b-LicenseKey", LicenseKey.Replace("-", ""))
        UserPassword = EncryptString(UserName, "t2b-UserPw")
        EncPassword = EncryptString(UserName, "t2b-EncPw")
        '----- バックアップ -----
        Me.BkLocalDirectory = Application.StartupPath.Substring(0, Application.StartupPath.LastIndexOf(IO.Path.DirectorySeparatorChar)) & "\DATA"
        If System.IO.Directory.Exists(Me.BkLocalDirectory) = False Then
            Me.BkLocalDirectory = "C:\Tansetu2\DATA"
        End If
        ' The in-use check runs before connecting, so a restore that would fail to overwrite open
        ' files never starts.
        If CheckBKLocalFileUsing(Me.BkLocalDirectory) = True Then
            strMsg = "リストア対象に使用中のファイルがあります。リストア処理を中止します。"
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：リストア処理の中止", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
            Exit Sub
        End If
        '---------- バックアップサーバーへ接続 ----------
        Label2.Text = "バックアップサーバーに接続しています..."
        Try
            SftpCon = New Sftp
            ' Code page 932 is Shift_JIS, the encoding used for remote file names.
            SftpCon.Encoding = System.Text.Encoding.GetEncoding(932)
            SftpCon.Timeout = Timeout
            SftpCon.Connect(ServerAddress, ServerPort)
            SftpCon.Login(UserName, UserPassword)
            ' The progress handler is attached only after a successful login.
            AddHandler SftpCon.TransferProgress, AddressOf SftpCon_TransferProgress
        Catch ex As Exception
            strMsg = "バックアップサーバーの接続に失敗しました。処理を中止します。" & System.Environment.NewLine &
                     System.Environment.NewLine &
                     "エラー内容：" & ex.Message
            MessageBox.Show(strMsg, "擔雪Ⅱオンラインバックアップ：エラー", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End Try

    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Disconnecting aborts any GetFile in progress. The Cancel result set next is what Shown's
        ' exception filters and loop check test.
        SftpCon.Disconnect()
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

End Class
