''' <summary>
''' Checks in the background whether SERVER offers a newer release of the add-on. The text at
''' SERVER has Config.dat's form; its RELEASE is compared as text with Config.dat's RELEASE.
''' </summary>
Friend Module CheckForUpdate

    ''' <summary>
    ''' Returns at once. With bMsg False nothing is shown unless a newer release is found.
    ''' </summary>
    Friend Sub Start(ByVal bMsg As Boolean)
        If FS_Installer.SERVER = "" Then Return
        Dim objClient As New Net.WebClient
        AddHandler objClient.DownloadStringCompleted, Sub(sender, e) Report(e, bMsg)
        Try
            objClient.DownloadStringAsync(New Uri(FS_Installer.SERVER))
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to check for updates." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread, where the download was started.
    ''' </summary>
    Private Sub Report(ByVal e As Net.DownloadStringCompletedEventArgs, ByVal bMsg As Boolean)
        Dim sRelease As String = ""

        If e.Error IsNot Nothing Then
            If bMsg Then MsgBox("Unable to check for updates." & vbCrLf & vbCrLf & e.Error.Message)
            Return
        End If
        For Each sLine As String In Split(e.Result, vbCrLf)
            If sLine.StartsWith("RELEASE", StringComparison.OrdinalIgnoreCase) Then sRelease = (sLine & " ").Substring(sLine.IndexOf("=") + 1).Trim
        Next
        With FS_Installer
            If String.CompareOrdinal(sRelease, .RELEASE) > 0 Then
                MsgBox("Release " & sRelease & " of " & .AIRPORT & " " & .VERSION & " is available from " & .SERVER & "." & _
                    IIf(.REPORT_TO <> "", vbCrLf & vbCrLf & "Please report problems to " & .REPORT_TO & ".", ""))
            ElseIf bMsg Then
                MsgBox(.AIRPORT & " " & .VERSION & " release " & .RELEASE & " is current.")
            End If
        End With
    End Sub

End Module
