' Drives the installer form's choice page: picking a simulator (FS9 or FSX), an install mode (new,
' update, or Victoria+ update), folders and add-on options. Each event handler saves the user's
' choice into per-simulator fields, then calls CheckCurrentStatus or HandleEnables.
' CheckCurrentStatus locates an existing install and re-detects installed add-ons through
' FindAddons, which also clears every add-on selection. HandleEnables then enables or disables
' every control from the simulator version sVer, the radio buttons and the checkboxes. Paths and
' mode flags are kept separately for FS9 and FSX, so switching simulators restores the earlier
' choices for that simulator.
Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

#Region "Events"
    ''' <summary>
    ''' Recomputes the install state after a change of simulator, mode or folder. It ends with
    ''' FindAddons and HandleEnables, so every caller gets add-on detection and refreshed enables.
    ''' </summary>
    Private Sub CheckCurrentStatus()
        ' SetVer runs first because every branch below depends on sVer being set.
        SetVer()

        If sVer <> "" Then
            If rbFS9.Checked Then
                ' For FS9 only one install search is done, whatever mode is chosen; the stored
                ' path is passed in and replaced by the result.
                sPath_Install_FS9 = FindInstalled(sPath_Install_FS9, TOPFOLDER, KEYFILE)
                tbPath_VIVA.Text = sPath_VIVA_FS9
            Else
                If rbUpdate_VicPlus.Checked Then
                    sPath_VicPlus = FindInstalled(sPath_VicPlus, TOPFOLDER_VICPLUS, KEYFILE)
                ElseIf rbUpdate.Checked Then
                    sPath_Install_FSX = FindInstalled(sPath_Install_FSX, TOPFOLDER, KEYFILE)
                Else        ' Standalone update, or new install
                    ' Check if CYYJ is installed (with no option to update)
                    If sPath_Install_FSX = "" Then
                        ' bInstalled_VicPlus_FSX_V7 is read before this method's own FindAddons
                        ' call, so it holds the value from an earlier detection pass.
                        If bCYYJ And bInstalled_VicPlus_FSX_V7 And Not bVicPlus_Warning_Issued Then
                            If MsgBox("Victoria+ FSX Ver. 7 - which may be updated to CYYJ (2011) - appears to be installed on this system. Continue with standalone installation?", vbYesNo) = vbNo Then
                                ' Answering No unchecks rbNew, so the FindInstalled call below is
                                ' skipped and the install path stays empty.
                                rbNew.Checked = False
                                tbPath_Install.Text = ""
                            End If
                        End If
                        ' Set whenever no FSX install path is known, whether or not the prompt
                        ' appeared, so the question is asked at most once.
                        bVicPlus_Warning_Issued = True
                    End If

                    If rbNew.Checked Then
                        sPath_Install_FSX = FindInstalled(sPath_Install_FSX, TOPFOLDER, KEYFILE)
                    End If
                End If

                tbPath_VIVA.Text = sPath_VIVA_FSX
            End If

            ' An empty install path clears sVer, and HandleEnables then disables all install
            ' options until a folder is chosen.
            If tbPath_Install.Text = "" Then sVer = ""
        End If

        FindAddons()

        HandleEnables()
    End Sub

    ''' <summary>
    ''' Sets the Enabled state of every control from sVer, the simulator and mode radio buttons, and
    ''' the current checkbox states. It changes no Checked values, so it can be called after any
    ''' event.
    ''' </summary>
    Private Sub HandleEnables()
        Dim bInstalled, bOK_To_Install, bFS9, bFSX, bUpdate_VicPlus As Boolean

        bFS9 = (sVer = "FS9")
        bFSX = (sVer = "FSX")
        ' The Victoria+ update is offered only for FSX with Victoria+ V7 installed. This Enabled
        ' value feeds bUpdate_VicPlus on the next line and is kept below.
        rbUpdate_VicPlus.Enabled = (rbFSX.Checked And bInstalled_VicPlus_FSX_V7)
        ' A Victoria+ update counts only when its button is both enabled and checked, so a button
        ' left checked after switching to FS9 is ignored.
        bUpdate_VicPlus = (rbUpdate_VicPlus.Enabled And rbUpdate_VicPlus.Checked)

        bInstalled = (rbFS9.Checked Or rbFSX.Checked)
        lblAirport.Enabled = bInstalled
        rbNew.Enabled = bInstalled
        rbUpdate.Enabled = bInstalled
        rbUpdate_VicPlus.Enabled = bInstalled And rbUpdate_VicPlus.Enabled

        bInstalled = bInstalled Or bUpdate_VicPlus

        lblPath_FS.Enabled = bInstalled
        btnPath_FS.Enabled = bInstalled
        tbPath_FS.Enabled = bInstalled

        ' The install folder can be edited only after a simulator folder is known and one of the
        ' three modes is picked.
        bInstalled = bInstalled And tbPath_FS.Text <> "" And (rbNew.Checked Or rbUpdate.Checked Or rbUpdate_VicPlus.Checked)

        lblPath_Install.Enabled = bInstalled
        btnPath_Install.Enabled = bInstalled
        tbPath_Install.Enabled = bInstalled

        ' Installation options are offered for any FS9 mode and for FSX new or normal update, but
        ' not for a Victoria+ update.
        bOK_To_Install = bFS9 Or (bFSX And Not bUpdate_VicPlus)

        lblCompatibility.Enabled = bOK_To_Install
        gbCompatibility.Enabled = bOK_To_Install
        gbCompatibility_Addons.Enabled = bOK_To_Install
        chkUT.Enabled = bOK_To_Install
        ' PNW compatibility depends only on FSX being the version, so it stays enabled even during
        ' a Victoria+ update.
        chkPNW.Enabled = bFSX
        chkVanPlus.Enabled = bOK_To_Install
        chkVicPlus.Enabled = bOK_To_Install
        chkBCRoads.Enabled = bOK_To_Install
        chkEVI.Enabled = bOK_To_Install

        lblOptionalScenery.Enabled = bOK_To_Install
        chkSaveAll.Enabled = bOK_To_Install

        lblLights.Enabled = bOK_To_Install
        gbLights.Enabled = bOK_To_Install
        chkAutoGates.Enabled = bOK_To_Install And sVer = "FS9"
        chkAutoJetways.Enabled = bOK_To_Install And sVer = "FSX"

        ' Each optional scenery entry may carry a simulator marker after a "|" (see
        ' IfForThisVersion), which hides it for the other simulator.
        chkOptionalScenery_1.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_1)
        chkOptionalScenery_2.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_2)
        chkOptionalScenery_3.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_3)
        chkOptionalScenery_4.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_4)
        chkOptionalScenery_5.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_5)
        chkOptionalScenery_6.Enabled = bOK_To_Install And IfForThisVersion(SCENERY_6)

        ' A static aircraft is disabled when a checked custom AI package covers the same aircraft
        ' (see SameAIChecked).
        chkStaticAC_1.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_1)
        chkStaticAC_2.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_2)
        chkStaticAC_3.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_3)
        chkStaticAC_4.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_4)
        chkStaticAC_5.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_5)
        chkStaticAC_6.Enabled = bOK_To_Install And Not SameAIChecked(STATIC_AC_6)

        lblAI.Enabled = bOK_To_Install
        chkCustomAI_1.Enabled = bOK_To_Install
        chkCustomAI_2.Enabled = bOK_To_Install
        chkCustomAI_3.Enabled = bOK_To_Install
        chkCustomAI_4.Enabled = bOK_To_Install
        chkCustomAI_5.Enabled = bOK_To_Install
        chkCustomAI_6.Enabled = bOK_To_Install

        chkAI_VFC.Enabled = bOK_To_Install
        lblAI_VFC_Models.Enabled = bOK_To_Install
        gbAI_VFC_Models.Enabled = bOK_To_Install
        rbAI_VFC_HTAI.Enabled = bOK_To_Install
        rbAI_VFC_Stock.Enabled = bOK_To_Install
        lblAI_VFC_TNG.Enabled = bOK_To_Install
        chkAI_VFC_TNG_152.Enabled = bOK_To_Install
        chkAI_VFC_TNG_172.Enabled = bOK_To_Install

        chkInstallACs.Enabled = bOK_To_Install
        tbPath_AC.Enabled = bOK_To_Install
        btnPath_AC.Enabled = bOK_To_Install

        lblVIVA.Enabled = bOK_To_Install
        chkVIVA.Enabled = bOK_To_Install
        tbPath_VIVA.Enabled = bOK_To_Install
        btnPath_VIVA.Enabled = bOK_To_Install
        lblVIVA_Version.Enabled = bOK_To_Install
        gbVIVA_Version.Enabled = bOK_To_Install

        ' Install needs a version, and either a new install or an existing target folder for an
        ' update, plus at least one compatibility choice: the single option or any add-on
        ' checkbox.
        btnInstall.Enabled = (bFS9 Or bFSX) And (rbNew.Checked Or My.Computer.FileSystem.DirectoryExists(tbPath_Install.Text)) And (rbCompatibility_Single.Checked Or chkUT.Checked Or chkPNW.Checked Or chkBCRoads.Checked Or chkEVI.Checked Or chkVanPlus.Checked Or chkVicPlus.Checked)

        ' The scenery library controls depend only on sVer being set, not on bOK_To_Install.
        bInstalled = (sVer <> "")
        ' Updating the scenery library requires a non-empty library name label, and a backup can
        ' be offered only when the update is checked.
        chkSL_Update.Enabled = bInstalled And lblSL_Name.Text <> ""
        lblSL_Name.Enabled = bInstalled
        tbSL_Name.Enabled = bInstalled
        chkSL_Backup.Enabled = bInstalled And chkSL_Update.Checked
    End Sub

    ''' <summary>
    ''' Reports whether an option string applies to the selected simulator. Empty strings give
    ''' False. Without a simulator selected, any non-empty string gives True.
    ''' </summary>
    Private Function IfForThisVersion(ByVal sOption As String) As Boolean
        IfForThisVersion = (sOption <> "")
        If (rbFS9.Checked Or rbFSX.Checked) And sOption <> "" Then
            ' The text after the first "|" is the marker: "X" means FSX only and "9" means FS9
            ' only. No "|" means both.
            Dim i As Integer = sOption.IndexOf("|")
            If i < 0 Then
                IfForThisVersion = True
            Else
                sOption = sOption.Substring(i + 1).Trim()
                ' Example: "Name | X" with FS9 checked gives marker "X", so the FS9 test fails,
                ' the FSX test is False, and the result is False. Any marker other than "X" or "9"
                ' passes for both simulators.
                IfForThisVersion = (rbFS9.Checked And sOption <> "X") Or (rbFSX.Checked And sOption <> "9")
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True when any checked custom AI entry starts with the static aircraft's name,
    ''' compared case-insensitively.
    ''' </summary>
    Private Function SameAIChecked(ByVal sStaticAC As String) As Boolean
        ' Appending "|" keeps IndexOf from returning -1, so "Name | X" and "Name" both reduce to
        ' "Name".
        sStaticAC = sStaticAC.Substring(0, (sStaticAC & "|").IndexOf("|")).Trim()
        ' Each empty branch means a match was found and falls through to Return True. Only when no
        ' checked entry matches does the Else branch return False.
        If (chkCustomAI_1.Checked = True) AndAlso (CUSTOM_AI_1.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        ElseIf (chkCustomAI_2.Checked = True) AndAlso (CUSTOM_AI_2.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        ElseIf (chkCustomAI_3.Checked = True) AndAlso (CUSTOM_AI_3.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        ElseIf (chkCustomAI_4.Checked = True) AndAlso (CUSTOM_AI_4.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        ElseIf (chkCustomAI_5.Checked = True) AndAlso (CUSTOM_AI_5.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        ElseIf (chkCustomAI_6.Checked = True) AndAlso (CUSTOM_AI_6.StartsWith(sStaticAC, StringComparison.OrdinalIgnoreCase) = True) Then
        Else
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Handles clicks on the two simulator buttons. It sets their Checked values itself and
    ''' restores the folders and mode saved for the chosen simulator.
    ''' </summary>
    Private Sub rbFS_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbFSX.Click, rbFS9.Click
        ' During startup the whole switch is skipped. Only the reset of flags and the enable
        ' refresh below run.
        If Not bStartup Then
            ' The branch runs only if the clicked button is not yet checked. Clicking the current
            ' simulator again changes nothing but the common steps below.
            If Not DirectCast(sender, RadioButton).Checked Then
                If sender Is rbFS9 Then
                    If sPath_FS9 = "" Then
                        ' The simulator folder is read from the registry only the first time.
                        ' Afterwards the cached sPath_FS9 is reused, including any folder the user
                        ' typed.
                        tbPath_FS.Text = GetRegItem("9.0", "EXE Path", True, False)
                        CheckFSFolder("FS9", False)
                        If tbPath_FS.Text <> "" Then
                            sPath_FS9 = tbPath_FS.Text
                            ' The aircraft folder defaults to the simulator's Aircraft subfolder,
                            ' but only if none was set before.
                            If sPath_AC_FS9 = "" Then sPath_AC_FS9 = sPath_FS9 & "\Aircraft"
                        End If
                    Else
                        tbPath_FS.Text = sPath_FS9
                    End If
                    rbFS9.Checked = True
                    rbFSX.Checked = False

                    ' Restores the mode last chosen for FS9, saved by rbFor_CheckedChanged.
                    rbNew.Checked = bNew_FS9
                    rbUpdate.Checked = bUpdate_FS9

                    sPath_FS = sPath_FS9
                    tbPath_Install.Text = sPath_Install_FS9
                ElseIf sender Is rbFSX Then
                    If sPath_FSX = "" Then
                        tbPath_FS.Text = GetRegItem("10.0", "SetupPath", True, False)
                        CheckFSFolder("FSX", False)
                        If tbPath_FS.Text <> "" Then
                            sPath_FSX = tbPath_FS.Text
                            ' FSX aircraft live under SimObjects\Airplanes, so the default
                            ' aircraft path differs from FS9.
                            If sPath_AC_FSX = "" Then sPath_AC_FSX = sPath_FSX & "\SimObjects\Airplanes"
                        End If
                    Else
                        tbPath_FS.Text = sPath_FSX
                    End If
                    rbFS9.Checked = False
                    rbFSX.Checked = True

                    rbNew.Checked = bNew_FSX

                    sPath_FS = sPath_FSX
                    ' A normal update takes precedence over a Victoria+ update when both saved
                    ' flags are set. Each mode brings back its own install path.
                    If bUpdate_FSX Then
                        rbUpdate.Checked = True
                        tbPath_Install.Text = sPath_Install_FSX
                    ElseIf bUpdate_VicPlus Then
                        rbUpdate_VicPlus.Checked = True
                        tbPath_Install.Text = sPath_VicPlus
                    End If
                End If
                ' Without a simulator folder the status check is skipped. With one, compatibility
                ' falls back to the single option before the status check.
                If tbPath_FS.Text <> "" Then
                    rbCompatibility_Single.Checked = True
                    CheckCurrentStatus()
                End If
            End If
            SetVer()
            ConfigurePanel(True)
        End If

        chkSL_Backup.Checked = True
        ' Clearing bStartup lets later clicks run the full switch. Clearing bACInstalledMsgIssued
        ' lets the aircraft-overwrite warning show again for the new simulator.
        bStartup = False
        bACInstalledMsgIssued = False

        HandleEnables()
    End Sub

    ''' <summary>
    ''' Handles both the browse button and leaving the text box. Only the button opens the folder
    ''' chooser, while leaving the box accepts the typed text as it is.
    ''' </summary>
    Private Sub GetFSFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath_FS.Click, tbPath_FS.LostFocus
        Dim sFSVer As String = ""

        If sender Is btnPath_FS Then
            ChooseFolder(tbPath_FS, tbPath_FS.Text, False)
        End If

        If rbFS9.Checked Then
            sFSVer = "FS9"
            ' The folder is saved for the current simulator before validation, so CheckFSFolder
            ' may still adjust the text box afterwards.
            sPath_FS9 = tbPath_FS.Text
        ElseIf rbFSX.Checked Then
            sFSVer = "FSX"
            sPath_FSX = tbPath_FS.Text
        End If

        If sFSVer <> "" And tbPath_FS.Text <> "" Then
            CheckFSFolder(sFSVer, True)
        End If

        ' Always rechecks the status, even when no simulator is selected or the folder is empty.
        CheckCurrentStatus()
    End Sub

    ''' <summary>
    ''' Handles clicks on the three mode buttons, acting only on the newly checked one. It saves the
    ''' mode per simulator so a later simulator switch can restore it.
    ''' </summary>
    Private Sub rbFor_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUpdate.Click, rbNew.Click, rbUpdate_VicPlus.Click
        If DirectCast(sender, RadioButton).Checked Then
            If rbFS9.Checked Then
                ' The stored install path is cleared so CheckCurrentStatus searches again from
                ' scratch for the new mode.
                sPath_Install_FS9 = ""
                bNew_FS9 = rbNew.Checked
                bUpdate_FS9 = rbUpdate.Checked
                ' FS9 has no Victoria+ update, so that flag is cleared instead of read from the
                ' button.
                bUpdate_VicPlus = False
            ElseIf rbFSX.Checked Then
                sPath_Install_FSX = ""
                bNew_FSX = rbNew.Checked
                bUpdate_FSX = rbUpdate.Checked
                bUpdate_VicPlus = rbUpdate_VicPlus.Checked
            End If
            CheckCurrentStatus()
            SetVer()
            ConfigurePanel(False)
            HandleEnables()
        End If
    End Sub

    ''' <summary>
    ''' When a custom AI package is checked, warns once per aircraft category that needs the HTAI
    ''' Cessnas package. It then refreshes the enables, since static aircraft depend on which custom
    ''' AI is checked.
    ''' </summary>
    Private Sub chkAI_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkCustomAI_3.Click, chkCustomAI_2.Click, chkCustomAI_1.Click, chkCustomAI_6.Click, chkCustomAI_5.Click, chkCustomAI_4.Click
        Dim sCategoryList() As String = Split(HTAI_CESSNAS, "|")
        ' Categories already warned about are kept as a "|"-terminated list. For example, after
        ' one warning for category "B" the list is "B|".
        Dim sHTAICessnas_Notified() As String = Split(sHTAICessnas_Warning_Issued, "|")
        Dim sAI As String
        Dim bHTAI_Cessnas_Required As Boolean = False

        ' Only a check triggers the warning. Unchecking skips straight to HandleEnables.
        If DirectCast(sender, CheckBox).Checked Then
            If sender Is chkCustomAI_1 Then
                sAI = CUSTOM_AI_1
            ElseIf sender Is chkCustomAI_2 Then
                sAI = CUSTOM_AI_2
            ElseIf sender Is chkCustomAI_3 Then
                sAI = CUSTOM_AI_3
            ElseIf sender Is chkCustomAI_4 Then
                sAI = CUSTOM_AI_4
            ElseIf sender Is chkCustomAI_5 Then
                sAI = CUSTOM_AI_5
            Else
                sAI = CUSTOM_AI_6
            End If
            Dim sAIList() As String = Split(sAI, "|")
            ' Example: a package "A | B" with HTAI_CESSNAS "B" matches only "B". If "B" is not yet
            ' in the warned list, the message appears and "B|" is appended.
            For Each sAI In sAIList
                sAI = sAI.Trim()
                For Each sAI2 As String In sCategoryList
                    If sAI2.Trim.Equals(sAI, StringComparison.OrdinalIgnoreCase) Then
                        For Each s As String In sHTAICessnas_Notified
                            ' The warned-list test is an exact, case-sensitive Equals, while the
                            ' category match above ignores case.
                            If s.Equals(sAI) Then
                                bHTAI_Cessnas_Required = True
                                Exit For
                            End If
                        Next
                        If bHTAI_Cessnas_Required Then
                        Else
                            MsgBox("One or more of these AI requires the HTAI Cessnas Single-Props package (payware) to be installed.  " & AIRPORT & " " & VERSION & " will install only an ""aircraft.cfg"" file and the textures.  You must add the correct ""Model"" folder (see ""aircraft.cfg"") and "".air"" file from the corresponding HTAI Cessnas Single-Props ""Aircraft"" folder to the aircraft folder created by " & AIRPORT & " " & VERSION & ".")
                            sHTAICessnas_Warning_Issued &= sAI & "|"
                        End If
                        ' Stops scanning the category list once this AI category has matched, then
                        ' moves on to the package's next category.
                        Exit For
                    End If
                Next
            Next
        End If

        HandleEnables()
    End Sub

    ''' <summary>
    ''' Validates and stores the install folder after browsing or after leaving the text box.
    ''' </summary>
    Private Sub btnPath_Install_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath_Install.Click, tbPath_Install.LostFocus
        Dim sInitialPath As String = ""

        If sender Is btnPath_Install Then
            If tbPath_Install.Text <> "" Then
                sInitialPath = tbPath_Install.Text
            Else
                ' With no folder yet, browsing starts at the simulator's Addon Scenery folder.
                sInitialPath = tbPath_FS.Text & "\Addon Scenery"
            End If
            ChooseFolder(tbPath_Install, sInitialPath, True)
        End If

        If tbPath_Install.Text <> "" Then
            ' The simulator root, Addon Scenery and Scenery folders themselves are refused,
            ' compared case-insensitively. The box is cleared and nothing is stored.
            If tbPath_Install.Text.Equals(sPath_FS, StringComparison.OrdinalIgnoreCase) _
            Or tbPath_Install.Text.Equals(sPath_FS & "\Addon Scenery", StringComparison.OrdinalIgnoreCase) _
            Or tbPath_Install.Text.Equals(sPath_FS & "\Scenery", StringComparison.OrdinalIgnoreCase) Then
                MsgBox("You may not install " & ADDON_NAME & " in this folder")
                tbPath_Install.Text = ""
                Exit Sub
            End If

            ' Only a new install stores the typed folder directly, while updates go through
            ' CheckInstallFolder. Either way the folder is kept for the chosen simulator and mode.
            If rbNew.Checked Then
                ' A new install into a non-empty folder needs confirmation. Cancel clears the path
                ' and stops before anything is stored.
                If Not FolderEmpty(tbPath_Install.Text, False) Then
                    If MsgBox("Specified folder is not empty.  Continue?", vbOKCancel) = vbCancel Then
                        tbPath_Install.Text = ""
                        Exit Sub
                    End If
                End If
                If rbFS9.Checked Then
                    sPath_Install_FS9 = tbPath_Install.Text
                ElseIf rbFSX.Checked Then
                    sPath_Install_FSX = tbPath_Install.Text
                End If
            ElseIf rbFS9.Checked Then
                ' Updates pass the folder through CheckInstallFolder, and its result replaces the
                ' stored path for the chosen simulator and mode.
                sPath_Install_FS9 = CheckInstallFolder(TOPFOLDER, KEYFILE)
            ElseIf rbUpdate_VicPlus.Checked Then
                sPath_VicPlus = CheckInstallFolder(TOPFOLDER, KEYFILE)
            Else
                sPath_Install_FSX = CheckInstallFolder(TOPFOLDER, KEYFILE)
            End If

            SetVer()

            ' Add-on detection runs again because the chosen folder can change the state that
            ' FindAddons reports.
            FindAddons()

            HandleEnables()
        Else        ' No install path
            If rbFS9.Checked Then
                ' An empty box clears the stored install path for the current simulator only, and
                ' no enable refresh follows in this branch.
                sPath_Install_FS9 = ""
            ElseIf rbFSX.Checked Then
                sPath_Install_FSX = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps one VIVA folder per simulator. Toggling the checkbox only reloads the saved folder
    ''' into the box, while the button and leaving the box store the box's text.
    ''' </summary>
    Private Sub GetVIVAFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkVIVA.CheckedChanged, btnPath_VIVA.Click, tbPath_VIVA.LostFocus
        Dim sFolder As String

        If rbFS9.Checked Then
            sFolder = sPath_VIVA_FS9
        Else
            sFolder = sPath_VIVA_FSX
        End If

        If sender Is chkVIVA Then
            tbPath_VIVA.Text = sFolder
        Else
            If sender Is btnPath_VIVA Then
                ' Browsing starts at the saved VIVA folder, or at the simulator's install path
                ' when none is saved.
                If sFolder = "" Then
                    If rbFS9.Checked Then
                        sFolder = sPath_Install_FS9
                    Else
                        sFolder = sPath_Install_FSX
                    End If
                End If
                ChooseFolder(tbPath_VIVA, sFolder, False)
            End If

            sFolder = tbPath_VIVA.Text
            ' A missing folder only produces a message here. The path is stored either way.
            If sFolder <> "" AndAlso Not My.Computer.FileSystem.DirectoryExists(tbPath_VIVA.Text) Then
                MsgBox("The specified VIVA Base folder does not exist.  It will be created for you. However, you must install the VIVA Base add-on scenery yourself.")
            End If

            If rbFS9.Checked Then
                sPath_VIVA_FS9 = sFolder
            Else
                sPath_VIVA_FSX = sFolder
            End If
        End If

        HandleEnables()
    End Sub

    ''' <summary>
    ''' Stores the aircraft folder per simulator. The previous value is kept in s so a failed folder
    ''' creation can revert to it.
    ''' </summary>
    Private Sub GetACFolder(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPath_AC.Click, tbPath_AC.LostFocus
        Dim s As String

        If rbFS9.Checked Then
            s = sPath_AC_FS9
        Else
            s = sPath_AC_FSX
        End If

        If sender Is btnPath_AC Then
            ChooseFolder(tbPath_AC, tbPath_AC.Text, False)
        End If

        If tbPath_AC.Text <> "" Then
            If Not My.Computer.FileSystem.DirectoryExists(tbPath_AC.Text) Then
                If MsgBox("The specified aircraft folder does not exist.  Should it be created?", vbYesNo) = vbYes Then
                    Try
                        My.Computer.FileSystem.CreateDirectory(tbPath_AC.Text)
                    Catch ex As Exception
                        MsgBox("Unable to create folder " & tbPath_AC.Text & "." & vbCrLf & ex.Message)
                        ' If creation fails, the previous folder goes back into the box. If the
                        ' user declines creation, the missing path is kept.
                        tbPath_AC.Text = s
                    End Try
                End If
            End If
        End If

        If tbPath_AC.Text <> "" Then
            ' A new non-empty path re-arms the overwrite warning and checks chkInstallACs, which
            ' can raise that warning through its CheckedChanged handler.
            If tbPath_AC.Text <> s Then
                bACInstalledMsgIssued = False
                chkInstallACs.Checked = True
            End If
        Else
            ' Clearing the aircraft path also turns off aircraft installation.
            chkInstallACs.Checked = False
        End If

        If rbFS9.Checked Then
            sPath_AC_FS9 = tbPath_AC.Text
        Else
            sPath_AC_FSX = tbPath_AC.Text
        End If

        HandleEnables()
    End Sub

    ''' <summary>
    ''' Warns once, until bACInstalledMsgIssued is reset, when aircraft the installer would add
    ''' already exist in the target aircraft folder.
    ''' </summary>
    Private Sub chkInstallACs_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkInstallACs.CheckedChanged
        If Not bACInstalledMsgIssued AndAlso chkInstallACs.Checked AndAlso tbPath_AC.Text <> "" Then
            If FolderExists(tbPath_AC.Text, False) Then
                ' OrElse stops at the first package found installed, so later packages are not
                ' scanned.
                If ACsInstalled(CUSTOM_AI_1, chkCustomAI_1.Checked) OrElse _
                ACsInstalled(CUSTOM_AI_2, chkCustomAI_2.Checked) OrElse _
                ACsInstalled(CUSTOM_AI_3, chkCustomAI_3.Checked) OrElse _
                ACsInstalled(CUSTOM_AI_4, chkCustomAI_4.Checked) OrElse _
                ACsInstalled(CUSTOM_AI_5, chkCustomAI_5.Checked) OrElse _
                ACsInstalled(CUSTOM_AI_6, chkCustomAI_6.Checked) Then
                    MsgBox("One or more  of the aircraft included in " & AIRPORT & "(" & VERSION & ") is already installed.  If you have not modified any of them, then you should overwrite the previous versions.  However, if you have made any modifications, you may wish to back them up before installing " & AIRPORT & " so that the modifications may be re-applied.")
                    bACInstalledMsgIssued = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reports whether any aircraft subfolder of the listed AI categories in the archive already
    ''' exists in the aircraft folder. A category counts only if its package is enabled or "save
    ''' all" is checked.
    ''' </summary>
    Private Function ACsInstalled(ByVal sCategory As String, ByVal bEnable As Boolean) As Boolean
        Dim bResult As Boolean = False
        Dim sAllCategories() As String = Split(sCategory, "|")
        Dim sAC_Path As String
        For Each sAllCategory As String In sAllCategories     ' Check each AI category of selected file
            ' sFolder_Archive is joined with no separator, so it must end with a backslash.
            sAC_Path = sFolder_Archive & "AI\" & sAllCategory.Trim
            If (bEnable Or chkSaveAll.Checked) And FolderExists(sAC_Path, False) Then
                For Each sSubfolder As String In My.Computer.FileSystem.GetDirectories(sAC_Path, FileIO.SearchOption.SearchTopLevelOnly)     ' Check each subfolder that might contain an aircraft
                    ' The subfolder name is taken with its leading backslash. For example
                    ' "...\AI\Cat\PlaneA" yields "\PlaneA", which is checked as tbPath_AC.Text &
                    ' "\PlaneA".
                    If FolderExists(tbPath_AC.Text & sSubfolder.Substring(sSubfolder.LastIndexOf("\")), False) Then
                        bResult = True
                        ' This only leaves the subfolder loop. The remaining categories are still
                        ' scanned, but the result stays True.
                        Exit For
                    End If
                Next
            End If
        Next
        Return bResult
    End Function

    ''' <summary>
    ''' Detects an add-on by any subfolder of the simulator's FSAddon folder whose name starts with
    ''' sAppName, ignoring case. For example "VancouverPlus" also matches "VancouverPlus2".
    ''' </summary>
    Private Function FSAddOnAppInstalled(ByVal sAppName As String) As Boolean
        Dim sFSAddonPath As String = tbPath_FS.Text & "\FSAddon"

        If FolderExists(sFSAddonPath, False) Then
            For Each sSubfolder As String In My.Computer.FileSystem.GetDirectories(sFSAddonPath)
                If sSubfolder.StartsWith(sFSAddonPath & "\" & sAppName, StringComparison.OrdinalIgnoreCase) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    ''' <summary>
    ''' Resets every compatibility checkbox and radio button (leaving the default selected), then
    ''' refreshes the installed-add-on flags for the current simulator. Every call therefore
    ''' discards the user's add-on choices.
    ''' </summary>
    Private Sub FindAddons()
        ' Clear all entries
        chkUT.Checked = False
        chkPNW.Checked = False
        chkVanPlus.Checked = False
        chkVicPlus.Checked = False
        chkBCRoads.Checked = False
        chkEVI.Checked = False

        rbDefault.Checked = True
        rbUT.Checked = False
        rbPNW.Checked = False
        rbVanPlus.Checked = False
        rbVicPlus.Checked = False
        rbBCRoads.Checked = False
        rbEVI.Checked = False
        rbBCRoads_and_EVI.Checked = False

        ' Fill entries, if installed.

        If rbFS9.Checked Then
            ' A non-empty registry result counts as installed. Flags that belong only to the other
            ' simulator keep their previous values.
            bInstalled_VanPlus = FSAddOnAppInstalled("VancouverPlus")
            bInstalled_UT_FS9 = (GetRegItem("Ultimate Terrain - Canada & Alaska", "", False, True) <> "")
            ' This searches all of Addon Scenery for the file. GetFiles throws on a missing
            ' directory, so a sim folder without Addon Scenery counts as neither installed.
            Dim bAddonScenery As Boolean = My.Computer.FileSystem.DirectoryExists(tbPath_FS.Text & "\Addon Scenery")
            bInstalled_BCRoads = bAddonScenery AndAlso (My.Computer.FileSystem.GetFiles(tbPath_FS.Text & "\Addon Scenery", FileIO.SearchOption.SearchAllSubDirectories, "BCARTERIAL1.BGL").Count > 0)
            bInstalled_EVI = bAddonScenery AndAlso (My.Computer.FileSystem.GetFiles(tbPath_FS.Text & "\Addon Scenery", FileIO.SearchOption.SearchAllSubDirectories, "EVI04_VTP.bgl").Count > 0)
        Else
            ' Any state other than FS9 checked, including no simulator chosen, takes this FSX
            ' branch.
            bInstalled_UT_FSX = (GetRegItem("Ultimate Terrain X - Canada", "", False, True) <> "")
            bInstalled_ORBX_PNW = My.Computer.FileSystem.DirectoryExists(tbPath_FS.Text & "\ORBX\FTX_NA")
            bInstalled_VanPlus = FSAddOnAppInstalled("VancouverPlus")
            sPath_Installed_VicPlus_V7 = GetRegItem("VicPlusFSX_is1", "InstallLocation", False, True)
            If sPath_Installed_VicPlus_V7 <> "" Then
                ' The saved Victoria+ V7 path is the registry install location with
                ' SUBPATH_VICPLUS appended. The path found here decides whether the Victoria+
                ' update mode is offered.
                sPath_Installed_VicPlus_V7 &= SUBPATH_VICPLUS
                bInstalled_VicPlus_FSX_V7 = True
            Else
                bInstalled_VicPlus_FSX_V7 = False
            End If
            bInstalled_VicPlus_FSX_V8 = (GetRegItem("VicPlusFSX_is8", "InstallLocation", False, True) <> "")
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the user answers No, meaning the related compatibility files should be
    ''' skipped.
    ''' </summary>
    Private Function SkipCompatibility(ByVal sApp As String) As Boolean
        Return (MsgBox(sApp & " not found. (It may be in a non-standard location.)" & vbCrLf & vbCrLf & "If it is not installed, use of the related compatibility files may result in:" & vbCrLf & "   * missing or discontinuous roads" & vbCrLf & "   * discontinuous shorelines" & vbCrLf & "   * mismatched terrain" & vbCrLf & "   * and possibly CTD or other problems on startup of " & AIRPORT & "." & vbCrLf & vbCrLf & "Install files?", vbYesNo) = vbNo)
    End Function

    ''' <summary>
    ''' Switching between single and multiple compatibility reconfigures the panel. FindAddons then
    ''' clears all add-on selections and re-detects what is installed.
    ''' </summary>
    Private Sub rbCompatibility_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCompatibility_Single.CheckedChanged, rbCompatibility_Multiple.CheckedChanged
        ConfigurePanel_Compatibility()
        FindAddons()
        HandleEnables()
    End Sub

    Private Sub chkUT_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbUT.Click, chkUT.Click
        ' The check uses the Ultimate Terrain flag for the current sVer. When sVer is empty, no
        ' prompt appears.
        If (sVer = "FS9" And Not bInstalled_UT_FS9) Or (sVer = "FSX" And Not bInstalled_UT_FSX) Then
            If SkipCompatibility("Ultimate Terrain") Then
                ' The prompt appears on any click while the add-on is undetected, including an
                ' uncheck. Only a control left checked is cleared by a No answer.
                If sender Is chkUT And chkUT.Checked Then
                    chkUT.Checked = False
                ElseIf sender Is rbUT And rbUT.Checked Then
                    rbUT.Checked = False
                End If
            End If
        End If
        HandleEnables()
    End Sub

    Private Sub chkORBX_PNW_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPNW.Click, chkPNW.Click
        ' bInstalled_ORBX_PNW is set only by FSX detection in FindAddons.
        If Not bInstalled_ORBX_PNW Then
            If SkipCompatibility("ORBX FTX NA") Then
                If sender Is chkPNW And chkPNW.Checked Then
                    chkPNW.Checked = False
                ElseIf sender Is rbPNW And rbPNW.Checked Then
                    rbPNW.Checked = False
                End If
            End If
        End If
        HandleEnables()
    End Sub

    Private Sub chkVanPlus_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbVanPlus.Click, chkVanPlus.Click
        ' bInstalled_VanPlus is set for both simulators by the same FSAddon folder check.
        If Not bInstalled_VanPlus Then
            If SkipCompatibility("Vancouver+") Then
                If sender Is chkVanPlus And chkVanPlus.Checked Then
                    chkVanPlus.Checked = False
                ElseIf sender Is rbVanPlus And rbVanPlus.Checked Then
                    rbVanPlus.Checked = False
                End If
            End If
        End If
        HandleEnables()
    End Sub
#End Region
End Class
