Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.bootloader.FirmwareUpdater
        End Sub
    End Class
End Namespace
