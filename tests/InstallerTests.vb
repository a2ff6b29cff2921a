Imports Microsoft.Win32
Imports Installer = FS_Installer.FS_Installer

''' <summary>
''' FS Installer's jobs, each run through the installer window as the program shows it, in a copy
''' of the archive (the working directory) against a copy of the simulator stand-in.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    Private Const KEY_FS As String = "Software\Microsoft\Microsoft Games\Flight Simulator\"
    Private ReadOnly sBin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private ReadOnly sSim As String = NewFolder()
    Private ReadOnly sArchive As String = NewFolder()
    Private ReadOnly answers As New Answerer
    Private form As Installer

    Public Sub New()
        CopyTree(Path.Combine(sBin, "FlightSim"), sSim)
        For Each sItem As String In {"Config.dat", "Contents.txt", "EULA.txt", "ZZTT V1 User Manual.pdf", "AI", "FS9", "FSX", "Static Aircraft"}
            If File.Exists(Path.Combine(sBin, sItem)) Then File.Copy(Path.Combine(sBin, sItem), Path.Combine(sArchive, sItem)) Else CopyTree(Path.Combine(sBin, sItem), Path.Combine(sArchive, sItem))
        Next
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(sSim, "config"))
        Directory.CreateDirectory(Path.Combine(sSim, "config", "Microsoft", "FSX"))
        File.Copy(Path.Combine(sSim, "scenery.cfg"), Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg"))
        Registry.CurrentUser.CreateSubKey(KEY_FS & "9.0").SetValue("EXE Path", sSim & "\")
        Registry.CurrentUser.CreateSubKey(KEY_FS & "10.0").SetValue("SetupPath", sSim)
        Environment.CurrentDirectory = sArchive
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        answers.Dispose()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft", False)
        Environment.CurrentDirectory = sBin
    End Sub

    Private Function Open() As Installer
        form = Global.FS_Installer.My.MyProject.Forms.FS_Installer
        form.Show()
        WaitFor(Function() form.Visible)
        Return form
    End Function

    ''' <summary>
    ''' Picks the simulator (the first click only ends the start-up pass, as Windows' own click does)
    ''' and New or Update.
    ''' </summary>
    Private Sub Choose(ByVal rbSim As RadioButton, ByVal rbMode As RadioButton)
        Click(rbSim)
        Click(rbSim)
        Click(rbMode)
    End Sub

    Private Function SceneryCfg() As String
        Return File.ReadAllText(Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg"))
    End Function

    <Fact>
    Public Sub I6_FsxNewInstall_CopiesFilesAndAddsLibraryEntry()
        Open()
        Choose(form.rbFSX, form.rbNew)
        Dim sInstall As String = sSim & "\Addon Scenery\ZZTT V1"
        Assert.Equal(sInstall, form.tbPath_Install.Text)
        TypeAndLeave(form.tbPath_AC, sSim & "\SimObjects\Airplanes")
        form.chkInstallACs.Checked = True
        Click(form.btnInstall)
        Assert.True(answers.Saw("ZZTT V1 for FSX has been installed succesfully."), String.Join("|", answers.Messages))
        For Each sFile As String In {"ZZTT/scenery/ADE_ZZTT_01.bgl", "ZZTT/scenery/Vehicles_FSX.bgl", "ZZTT/scenery/Static_Cessnas.bgl",
                                     "ZZTT/scenery/traffic_ZZTT_FSX.bgl", "ZZTT/texture/ZZTT_ground.bmp", "ZZTT/scenery/ZZTT_Default.bgl",
                                     "Compatibility Files/UT/scenery/ZZTT_UT.bgl", "EULA.txt", "ZZTT V1 User Manual.pdf"}
            Assert.True(File.Exists(Path.Combine(sSim, "Addon Scenery", "ZZTT V1", sFile)), sFile)
        Next
        Assert.True(File.Exists(Path.Combine(sSim, "Scenery", "World", "scenery", "ElevAdjust_ZZTT_FSX.bgl")))
        Assert.True(File.Exists(Path.Combine(sSim, "SimObjects", "Airplanes", "Beaver", "aircraft.cfg")))
        Assert.Contains("[Area.002]" & vbCrLf & "Title=ZZTT V1" & vbCrLf & "Local=Addon Scenery\ZZTT V1\ZZTT" & vbCrLf & "Active=TRUE", SceneryCfg())
        Assert.True(File.Exists(Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg.bak")))
    End Sub
End Class
