Namespace My
    Partial Friend Class MyApplication
        ' The main window is the form's default instance, which the other forms reach as My.Forms.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.FS_Installer.FS_Installer
        End Sub
    End Class
End Namespace
