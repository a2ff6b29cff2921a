' Lays out the custom AI and VIVA option panels of the installer form, reads Flight Simulator and
' uninstall entries from the registry, checks the chosen simulator folder, and settles on a folder
' to install into. The two ConfigurePanel functions each take a running Y coordinate, place their
' visible controls below it and return a new Y, so they are meant to be chained, each starting
' where the previous one ended. GetRegItem tries the native registry branch and then Wow6432Node,
' in three hives. FindInstalled and CheckInstallFolder share PathToKeyFileFolder to find copies of
' the product by searching for key .bgl files under a "scenery" folder. Both write their choice
' into tbPath_Install and return it, and an empty result means no usable folder.
Imports Microsoft.Win32

Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

#Region "Panel Layout"
    ''' <summary>
    ''' Shows the custom AI controls when their label strings are set or bCYYJ is on, and places
    ''' them below nY_Base + nVSpace. Returns the Y of the last row placed, so the next panel can
    ''' follow it. When nothing applies, nY_Base comes back unchanged and the controls keep their
    ''' designer positions.
    ''' </summary>
    Private Function ConfigurePanel_CustomAI(ByVal nY_Base As Integer, ByVal nVSpace As Integer) As Integer
        Dim nLineW As Integer
        Dim nVSpace_Base As Integer

        'Custom AI
        lblAI.Visible = (CUSTOM_AI_1 <> "") Or AIRCRAFT Or bCYYJ
        chkCustomAI_1.Visible = (CUSTOM_AI_1 <> "") Or bCYYJ
        chkCustomAI_2.Visible = (CUSTOM_AI_2 <> "") Or bCYYJ
        chkCustomAI_3.Visible = (CUSTOM_AI_3 <> "") Or bCYYJ
        chkCustomAI_4.Visible = (CUSTOM_AI_4 <> "") Or bCYYJ
        chkCustomAI_5.Visible = (CUSTOM_AI_5 <> "") Or bCYYJ
        chkCustomAI_6.Visible = (CUSTOM_AI_6 <> "") Or bCYYJ
        ' The VFC model and TNG controls appear only in the bCYYJ layout.
        chkAI_VFC.Visible = bCYYJ
        lblAI_VFC_Models.Visible = bCYYJ
        gbAI_VFC_Models.Visible = bCYYJ
        rbAI_VFC_HTAI.Visible = bCYYJ
        rbAI_VFC_Stock.Visible = bCYYJ
        lblAI_VFC_TNG.Visible = bCYYJ
        chkAI_VFC_TNG_152.Visible = bCYYJ
        chkAI_VFC_TNG_172.Visible = bCYYJ

        'Set all checkboxes to checked, then uncheck if code sets them not applicable
        chkCustomAI_1.Checked = chkCustomAI_1.Visible
        ' Each checkbox starts out checked exactly when it is visible; the branches below may
        ' override this.
        chkCustomAI_2.Checked = chkCustomAI_2.Visible
        chkCustomAI_3.Checked = chkCustomAI_3.Visible
        chkCustomAI_4.Checked = chkCustomAI_4.Visible
        chkCustomAI_5.Checked = chkCustomAI_5.Visible
        chkCustomAI_6.Checked = chkCustomAI_6.Visible

        ' Only slot 1 is tested here and in the ElseIf below, so slots 2 to 6 are laid out only
        ' when CUSTOM_AI_1 has a label.
        If chkCustomAI_1.Visible Or AIRCRAFT Or bCYYJ Then
            'Save original y location for subsequent panel items
            nVSpace_Base = lblAI.Location.Y + SPACING_RB

            'Move custom AI label to next line
            nY_Base = nY_Base + nVSpace
            ' Centres the label with integer division: for a client width of 400 and a label width
            ' of 120, X = 140.
            lblAI.Location = New Point((ClientSize.Width - lblAI.Width) \ 2, nY_Base)

            'Move AI checkboxes to next line
            nY_Base = nY_Base + SPACING_RB
            ' The bCYYJ layout uses fixed captions and ticks all three groups. It moves each
            ' control so that it keeps its designer offset from nVSpace_Base (lblAI's original Y +
            ' SPACING_RB).
            If bCYYJ Then
                chkCustomAI_1.Text = "GA"
                chkCustomAI_2.Text = "Military"
                chkCustomAI_3.Text = "Courier"
                chkCustomAI_1.Checked = True
                chkCustomAI_2.Checked = True
                chkCustomAI_3.Checked = True
                chkAI_VFC.Checked = True
                rbAI_VFC_Stock.Checked = True
                ' Worked offset: lblAI at Y 200 and SPACING_RB 20 give a base of 220, so a
                ' checkbox designed at Y 250 lands 30 below nY_Base.
                chkCustomAI_1.Location = New Point(chkCustomAI_1.Location.X, nY_Base + (chkCustomAI_1.Location.Y - nVSpace_Base))
                chkCustomAI_2.Location = New Point(chkCustomAI_2.Location.X, nY_Base + (chkCustomAI_2.Location.Y - nVSpace_Base))
                chkCustomAI_3.Location = New Point(chkCustomAI_3.Location.X, nY_Base + (chkCustomAI_3.Location.Y - nVSpace_Base))

                chkAI_VFC.Location = New Point(chkAI_VFC.Location.X, nY_Base + (chkAI_VFC.Location.Y - nVSpace_Base))
                lblAI_VFC_Models.Location = New Point(lblAI_VFC_Models.Location.X, nY_Base + (lblAI_VFC_Models.Location.Y - nVSpace_Base))
                gbAI_VFC_Models.Location = New Point(gbAI_VFC_Models.Location.X, nY_Base + (gbAI_VFC_Models.Location.Y - nVSpace_Base))

                lblAI_VFC_TNG.Location = New Point(lblAI_VFC_TNG.Location.X, nY_Base + (lblAI_VFC_TNG.Location.Y - nVSpace_Base))
                chkAI_VFC_TNG_152.Location = New Point(chkAI_VFC_TNG_152.Location.X, nY_Base + (chkAI_VFC_TNG_152.Location.Y - nVSpace_Base))
                chkAI_VFC_TNG_172.Location = New Point(chkAI_VFC_TNG_172.Location.X, nY_Base + (chkAI_VFC_TNG_172.Location.Y - nVSpace_Base))
                ' The returned row is that of chkCustomAI_3, not that of the VFC or TNG controls
                ' placed further down.
                nY_Base = chkCustomAI_3.Location.Y

            ElseIf chkCustomAI_1.Visible Then
                'Add widths of controls
                nLineW = chkCustomAI_1.Width
                ' Total row width is the visible widths plus one SPACING_CHK between neighbours.
                ' For example, 80 + 10 + 90 + 10 + 70 = 260, which centres at (400 - 260) \ 2 =
                ' 70.
                If chkCustomAI_2.Visible Then nLineW = nLineW + SPACING_CHK + chkCustomAI_2.Width
                If chkCustomAI_3.Visible Then nLineW = nLineW + SPACING_CHK + chkCustomAI_3.Width
                If chkCustomAI_4.Visible Then nLineW = nLineW + SPACING_CHK + chkCustomAI_4.Width
                If chkCustomAI_5.Visible Then nLineW = nLineW + SPACING_CHK + chkCustomAI_5.Width
                If chkCustomAI_6.Visible Then nLineW = nLineW + SPACING_CHK + chkCustomAI_6.Width

                'Center line
                chkCustomAI_1.Location = New Point((ClientSize.Width - nLineW) \ 2, nY_Base)

                'Deploy checkboxes in line
                nLineW = chkCustomAI_1.Location.X + chkCustomAI_1.Width + SPACING_CHK
                ' The nesting stops placement at the first hidden checkbox, so a visible slot
                ' after a hidden one is not moved, although its width was counted above.
                If chkCustomAI_2.Visible Then
                    chkCustomAI_2.Location = New Point(nLineW, nY_Base)
                    nLineW = nLineW + chkCustomAI_2.Width + SPACING_CHK
                    If chkCustomAI_3.Visible Then
                        chkCustomAI_3.Location = New Point(nLineW, nY_Base)
                        nLineW = nLineW + chkCustomAI_3.Width + SPACING_CHK
                        If chkCustomAI_4.Visible Then
                            chkCustomAI_4.Location = New Point(nLineW, nY_Base)
                            nLineW = nLineW + chkCustomAI_4.Width + SPACING_CHK
                            If chkCustomAI_5.Visible Then
                                chkCustomAI_5.Location = New Point(nLineW, nY_Base)
                                nLineW = nLineW + chkCustomAI_5.Width + SPACING_CHK
                                If chkCustomAI_6.Visible Then
                                    chkCustomAI_6.Location = New Point(nLineW, nY_Base)
                                    nLineW = nLineW + chkCustomAI_6.Width + SPACING_CHK
                                End If
                            End If
                        End If
                    End If
                End If

                'Start unchecked, then checked if not same as static AC
                chkCustomAI_1.Checked = NoStaticEquiv(CUSTOM_AI_1)
                ' Replaces the Visible-based check state. For an empty label NoStaticEquiv returns
                ' False, because every string starts with "", so unused slots end unchecked.
                chkCustomAI_2.Checked = NoStaticEquiv(CUSTOM_AI_2)
                chkCustomAI_3.Checked = NoStaticEquiv(CUSTOM_AI_3)
                chkCustomAI_4.Checked = NoStaticEquiv(CUSTOM_AI_4)
                chkCustomAI_5.Checked = NoStaticEquiv(CUSTOM_AI_5)
                chkCustomAI_6.Checked = NoStaticEquiv(CUSTOM_AI_6)
            End If

            'Install AC checkbox
            If AIRCRAFT Then
                ' The aircraft checkbox goes SPACING_CHK below the last row, and its path box and
                ' browse button keep their designer offsets from it.
                nY_Base = nY_Base + SPACING_CHK
                nVSpace_Base = chkInstallACs.Location.Y
                chkInstallACs.Location = New Point(chkInstallACs.Location.X, nY_Base)
                tbPath_AC.Location = New Point(tbPath_AC.Location.X, nY_Base + tbPath_AC.Location.Y - nVSpace_Base)
                btnPath_AC.Location = New Point(btnPath_AC.Location.X, nY_Base + btnPath_AC.Location.Y - nVSpace_Base)
            Else
                ' AIRCRAFT is False in this branch, so these three controls are hidden.
                chkInstallACs.Visible = AIRCRAFT
                tbPath_AC.Visible = AIRCRAFT
                btnPath_AC.Visible = AIRCRAFT
            End If
        End If
        Return nY_Base
    End Function
    ''' <summary>
    ''' Takes the text before the first "|" (the appended "|" makes IndexOf always succeed, so a
    ''' label with no "|" is used whole), trims it and tests it as a case-insensitive prefix of the
    ''' six STATIC_AC strings. For example, "Dash 8 | x" becomes "Dash 8", which matches a static
    ''' entry "Dash 8-100" and so gives False.
    ''' </summary>
    Private Function NoStaticEquiv(ByVal sCustomAI As String) As Boolean
        'Extract label
        sCustomAI = sCustomAI.Substring(0, (sCustomAI & "|").IndexOf("|")).Trim
        'Return true if not same as aircraft
        Return Not (STATIC_AC_1.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase) OrElse _
            STATIC_AC_2.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase) OrElse _
            STATIC_AC_3.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase) OrElse _
            STATIC_AC_4.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase) OrElse _
            STATIC_AC_5.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase) OrElse _
            STATIC_AC_6.StartsWith(sCustomAI, StringComparison.OrdinalIgnoreCase))
    End Function
    ''' <summary>
    ''' For bCYYJ, centres lblVIVA at nY_Base + nVSpace and keeps the other VIVA controls at their
    ''' designer offsets from the label's original Y. It then returns lblVIVA_Version's new Y.
    ''' Otherwise it hides every VIVA control and returns nY_Base unchanged.
    ''' </summary>
    Private Function ConfigurePanel_VIVA(ByVal nY_Base As Integer, ByVal nVSpace As Integer) As Integer
        Dim nVSpace_Base As Integer

        'VIVA
        If bCYYJ Then
            'Save original y location for subsequent panel items
            nVSpace_Base = lblVIVA.Location.Y

            'Move VIVA label to next line
            nY_Base = nY_Base + nVSpace
            lblVIVA.Location = New Point((ClientSize.Width - lblVIVA.Width) \ 2, nY_Base)

            'Move VIVA controls so that key label aligned with VIVA label, install path with install path
            chkVIVA.Location = New Point(chkVIVA.Location.X, nY_Base + chkVIVA.Location.Y - nVSpace_Base)
            tbPath_VIVA.Location = New Point(tbPath_VIVA.Location.X, nY_Base + tbPath_VIVA.Location.Y - nVSpace_Base)
            btnPath_VIVA.Location = New Point(btnPath_VIVA.Location.X, nY_Base + btnPath_VIVA.Location.Y - nVSpace_Base)

            lblVIVA_Version.Location = New Point(lblVIVA_Version.Location.X, nY_Base + lblVIVA_Version.Location.Y - nVSpace_Base)
            gbVIVA_Version.Location = New Point(gbVIVA_Version.Location.X, nY_Base + gbVIVA_Version.Location.Y - nVSpace_Base)
            rbViva_Org.Checked = False
            ' The next panel stacks from the version label's row.
            nY_Base = lblVIVA_Version.Location.Y
        Else
            'VIVA not available
            lblVIVA.Visible = False
            chkVIVA.Visible = False
            tbPath_VIVA.Visible = False
            btnPath_VIVA.Visible = False
            lblVIVA_Version.Visible = False
            gbVIVA_Version.Visible = False
        End If
        Return nY_Base
    End Function
    ''' <summary>
    ''' Opens a folder browser at sStart. It writes to tbFolder only when the user presses OK and
    ''' the selected path is non-empty, so Cancel leaves the textbox as it was. fShowNew only
    ''' switches the new-folder button on; when it is False the dialog keeps its default.
    ''' </summary>
    Public Sub ChooseFolder(ByVal tbFolder As TextBox, ByVal sStart As String, ByVal fShowNew As Boolean)
        Dim fsFolder As New FolderBrowserDialog
        Dim sFolder As String

        fsFolder.SelectedPath = sStart
        If fShowNew Then
            fsFolder.ShowNewFolderButton = True
        End If

        If fsFolder.ShowDialog = Windows.Forms.DialogResult.OK Then
            sFolder = fsFolder.SelectedPath
            If sFolder <> "" Then tbFolder.Text = sFolder
        End If

        fsFolder.Dispose()
    End Sub
