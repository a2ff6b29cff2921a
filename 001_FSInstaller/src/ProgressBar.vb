''' <summary>
''' The progress window that the install shows, modeless, while its steps run on the UI thread.
''' </summary>
Public Class ProgressBar
    Inherits Form

    Friend WithEvents pbProgress As New System.Windows.Forms.ProgressBar
    Friend WithEvents lblProgress As New Label

    Public Sub New()
        FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.CenterScreen
        ClientSize = New Size(420, 70)
        lblProgress.SetBounds(10, 10, 400, 20)
        pbProgress.SetBounds(10, 36, 400, 22)
        Controls.Add(lblProgress)
        Controls.Add(pbProgress)
    End Sub

    Friend Sub NewProgressBar(ByVal nMax As Integer, ByVal sTitle As String, ByVal nStyle As ProgressBarStyle)
        Text = sTitle
        lblProgress.Text = ""
        pbProgress.Style = nStyle
        pbProgress.Maximum = nMax
        pbProgress.Value = 0
        Show()
        ' Show returns before the window paints, so pending messages are processed here to draw it
        ' before the caller's next step blocks the thread.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' -1 leaves the value or the maximum as it is.
    ''' </summary>
    Friend Sub UpdateProgressBar(ByVal nValue As Integer, ByVal nMax As Integer, ByVal sText As String)
        ' Maximum is set before Value, so the new value is clamped against the new maximum and not
        ' the old one.
        If nMax >= 0 Then pbProgress.Maximum = nMax
        ' Setting Value above Maximum throws, so it is clamped: value 12 with maximum 10 shows 10.
        If nValue >= 0 Then pbProgress.Value = Math.Min(nValue, pbProgress.Maximum)
        lblProgress.Text = sText
        Application.DoEvents()
    End Sub

    Friend Sub IncProgressBar(ByVal nStep As Integer)
        ' Steps past the end hold the bar full: value 9, maximum 10, step 3 gives 10.
        pbProgress.Value = Math.Min(pbProgress.Value + nStep, pbProgress.Maximum)
        Application.DoEvents()
    End Sub

    Friend Sub CloseProgressBar()
        ' Does nothing when the window is already hidden or closed.
        If Visible Then Close()
    End Sub
End Class
