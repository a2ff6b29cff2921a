Imports System.Net
Imports Microsoft.Win32
Imports Installer = FS_Installer.FS_Installer

''' <summary>
''' FS Installer's jobs, each run through the installer window as the program shows it, with a copy
''' of the archive (the working directory) against a copy of the simulator stand-in.
''' </summary>
Public Class InstallerTests
    Implements IDisposable

    ''' <summary>
    ''' These keys sit under HKEY_CURRENT_USER: the constructor writes the simulator paths under the
    ''' "9.0" and "10.0" subkeys of KEY_FS, some tests add empty or one-value subkeys under
    ''' KEY_UNINSTALL, and Dispose removes the whole Software\Microsoft tree so each test starts
    ''' without them.
    ''' </summary>
    Private Const KEY_FS As String = "Software\Microsoft\Microsoft Games\Flight Simulator\"
    Private Const KEY_UNINSTALL As String = "Software\Microsoft\Windows\CurrentVersion\Uninstall\"
    ''' <summary>
    ''' BaseDirectory ends with a separator, so it is trimmed to give a bare folder path; Dispose
    ''' restores this path as the working directory.
    ''' </summary>
    Private ReadOnly sBin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temporary simulator
    ''' and archive folders; parallelization is disabled for the assembly, so the working directory,
    ''' environment variable and registry keys each test changes are not used by two tests at once.
    ''' </summary>
    Private ReadOnly sSim As String = NewFolder()
    Private ReadOnly sArchive As String = NewFolder()
    ''' <summary>
    ''' The Answerer's timer starts here, so message boxes shown while the form opens are already
    ''' recorded and answered Yes.
    ''' </summary>
    Private ReadOnly answers As New Answerer
    ''' <summary>
    ''' Set by Open to the current installer window; Dispose disposes it.
    ''' </summary>
    Private form As Installer

    Public Sub New()
        ' The simulator tree is copied from stubs/FlightSim, four levels above the output folder,
        ' so each test may add or delete files in its own copy.
        CopyTree(Path.Combine(sBin, "..", "..", "..", "..", "stubs", "FlightSim"), sSim)
        ' Contents.txt lists the archive items, and Contents.txt itself is appended so the copy
        ' carries its own list; each entry is copied as a file when one of that name exists,
        ' otherwise as a whole folder, so an entry that is neither makes CopyDirectory throw.
        For Each sItem As String In File.ReadAllLines(Path.Combine(sBin, "Contents.txt")).Concat({"Contents.txt"})
            If File.Exists(Path.Combine(sBin, sItem)) Then File.Copy(Path.Combine(sBin, sItem), Path.Combine(sArchive, sItem)) Else CopyTree(Path.Combine(sBin, sItem), Path.Combine(sArchive, sItem))
        Next
        ' Under Mono the application-data folder follows XDG_CONFIG_HOME, so this places the FSX
        ' scenery library at config/Microsoft/FSX inside the simulator copy, where SceneryCfg
        ' reads it.
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(sSim, "config"))
        Directory.CreateDirectory(Path.Combine(sSim, "config", "Microsoft", "FSX"))
        ' The FSX library starts as a copy of the simulator root's scenery.cfg, which the FS9
        ' tests read; after this the two files change independently.
        File.Copy(Path.Combine(sSim, "scenery.cfg"), Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg"))
        ' FS9's "EXE Path" ends with a backslash and FSX's "SetupPath" does not; the test of the
        ' simulator folder expects both to appear as plain sSim in tbPath_FS.
        Registry.CurrentUser.CreateSubKey(KEY_FS & "9.0").SetValue("EXE Path", sSim & "\")
        Registry.CurrentUser.CreateSubKey(KEY_FS & "10.0").SetValue("SetupPath", sSim)
        ' The tests open "Config.dat" and "Contents.txt" by relative name, so this makes those
        ' reads and writes act on the archive copy.
        Environment.CurrentDirectory = sArchive
    End Sub

    ''' <summary>
    ''' The form goes first, while the timer can still answer any box its disposal shows;
    ''' DeleteSubKeyTree with False does not throw when the tree is already gone.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing Then form.Dispose()
        answers.Dispose()
        Registry.CurrentUser.DeleteSubKeyTree("Software\Microsoft", False)
        Environment.CurrentDirectory = sBin
    End Sub

    ''' <summary>
    ''' Shows the installer with the archive copy as its archive folder (the program takes its own
    ''' folder, which here is the test runner's).
    ''' </summary>
    Private Function Open() As Installer
        ' VB's My.Forms hands back a new default instance once the previous one is disposed, so
        ' each Open after a disposal builds a fresh window that reads Config.dat again.
        form = Global.FS_Installer.My.MyProject.Forms.FS_Installer
        form.Show()
        ' Both waits pump the message loop; the second always returns False and just gives timers
        ' run at start-up 0.3 seconds to fire.
        WaitFor(Function() form.Visible)
        WaitFor(Function() False, 0.3)              ' the start-up timer (update check) has run
        ' Set after start-up, so later steps such as an install take their files from the archive
        ' copy, while checks done during start-up are not repeated.
        SetField(form, "sFolder_Archive", sArchive & "\")
        Return form
    End Function

    ''' <summary>
    ''' Used after editing Config.dat or to start a second job: disposing resets every choice and
    ''' lets Open build a new window.
    ''' </summary>
    Private Sub Reopen()
        form.Dispose()
        Open()
    End Sub

    ''' <summary>
    ''' Picks the simulator (under Mono the first click only ends the start-up pass, which Windows
    ''' raises itself) and New or Update.
    ''' </summary>
    Private Sub Choose(ByVal rbSim As RadioButton, ByVal rbMode As RadioButton)
        Click(rbSim)
        Click(rbSim)
        Click(rbMode)
    End Sub

    Private Sub AddConfig(ByVal sLine As String)
        ' The line is added at the end of Config.dat, after the keys already there, with the CRLF
        ' ending the other written files use.
        File.AppendAllText(Path.Combine(sArchive, "Config.dat"), sLine & vbCrLf)
    End Sub

    Private Sub MakeFile(ByVal sPath As String)
        ' Creates any missing parent folders; the file is left empty because the tests only look
        ' at names and presence.
        Directory.CreateDirectory(Path.GetDirectoryName(sPath))
        File.WriteAllText(sPath, "")
    End Sub

    Private Function Installed(ByVal sFile As String) As Boolean
        ' Checks the default install folder, "ZZTT V1" under Addon Scenery, which the FSX and FS9
        ' new installs are expected to use.
        Return File.Exists(Path.Combine(sSim, "Addon Scenery", "ZZTT V1", sFile))
    End Function

    Private Function SceneryCfg() As String
        Return File.ReadAllText(Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg"))
    End Function

    ''' <summary>
    ''' Setting Checked directly rather than through Click still raises CheckedChanged, so the
    ''' installer's aircraft handling runs once before Install.
    ''' </summary>
    Private Sub InstallFsx()
        Choose(form.rbFSX, form.rbNew)
        TypeAndLeave(form.tbPath_AC, sSim & "\SimObjects\Airplanes")
        form.chkInstallACs.Checked = True
        Click(form.btnInstall)
    End Sub

    <Fact>
    Public Sub I1_Start_LaysOutTheWindowFromConfigDat()
        Open()
        ' Both texts come from the archive's Config.dat; no message box is expected on a normal
        ' start.
        Assert.Equal("ZZTT Installer - Version 1.13", form.Text)
        Assert.Equal("ZZTT V1 Version 1.0", form.lblAirport.Text)
        Assert.True(form.chkOptionalScenery_1.Visible And form.chkStaticAC_1.Visible And form.chkCustomAI_1.Visible)
        Assert.False(form.chkOptionalScenery_2.Visible)
        Assert.Equal({"Apron vehicles", "Parked Cessnas", "GA traffic"}, {form.chkOptionalScenery_1.Text, form.chkStaticAC_1.Text, form.chkCustomAI_1.Text})
        Assert.Empty(answers.Messages)
        ' The relative path is the archive copy; with SCENERY_1 replaced by NONE, the
        ' static-aircraft box is expected to be centred, e.g. a client width of 400 and a box
        ' width of 120 give Left = (400 - 120) \ 2 = 140.
        File.WriteAllText("Config.dat", File.ReadAllText("Config.dat").Replace("SCENERY_1", "NONE"))
        Reopen()
        Assert.Equal((form.ClientSize.Width - form.chkStaticAC_1.Width) \ 2, form.chkStaticAC_1.Left)
    End Sub

    <Fact>
    Public Sub I1_MissingArchiveItem_IsNamed()
        ' EULA.txt is listed in Contents.txt, so removing it must make start-up name it in the
        ' missing-item message.
        File.Delete(Path.Combine(sArchive, "EULA.txt"))
        Open()
        Assert.True(answers.Saw("One or more items, including ""EULA.txt"" is missing from the installation archive."))
    End Sub

    <Fact>
    Public Sub I1_NoConfigDat_ShowsMessageAndEnds()
        ' The folder holds Contents.txt but no Config.dat; the program ends after its message, so
        ' it runs in a child process and the check is made on the "MSG: " lines Host prints.
        Dim sFolder As String = NewFolder()
        File.Copy(Path.Combine(sArchive, "Contents.txt"), Path.Combine(sFolder, "Contents.txt"))
        Dim sOut As String = RunChild(sFolder, "FSInstaller.exe")
        Assert.Contains("MSG: Unable to read file ""Config.dat"" or file is invalid.", sOut)
    End Sub

    <Fact>
    Public Sub I2_UpdateCheck_ShowsOnlyANewerRelease()
        Dim nPort As Integer
        ' Binding to port 0 lets the system pick a free port, which is read and released so the
        ' HttpListener can take it.
        With New Sockets.TcpListener(IPAddress.Loopback, 0)
            .Start()
            nPort = DirectCast(.LocalEndpoint, IPEndPoint).Port
            .Stop()
        End With
        Dim listener As New HttpListener
        listener.Prefixes.Add("http://127.0.0.1:" & nPort & "/")
        listener.Start()
        Dim sConfig As String = File.ReadAllText("Config.dat")
        Try
            ' Three rounds: a served release of "1.1" must bring up the message and "1.0" must
            ' not; for "" SERVER points at nPort + 1, where this listener is not, so no request
            ' reaches it and bServed stays False.
            For Each sServed As String In {"1.1", "1.0", ""}
                ' Each round starts from the unchanged sConfig, so the URL is inserted only once
                ' after "SERVER =".
                File.WriteAllText("Config.dat", sConfig.Replace("SERVER =", "SERVER = http://127.0.0.1:" & If(sServed = "", nPort + 1, nPort) & "/version.txt"))
                Dim bServed As Boolean = False
                ' Each round registers a callback for exactly one request, so the request made by
                ' that round's start-up is the one it answers.
                listener.BeginGetContext(Sub(ar)
                                             With listener.EndGetContext(ar).Response
                                                 ' The reply uses the same "KEY = value" lines as
                                                 ' Config.dat.
                                                 Dim data As Byte() = Text.Encoding.ASCII.GetBytes("APP_NAME = ZZTT" & vbCrLf & "RELEASE = " & sServed & vbCrLf)
                                                 .OutputStream.Write(data, 0, data.Length)
                                                 .Close()
                                             End With
                                             ' Set on the listener's callback thread; it is read
                                             ' only after WaitFor has run out or succeeded.
                                             bServed = True
                                         End Sub, Nothing)
                answers.Messages.Clear()
                ' Reopening runs the start-up update check again against the rewritten Config.dat.
                If form Is Nothing Then Open() Else Reopen()
                ' For "1.0" and "" the message never comes, so WaitFor uses the whole 5 seconds
                ' and returns False.
                Dim bShown As Boolean = WaitFor(Function() answers.Saw("Release 1.1 of ZZTT V1 is available from http://127.0.0.1"), 5)
                        Assert.True(bShown = (sServed = "1.1"), sServed & ": " & String.Join("|", answers.Messages))
                ' E.g. "1.1" expects bServed True, "" expects False.
                Assert.Equal(sServed <> "", bServed)
            Next
        Finally
            ' Closing in Finally frees the port even when an assertion fails.
            listener.Close()
        End Try
    End Sub

    <Fact>
    Public Sub I3_SimFolder_FromRegistryOrTyped_IsChecked()
        Open()
        Choose(form.rbFS9, form.rbNew)
        ' The FS9 path comes from the registry value written by the constructor, without its
        ' trailing backslash.
        Assert.Equal(sSim, form.tbPath_FS.Text)
        Assert.Equal(sSim & "\Addon Scenery\ZZTT V1", form.tbPath_Install.Text)
        Click(form.rbFSX)
        Click(form.rbNew)
        ' A folder the installer does not take as the FSX folder is refused with a message and the
        ' box is emptied; the simulator root itself is then accepted with no further box, which
        ' Assert.Single confirms.
        TypeAndLeave(form.tbPath_FS, sSim & "\Addon Scenery")
        Assert.True(answers.Saw("The selected folder does not contain FSX."))
        Assert.Equal("", form.tbPath_FS.Text)
        TypeAndLeave(form.tbPath_FS, sSim)
        Assert.Equal(sSim, form.tbPath_FS.Text)
        Assert.Single(answers.Messages)
        ' With FS9 chosen the same folder is refused with the FS9 message.
        Click(form.rbFS9)
        TypeAndLeave(form.tbPath_FS, sSim & "\Addon Scenery")
        Assert.True(answers.Saw("The selected folder does not contain FS9."))
    End Sub

    <Fact>
    Public Sub I3_Update_FindsTheInstalledCopyByItsKeyFile_AndAsksWhenThereAreSeveral()
        ' Two copies each hold the key file, so Update finds more than one instance and asks which
        ' to overwrite.
        For Each sCopy As String In {"Copy A", "Copy B"}
            MakeFile(sSim & "/Addon Scenery/" & sCopy & "/ZZTT/scenery/ADE_ZZTT_01.bgl")
        Next
        Open()
        Choose(form.rbFSX, form.rbUpdate)
        Assert.True(answers.Saw("More than one instance of ZZTT for FSX found in """ & sSim & "\Addon Scenery"".  Do you wish to overwrite ""Copy "))
        Dim sOffered As String = answers.Messages.Last()
        ' The offered copy's letter is third from the end of the message, e.g. a message ending
        ' `Copy B"?` gives "B"; the default Yes accepts it as the install folder.
        Assert.Equal(sSim & "\Addon Scenery\Copy " & sOffered(sOffered.Length - 3), form.tbPath_Install.Text)
        Assert.True(form.btnInstall.Enabled)
    End Sub

    <Fact>
    Public Sub I3_AddOnsAreDetected_SoTheirCompatibilityIsNotQuestioned()
        ' Each file or folder marks one add-on by name, and the two uninstall subkeys below mark
        ' the Ultimate Terrain versions; none of them needs contents.
        MakeFile(sSim & "/FSAddon/VancouverPlus/x.txt")
        MakeFile(sSim & "/Addon Scenery/BC Roads/scenery/BCARTERIAL1.BGL")
        MakeFile(sSim & "/Addon Scenery/EVI/scenery/EVI04_VTP.bgl")
        MakeFile(sSim & "/ORBX/FTX_NA/x.txt")
        Registry.CurrentUser.CreateSubKey(KEY_UNINSTALL & "Ultimate Terrain - Canada & Alaska")
        Registry.CurrentUser.CreateSubKey(KEY_UNINSTALL & "Ultimate Terrain X - Canada")
        Open()
        Choose(form.rbFS9, form.rbNew)
        Click(form.rbCompatibility_Multiple)
        ' With the markers present, ticking a box must not ask whether the add-on is missing; the
        ' empty message list at the end confirms no box was shown for either simulator.
        For Each chk As CheckBox In {form.chkUT, form.chkVanPlus, form.chkBCRoads, form.chkEVI}
            Click(chk)
            Assert.True(chk.Checked, chk.Name)
        Next
        Click(form.rbFSX)
        Click(form.rbNew)
        Click(form.rbCompatibility_Multiple)
        For Each chk As CheckBox In {form.chkUT, form.chkPNW, form.chkVanPlus}
            Click(chk)
            Assert.True(chk.Checked, chk.Name)
        Next
        Assert.Empty(answers.Messages)
    End Sub

    <Fact>
    Public Sub I4_InstallFolder_RefusesTheSimFolders_AndAsksAboutAFolderInUse()
        Open()
        Choose(form.rbFSX, form.rbNew)
        ' The simulator root, Addon Scenery and Scenery must each be refused with the same message
        ' and the box emptied, giving exactly three messages.
        For Each sFolder As String In {sSim, sSim & "\Addon Scenery", sSim & "\Scenery"}
            TypeAndLeave(form.tbPath_Install, sFolder)
            Assert.Equal("", form.tbPath_Install.Text)
        Next
        Assert.Equal(3, answers.Messages.Where(Function(s) s = "You may not install ZZTT V1 in this folder").Count)
        MakeFile(sSim & "/Addon Scenery/Other/x.bgl")
        ' Answerer reads Answer on each tick, so this Cancel applies to the next box, the question
        ' about the non-empty folder, and the box is expected to clear.
        answers.Answer = Function(s) DialogResult.Cancel
        TypeAndLeave(form.tbPath_Install, sSim & "\Addon Scenery\Other")
        Assert.True(answers.Saw("Specified folder is not empty.  Continue?"))
        Assert.Equal("", form.tbPath_Install.Text)

        answers.Answer = Function(s) DialogResult.Yes
        ' In Update mode a folder named scenery directly under Addon Scenery is refused, while
        ' Other is accepted and stored only as the FSX install path.
        Click(form.rbUpdate)
        TypeAndLeave(form.tbPath_Install, sSim & "\Addon Scenery\scenery")
        Assert.True(answers.Saw("ZZTT must be installed in a separate folder in Addon Scenery."))
        Assert.Equal("", form.tbPath_Install.Text)
        TypeAndLeave(form.tbPath_Install, sSim & "\Addon Scenery\Other")
        Assert.Equal({sSim & "\Addon Scenery\Other", ""}, {GetField(form, "sPath_Install_FSX"), GetField(form, "sPath_Install_FS9")})
    End Sub

    <Fact>
    Public Sub I4_AircraftFolder_IsOfferedForCreation_AndInstalledAircraftWarnedOfOnce()
        Open()
        Choose(form.rbFSX, form.rbNew)
        ' The default Yes answers the creation question, so the folder is expected to exist
        ' afterwards.
        TypeAndLeave(form.tbPath_AC, sSim & "\Planes")
        Assert.True(answers.Saw("The specified aircraft folder does not exist.  Should it be created?"))
        Assert.True(Directory.Exists(Path.Combine(sSim, "Planes")))
        ' A Beaver folder is the aircraft the install copies, so ticking the box twice must warn
        ' only on the first tick; the message text keeps its double space.
        Directory.CreateDirectory(Path.Combine(sSim, "Planes", "Beaver"))
        For i As Integer = 1 To 2
            form.chkInstallACs.Checked = False
            form.chkInstallACs.Checked = True
        Next
        Assert.Equal(1, answers.Messages.Where(Function(s) s.StartsWith("One or more  of the aircraft included in ZZTT(V1) is already installed.")).Count)
    End Sub

    <Fact>
    Public Sub I5_Compatibility_SingleOrMultiple_AndNoToNotFoundUnticks()
        AddConfig("COMPATIBLE_WITH = Vic+")
        Open()
        Choose(form.rbFS9, form.rbNew)
        Assert.True(form.gbCompatibility_Addons.Visible)
        Assert.False(form.chkUT.Visible)
        Click(form.rbCompatibility_Multiple)
        Assert.False(form.gbCompatibility_Addons.Visible)
        Assert.True(form.chkUT.Visible And form.chkVanPlus.Visible And form.chkEVI.Visible)
        Assert.False(form.chkVicPlus.Visible)
        ' Only the EVI question is answered Yes; a No is expected to untick the box, which the
        ' checked states below confirm.
        answers.Answer = Function(s) If(s.StartsWith("EVI Shorelines"), DialogResult.Yes, DialogResult.No)
        For Each chk As CheckBox In {form.chkUT, form.chkVanPlus, form.chkBCRoads, form.chkEVI}
            Click(chk)
        Next
        ' Each message is cut before its fixed suffix to give the add-on's name; a message without
        ' the suffix makes IndexOf return -1 and Substring throw.
        Assert.Equal({"Ultimate Terrain", "Vancouver+", "BC Roads", "EVI Shorelines"}, answers.Messages.Select(Function(s) s.Substring(0, s.IndexOf(" not found. (It may be in a non-standard location.)"))))
        Assert.Equal({False, False, False, True}, {form.chkUT.Checked, form.chkVanPlus.Checked, form.chkBCRoads.Checked, form.chkEVI.Checked})
        Assert.True(form.btnInstall.Enabled)
    End Sub

    <Fact>
    Public Sub I6_FsxNewInstall_CopiesFilesAndAddsLibraryEntry()
        Open()
        Choose(form.rbFSX, form.rbNew)
        Assert.Equal(sSim & "\Addon Scenery\ZZTT V1", form.tbPath_Install.Text)
        TypeAndLeave(form.tbPath_AC, sSim & "\SimObjects\Airplanes")
        form.chkInstallACs.Checked = True
        Click(form.btnInstall)
        Assert.True(answers.Saw("ZZTT V1 for FSX has been installed succesfully."), String.Join("|", answers.Messages))
        For Each sFile As String In {"ZZTT/scenery/ADE_ZZTT_01.bgl", "ZZTT/scenery/Vehicles_FSX.bgl", "ZZTT/scenery/Static_Cessnas.bgl",
                                     "ZZTT/scenery/traffic_ZZTT_FSX.bgl", "ZZTT/texture/ZZTT_ground.bmp", "ZZTT/scenery/ZZTT_Default.bgl",
                                     "Compatibility Files/UT/scenery/ZZTT_UT.bgl", "EULA.txt", "ZZTT V1 User Manual.pdf"}
            Assert.True(Installed(sFile), sFile)
        Next
        ' The elevation file goes into the simulator's own Scenery/World folder rather than the
        ' install folder.
        Assert.True(File.Exists(Path.Combine(sSim, "Scenery", "World", "scenery", "ElevAdjust_ZZTT_FSX.bgl")))
        Assert.True(File.Exists(Path.Combine(sSim, "SimObjects", "Airplanes", "Beaver", "aircraft.cfg")))
        ' The new library entry is expected as Area.002 after the entry already in the copied
        ' scenery.cfg, and the old file is kept as scenery.cfg.bak.
        Assert.Contains("[Area.002]" & vbCrLf & "Title=ZZTT V1" & vbCrLf & "Local=Addon Scenery\ZZTT V1\ZZTT" & vbCrLf & "Active=TRUE", SceneryCfg())
        Assert.True(File.Exists(Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg.bak")))

        Reopen()
        Choose(form.rbFSX, form.rbNew)
        ' Installing to a path below fsx.exe must fail with a message naming that path.
        TypeAndLeave(form.tbPath_Install, sSim & "\fsx.exe\ZZTT")
        Click(form.btnInstall)
        Assert.True(answers.Saw("Unable to access """ & sSim & "\fsx.exe\ZZTT"" or one of its sub-folders."), String.Join("|", answers.Messages))
    End Sub

    <Fact>
    Public Sub I6_Fs9Install_DisablesUntickedScenery_UnzipsZipEntry_AndUsesMultipleCompatibility()
        ' SCENERY_2's value is a zip file, and CUSTOM_LIGHTS turns on the light choice.
        AddConfig("SCENERY_2 = Docks | Docks.zip")
        AddConfig("CUSTOM_LIGHTS = True")
        ' The archive holds the custom lights disabled by a .xxx suffix and the stock lights
        ' enabled; choosing custom lights is expected to swap the two.
        MakeFile(Path.Combine(sArchive, "FS9", "ZZTT", "scenery", "ADE_ZZTT_Custom_Lights.bgl.xxx"))
        MakeFile(Path.Combine(sArchive, "FS9", "ZZTT", "scenery", "ADE_ZZTT_Stock_Lights.bgl"))
        ' The zip, built with DotNetZip, holds scenery/Docks.bgl, which the install is expected to
        ' unpack into the ZZTT folder.
        Using zip As New Ionic.Zip.ZipFile
            zip.AddEntry("scenery/Docks.bgl", "")
            Directory.CreateDirectory(Path.Combine(sArchive, "FS9", "Optional Scenery"))
            zip.Save(Path.Combine(sArchive, "FS9", "Optional Scenery", "Docks.zip"))
        End Using
        Open()
        Choose(form.rbFS9, form.rbNew)
        ' Unticking the first optional scenery is expected to leave Vehicles_FS9.bgl installed
        ' only as its .xxx name.
        form.chkOptionalScenery_1.Checked = False
        form.rbLights_Custom.Checked = True
        Click(form.rbCompatibility_Multiple)
        Click(form.chkUT)
        Click(form.btnInstall)
        Assert.True(answers.Saw("ZZTT V1 for FS9 has been installed succesfully."), String.Join("|", answers.Messages))
        Assert.True(Installed("ZZTT/scenery/Vehicles_FS9.bgl.xxx"), String.Join("|", answers.Messages))
        Assert.False(Installed("ZZTT/scenery/Vehicles_FS9.bgl"))
        Assert.True(Installed("ZZTT/scenery/Docks.bgl"))
        Assert.True(Installed("ZZTT Landclass/scenery/ZZTT_LC.bgl"))
        Assert.True(Installed("ZZTT/scenery/ADE_ZZTT_Custom_Lights.bgl") And Installed("ZZTT/scenery/ADE_ZZTT_Stock_Lights.bgl.xxx"))
        Dim sCfg As String = File.ReadAllText(Path.Combine(sSim, "scenery.cfg"))
        ' The FS9 library is expected to get an active Default compatibility entry, a UT entry
        ' that is inactive, and the main entry as Area.004.
        Assert.Contains("Title=Enable for Default - ZZTT V1" & vbCrLf & "Local=Addon Scenery\ZZTT V1\Compatibility Files\Default" & vbCrLf & "Active=TRUE", sCfg)
        Assert.Contains("Title=Enable for UT - ZZTT V1" & vbCrLf & "Local=Addon Scenery\ZZTT V1\Compatibility Files\UT" & vbCrLf & "Active=FALSE", sCfg)
        Assert.Contains("[Area.004]" & vbCrLf & "Title=ZZTT V1" & vbCrLf & "Local=Addon Scenery\ZZTT V1\ZZTT", sCfg)
    End Sub

    <Fact>
    Public Sub I6_Update_ReplacesTheEarlierCopy_AndAFailureRestoresIt()
        Open()
        InstallFsx()
        ' Old.bgl must be gone after the update, while traffic_Mine.bgl, a traffic_ file, is
        ' expected to survive it.
        MakeFile(sSim & "/Addon Scenery/ZZTT V1/ZZTT/scenery/Old.bgl")
        MakeFile(sSim & "/Addon Scenery/ZZTT V1/ZZTT/scenery/traffic_Mine.bgl")
        Reopen()
        Choose(form.rbFSX, form.rbUpdate)
        Assert.Equal(sSim & "\Addon Scenery\ZZTT V1", form.tbPath_Install.Text)
        Click(form.btnInstall)
        Assert.True(answers.Saw("ZZTT V1 for FSX has been installed succesfully."))
        Assert.False(Installed("ZZTT/scenery/Old.bgl"))
        Assert.True(Installed("ZZTT/scenery/ADE_ZZTT_01.bgl"))
        Assert.True(Installed("ZZTT/scenery/traffic_Mine.bgl"))

        ' A folder where an unticked scenery file must be renamed to makes the install fail partway.
        MakeFile(sSim & "/Addon Scenery/ZZTT V1/ZZTT/scenery/Old.bgl")
        ' A folder named like the renamed file blocks that rename, so the install fails partway;
        ' the earlier copy, including Old.bgl, must come back and ZZTTInstall_bak must not remain.
        Directory.CreateDirectory(Path.Combine(sArchive, "FSX", "ZZTT", "scenery", "Vehicles_FSX.bgl.xxx"))
        Reopen()
        Choose(form.rbFSX, form.rbUpdate)
        form.chkOptionalScenery_1.Checked = False
        Click(form.btnInstall)
        Assert.True(answers.Saw("The previous version of ZZTT has been restored."))
        Assert.True(Installed("ZZTT/scenery/Old.bgl"))
        Assert.False(Directory.Exists(Path.Combine(sSim, "Addon Scenery", "ZZTT V1", "ZZTTInstall_bak")))
    End Sub

    <Fact>
    Public Sub I7_Cyyj_UpdatesVictoriaPlus_ThenAStandaloneInstallRemovesItFromVictoriaPlus()
        ' A smaller CYYJ archive: Contents.txt lists only Config.dat, so start-up finds every
        ' listed item.
        File.WriteAllText("Config.dat", "APP_NAME = CYYJ" & vbCrLf & "VERSION = 2011" & vbCrLf & "RELEASE = 1.0" & vbCrLf)
        File.WriteAllText("Contents.txt", "Config.dat" & vbCrLf)
        For Each sFile As String In {"CYYJ 2011 User Manual.pdf", "FSX/CYYJ/scenery/ADE_CYYJ_Custom.bgl", "FSX/CYYJ/texture/Apron.dds",
                                     "FSX/Compatibility Files/Enable for VicPlus_FSX_wo_CYYJ/scenery/Fence.bgl", "VicPlus FSX Updates/Facility_CYWH.BGL",
                                     "VicPlus FSX Updates/CCGS_Laurier_(Shoal Pt)_FSX.BGL", "VIVA Base/scenery/scenery_FSX/CYYJ-Viva.bgl",
                                     "AI/Aircraft/VFC-Freeware-C172/C172/aircraft.cfg", "AI/VFC-Freeware-C172/C172/aircraft.cfg"}
            MakeFile(Path.Combine(sArchive, sFile))
        Next
        ' An existing Victoria+ install already holding ADE_CYYJ_Custom.bgl, located through the
        ' uninstall key's InstallLocation.
        Dim sVicPlus As String = sSim & "/FSAddon/VictoriaPlus/VicPlus Higher Priority/scenery/"
        MakeFile(sVicPlus & "ADE_CYYJ_Custom.bgl")
        Registry.CurrentUser.CreateSubKey(KEY_UNINSTALL & "VicPlusFSX_is1").SetValue("InstallLocation", sSim & "\")

        Open()
        Choose(form.rbFSX, form.rbUpdate_VicPlus)
        ' The install folder is expected to be the FSAddon\VictoriaPlus folder under that
        ' location.
        Assert.Equal(sSim & "\FSAddon\VictoriaPlus", form.tbPath_Install.Text)
        TypeAndLeave(form.tbPath_VIVA, sSim & "\Addon Scenery\VIVA")
        form.chkVIVA.Checked = True
        Click(form.btnInstall)
        Assert.True(answers.Saw("Vic+ for FSX has been updated to CYYJ 2011."), String.Join("|", answers.Messages))
        For Each sFile As String In {"ADE_CYYJ_Custom.bgl", "Fence.bgl", "Facility_CYWH.BGL"}
            Assert.True(File.Exists(sVicPlus & sFile), sFile)
        Next
        Assert.True(File.Exists(sSim & "/Addon Scenery/VIVA/scenery/CYYJ-Viva.bgl"))

        ' A second job on the same system: the new standalone install is expected to take CYYJ out
        ' of Victoria+ while leaving its other files, such as the CCGS file.
        Reopen()
        answers.Messages.Clear()
        Choose(form.rbFSX, form.rbNew)
        Assert.True(answers.Saw("Victoria+ FSX Ver. 7 - which may be updated to CYYJ (2011) - appears to be installed on this system."))
        Click(form.btnInstall)
        Assert.True(answers.Saw("CYYJ deleted from Victoria+ FSX"), String.Join("|", answers.Messages))
        Assert.True(File.Exists(sSim & "/Addon Scenery/CYYJ 2011/CYYJ/scenery/ADE_CYYJ_Custom.bgl"))
        Assert.False(File.Exists(sVicPlus & "ADE_CYYJ_Custom.bgl"))
        Assert.True(File.Exists(sVicPlus & "CCGS_Laurier_(Shoal Pt)_FSX.BGL"))
    End Sub

    <Fact>
    Public Sub SceneryLibrary_AddsNumberedEntries_FindsThemRelativeToTheSim_AndDeletesThem()
        Open()
        Choose(form.rbFSX, form.rbNew)
        ' Calls SceneryLibrary with the local path, the create flag, "Title " plus the last path
        ' element, the delete flag and True; it returns 1 when an entry is found, made or deleted,
        ' 0 when none matches, and -1 for an empty path.
        Dim Library = Function(sLocal As String, bCreate As Boolean, bDelete As Boolean) CInt(Invoke(form, "SceneryLibrary", sLocal, bCreate, "Title " & form.GetLastPathElement(sLocal), bDelete, True))
        Dim sA As String = sSim & "\Addon Scenery\A"
        Assert.Equal(0, Library(sA, False, False))
        Assert.Equal(1, Library(sA, True, False))
        Assert.Equal(1, Library(sSim & "\Addon Scenery\B", True, False))
        Assert.Equal(1, Library(sA, False, False))
        ' A subfolder of a listed folder does not count as a match.
        Assert.Equal(0, Library(sA & "\Sub", False, False))
        Assert.Contains("[Area.002]" & vbCrLf & "Title=Title A" & vbCrLf & "Local=Addon Scenery\A" & vbCrLf & "Active=TRUE" & vbCrLf & "Required=FALSE" & vbCrLf & "Layer=2", SceneryCfg())
        Assert.Contains("[Area.003]" & vbCrLf & "Title=Title B" & vbCrLf & "Local=Addon Scenery\B", SceneryCfg())
        ' After deletion the original Area.001 remains and B keeps its entry.
        Assert.Equal(1, Library(sA, False, True))
        Assert.DoesNotContain("Title A", SceneryCfg())
        Assert.Contains("[Area.001]", SceneryCfg())
        Assert.Contains("Title=Title B", SceneryCfg())
        Assert.Equal(0, Library(sA, False, True))
        Assert.Equal(-1, Library("", True, False))
        ' With an empty library file, creation still writes an entry and returns 1.
        File.WriteAllText(Path.Combine(sSim, "config", "Microsoft", "FSX", "scenery.cfg"), "")
        Assert.Equal(1, Library(sA, True, False))
        Assert.Contains("Title=Title A", SceneryCfg())
    End Sub

    <Fact>
    Public Sub MoveFolder_MovesEachSubfolderUnderItsOwnName()
        Open()
        Dim sFrom As String = NewFolder(), sTo As String = NewFolder()
        MakeFile(sFrom & "/A/a.bgl")
        MakeFile(sFrom & "/B/b.bgl")
        MakeFile(sFrom & "/c.bgl")
        form.MoveFolder(sFrom, sTo)
        ' Paths are taken relative to sTo and sorted, so both subfolders and the loose file must
        ' arrive under their own names.
        Assert.Equal({"A/a.bgl", "B/b.bgl", "c.bgl"}, Directory.GetFiles(sTo, "*", SearchOption.AllDirectories).Select(Function(s) s.Substring(sTo.Length + 1)).OrderBy(Function(s) s))
    End Sub

    <Fact>
    Public Sub GetInstallerItem_SplitsLabelAndValue()
        Open()
        Dim chk As New CheckBox
        ' The text after "=" is split at the first "|": the part before becomes the box's text,
        ' the rest is returned, e.g. "Docks | Docks.zip | X" returns "Docks.zip | X"; without a
        ' "|" the value serves as both.
        Assert.Equal("apron.bgl", Invoke(form, "GetInstallerItem", "SCENERY_1 = North apron | apron.bgl", chk))
        Assert.Equal("North apron", chk.Text)
        Assert.Equal("Docks.zip | X", Invoke(form, "GetInstallerItem", "SCENERY_2 = Docks | Docks.zip | X", chk))
        Assert.Equal("Docks", chk.Text)
        Assert.Equal("Ferries", Invoke(form, "GetInstallerItem", "SCENERY_3=Ferries", chk))
        Assert.Equal("Ferries", chk.Text)
        Assert.Equal("", Invoke(form, "GetInstallerItem", "SERVER =", Nothing))
    End Sub

    <Fact>
    Public Sub IfForThisVersion_LimitsAnOptionToFs9OrFsx()
        Open()
        For Each bFSX As Boolean In {False, True}
            form.rbFSX.Checked = bFSX
            form.rbFS9.Checked = Not bFSX
            ' A "| X" suffix limits an option to FSX and "| 9" to FS9; no suffix fits both, and an
            ' empty value fits neither.
            Assert.Equal(bFSX, Invoke(form, "IfForThisVersion", "Docks | X"))
            Assert.Equal(Not bFSX, Invoke(form, "IfForThisVersion", "Docks | 9"))
            Assert.True(Invoke(form, "IfForThisVersion", "Docks"))
            Assert.False(Invoke(form, "IfForThisVersion", ""))
        Next
    End Sub

    <Fact>
    Public Sub OptionalItem_WildcardBgl_TakesTheSimVersionThenTheShortVersionThenNone()
        Open()
        Dim sScenery As String = NewFolder()
        SetField(form, "sFolder_Main_Scenery", sScenery)
        SetField(form, "sVer", "FSX")
        ' Each round adds one more candidate; since earlier candidates have already been renamed
        ' to .xxx, only the newest one is left to be disabled, and the final call with True must
        ' leave Lights.bgl enabled.
        For Each sName As String In {"Lights_FSX.bgl", "Lights_X.bgl", "Lights.bgl"}
            File.WriteAllText(Path.Combine(sScenery, sName), "")
            Assert.True(Invoke(form, "OptionalItem", "Lights*.bgl", False))
            Assert.True(File.Exists(Path.Combine(sScenery, sName & ".xxx")), sName)
        Next
        Invoke(form, "OptionalItem", "Lights*.bgl", True)
        Assert.True(File.Exists(Path.Combine(sScenery, "Lights.bgl")))
        Assert.False(Invoke(form, "OptionalItem", "", True))
    End Sub

    <Fact>
    Public Sub I8_CloseWithDeleteTemporaryFiles_DeletesTheArchiveItems()
        ' The child ticks chkDelTemp and closes the main window; no message may appear, and only
        ' the three files RunChild copied may remain in the archive folder.
        Dim sOut As String = RunChild(sArchive, "FSInstaller.exe", "check:chkDelTemp", "close")
        Assert.DoesNotContain("MSG:", sOut)
        Assert.Equal({"DotNetZip.dll", "FSInstaller.exe", "Tests.exe"}, Directory.GetFileSystemEntries(sArchive).Select(Function(s) Path.GetFileName(s)).OrderBy(Function(s) s))
    End Sub
End Class
