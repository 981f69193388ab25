''' <summary>
''' Work that ends the process, each run in a child run (Harness.RunChild). Each sets the registry,
''' starts a program or form, and prints the settings as the process ends ("HKCU", "HKLM" lines).
''' </summary>
Module Scenarios

    Public Const WrongKey As String = "ABC-DEFGH-JKLMN"
    Public Const OldKey As String = "OLD-DEFGH-JKLMN"

    Private Sub SetRegistry(ByVal root As RegistryKey, ByVal autoBackup As String, ByVal licenseKey As String)
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath, False)
        Registry.LocalMachine.DeleteSubKeyTree(KeyPath, False)
        Dim key As RegistryKey = root.CreateSubKey(KeyPath)
        If autoBackup IsNot Nothing Then key.SetValue("AutoBackup", autoBackup)
        If licenseKey IsNot Nothing Then key.SetValue("LicenseKey", licenseKey)
        key.Close()
        AddHandler AppDomain.CurrentDomain.ProcessExit,
            Sub()
                Dim user As RegistryKey = Registry.CurrentUser.OpenSubKey(KeyPath)
                Report("HKCU " & user.GetValue("AutoBackup") & " " & user.GetValue("LicenseKey"))
                Report("HKLM " & (Registry.LocalMachine.OpenSubKey(KeyPath) IsNot Nothing))
            End Sub
    End Sub

    ''' <summary>Old settings under HKLM beside the current ones, as a user without rights to delete them keeps them.</summary>
    Private Sub AddOldSettings()
        Dim key As RegistryKey = Registry.LocalMachine.CreateSubKey(KeyPath)
        key.SetValue("AutoBackup", "True")
        key.SetValue("LicenseKey", OldKey)
        key.Close()
    End Sub

    Private Sub Start(ByVal program As Assembly)
        KeepFormsFromFinalizers = program IsNot Backup
        program.EntryPoint.Invoke(Nothing, New Object() {New String() {}})
    End Sub

    Public Sub MenuWithOldSettings()
        SetRegistry(Registry.LocalMachine, "True", WrongKey)
        Start(Backup)
    End Sub

    Public Sub MenuWithOldAndCurrentSettings()
        SetRegistry(Registry.CurrentUser, "False", WrongKey)
        AddOldSettings()
        Start(Backup)
    End Sub

    Public Sub MenuWithoutKey()
        SetRegistry(Registry.CurrentUser, "True", Nothing)
        Start(Backup)
    End Sub

    Public Sub BackupWithWrongKey()
        SetRegistry(Registry.CurrentUser, "True", WrongKey)
        Call New T2obackup.fBackup().ShowDialog()
    End Sub

    Public Sub RestoreWithoutKey()
        SetRegistry(Registry.CurrentUser, "True", Nothing)
        Call New T2obackup.fRestore().ShowDialog()
    End Sub

    Public Sub UploaderWithoutKey()
        SetRegistry(Registry.CurrentUser, "True", Nothing)
        Start(Upload)
    End Sub

    Public Sub UploaderWithWrongKey()
        SetRegistry(Registry.CurrentUser, "True", WrongKey)
        Start(Upload)
    End Sub

    Public Sub UploaderWithAutoBackupOff()
        SetRegistry(Registry.CurrentUser, "False", WrongKey)
        Start(Upload)
    End Sub

    Public Sub UploaderWithOldAndCurrentSettings()
        SetRegistry(Registry.CurrentUser, "False", WrongKey)
        AddOldSettings()
        Start(Upload)
    End Sub

    ''' <summary>
    ''' T2oupload's backup, its window made so that Close ends the process as it does once shown, with
    ''' the connection lost during the first transfer.
    ''' </summary>
    Public Sub UploaderLosesConnection()
        Dim form As New T2oupload.fUploading()
        GC.SuppressFinalize(form)
        Dim window As IntPtr = form.Handle
        BackupTests.RunShown(form, BackupTests.NewData(), NewAccount(), Sub(con) con.Disconnect())
    End Sub

    ''' <summary>
    ''' fAutoBackup as the menu opens it; unchecking and closing it shows the menu again, whose Load
    ''' then asks for the missing key (closed: the program ends).
    ''' </summary>
    Public Sub AutoBackupTurnedOff()
        SetRegistry(Registry.CurrentUser, "True", Nothing)
        Dim menu As New T2obackup.fMenu()
        Dim setting As New T2obackup.fAutoBackup()
        setting.Owner = menu
        setting.Show()
        Dim box As CheckBox = GetMember(setting, "chkAutoBackup")
        Report("CHECKED " & box.Checked)
        AddHandler AppDomain.CurrentDomain.ProcessExit,
            Sub() Report("MENU " & GetMember(menu, "tbxAutoBackup").Text & " " &
                         GetMember(menu, "ErrorProvider1").GetError(GetMember(menu, "tbxAutoBackup")))
        box.Checked = False
        ' The process ends inside Close, before the form is disposed (see Harness.Main).
        GC.SuppressFinalize(setting)
        setting.Close()
    End Sub

End Module
