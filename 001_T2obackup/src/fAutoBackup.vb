' Lets the user switch automatic backup on or off, keeping the choice in the current user's
' registry. Load reads the saved flag into the checkbox; closing writes it back and updates the
' owner fMenu's status box, info label and error icon. The owner and this dialog swap screen
' positions.
Imports Microsoft.Win32

Public Class fAutoBackup

    Private Sub fAutoBackup_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim RegKey As RegistryKey

        Dim AutoBackup As Boolean
        Try
            'レジストリキーを開く
            RegKey = Registry.CurrentUser.OpenSubKey("Software\Norrador\T2obackup", False)
            ' A missing key or value, or unparsable text, throws here and the Catch leaves backup
            ' off.
            AutoBackup = Boolean.Parse(RegKey.GetValue("AutoBackup").ToString)
            RegKey.Close()
        Catch ex As Exception
            AutoBackup = False
        End Try

        chkAutoBackup.Checked = AutoBackup

        ' Requires the form to be shown with an Owner.
        Me.Location = Me.Owner.Location

    End Sub

    Private Sub fAutoBackup_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

        'レジストリに書き込む
        Dim RegKey As RegistryKey = Registry.CurrentUser.CreateSubKey("Software\Norrador\T2obackup")
        ' Saved as "True" or "False" text, which Boolean.Parse reads back on load.
        RegKey.SetValue("AutoBackup", chkAutoBackup.Checked.ToString)
        RegKey.Close()

        ' Assumes the owner is an fMenu.
        Dim pfMenu As fMenu = Me.Owner
        '親ウィンドウに表示設定
        If chkAutoBackup.Checked = True Then
            pfMenu.tbxAutoBackup.Text = "有効"
            pfMenu.lblBackupInfo.Visible = False
            pfMenu.ErrorProvider1.Clear()
        Else
            pfMenu.tbxAutoBackup.Text = "無効"
            pfMenu.lblBackupInfo.Visible = True
            pfMenu.ErrorProvider1.SetError(pfMenu.tbxAutoBackup, pfMenu.lblBackupInfo.Text)
        End If

        Me.Owner.Location = Me.Location
        Me.Owner.Show()
        Me.Owner.Refresh()

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub lnkHomePage_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkHomePage.LinkClicked
        ' The link target comes from the label's Tag.
        Process.Start(Me.lnkHomePage.Tag.ToString)
    End Sub

End Class