#End Region
#Region "Registry"
    ''' <summary>
    ''' Builds Software\[Wow6432Node\]Microsoft\ followed by either
    ''' Windows\CurrentVersion\Uninstall\sKey or Microsoft Games\Flight Simulator\sKey, and opens it
    ''' in LocalMachine, CurrentUser and then Users. An empty sItem asks only whether the key exists
    ''' and yields "FOUND". Returns "" when nothing is found.
    ''' </summary>
    Private Function GetRegItem(ByVal sKey As String, ByVal sItem As String, ByVal fStrip As Boolean, ByVal fUninstall As Boolean) As String
        Dim objKey As RegistryKey
        Dim sKeyPath As String
        Dim sData As String = Nothing
        Dim sWow As String = ""

        Try
            'Try 32 bit path first, then 64
            While True
                If fUninstall Then
                    sKeyPath = "Windows\CurrentVersion\Uninstall\" & sKey
                Else
                    sKeyPath = "Microsoft Games\Flight Simulator\" & sKey
                End If

                sKeyPath = "Software\" & sWow & "Microsoft\" & sKeyPath
                objKey = My.Computer.Registry.LocalMachine.OpenSubKey(sKeyPath)

                'Is Key not in local_machine, look elsewhere, but key appears to be in local machine with admin access
                If objKey Is Nothing Then objKey = My.Computer.Registry.CurrentUser.OpenSubKey(sKeyPath)
                If objKey Is Nothing Then objKey = My.Computer.Registry.Users.OpenSubKey(sKeyPath)

                If Not objKey Is Nothing Then
                    'Key found, now look for data
                    If sItem <> "" Then
                        ' A missing value leaves sData Nothing, which sends the loop on to the
                        ' Wow6432Node pass.
                        sData = objKey.GetValue(sItem)
                        If Not sData Is Nothing Then
                            If fStrip Then
                                ' Removes one trailing backslash, for example "C:\FS9\" becomes
                                ' "C:\FS9".
                                If sData.EndsWith("\") Then sData = sData.Substring(0, Len(sData) - 1)
                            End If
                        End If
                    Else
                        sData = "FOUND"
                    End If
                    objKey.Close()
                End If

                'Return data whether found or not, unless have already tried 32 bit
                If Not sData Is Nothing Or sWow <> "" Then Exit While
                sWow = "Wow6432Node\" 'Try again, this time looking in 32 bit registry
            End While

            If sData Is Nothing Then sData = ""
            Return sData

        Catch ex As Security.SecurityException
            ' Only SecurityException is caught here; the caller receives "" after the message.
            MsgBox("You do not have sufficient privileges to run this installer.  " & _
            "Please log on as administrator.")
            Return ""
        End Try

    End Function
#End Region

#Region "Check Folder and Version"
    ''' <summary>
    ''' Expects tbPath_FS to hold a folder containing sFS &amp; ".exe" (for example "fsx" means
    ''' "&lt;folder&gt;\fsx.exe") and clears the textbox when it does not. fErrMsg silences only
    ''' that message; an empty textbox always gets the "unable to find" message.
    ''' </summary>
    Private Sub CheckFSFolder(ByVal sFS As String, ByVal fErrMsg As Boolean)
        Try
            If tbPath_FS.Text <> "" Then
                If Not My.Computer.FileSystem.FileExists(tbPath_FS.Text & "\" & sFS & ".exe") Then
                    If fErrMsg Then MsgBox("The selected folder does not contain " & sFS & ".  Please select another folder")
                    tbPath_FS.Text = ""
                End If
            Else
                MsgBox("The Installer was unable to find " & sFS & ".")
            End If
        Catch ex As UnauthorizedAccessException
            MsgBox("You are not authorized to access this folder")
            tbPath_FS.Text = ""
        End Try
    End Sub
    ''' <summary>
    ''' Copies the per-version aircraft and VIVA paths into their textboxes whenever the simulator's
    ''' radio is checked and its path is known. sVer is set only when an install mode also applies,
    ''' and FS9 does not accept the Victoria+ update mode, so callers can treat sVer = "" as "no
    ''' valid combination".
    ''' </summary>
    Private Sub SetVer()
        sVer = ""
        If rbFS9.Checked And sPath_FS9 <> "" Then
            tbPath_AC.Text = sPath_AC_FS9
            tbPath_VIVA.Text = sPath_VIVA_FS9
            If rbNew.Checked Or rbUpdate.Checked Then sVer = "FS9"
        ElseIf rbFSX.Checked And sPath_FSX <> "" Then
            tbPath_AC.Text = sPath_AC_FSX
            tbPath_VIVA.Text = sPath_VIVA_FSX
            If rbNew.Checked Or rbUpdate.Checked Or rbUpdate_VicPlus.Checked Then sVer = "FSX"
        End If
    End Sub
#End Region
#Region "Install"
    ''' <summary>
    ''' sTopFolder is expected either empty or with a leading backslash, which the callers add. With
    ''' "D:\FSX\Addon Scenery\Apt\scenery\KEY01.bgl", an empty top folder and key "KEY", the search
    ''' text is "\scenery\KEY" and the result is "D:\FSX\Addon Scenery\Apt". LastIndexOf picks the
    ''' deepest match.
    ''' </summary>
    Private Function PathToKeyFileFolder(ByVal sPath As String, ByVal sKeyFile As String, ByVal sTopFolder As String) As String
        Dim nSceneryLoc As Integer

        'Returns the path in front of the top folder, the scenery folder and the KEY FILE
        'Returns nothing if the KEY FILE is not in a scenery folder below the top folder

        'Look for Scenery in path (KEY FILE's parents' name)
        nSceneryLoc = sPath.LastIndexOf(sTopFolder & "\scenery\" & sKeyFile, StringComparison.OrdinalIgnoreCase)
        If nSceneryLoc >= 0 Then
            'Remove top folder, scenery folder and KEY FILE
            Return sPath.Substring(0, nSceneryLoc)
        End If
        Return ""
    End Function
    ''' <summary>
    ''' A non-empty sPath_Install is just displayed and returned. Otherwise it picks the parent
    ''' folder under tbPath_FS (FSAddon for the Victoria+ update, Addon Scenery otherwise). In the
    ''' update modes it searches that folder for key files, asking the user to choose when there are
    ''' several copies. For a new install it proposes parent\ADDON_NAME. The result is whatever ends
    ''' up in tbPath_Install.
    ''' </summary>
    Private Function FindInstalled(ByVal sPath_Install As String, ByVal sTopFolder As String, ByVal sKeyFile As String) As String
        Dim sDescription As String = ""
        Dim sDesire As String = ""
        Dim sParAddOn As String

        ' The counter also carries the outcome: -1 means cancelled or declined, and 1 after a
        ' prompt means the user accepted a copy.
        Dim fMulti As Integer 'Counts instances of product found
        Dim fWork As Integer  'Stores response to what to do with multiple instances found
        Dim sPrompt As String
        Dim objFile As String

        'Point to what's already there
        tbPath_Install.Text = sPath_Install

        If sPath_Install = "" Then
            'Either guess at where existing data is installed or point to likely installation folder
            If bUpdate_VicPlus Then
                'Look for CYYJ in the sub-addons
                sDescription = "Victoria+ for FSX including CYYJ"
                sParAddOn = "FSAddon"
            Else
                sDescription = AIRPORT & " for " & sVer
                sParAddOn = "Addon Scenery"
            End If

            'Parent folder for standard installation: Addon Scenery for current FS version
            sParAddOn = tbPath_FS.Text & "\" & sParAddOn

            Try
                If rbUpdate.Checked Or rbUpdate_VicPlus.Checked Then
                    Me.Cursor = Cursors.WaitCursor
                    'Look for existing installation
                    fMulti = 0
                    fWork = MsgBoxResult.Cancel
                    If My.Computer.FileSystem.DirectoryExists(sParAddOn) Then
                        ' The leading backslash makes the search text "\Top\scenery\key", so only
                        ' a whole folder name matches.
                        If sTopFolder <> "" Then sTopFolder = "\" & sTopFolder
                        For Each objFile In _
                            My.Computer.FileSystem.GetFiles(sParAddOn, _
                            FileIO.SearchOption.SearchAllSubDirectories, sKeyFile & "*.bgl")
                            'Since we're just using the file to find the path, don't worry which file
                            'objFile = path to file
                            'Find product's folder containing a key file
                            objFile = PathToKeyFileFolder(objFile, sKeyFile, sTopFolder)
                            If objFile <> "" Then
                                'objFile contains the path between par add on's path and bgl file's path
                                objFile = objFile.Substring(sParAddOn.Length)
                                fMulti = fMulti + 1
                                ' Each prompt asks about the previous hit held in sDesire. With
                                ' hits A, B and C: the second hit asks about A; No moves on to B;
                                ' the third hit asks about B; No moves on to C, which is then
                                ' asked about after the loop.
                                If fMulti > 1 Then
                                    'More than one copy of product found
                                    If fMulti = 2 Then
                                        sPrompt = "More than one instance of " & sDescription & " found in """ & _
                                        sParAddOn & """.  Do you wish to overwrite """
                                    Else
                                        sPrompt = "How about """
                                    End If
                                    ' Substring(1) drops the leading backslash for display. Yes
                                    ' keeps the current sDesire, Cancel abandons the search, and
                                    ' No continues.
                                    fWork = MsgBox(sPrompt & sDesire.Substring(1) & """?", MsgBoxStyle.YesNoCancel)
                                    If fWork = MsgBoxResult.Cancel Then
                                        fMulti = -1
                                        Exit For
                                    ElseIf fWork = MsgBoxResult.Yes Then
                                        fMulti = 1
                                        Exit For
                                    End If
                                End If
                                'No multi-select, assume last one only (truth is that order may be random)
                                sDesire = objFile
                            End If
                        Next
                    End If
                    If fMulti > 1 Then
                        'Ask about the last one found
                        If MsgBox("How about """ & sDesire.Substring(1) & """?", MsgBoxStyle.YesNo) <> MsgBoxResult.Yes Then
                            fMulti = -1
                        End If
                    End If
                    ' Cancelling or declining clears the path and leaves both update modes.
                    If fMulti < 0 Then
                        tbPath_Install.Text = ""
                        rbUpdate.Checked = False
                        bUpdate_VicPlus = False
                        rbUpdate_VicPlus.Checked = False
                    ElseIf fMulti = 0 Then
                        'Check special V+ FSX case of missing CYYJ before quitting
                        If bUpdate_VicPlus Then
                            ' With no copy found in the Victoria+ update, a known V7 installation
                            ' can be offered instead. Otherwise the textbox stays empty, as it was
                            ' set at the top.
                            If bInstalled_VicPlus_FSX_V7 Then
                                If MsgBox("CYYJ appears to have been deleted from Victoria+ FSX.  Reinstate CYYJ?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                    tbPath_Install.Text = sPath_Installed_VicPlus_V7
                                Else
                                    tbPath_Install.Text = ""
                                    bUpdate_VicPlus = False
                                    rbUpdate_VicPlus.Checked = False
                                End If
                            End If
                        Else
                            'No, not a special case
                            MsgBox(sDescription & " not found in """ & sParAddOn & """.")
                            tbPath_Install.Text = ""
                        End If
                    Else
                        ' sDesire starts with "\", so plain concatenation yields a full path.
                        tbPath_Install.Text = sParAddOn & sDesire
                    End If
                    Me.Cursor = Cursors.Arrow
                ElseIf rbNew.Checked Then
                    'Check whether the standard folder is already in use
                    If Not My.Computer.FileSystem.DirectoryExists(sParAddOn & "\" & ADDON_NAME) Then
                        sParAddOn = sParAddOn & "\" & ADDON_NAME
                    ElseIf MsgBox("Folder ""Addon Scenery\" & ADDON_NAME & """ already in use. Use it anyway?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        sParAddOn = sParAddOn & "\" & ADDON_NAME
                    Else
                        MsgBox("Please designate another installation folder. (If it doesn't exist, it will be created.)")
                        sParAddOn = ""
                    End If
                    tbPath_Install.Text = sParAddOn
                End If
            Catch ex As UnauthorizedAccessException
                MsgBox("You are not authorized to access this folder")
                Me.Cursor = Cursors.Arrow
            End Try
        End If

        Return tbPath_Install.Text
    End Function
    ''' <summary>
    ''' Validates the folder the user typed or picked. It rejects drive roots and the simulator's
    ''' own Addon Scenery folder, then searches for key files to see whether copies already exist.
    ''' In new-install mode a found copy leads to an offer to switch to update; with several copies
    ''' it narrows to one; and a non-empty folder without the product needs confirmation. Returns ""
    ''' when the folder is rejected.
    ''' </summary>
    Private Function CheckInstallFolder(ByVal sTopFolder As String, ByVal sKeyFile As String) As String
        Dim fInstalled As Boolean
        Dim sFolder, sPrompt As String
        Dim sDesire As String = ""
        Dim fMulti As Integer 'Indicates existence of installed data if tbFolder is blank (installing) or new data if updating

        'sPrompt = prompt
        'sDesire = Extend path with data found in current AC path

        fMulti = 0
        ' True in either update mode, False for a new install.
        fInstalled = Not rbNew.Checked
        sFolder = tbPath_Install.Text

        If tbPath_Install.Text <> "" Then
            'See if more than a drive
            'e.g., "A:\" counts as 3 characters
            If tbPath_Install.Text.Length > 3 Then
                'check for pontential error messages (that we are about to install within FS9 or FSX folders
                sFolder = tbPath_Install.Text
                ' Strips "\scenery" (8 characters): "D:\FS9\Addon Scenery\scenery" becomes
                ' "D:\FS9\Addon Scenery". "D:\FS9\Addon Scenery" itself is not stripped, because a
                ' space, not a backslash, precedes "Scenery".
                If sFolder.EndsWith("\scenery", StringComparison.OrdinalIgnoreCase) Then
                    'Strip scenery from path if given
                    sFolder = sFolder.Substring(0, sFolder.Length - 8)
                End If
                If sFolder.EndsWith("Addon Scenery", StringComparison.OrdinalIgnoreCase) Then
                    'Do not install directly in the Addon Scenery folder of FS9 or FSX
                    If FileExists(GetFileFolder(sFolder) & "\fs9.exe", False) Or FileExists(GetFileFolder(sFolder) & "\fsx.exe", False) Then
                        MsgBox(AIRPORT & " must be installed in a separate folder in Addon Scenery.")
                        tbPath_Install.Text = ""
                        ' Skips the search and returns the now empty textbox.
                        GoTo NotAllowed
                    End If
                End If
                Try
                    Me.Cursor = Cursors.WaitCursor 'Won't work in sub - changes to arrow before done
                    If My.Computer.FileSystem.DirectoryExists(tbPath_Install.Text) Then
                        ' Same leading backslash as in FindInstalled, so that PathToKeyFileFolder
                        ' matches whole folder names.
                        If sTopFolder <> "" Then sTopFolder = "\" & sTopFolder
                        For Each sFolder In _
                            My.Computer.FileSystem.GetFiles(tbPath_Install.Text, _
                            FileIO.SearchOption.SearchAllSubDirectories, sKeyFile & "*.bgl")
                            'sFolder = path to file
                            'Find product's folder containing a key file
                            sFolder = PathToKeyFileFolder(sFolder, sKeyFile, sTopFolder)
                            If sFolder <> "" Then
                                'sFolder contains the path between the install folder and the key file folder 
                                sFolder = sFolder.Substring(tbPath_Install.Text.Length)
                                fMulti = fMulti + 1
                                ' Unlike FindInstalled there is no Cancel here. Yes appends the
                                ' previous hit to the folder, and No moves on to the next hit.
                                ' TrimStart, rather than Substring(1), lets an empty relative part
                                ' display without error.
                                If fMulti > 1 Then
                                    If fMulti = 2 Then
                                        sPrompt = "The selected folder appears to contain more than one copy of " & AIRPORT & _
                                        ".  Do you wish to overwrite """
                                    Else
                                        sPrompt = "How about """
                                    End If
                                    If MsgBox(sPrompt & sDesire.TrimStart("\"c) & """?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                                        tbPath_Install.Text = tbPath_Install.Text & sDesire
                                        fMulti = 1
                                        Exit For
                                    End If
                                End If
                                'No multi-select, assume last one only (truth is that order may be random)
                                sDesire = sFolder
                            End If
                        Next
                    End If
                    ' In new-install mode any copy found leads to an offer to switch to update. A
                    ' single hit leaves the textbox as the chosen folder, because only an accepted
                    ' multi-copy prompt appends the relative part.
                    If Not fInstalled And fMulti > 0 Then
                        If MsgBox(AIRPORT & " already installed in this folder.  Update it?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            rbUpdate.Checked = True
                        Else
                            tbPath_Install.Text = ""
                        End If
                    ElseIf fMulti > 1 Then
                        If MsgBox("How about """ & sDesire.TrimStart("\"c) & """?", MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                            tbPath_Install.Text = tbPath_Install.Text & sDesire
                        Else
                            tbPath_Install.Text = ""
                        End If
                    ElseIf fMulti = 0 AndAlso My.Computer.FileSystem.DirectoryExists(tbPath_Install.Text) AndAlso _
                    (My.Computer.FileSystem.GetFiles(tbPath_Install.Text, FileIO.SearchOption.SearchTopLevelOnly).Count > 0 Or _
                    My.Computer.FileSystem.GetDirectories(tbPath_Install.Text, FileIO.SearchOption.SearchTopLevelOnly).Count > 0) Then
                        If MsgBox("The selected folder is not empty and does not appear " & _
                        "to contain " & AIRPORT & ". Use it anyway", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                            tbPath_Install.Text = ""
                        End If
                    End If
                    Me.Cursor = Cursors.Arrow  'won't work in sub
                Catch ex As UnauthorizedAccessException
                    MsgBox("You are not authorized to access this folder")
                    tbPath_Install.Text = ""
                End Try

            Else
                ' A length of 3 or less, such as "C:\" or "C:", is treated as a bare drive.
                MsgBox("Please select a folder, not a drive")
                tbPath_Install.Text = ""
            End If
        End If
' Every path, including the rejection jump above, returns the textbox contents.
NotAllowed:
        Return tbPath_Install.Text
    End Function
#End Region
End Class
