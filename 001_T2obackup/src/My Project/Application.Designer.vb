Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            ' Mono finalizes undisposed forms at Environment.Exit after GDI+ has shut down, failing the exit.
            AddHandler AppDomain.CurrentDomain.ProcessExit,
                Sub()
                    For Each openForm As Form In OpenForms
                        GC.SuppressFinalize(openForm)
                        For Each ownedForm As Form In openForm.OwnedForms
                            GC.SuppressFinalize(ownedForm)
                        Next
                    Next
                End Sub
            Me.MainForm = Global.T2obackup.fMenu
        End Sub

    End Class

End Namespace
