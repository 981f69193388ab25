Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.T2obackup.fMenu
        End Sub

    End Class

End Namespace
