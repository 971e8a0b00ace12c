Namespace My
    Partial Friend Class MyApplication
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.VMXR_updater.Form1
        End Sub
    End Class
End Namespace
