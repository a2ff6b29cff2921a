Namespace My
    Partial Friend Class MyApplication
        ' The main window is the form's default instance, which the progress window reaches.
        Protected Overrides Sub OnCreateMainForm()
            Me.MainForm = Global.Mipmap_Manager.MipmapManager
        End Sub
    End Class
End Namespace
