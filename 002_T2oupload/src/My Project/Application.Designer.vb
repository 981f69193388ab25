Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.T2oupload.fUploading
        End Sub

    End Class

End Namespace
