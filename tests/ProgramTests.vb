''' <summary>The start of both programs, the licence key and the automatic-backup setting.</summary>
Module ProgramTests

    Private Const BadKey As String = "ライセンスキーに問題があります。処理を中止します。"
    Private Const NoKey As String = "ライセンスキーが入力されていません。処理を中止します。"

    ' The menu's start moves the old HKLM settings to HKCU, then checks the key; settings
    ' already in HKCU are kept.
    Public Sub StartMovesOldSettingsThenChecksKey()
        Dim lines As String() = RunChild("MenuWithOldSettings")
        Check(lines.Contains("MSG " & BadKey), "bad key message: " & String.Join("|", lines))
        Check(lines.Contains("HKCU True " & Scenarios.WrongKey), "moved to HKCU: " & String.Join("|", lines))
        Check(lines.Contains("HKLM False"), "HKLM key removed")
        lines = RunChild("MenuWithOldAndCurrentSettings")
        Check(lines.Contains("HKCU False " & Scenarios.WrongKey), "current settings kept: " & String.Join("|", lines))
    End Sub

    ' An empty and a wrong key are refused with their own messages and nothing is stored.
    Public Sub InputKeyRefusesEmptyAndWrongKeys()
        Registry.CurrentUser.DeleteSubKeyTree(KeyPath, False)
        Using dialog As New T2obackup.fInputKey()
            Dim field As MaskedTextBox = GetMember(dialog, "mtbLicenseKey")
            Dim shown As List(Of String) = Answering(
                Sub()
                    CallMember(dialog, "btnOk_Click", dialog, EventArgs.Empty)
                    field.Text = Scenarios.WrongKey
                    CallMember(dialog, "btnOk_Click", dialog, EventArgs.Empty)
                End Sub)
            Check(shown.SequenceEqual({"ライセンスキーを入力してください。",
                "入力されたライセンスキーに誤りがあります。" & Environment.NewLine & "ライセンスキーをもう一度ご確認ください。"}),
                "messages: " & String.Join("|", shown))
            Check(dialog.DialogResult = DialogResult.None, "dialog stays open")
        End Using
        Check(Registry.CurrentUser.OpenSubKey(KeyPath) Is Nothing, "nothing stored")
    End Sub

    ' Cancel on the key dialog ends the program without storing anything.
    Public Sub InputKeyCancelEndsProgram()
        Dim lines As String() = RunChild("MenuWithoutKey")
        Check(lines.Contains("FORM fInputKey"), "key dialog shown")
        Check(Not lines.Any(Function(l) l.StartsWith("MSG ")), "no message")
        Check(Not lines.Contains("END"), "program ended by itself")
        Check(lines.Contains("HKCU True "), "no key stored: " & String.Join("|", lines))
    End Sub

    ' Each form's missing or bad key ends the program with its message.
    Public Sub LicenceChecksEndWithTheirMessages()
        For Each run As String() In {
                New String() {"BackupWithWrongKey", BadKey}, New String() {"RestoreWithoutKey", NoKey},
                New String() {"UploaderWithoutKey", NoKey}, New String() {"UploaderWithWrongKey", BadKey}}
            Dim lines As String() = RunChild(run(0))
            Check(lines.Where(Function(l) l.StartsWith("MSG ")).SequenceEqual({"MSG " & run(1)}), run(0) & ": " & String.Join("|", lines))
            Check(Not lines.Contains("END"), run(0) & " ended the program")
        Next
    End Sub

    ' The box shows the stored value; closing saves it and updates the menu.
    Public Sub AutoBackupSettingIsShownAndSaved()
        Dim lines As String() = RunChild("AutoBackupTurnedOff")
        Check(lines.Contains("CHECKED True"), "stored value shown")
        Check(lines.Contains("HKCU False "), "saved as False: " & String.Join("|", lines))
        Check(lines.Any(Function(l) l.StartsWith("MENU 無効 ") AndAlso l.Length > "MENU 無効 ".Length), "menu text and error mark: " & String.Join("|", lines))
    End Sub

    ' T2oupload ends silently when automatic backup is off, also with old HKLM settings
    ' that have it on.
    Public Sub UploaderExitsSilentlyWhenAutoBackupOff()
        For Each scenario As String In {"UploaderWithAutoBackupOff", "UploaderWithOldAndCurrentSettings"}
            Dim lines As String() = RunChild(scenario)
            Check(Not lines.Any(Function(l) l.StartsWith("MSG ")), scenario & " no message: " & String.Join("|", lines))
            Check(Not lines.Contains("END"), scenario & " ended by itself")
            Check(lines.Contains("HKCU False " & Scenarios.WrongKey), scenario & " setting kept: " & String.Join("|", lines))
        Next
    End Sub

End Module
