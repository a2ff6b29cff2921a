' Installs an airport scenery add-on into a chosen folder and, optionally, registers it in the
' flight simulator's Scenery Library. The click handlers on the compatibility options can clear a
' choice whose add-on was not detected, then refresh which controls are enabled. The Install
' button fills the shared form fields that hold the folder paths and probes write access.
' ConfirmInstall then asks the user to confirm and also sets pbMax, so it must run before the
' progress bar is created. Next come backing up and clearing the old install, copying the new
' files and rebuilding library entries; the Finally block restores the backup if a non-new install
' fails partway.
Imports System.IO
Imports Ionic.Zip

Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form


    ' - Handlers using both the checkbox AND radio buttons

    Private Sub chkVicPlus_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbVicPlus.Click, chkVicPlus.Click
        ' For FS9 only the FS9 Vic+ flag counts, while for FSX either the V7 or the V8 flag is
        ' enough. The clicked control is unchecked only when SkipCompatibility returns True. The
        ' same handler serves both the checkbox and the radio button.
        If (sVer = "FS9" And Not bInstalled_VicPlus_FS9) Or (sVer = "FSX" And Not (bInstalled_VicPlus_FSX_V7 Or bInstalled_VicPlus_FSX_V8)) Then
            'Vic+ selection not possible for this FS version
            If SkipCompatibility("Victoria+") Then
                ' The sender test picks which of the two paired controls to clear, so the other
                ' one is left as it is.
                If sender Is chkVicPlus And chkVicPlus.Checked Then
                    chkVicPlus.Checked = False
                ElseIf sender Is rbVicPlus And rbVicPlus.Checked Then
                    rbVicPlus.Checked = False
                End If
            End If
        End If
        ' Runs whether or not the choice was reverted, so dependent controls match the final
        ' state.
        HandleEnables()
    End Sub
    Private Sub chkBCRoads_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbBCRoads.Click, chkBCRoads.Click
        ' Same pattern as Vic+, but one detection flag covers every sim version.
        If Not bInstalled_BCRoads Then
            'BC Roads selection not possible
            If SkipCompatibility("BC Roads") Then
                If sender Is chkBCRoads And chkBCRoads.Checked Then
                    chkBCRoads.Checked = False
                ElseIf sender Is rbBCRoads And rbBCRoads.Checked Then
                    rbBCRoads.Checked = False
                End If
            End If
        End If
        HandleEnables()
    End Sub
    Private Sub chkEVIs_Clicked(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbEVI.Click, chkEVI.Click
        ' Same pattern as Vic+, gated on the single EVI detection flag.
        If Not bInstalled_EVI Then
            'EVI selection not possible
            If SkipCompatibility("EVI Shorelines") Then
                If sender Is chkEVI And chkEVI.Checked Then
                    chkEVI.Checked = False
                ElseIf sender Is rbEVI And rbEVI.Checked Then
                    rbEVI.Checked = False
                End If
            End If
        End If
        HandleEnables()
    End Sub

    ' - Handlers using either the radio buttons or checkboxes

    Private Sub chkOptions_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbAI_VFC_HTAI.CheckedChanged, chkAI_VFC.CheckedChanged
        ' chkAI_VFC.CheckedChanged is also wired to the next handler, so HandleEnables runs twice
        ' when that box changes.
        HandleEnables()
    End Sub
    Private Sub chkAI_VFC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkCustomAI_3.CheckedChanged, chkCustomAI_2.CheckedChanged, chkAI_VFC.CheckedChanged, chkStaticAC_1.CheckedChanged, chkCustomAI_6.CheckedChanged, chkCustomAI_5.CheckedChanged, chkCustomAI_4.CheckedChanged
        HandleEnables()
    End Sub
    Private Sub chkSL_Update_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkSL_Update.CheckedChanged
        ' Backup follows Update in both directions, so checking Update also turns on backup;
        ' ConfirmInstall asks again if the user then clears backup.
        chkSL_Backup.Checked = chkSL_Update.Checked
        HandleEnables()
    End Sub

    ''' <summary>
    ''' Probes write access by creating a test folder inside the install folder, copying the user
    ''' manual into it as "test", then deleting the file and the folder. The manual is found by a
    ''' relative path, so the working directory must hold the installer files. Exceptions are not
    ''' caught here and reach btnInstall_Click's handlers, for example UnauthorizedAccessException,
    ''' which gives the administrator message. Nothing is tested if the install folder does not
    ''' exist.
    ''' </summary>
    Private Sub CheckPrivileges()
        Dim sTempFolder As String
        If My.Computer.FileSystem.DirectoryExists(sFolder_Install) Then
            sTempFolder = sFolder_Install & "\" & AIRPORT & "_Install_Test"
            My.Computer.FileSystem.CreateDirectory(sTempFolder)
            My.Computer.FileSystem.CopyFile(ADDON_NAME & " User Manual.pdf", sTempFolder & "\test", True)
            For Each sFileName As String In My.Computer.FileSystem.GetFiles(sTempFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.*")
                My.Computer.FileSystem.DeleteFile(sFileName)
            Next
            My.Computer.FileSystem.DeleteDirectory(sTempFolder, FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If
    End Sub
    ''' <summary>
    ''' Builds a summary of the chosen options and returns True only if the user answers Yes, and
    ''' also confirms again when updating the Scenery Library without a backup. As a side effect it
    ''' resets and then grows pbMax, the step count for the progress bar.
    ''' </summary>
    Private Function ConfirmInstall() As Boolean
        Dim sPrompt As String
        Dim bProceed As Boolean
        Dim sCompatibilities As String, bCompat_Specified As Boolean
        Dim sCoast As String
        Dim sLine2 As String

        ' Reset on every call, so pressing Install again does not add to an earlier count.
        pbMax = PB_COUNT_BASE

        bProceed = False
        bCompat_Specified = False
        sLine2 = vbNewLine & "  - to be updated"

        ' The Vic+ update path adds one progress step and skips the compatibility text.
        ' sCompatibilities then stays Nothing, which VB's string comparison treats as equal to "",
        ' so later tests see it as empty.
        If bUpdate_VicPlus Then
            'Just updating Vic+
            sPrompt = "Please confirm that Vic+ for FSX in folder """ & tbPath_Install.Text & """ is:" & sLine2
            pbMax = pbMax + 1
        Else
            sPrompt = "Please confirm that " & AIRPORT & " "
            ' A new install names the version and sim; an existing one gets the "is: - to be
            ' updated" wording.
            If rbNew.Checked Then
                sPrompt = sPrompt & "(" & VERSION & ") for " & sVer & " is to be installed in folder """ & tbPath_Install.Text & """"
            Else
                sPrompt = sPrompt & "in folder """ & tbPath_Install.Text & """ is:" & sLine2
            End If

            sCompatibilities = ""
            ' In Multiple mode each checked add-on becomes an indented line. For example, UT plus
            ' EVI gives ":", then "     - UT" and "     - EVI", a blank line, and "using the
            ' Scenery Library method".
            If rbCompatibility_Multiple.Checked Then
                If chkUT.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkUT.Text & vbNewLine
                End If
                If chkVanPlus.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkVanPlus.Text & vbNewLine
                End If
                If chkVicPlus.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkVicPlus.Text & vbNewLine
                End If
                If chkBCRoads.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkBCRoads.Text & vbNewLine
                End If
                If chkEVI.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkEVI.Text & vbNewLine
                End If
                If chkPNW.Checked Then
                    sCompatibilities = sCompatibilities & "     - " & chkPNW.Text & vbNewLine
                End If
                If sCompatibilities <> "" Then
                    sCompatibilities = ":" & vbNewLine & sCompatibilities & vbNewLine & "using the Scenery Library method"
                End If
            Else
                ' Single mode uses the first checked radio in this order; PNW counts only for FSX.
                If rbUT.Checked Then
                    sCompatibilities = rbUT.Text
                ElseIf rbVanPlus.Checked Then
                    sCompatibilities = rbVanPlus.Text
                ElseIf rbVicPlus.Checked Then
                    sCompatibilities = rbVicPlus.Text
                ElseIf rbBCRoads.Checked Then
                    sCompatibilities = rbBCRoads.Text
                ElseIf rbEVI.Checked Then
                    sCompatibilities = rbEVI.Text
                ElseIf rbBCRoads_and_EVI.Checked Then
                    sCompatibilities = rbBCRoads_and_EVI.Text
                ElseIf sVer = "FSX" And rbPNW.Checked Then
                    sCompatibilities = rbPNW.Text
                End If
                If sCompatibilities <> "" Then
                    ' The leading space makes the text read "compatible with X".
                    sCompatibilities = " " & sCompatibilities
                End If
            End If
            If sCompatibilities <> "" Then

                sPrompt = sPrompt & " compatible with" & sCompatibilities
                bCompat_Specified = True
            End If
        End If

        ' The VIVA line applies only when AIRPORT is "CYYJ". It sets bCompat_Specified, but the
        ' later reminder also needs non-empty compatibility text.
        If AIRPORT = "CYYJ" And chkVIVA.Checked Then
            bCompat_Specified = True
            If rbViva_Org.Checked Then
                sCoast = "the original"
            Else
                sCoast = "Tom & Ray's"
            End If
            sPrompt = sPrompt & vbNewLine & "  - including " & sCoast & " Viva Base"
            pbMax = pbMax + 1
        End If
        sPrompt = sPrompt & "."

        ' When CYYJ's VFC AI is chosen, one progress step is added per top-level aircraft folder
        ' in the selected package, found relative to the working directory. For example, 3 C152
        ' folders plus 4 C172 folders add 7.
        If chkCustomAI_1.Checked Or chkCustomAI_2.Checked Or chkCustomAI_3.Checked Or chkStaticAC_1.Checked Or chkStaticAC_2.Checked Or chkStaticAC_3.Checked Or chkStaticAC_4.Checked Or chkStaticAC_5.Checked _
        Or (bCYYJ And chkAI_VFC.Checked) Then
            sPrompt = sPrompt & vbNewLine & vbNewLine & "As well, one or more categories of static aircraft, AI aircraft and/or AI traffic files are to be installed."
            If AIRPORT = "CYYJ" And chkAI_VFC.Checked Then
                If rbAI_VFC_HTAI.Checked Then
                    pbMax = pbMax + My.Computer.FileSystem.GetDirectories("AI\Aircraft\VFC-HTAI-C152", FileIO.SearchOption.SearchTopLevelOnly).Count
                    pbMax = pbMax + My.Computer.FileSystem.GetDirectories("AI\Aircraft\VFC-HTAI-C172", FileIO.SearchOption.SearchTopLevelOnly).Count
                Else
                    pbMax = pbMax + My.Computer.FileSystem.GetDirectories("AI\Aircraft\VFC-Freeware-C172", FileIO.SearchOption.SearchTopLevelOnly).Count
                End If
            End If
        End If
        ' One reminder paragraph; " and " joins the two parts only when both apply.
        If (bCompat_Specified And sCompatibilities <> "") Or (bCYYJ And rbAI_VFC_HTAI.Checked) Then
            sPrompt = sPrompt & vbNewLine & vbNewLine & "Please note, you must install "
            If sCompatibilities <> "" Then
                sPrompt = sPrompt & "any other add-ons with which you have specified compatibility"
            End If
            If bCYYJ And rbAI_VFC_HTAI.Checked Then
                If sCompatibilities <> "" Then
                    sPrompt = sPrompt & " and "
                End If
                sPrompt = sPrompt & "the HTAI Single-Prop Cessna package"
            End If
            sPrompt = sPrompt & " separately."
        End If

        bProceed = (MsgBox(sPrompt, MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
        If bProceed Then
            'One last check on whether to proceed
            If chkSL_Update.Checked Then
                If Not chkSL_Backup.Checked Then
                    bProceed = (MsgBox("Are you sure you don't want to back up your Scenery Library?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes)
                End If
            End If
        End If
        Return bProceed
    End Function
    ''' <summary>
    ''' Does nothing if the path is empty. bBusy stays True from the start until the install work is
    ''' finished, and the Finally block uses it to decide whether to restore the previous version
    ''' and remove the backup.
    ''' </summary>
    Private Sub btnInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnInstall.Click
        Dim bSL_Rebuilt As Boolean
        Dim bBusy As Boolean
        Dim sTemp As String
        Dim sErrMsg As String

        bSL_Rebuilt = False
        bBusy = True

        sFolder_Install = tbPath_Install.Text
        If sFolder_Install <> "" Then
            sErrMsg = ""
            Try
                If Not My.Computer.FileSystem.DirectoryExists(sFolder_Install) Then
                    My.Computer.FileSystem.CreateDirectory(sFolder_Install)
                End If
                ' A Vic+ update writes into Vic+'s own top folder and a CYYJ-specific
                ' compatibility folder instead of the normal ones.
                If bUpdate_VicPlus Then
                    'Override with Vic+ folder names
                    sTopFolder = TOPFOLDER_VICPLUS
                    sFolder_Compatibility = sFolder_Install & "\CYYJ Compatibility Files"
                Else
                    'Normal install
                    sTopFolder = TOPFOLDER
                    sFolder_Compatibility = sFolder_Install & "\Compatibility Files"
                End If
                ' No separator is added, so sFolder_Archive must end with a backslash, for example
                ' "D:\Pkg\" plus "FSX" gives "D:\Pkg\FSX". Other archive paths below rely on the
                ' same trailing backslash.
                sFolder_Unique = sFolder_Archive & sVer
                sFolder_Main = sFolder_Install & "\" & sTopFolder
                sFolder_Main_Scenery = sFolder_Main & "\scenery"
                sFolder_Main_Texture = sFolder_Main & "\texture"
                sFolder_Landclass = sFolder_Install & "\" & AIRPORT & " Landclass"
                sFolder_OptionalScenery = sFolder_Install & "\Optional Scenery"

                ' Backup folder that InitializeFolder fills, that RestorePrevious is called after,
                ' and that is deleted after success or restore.
                sFolder_bak = sFolder_Install & "\" & AIRPORT & "Install_bak"
                sFolder_FS = tbPath_FS.Text
                sFolder_SWS = sFolder_FS & "\Scenery\World\scenery"

                ' Runs before the prompt, so permission errors show before the user is asked
                ' anything; its exceptions go to the Catch blocks below.
                CheckPrivileges()
                ' If the user declines, control falls through to the cleanup below with sErrMsg
                ' empty, so no message is shown.
                If ConfirmInstall() Then
                    My.Forms.ProgressBar.NewProgressBar(pbMax, "Installing " & ADDON_NAME, ProgressBarStyle.Continuous)

                    ' InitializeFolder must come first so that the old files are backed up and
                    ' cleared before the new ones are copied; CYYJ has its own optional scenery
                    ' and VIVA steps.
                    InitializeFolder()
                    InstallBaseFiles()
                    If bCYYJ Then
                        InstallOptionalScenery_CYYJ()
                    Else
                        InstallOptionalScenery()
                    End If
                    InstallCompatibilityFiles()
                    InstallMiscFiles()
                    If bCYYJ Then
                        InstallVIVABase()
                    End If
                    InstallAI()

                    ' bSL_Rebuilt is set before any library work, so an IOException from here on
                    ' is reported as a Scenery Library access problem.
                    If chkSL_Update.Checked And chkSL_Update.Enabled Then
                        bSL_Rebuilt = True
                        If chkSL_Backup.Enabled And chkSL_Backup.Checked Then
                            BackupFile(FindSceneryLibrary())
                        End If
                        SceneryLibrary(sFolder_Install, False, "", True, False)
                        ' Or does not short-circuit, so every SceneryLibrary call whose AndAlso
                        ' guard passes still runs even after an earlier one fails. Default, UT and
                        ' PNW entries are made only in Multiple mode. The VanPlus, VicPlus, BC
                        ' Roads and EVI entries follow their checkboxes, and the main entry is
                        ' always added. Any result of zero or less gives the warning.
                        If (rbCompatibility_Multiple.Checked AndAlso (SceneryLibrary(sFolder_Compatibility & "\Default", True, "Enable for Default - " & tbSL_Name.Text, False, True) <= 0 _
                        Or (chkUT.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\UT", True, "Enable for UT - " & tbSL_Name.Text, False, False) <= 0) _
                        Or (chkPNW.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\PNW", True, "Enable for ORBX PNW - " & tbSL_Name.Text, False, False) <= 0))) _
                        Or (chkVanPlus.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\VanPlus", True, "Enable for VanPlus - " & tbSL_Name.Text, False, False) <= 0) _
                        Or (chkVicPlus.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\VicPlus", True, "Enable for VicPlus - " & tbSL_Name.Text, False, False) <= 0) _
                        Or (chkBCRoads.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\BCRoads", True, "Enable for BC Roads - " & tbSL_Name.Text, False, False) <= 0) _
                        Or (chkEVI.Checked AndAlso SceneryLibrary(sFolder_Compatibility & "\EVI Shorelines", True, "Enable for EVI Shorelines - " & tbSL_Name.Text, False, False) <= 0) _
                        Or SceneryLibrary(sFolder_Main, True, tbSL_Name.Text, False, True) <= 0 Then
                            sErrMsg = "However, the installer was unable to create one or more Scenery Library entries."
                        End If
                    Else
                        'No SL rebuild at all
                        If rbCompatibility_Multiple.Checked Then
                            ' Without a rebuild, Multiple mode still needs manual library entries,
                            ' hence the reminder.
                            sErrMsg = "However, don't forget to create/enable Scenery Library entries for the compatibility files."
                        End If
                    End If
                    My.Forms.ProgressBar.CloseProgressBar()
                    ' Once cleared, later failures no longer trigger a restore of the previous
                    ' version, because the new install is complete.
                    bBusy = False
                    If bUpdate_VicPlus Then
                        sErrMsg = "Vic+ for FSX has been updated to " & ADDON_NAME & "." & sErrMsg & vbNewLine & vbNewLine & "Please remember that if you ""repair"" Vic+, you must re-install " & ADDON_NAME & "."
                    Else
                        ' Only for CYYJ on FSX with Vic+ version 7 detected: any KEYFILE*.bgl
                        ' anywhere under Vic+'s top folder means an older CYYJ is still inside
                        ' Vic+.
                        If bCYYJ AndAlso bInstalled_VicPlus_FSX_V7 AndAlso sVer = "FSX" Then
                            'Check if CYYJ remains in VicPlus in prev ver 7 installation
                            If My.Computer.FileSystem.GetFiles(sPath_Installed_VicPlus_V7 & "\" & TOPFOLDER_VICPLUS, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, KEYFILE & "*.bgl").Count > 0 Then
                                If MsgBox("Victoria+ FX Ver. 7 still contains an earlier version of CYYJ. This may unnecessarily consume system resources.  Would you like that version of CYYJ deleted from Vic+?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    sTemp = sPath_Installed_VicPlus_V7 & "\" & TOPFOLDER_VICPLUS & "\scenery"
                                    ' After removing CYYJ from Vic+, the Laurier BGL is copied
                                    ' back and facility_CAP5.bgl is re-enabled; the update path of
                                    ' InstallBaseFiles disables the same file.
                                    DeleteCYYJFromVicPlus(sTemp, sPath_Installed_VicPlus_V7)
                                    CopyFile(sFolder_Archive & "VicPlus FSX Updates\CCGS_Laurier_(Shoal Pt)_FSX.BGL", sTemp, False)
                                    ReEnableFile(sTemp & "\facility_CAP5.bgl")
                                    MsgBox("CYYJ deleted from Victoria+ FSX")
                                End If
                            End If
                        End If
                        ' The success message is placed before any library warning set above.
                        sErrMsg = ADDON_NAME & " for " & sVer & " has been installed succesfully. " & sErrMsg
                    End If
                End If
                ' Also reached when the user declines, so the empty backup folder is removed then
                ' too.
                bBusy = False
                DeleteFolder(sFolder_bak, False)
                sTemp = ""
            Catch ex As System.IO.IOException
                ' The wording depends on whether the library rebuild had started.
                If bSL_Rebuilt Then
                    sTemp = "the Scenery Library"
                Else
                    sTemp = """" & sFolder_Install & """ or one of its sub-folders"
                End If
                sErrMsg = "Unable to access " & sTemp & "." & vbNewLine & vbNewLine & "(This error is usually due to one of the files/folders being open on your desktop or Flight Simulator running. If so, please close it/them and click ""Install"" again.  Or, sometimes it is caused by FlightSim ""forgetting"" to unlock a file.  If that's the case, a re-start of your computer may help.)" _
                & vbNewLine & vbNewLine & "Windows error message : " & ex.Message
            Catch ex As System.UnauthorizedAccessException
                sErrMsg = "You do not have sufficient privileges to run this installer.  Please log on as administrator."
            Catch ex As System.Exception
                ' Any other exception is reported as missing archive files, with its message
                ' appended.
                sErrMsg = "One or more installation files are missing.  Please download the archive file again." & vbNewLine & vbNewLine & ex.Message
            Finally
                ' Closing again here covers exceptions thrown before the earlier close.
                My.Forms.ProgressBar.CloseProgressBar()
                ' bBusy still True means the install stopped partway. The previous version is
                ' restored only when this was not a new install, and the backup is then removed.
                If bBusy Then
                    bBusy = False
                    If Not rbNew.Checked Then
                        RestorePrevious()
                        sErrMsg = sErrMsg & vbNewLine & vbNewLine & "The previous version of " & AIRPORT & " has been restored."
                    End If
                    DeleteFolder(sFolder_bak, False)
                End If
                If sErrMsg <> "" Then
                    MsgBox(sErrMsg)
                End If
            End Try
        End If
    End Sub

    ''' <summary>
    ''' The parameters share names with the form fields, so these calls act on the folders passed
    ''' in, not on the fields. It is called for the current main scenery folder during a Vic+ update
    ''' and for a version 7 Vic+ scenery folder after install. It removes CYYJ scenery files by
    ''' exact name or wildcard, then two CYYJ folders under the given install folder.
    ''' </summary>
    Private Sub DeleteCYYJFromVicPlus(ByVal sFolder_Main_Scenery As String, ByVal sFolder_Install As String)

        DeleteFiles(sFolder_Main_Scenery, "0_Def*Excludes_x.bgl")
        DeleteFiles(sFolder_Main_Scenery, "CVX_CYYJ_*.bgl")
        DeleteFile(sFolder_Main_Scenery & "\AFX_CYYJ Victoria International.bgl")
        DeleteFile(sFolder_Main_Scenery & "\1_CYYJ_Approaches.bgl")
        DeleteFile(sFolder_Main_Scenery & "\Sidney_W.bgl")
        DeleteFiles(sFolder_Main_Scenery, "ADE_CYYJ_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "gp_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "gi_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "obj_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "lib_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "FBP_*.bgl")
        DeleteFiles(sFolder_Main_Scenery, "Terminal - *Wall_FSX.bgl")
        DeleteFiles(sFolder_Main_Scenery, "VFC *Fence_FSX.bgl")
        DeleteFile(sFolder_Main_Scenery & "\Hedge-27_FSX.bgl")
        DeleteFiles(sFolder_Main_Scenery, "CCGS_Laurier*.bgl")

        DeleteFolder(sFolder_Install & "\CYYJ Compatability Files", False)
        DeleteFolder(sFolder_Install & "\CYYJ Optional Scenery", False)

    End Sub

    ''' <summary>
    ''' If a previous install exists, each folder and file is copied into the backup and then
    ''' deleted, with the delete list matching the copy list. Otherwise an empty backup folder is
    ''' created so that later cleanup has a folder to work with. It then clears old VIVA content and
    ''' old CYYJ files in Vic+, or restores saved traffic files. It counts one progress step.
    ''' </summary>
    Private Sub InitializeFolder()
        If My.Computer.FileSystem.DirectoryExists(sFolder_Main) Then
            My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Backing-up current installation")
            ' The backup keeps each folder's last name, for example "C:\X\Main" goes to the backup
            ' folder plus "\Main".
            CopyFolder(sFolder_Main, sFolder_bak & "\" & GetLastPathElement(sFolder_Main), False)
            CopyFolder(sFolder_Compatibility, sFolder_bak & "\" & GetLastPathElement(sFolder_Compatibility), False)
            CopyFolder(sFolder_Install & "\Landclass", sFolder_bak & "\Landclass", False)
            CopyFolder(sFolder_Landclass, sFolder_bak & "\" & GetLastPathElement(sFolder_Landclass), False)
            CopyFolder(sFolder_OptionalScenery, sFolder_bak & "\" & GetLastPathElement(sFolder_OptionalScenery), False)
            ' The whole VIVA folder is backed up, though only its Default, UT and AFCADs
            ' subfolders and ADE_CYYJ files are cleared below.
            CopyFolder(tbPath_VIVA.Text, sFolder_bak & "\VIVA Base", False)
            CopyFolder(sFolder_Install & "\Update Checker", sFolder_bak & "\Update Checker", False)
            CopyFolder(sFolder_Install & "\Mipmap Manager", sFolder_bak & "\Mipmap Manager", False)
            CopyFiles(sFolder_Install, sFolder_bak, AIRPORT & "*.pdf", False)
            CopyFile(sFolder_Install & "\EULA.txt", sFolder_bak, False)
            CopyFolder(sFolder_Install & "\AI", sFolder_bak & "\AI", False)
            ' Both elevation files from the sim's world scenery folder go into the backup's SWS
            ' subfolder.
            CopyFile(sFolder_SWS & "\" & AIRPORT & "_elevation_adjustment.bgl", sFolder_bak & "\SWS", False)
            CopyFile(sFolder_SWS & "\ElevAdjust_" & AIRPORT & "_" & sVer & ".bgl", sFolder_bak & "\SWS", False)
            DeleteFolder(sFolder_Main, False)
            DeleteFolder(sFolder_Compatibility, False)
            DeleteFolder(sFolder_Install & "\Landclass", False)
            DeleteFolder(sFolder_Landclass, False)
            DeleteFolder(sFolder_OptionalScenery, False)
            DeleteFolder(sFolder_Install & "\Update Checker", False)
            DeleteFolder(sFolder_Install & "\Mipmap Manager", False)
            DeleteFolder(sFolder_Install & "\AI", False)
            DeleteFiles(sFolder_Install, AIRPORT & "*.pdf")
            DeleteFile(sFolder_Install & "\EULA.txt")
            DeleteFile(sFolder_SWS & "\" & AIRPORT & "_elevation_adjustment.bgl")
            DeleteFile(sFolder_SWS & "\ElevAdjust_" & AIRPORT & "_" & sVer & ".bgl")
        Else
            'dummy folder with no content
            My.Computer.FileSystem.CreateDirectory(sFolder_bak)
        End If
        ' VIVA content is cleared only for CYYJ with VIVA chosen, whether or not a previous
        ' install existed.
        If bCYYJ And chkVIVA.Checked Then
            DeleteFolder(tbPath_VIVA.Text & "\Default", False)
            DeleteFolder(tbPath_VIVA.Text & "\UT", False)
            DeleteFolder(tbPath_VIVA.Text & "\AFCADs", False)
            DeleteFiles(tbPath_VIVA.Text, "ADE_CYYJ*.bgl")
        End If
        If bUpdate_VicPlus Then
            DeleteCYYJFromVicPlus(sFolder_Main_Scenery, sFolder_Install)
        Else
            ' Copies traffic*.bgl files from the backed-up scenery into the new scenery folder, so
            ' existing AI traffic is kept across a reinstall.
            CopyFiles(sFolder_bak & "\" & GetLastPathElement(sFolder_Main) & "\scenery", sFolder_Main_Scenery, "traffic*.bgl", False)
        End If
        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
    ''' <summary>
    ''' Copies the sim-specific scenery and texture folders and the elevation adjustment file, then
    ''' either the Vic+ update files or the normal compatibility files. It counts three progress
    ''' steps.
    ''' </summary>
    Private Sub InstallBaseFiles()
        Dim sFilePath As String

        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Installing base files")
        CopyFolder(sFolder_Unique & "\" & AIRPORT & "\scenery", sFolder_Main_Scenery, False)
        My.Forms.ProgressBar.IncProgressBar(1)
        CopyFolder(sFolder_Unique & "\" & AIRPORT & "\texture", sFolder_Main_Texture, False)
        My.Forms.ProgressBar.IncProgressBar(1)
        ' The destination matches sFolder_SWS, where InitializeFolder backed up and removed the
        ' earlier copy.
        CopyFile(sFolder_Unique & "\ElevAdjust_" & AIRPORT & "_" & sVer & ".bgl", sFolder_FS & "\Scenery\World\scenery", False)

        If bUpdate_VicPlus Then
            'Disable or remove the older versions of these files
            DisableFile(sFolder_Main_Scenery & "\facility_CAP5.bgl")
            DeleteFile(sFolder_Main_Scenery & "\mesh_Sidney_W.bgl")
            'Delete texture files that are not replaced with a new format
            For Each sFilePath In My.Computer.FileSystem.GetFiles(sFolder_Unique & "\CYYJ\texture", Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.dds")
                ' The .bmp twin of each new .dds texture is removed. For example,
                ' "...\CYYJ\texture\apron.dds" is cut to "...\apron.", then to "\apron.", then
                ' "bmp" is added, so texture folder plus "\apron.bmp" is deleted.
                DeleteFile(sFolder_Main_Texture & sFilePath.Substring(0, sFilePath.Length - 3).Substring(sFilePath.LastIndexOf("\")) & "bmp")
            Next
            'Add back the diagonal runway and perimeter fence in case they are not re-added later
            CopyFolder(sFolder_Archive & "FSX\Compatibility Files\Enable for VicPlus_FSX_wo_CYYJ\scenery", sFolder_Main_Scenery, False)
            'FSX downloadable updates
            'This runway replacement fixes the issue with the displaced threshold
            CopyFile(sFolder_Archive & "VicPlus FSX Updates\Facility_CYWH.BGL", sFolder_Main_Scenery, False)
            'This package fixes the issues with the Laurier ice road and Shoal Pt navaid
            CopyFile(sFolder_Archive & "VicPlus FSX Updates\CCGS_Laurier_(Shoal Pt)_FSX.BGL", sFolder_Main_Scenery, False)
            ' In update mode the VIVA Base archive folder is copied into the CYYJ compatibility
            ' folder.
            CopyFolder(sFolder_Archive & "VIVA Base", sFolder_Compatibility, False)
        Else
            If sVer = "FS9" Then
                ' Landclass files go into AIRPORT Landclass\scenery only for FS9.
                CopyFiles(sFolder_Unique & "\Landclass", sFolder_Landclass & "\scenery", "", False)
            End If
            CopyFolder(sFolder_Unique & "\Compatibility Files", sFolder_Compatibility, False)
        End If
        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
End Class
