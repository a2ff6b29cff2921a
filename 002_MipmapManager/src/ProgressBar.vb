''' <summary>
''' The progress window shown, modeless, while List Files or Process Textures runs on the UI thread.
''' Abort asks Process Textures to stop after the current file.
''' </summary>
Public Class ProgressBar
    Inherits Form

    ''' <summary>
    ''' Resets the bar to 0 out of nMax and shows the window modelessly; DoEvents lets it paint
    ''' before the caller's work takes the UI thread back.
    ''' </summary>
    Friend WithEvents pbProgress As New System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As New Label
    Friend WithEvents btnAbort As New Button

    Public Sub New()
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 100)
        lblProgress.SetBounds(10, 10, 400, 20)
        pbProgress.SetBounds(10, 36, 400, 22)
        btnAbort.SetBounds(170, 66, 80, 26)
        btnAbort.Text = "Abort"
        Controls.Add(lblProgress)
        Controls.Add(pbProgress)
        Controls.Add(btnAbort)
    End Sub

    Friend Sub NewProgressBar(ByVal nMax As Integer, ByVal sText As String)
        lblProgress.Text = sText
        pbProgress.Maximum = nMax
        pbProgress.Value = 0
        Show()
        Application.DoEvents()
    End Sub

    Friend Sub IncProgressBar(ByVal nStep As Integer)
        ' Clamped because WinForms throws when Value exceeds Maximum, so Value 9 with Maximum 10
        ' and nStep 3 gives 10. The DoEvents calls here and in NewProgressBar are where an Abort
        ' click gets handled while the work holds the UI thread.
        pbProgress.Value = Math.Min(pbProgress.Value + nStep, pbProgress.Maximum)
        Application.DoEvents()
    End Sub

    Friend Sub CloseProgressBar()
        If Visible Then Close()
    End Sub

    Private Sub btnAbort_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAbort.Click
        MipmapManager.bAbort = True
    End Sub
End Class
