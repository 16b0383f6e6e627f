Namespace My

    Partial Friend Class MyApplication

        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.BBloggerUpgrade.FormAutoDownload
        End Sub

    End Class

End Namespace
