''' <summary>
''' Backup, restore and delete on the server stand-in, through the forms' own handlers. Each test
''' sets the fields that Load sets after its licence check (shared/NOTES.md) and calls the handler.
''' </summary>
Module BackupTests

    Private ReadOnly FileTime As New DateTime(2024, 3, 1, 9, 30, 15)

    ''' <summary>A DATA folder with files in a subfolder, one of several blocks, at whole-second times.</summary>
    Friend Function NewData() As String
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "DATA")
        Directory.CreateDirectory(Path.Combine(data, "サブ"))
        Dim bytes(200000) As Byte
        Call New Random(7).NextBytes(bytes)
        File.WriteAllBytes(Path.Combine(data, "a(1)+.dat"), bytes)
        File.WriteAllText(Path.Combine(data, "サブ", "データ.txt"), "仕訳")
        For Each f As String In Directory.GetFiles(data, "*", SearchOption.AllDirectories)
            File.SetLastWriteTime(f, FileTime)
        Next
        Return data
    End Function

    ''' <summary>
    ''' Sets the fields that Load sets after its checks and runs the form's Shown handler; onTransfer
    ''' runs after each block that the connection sends or fetches.
    ''' </summary>
    Friend Function RunShown(ByVal form As Form, ByVal local As String, ByVal remote As String, Optional ByVal onTransfer As Action(Of Rebex.Net.Sftp) = Nothing) As List(Of String)
        SetMember(form, "BkLocalDirectory", local)
        SetMember(form, "BkRemoteDirectory", remote)
        SetMember(form, "EncPassword", Password("t2b-EncPw"))
        Dim con As Rebex.Net.Sftp = Connect(form)
        If onTransfer IsNot Nothing Then AddHandler con.TransferProgress, Sub() onTransfer(con)
        SetMember(form, "SftpCon", con)
        Dim handler As String = If(TypeOf form Is T2obackup.fDownloading, "fDownLoading_Shown", "fUpLoading_Shown")
        Dim shown As List(Of String) = Answering(Sub() CallMember(form, handler, form, EventArgs.Empty))
        If TypeOf form IsNot T2obackup.fDownloading Then
            CType(GetMember(form, "Timer1"), Timer).Enabled = False
        End If
        Return shown
    End Function

    ''' <summary>A remote file's bytes, read through the Sftp stand-in (remote names are in code page 932).</summary>
    Private Function RemoteBytes(ByVal remotePath As String) As Byte()
        Dim local As String = Path.GetTempFileName()
        Dim con As Rebex.Net.Sftp = Connect(Nothing)
        con.GetFile(remotePath, local)
        con.Disconnect()
        Return File.ReadAllBytes(local)
    End Function

    Private Sub CheckSameFiles(ByVal expected As String, ByVal actual As String)
        Dim names As String() = Directory.GetFiles(expected, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(expected.Length)).OrderBy(Function(f) f).ToArray()
        Check(Directory.GetFiles(actual, "*", SearchOption.AllDirectories).Select(Function(f) f.Substring(actual.Length)).OrderBy(Function(f) f).SequenceEqual(names), "same names in " & actual)
        For Each name As String In names
            Check(File.ReadAllBytes(expected & name).SequenceEqual(File.ReadAllBytes(actual & name)), "same bytes: " & name)
            Check(File.GetLastWriteTime(expected & name) = File.GetLastWriteTime(actual & name), "same time: " & name)
        Next
    End Sub

    ''' <summary>A DATA folder holding one small file, old.dat.</summary>
    Private Function OldData() As String
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "DATA")
        Directory.CreateDirectory(data)
        File.WriteAllText(Path.Combine(data, "old.dat"), "old")
        Return data
    End Function

    ''' <summary>fDownloading's restore of one backup folder into a DATA folder holding other files, or into none.</summary>
    Private Function Restore(ByVal backup As String, Optional ByVal dataExists As Boolean = True) As String
        Dim data As String = If(dataExists, OldData(), Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "DATA"))
        Using form As New T2obackup.fDownloading()
            Dim shown As List(Of String) = RunShown(form, data, backup)
            Check(shown.Count = 0, "no message: " & String.Join("|", shown))
            Check(form.DialogResult = DialogResult.OK, "restore ends OK")
        End Using
        Return data
    End Function

    ' A manual backup is stored as manual-01 and restored to identical files, also
    ' where no DATA folder is left.
    Public Sub ManualBackupIsRestoredToIdenticalFiles()
        Dim remote As String = NewAccount()
        Dim data As String = NewData()
        Using form As New T2obackup.fUploading()
            Dim shown As List(Of String) = RunShown(form, data, remote)
            Check(shown.Count = 0, "no message: " & String.Join("|", shown))
        End Using
        Dim stored As String = remote & "/manual-01/BACKUP/a(1)+.dat"
        Check(File.Exists(stored) AndAlso New FileInfo(stored).Length > 1000, "zip stored, not empty")
        Check(RemoteBytes(remote & "/manual-01/BACKUP/サブ/データ.txt").Length > 0, "subfolder stored")
        Check(Date.Parse(File.ReadAllText(remote & "/manual-01/info")) > Now.AddMinutes(-5), "info written")
        Check(Not Directory.GetFiles(remote, "*.filepart", SearchOption.AllDirectories).Any(), "no .filepart left")
        CheckSameFiles(data, Restore(remote & "/manual-01"))
        CheckSameFiles(data, Restore(remote & "/manual-01", False))
    End Sub

    ' Each manual backup becomes manual-01, older ones move up, and five are kept.
    Public Sub ManualBackupsAreRenumberedAndFiveKept()
        Dim remote As String = NewAccount()
        Dim data As String = NewData()
        For i As Integer = 1 To 6
            File.WriteAllText(Path.Combine(data, "run.txt"), i.ToString())
            Using form As New T2obackup.fUploading()
                RunShown(form, data, remote)
            End Using
        Next
        Check(Directory.GetDirectories(remote).Select(Function(d) Path.GetFileName(d)).OrderBy(Function(d) d).SequenceEqual(
            {"manual-01", "manual-02", "manual-03", "manual-04", "manual-05"}), "five folders kept")
        Check(File.Exists(remote & "/manual-05/info"), "each folder has info")
        Check(File.ReadAllText(Path.Combine(Restore(remote & "/manual-01"), "run.txt")) = "6", "manual-01 is the newest")
        Check(File.ReadAllText(Path.Combine(Restore(remote & "/manual-05"), "run.txt")) = "2", "the oldest dropped")
    End Sub

    ' The automatic backup goes to 0000-00-00, skips unchanged files, removes deleted ones,
    ' and is restored to identical files.
    Public Sub AutomaticBackupSkipsUnchangedAndRemovesDeleted()
        Dim remote As String = NewAccount()
        Dim data As String = NewData()
        File.WriteAllText(Path.Combine(data, "gone.txt"), "x")
        Using form As New T2oupload.fUploading()
            RunShown(form, data, remote)
        End Using
        Dim backup As String = remote & "/0000-00-00/BACKUP/"
        Dim unchanged As Byte() = File.ReadAllBytes(backup & "a(1)+.dat")
        Dim changed As Byte() = RemoteBytes(backup & "サブ/データ.txt")
        File.Delete(Path.Combine(data, "gone.txt"))
        File.WriteAllText(Path.Combine(data, "サブ", "データ.txt"), "仕訳帳")
        File.SetLastWriteTime(Path.Combine(data, "サブ", "データ.txt"), FileTime.AddDays(1))
        Using form As New T2oupload.fUploading()
            Dim shown As List(Of String) = RunShown(form, data, remote)
            Check(shown.Count = 0, "no message: " & String.Join("|", shown))
        End Using
        Check(File.ReadAllBytes(backup & "a(1)+.dat").SequenceEqual(unchanged), "unchanged file not sent again")
        Check(Not RemoteBytes(backup & "サブ/データ.txt").SequenceEqual(changed), "changed file sent")
        Check(Not File.Exists(backup & "gone.txt"), "deleted file removed")
        Check(File.Exists(remote & "/0000-00-00/info"), "info written")
        CheckSameFiles(data, Restore(remote & "/0000-00-00"))
    End Sub

    ' The chosen folder goes with all its content; nothing chosen gives a message.
    Public Sub DeleteRemovesChosenFolder()
        Dim remote As String = NewAccount()
        Dim data As String = NewData()
        For i As Integer = 1 To 2
            Using form As New T2obackup.fUploading()
                RunShown(form, data, remote)
            End Using
        Next
        Using form As New T2obackup.fBackup()
            Dim shown As List(Of String) = Answering(Sub() CallMember(form, "btnDelete_Click", form, EventArgs.Empty))
            Check(shown.SequenceEqual({"削除を行なう対象のバックアップファイルを選択してください。"}), "nothing chosen: " & String.Join("|", shown))
            SetMember(form, "SftpCon", Connect(Nothing))
            CallMember(form, "sftpRmDir", remote & "/manual-02")
        End Using
        Check(Not Directory.Exists(remote & "/manual-02") AndAlso Directory.Exists(remote & "/manual-01"), "only the chosen folder removed")
    End Sub

    ' An archive entry that leaves the target is refused before anything is written.
    Public Sub RestoreRefusesEntryOutsideTarget()
        Dim remote As String = NewAccount()
        Dim zip As String = Path.GetTempFileName()
        Using stream As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(zip))
            stream.Password = Password("t2b-EncPw")
            stream.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("../x.dat"))
            stream.Write({1, 2, 3}, 0, 3)
        End Using
        Directory.CreateDirectory(remote & "/manual-01/BACKUP")
        CallModule(Backup, "mFileEnc", "EncryptFile", zip, remote & "/manual-01/BACKUP/evil.dat", Password("t2b-EncPw"))
        File.Delete(Path.Combine(Path.GetTempPath(), "x.dat"))
        Dim data As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName(), "DATA")
        Directory.CreateDirectory(data)
        Using form As New T2obackup.fDownloading()
            Dim shown As List(Of String) = RunShown(form, data, remote & "/manual-01")
            Check(shown.SequenceEqual({"ファイルの展開に失敗しました。処理を中止します。"}), "refused: " & String.Join("|", shown))
            Check(form.DialogResult = DialogResult.Cancel, "restore cancelled")
        End Using
        Check(Not File.Exists(Path.Combine(Path.GetTempPath(), "x.dat")), "nothing written outside")
        Check(Directory.Exists(data), "DATA kept")
    End Sub

    ' A DATA file in use stops the manual backup and the restore before they connect,
    ' with only their message. Load is called itself: under Mono a modal form closed in Load is still
    ' shown, unlike on Windows.
    Public Sub DataFileInUseStopsBackupAndRestore()
        Dim data As String = Path.Combine(Path.GetDirectoryName(Application.StartupPath), "DATA")
        Directory.CreateDirectory(data)
        Using held As New FileStream(Path.Combine(data, "held.dat"), FileMode.Create, FileAccess.ReadWrite, FileShare.None)
            Using form As New T2obackup.fUploading()
                Dim shown As List(Of String) = Answering(Sub() CallMember(form, "fUpLoading_Load", form, EventArgs.Empty))
                Check(shown.SequenceEqual({"バックアップ対象に使用中のファイルがあるのでバックアップ処理を中止します。"}), "backup: " & String.Join("|", shown))
                Check(form.DialogResult = DialogResult.Cancel, "backup cancelled")
            End Using
            Using form As New T2obackup.fDownloading()
                Dim shown As List(Of String) = Answering(Sub() CallMember(form, "fDownLoading_Load", form, EventArgs.Empty))
                Check(shown.SequenceEqual({"リストア対象に使用中のファイルがあります。リストア処理を中止します。"}), "in use: " & String.Join("|", shown))
                Check(form.DialogResult = DialogResult.Cancel, "restore cancelled")
            End Using
        End Using
        Directory.Delete(data, True)
    End Sub

    ' Cancel during a transfer, or while unchanged files are skipped, ends the manual
    ' backup silently and unfinished; Cancel clicked while a restore extracts its last file keeps DATA.
    Public Sub CancelLeavesWorkUnfinished()
        Dim remote As String = NewAccount()
        Dim data As String = NewData()
        Using form As New T2obackup.fUploading()
            Dim shown As List(Of String) = RunShown(form, data, remote, Sub(con) CallMember(form, "btnCancel_Click", form, EventArgs.Empty))
            Check(shown.Count = 0, "no message: " & String.Join("|", shown))
            Check(form.DialogResult = DialogResult.Cancel, "cancelled")
        End Using
        Check(Not File.Exists(remote & "/manual-00/info") AndAlso Not Directory.Exists(remote & "/manual-01"), "backup not finished")
        ' A finished backup left as manual-00: every file is unchanged, so the loop only skips.
        Using form As New T2obackup.fUploading()
            RunShown(form, data, remote)
        End Using
        Directory.Move(remote & "/manual-01", remote & "/manual-00")
        Using form As New T2obackup.fUploading()
            AddHandler CType(GetMember(form, "Label2"), Label).TextChanged,
                Sub() If form.DialogResult <> DialogResult.Cancel Then CallMember(form, "btnCancel_Click", form, EventArgs.Empty)
            Dim shown As List(Of String) = RunShown(form, data, remote)
            Check(shown.Count = 0 AndAlso form.DialogResult = DialogResult.Cancel, "skipping cancelled: " & String.Join("|", shown))
        End Using
        Check(File.Exists(remote & "/manual-00/info") AndAlso Not Directory.Exists(remote & "/manual-01"), "skipping not finished")
        Using form As New T2obackup.fUploading()
            RunShown(form, OldData(), remote)
        End Using
        Using form As New T2obackup.fDownloading()
            ' The click is queued during the only file's transfer and handled once it is extracted
            ' (BeginInvoke needs the form's window).
            Dim window As IntPtr = form.Handle
            RunShown(form, data, remote & "/manual-01", Sub(con) form.BeginInvoke(New Action(Sub() CallMember(form, "btnCancel_Click", form, EventArgs.Empty))))
            Check(form.DialogResult = DialogResult.Cancel, "restore cancelled")
        End Using
        Check(File.Exists(Path.Combine(data, "a(1)+.dat")) AndAlso Not File.Exists(Path.Combine(data, "old.dat")), "DATA kept")
    End Sub

    ' A connection lost during a transfer, with no Cancel, stops the restore and the
    ' automatic backup with their messages; T2oupload then ends.
    Public Sub LostConnectionIsReported()
        Dim remote As String = NewAccount()
        Using form As New T2obackup.fUploading()
            RunShown(form, NewData(), remote)
        End Using
        Dim data As String = OldData()
        Using form As New T2obackup.fDownloading()
            Dim shown As List(Of String) = RunShown(form, data, remote & "/manual-01", Sub(con) con.Disconnect())
            Check(shown.Count = 1 AndAlso shown(0).StartsWith("ファイルのダウンロードに失敗しました。処理を中止します。"), "restore: " & String.Join("|", shown))
            Check(form.DialogResult = DialogResult.Cancel, "restore cancelled")
        End Using
        Check(File.Exists(Path.Combine(data, "old.dat")), "DATA kept")
        Dim lines As String() = RunChild("UploaderLosesConnection")
        Check(lines.Contains("MSG ファイルのアップロードに失敗しました。処理を中止します。"), "upload: " & String.Join("|", lines))
        Check(Not lines.Contains("END"), "T2oupload ended")
    End Sub

End Module
