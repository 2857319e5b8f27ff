Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.WhazzupDownloader.frmDownloader
        End Sub

    End Class

End Namespace
