Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

    Private Sub InstallOptionalScenery()
        If CUSTOM_LIGHTS Then
            For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder_Main_Scenery)
                If GetLastPathElement(sFile).StartsWith("ADE_", StringComparison.OrdinalIgnoreCase) Then
                    ' The test runs on the file name, where "Custom" cannot be at index 0.
                    ' "Custom" is tested first, so a name holding both words counts as a custom
                    ' file. Custom files are disabled for Stock lights and otherwise re-enabled.
                    If GetLastPathElement(sFile).IndexOf("Custom", StringComparison.OrdinalIgnoreCase) > 0 Then
                        If rbLights_Stock.Checked Then DisableFile(sFile) Else ReEnableFile(sFile)
                    ElseIf GetLastPathElement(sFile).IndexOf("Stock", StringComparison.OrdinalIgnoreCase) > 0 Then
                        If rbLights_Custom.Checked Then DisableFile(sFile) Else ReEnableFile(sFile)
                    End If
                End If
            Next
        End If

        ' Each slot runs only if the one before returned True, so the first empty SCENERY entry
        ' ends the chain and later slots are never visited. Fill the entries from 1 without gaps.
        ' Save All forces installation only for check boxes that are enabled.
        If OptionalItem(SCENERY_1, (chkOptionalScenery_1.Checked Or chkSaveAll.Checked) And chkOptionalScenery_1.Enabled) Then
            If OptionalItem(SCENERY_2, (chkOptionalScenery_2.Checked Or chkSaveAll.Checked) And chkOptionalScenery_2.Enabled) Then
                If OptionalItem(SCENERY_3, (chkOptionalScenery_3.Checked Or chkSaveAll.Checked) And chkOptionalScenery_3.Enabled) Then
                    If OptionalItem(SCENERY_4, (chkOptionalScenery_4.Checked Or chkSaveAll.Checked) And chkOptionalScenery_4.Enabled) Then
                        If OptionalItem(SCENERY_5, (chkOptionalScenery_5.Checked Or chkSaveAll.Checked) And chkOptionalScenery_5.Enabled) Then
                            OptionalItem(SCENERY_6, (chkOptionalScenery_6.Checked Or chkSaveAll.Checked) And chkOptionalScenery_6.Enabled)
                        End If
                    End If
                End If
            End If
        End If
        ' The "Static Aircraft\" prefix means the argument is never empty. An unset slot is taken
        ' as a folder, returns True, and the chain goes on to the next slot. Save All is not
        ' applied here.
        If OptionalItem("Static Aircraft\" & STATIC_AC_1, chkStaticAC_1.Enabled And chkStaticAC_1.Checked) Then
            If OptionalItem("Static Aircraft\" & STATIC_AC_2, chkStaticAC_2.Enabled And chkStaticAC_2.Checked) Then
                If OptionalItem("Static Aircraft\" & STATIC_AC_3, chkStaticAC_3.Enabled And chkStaticAC_3.Checked) Then
                    If OptionalItem("Static Aircraft\" & STATIC_AC_4, chkStaticAC_4.Enabled And chkStaticAC_4.Checked) Then
                        If OptionalItem("Static Aircraft\" & STATIC_AC_5, chkStaticAC_5.Enabled And chkStaticAC_5.Checked) Then
                            OptionalItem("Static Aircraft\" & STATIC_AC_6, chkStaticAC_6.Enabled And chkStaticAC_6.Checked)
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Each entry is a comma list of .bgl names (optionally with one "*" before ".bgl"), .zip
    ''' archives and folders.
    ''' </summary>
    Private Function OptionalItem(ByVal sScenery As String, ByVal bInstall As Boolean) As Boolean
        Dim sTmp As String
        'Returns false if there are no more optional scenery files for installation
        OptionalItem = False

        If sScenery <> "" Then
            ' Only the text before the first "|" is used, split on commas. For example, "a.bgl,
            ' Folder|note" gives "a.bgl" and " Folder", trimmed below. Without a "|" the whole
            ' string is used.
            Dim oScenery As String() = Split(sScenery.Substring(0, (sScenery & "|").IndexOf("|")), ",")
            Dim sBaseFile As String

            For Each sFile As String In oScenery
                sFile = sFile.Trim
                'Optional Scenery
                If sFile.EndsWith(".bgl", StringComparison.OrdinalIgnoreCase) Then

                    If sFile.Contains("*") Then
                        'Need to determine the version of the file we're working with then overwrite previous entry in sFile
                        sBaseFile = sFile.Substring(0, sFile.Length - 5) & "_" 'Strip ".bgl" and first digit of version
                        sFile = sBaseFile & sVer & ".bgl" '1. Try the addon version
                        If Not FileExists(sFolder_Main_Scenery & "\" & sFile, False) Then
                            ' sVer must be at least two characters long or Substring(2) throws.
                            ' "FS9" gives "9" here.
                            sFile = sBaseFile & sVer.Substring(2) & ".bgl" '2. Try the SimPlanBase version (e.g. "_X" instead of "FSX")
                            If Not FileExists(sFolder_Main_Scenery & "\" & sFile, False) Then
                                ' The version-less name is used without checking that it exists.
                                sFile = sBaseFile.Substring(0, sBaseFile.Length - 1) & ".bgl" '3. Try the version-less version
                            End If
                        End If
                    End If

                    'Set to avoid DeleteFile stumbling over the wildcard in BGL filenames
                    sTmp = sFolder_Main_Scenery & "\" & sFile

                    ' When installing, a file is re-enabled only if its *.xxx copy exists. Nothing
                    ' here copies in a missing BGL.
                    If bInstall Then
                        'Reset files that may have been reset previously
                        If FileExists(sTmp & ".xxx", False) Then ReEnableFile(sTmp) 'Call only if disabled file exists as it calls a MsgBox if the ReEnabled file is missing.
                    Else
                        DisableFile(sTmp)
                    End If
                    OptionalItem = True

                ElseIf sFile.EndsWith(".zip", StringComparison.OrdinalIgnoreCase) Then
                    If bInstall Then
                        ' The folder is emptied first so files from an earlier zip are not copied
                        ' again with this one.
                        DeleteFolder("Unzip", False)

                        sFile = "Optional Scenery\" & sFile
                        If FileExists(sFolder_Unique & "\" & sFile, False) Then
                            ' The result follows the last entry that set it. A .zip that is not
                            ' installed or not found leaves the earlier value, and one that unzips
                            ' nothing sets False.
                            OptionalItem = UnzipFile(sFolder_Unique & "\" & sFile, "Unzip", True) > 0
                        ElseIf FileExists(sFolder_Archive & sFile, False) Then
                            OptionalItem = UnzipFile(sFile, "Unzip", True) > 0
                        End If
                        'Note zipped files must contain paths under "...\Unzip", e.g. ....\Unzip\Scenery\BLAH.bgl; ....\Unzip\TEXTURE\BLAH.bmp
                        OptionalItemsInFolder("Unzip", bInstall)
                    End If
                Else
                    'Doesn't have an extention: probably a folder
                    If bInstall Then
                        ' A bare name is looked up under "Optional Scenery". A name containing a
                        ' backslash is taken from the archive root, as the static aircraft entries
                        ' are.
                        If Not sFile.Contains("\") Then sFile = "Optional Scenery\" & sFile
                        OptionalItemsInFolder(sFolder_Archive & sFile, bInstall)
                        OptionalItemsInFolder(sFolder_Unique & "\" & sFile, bInstall)
                    End If
                    ' Folder entries always count as found, even when not installing, so the
                    ' caller's chain continues.
                    OptionalItem = True
                End If

            Next
        End If

        ' Progress is counted once per call, also for an empty entry.
        My.Forms.ProgressBar.IncProgressBar(1)
    End Function
    Private Sub OptionalItemsInFolder(ByVal sFolder As String, ByVal bEnable As Boolean)
        'Note zipped files must contain paths under "...\Unzip", e.g. ....\Unzip\Scenery\BLAH.bgl; ....\Unzip\TEXTURE\BLAH.bmp
        If FolderExists(sFolder & "\scenery", False) Then
            CopyFiles(sFolder & "\scenery", sFolder_Main_Scenery, "", Not bEnable)
        End If
        ' Loose *.bgl files at the top level also go to scenery, besides the contents of a
        ' "scenery" subfolder.
        CopyFiles(sFolder, sFolder_Main_Scenery, "*.bgl", Not bEnable)
        If FolderExists(sFolder & "\texture", False) Then
            CopyFolders(sFolder & "\texture", sFolder_Main_Texture, "", False)
            CopyFiles(sFolder & "\texture", sFolder_Main_Texture, "", False)
        End If
        ' Textures are always passed False, whatever bEnable is.
        CopyFiles(sFolder, sFolder_Main_Texture, "*.bmp", False)
        CopyFiles(sFolder, sFolder_Main_Texture, "*.dds", False)
    End Sub
    Private Sub InstallOptionalScenery_CYYJ()
        'CVX files are disabled (renamed *.xxx) by default
        'All other files are installed (i.e. not disabled) by default
        'This routine simply reacts to the appropriate check box being set (or unchecked).

        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Activating/deactivating optional scenery")
        Dim sBase As String 'Does not include the ".xxx" extension
        Dim bInstall As Boolean

        'Fix all default files
        For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder_Main_Scenery)
            sBase = GetLastPathElement(sFile)

            ' "name.bgl.xxx" gives the base "name.bgl", so the enabled and disabled forms map to
            ' the same base.
            If sBase.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) Then
                sBase = sBase.Substring(0, sBase.Length - 4) 'Strip-off ".xxx" to give the base file name
            End If

            'Note: order of comparison is important given that several file start with the same string segments
            If sBase.StartsWith("ADE_CYYJ_", StringComparison.OrdinalIgnoreCase) Then
                ' The base name starts with "ADE_CYYJ_", so "Custom" can only match after index 0.
                If sBase.IndexOf("Custom", StringComparison.OrdinalIgnoreCase) > 0 Then
                    bInstall = rbLights_Custom.Checked
                Else
                    bInstall = rbLights_Stock.Checked
                End If
            ElseIf sBase.StartsWith("obj_Fence_Gates_", StringComparison.OrdinalIgnoreCase) Then
                If sBase.IndexOf("Base", StringComparison.OrdinalIgnoreCase) > 0 Or sBase.IndexOf("Perimeter", StringComparison.OrdinalIgnoreCase) > 0 Then
                    ' Base and perimeter gate files are enabled exactly when automatic gates are
                    ' off. The other gate files are enabled when they are on.
                    bInstall = Not chkAutoGates.Checked
                Else
                    bInstall = chkAutoGates.Checked
                End If
            ElseIf sBase.StartsWith("obj_Jetways_", StringComparison.OrdinalIgnoreCase) Then
                If sBase.IndexOf("Animated", StringComparison.OrdinalIgnoreCase) > 0 Then
                    bInstall = chkAutoJetways.Checked
                Else
                    bInstall = Not chkAutoJetways.Checked
                End If
            ElseIf sBase.StartsWith("obj_Cars-Trucks", StringComparison.OrdinalIgnoreCase) Then
                ' These check boxes are read without their Enabled state or Save All, unlike in
                ' InstallOptionalScenery.
                bInstall = chkOptionalScenery_2.Checked
            ElseIf sBase.StartsWith("obj_AirportVehicles", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkOptionalScenery_1.Checked
            ElseIf sBase.StartsWith("obj_GroundHandling", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkOptionalScenery_3.Checked
            ElseIf sBase.StartsWith("obj_People", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkOptionalScenery_4.Checked
            ElseIf sBase.StartsWith("FBP_Fence_Perimeter", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkOptionalScenery_6.Checked
            ElseIf sBase.StartsWith("sa_Museum and Baron", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkStaticAC_1.Checked
            ElseIf sBase.StartsWith("sa_Helicopters", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkStaticAC_2.Checked
            ElseIf sBase.StartsWith("sa_VFC Cessnas", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkStaticAC_3.Checked
            ElseIf sBase.StartsWith("obj_StaticAircraft", StringComparison.OrdinalIgnoreCase) Then
                bInstall = chkStaticAC_4.Checked
            Else
                ' Files matching none of the prefixes above are always enabled. Any other *.xxx
                ' file in the scenery folder is renamed back to its base name here, including
                ' files disabled by another routine.
                bInstall = True
            End If

            ' Only *.xxx and *.bgl files are renamed. Other files are left alone, and a file
            ' already in the wanted state is untouched.
            If bInstall And sFile.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) Then
                RenameFile(GetFileFolder(sFile), sBase & ".xxx", sBase)
            ElseIf Not bInstall And sFile.EndsWith(".bgl", StringComparison.OrdinalIgnoreCase) Then
                RenameFile(GetFileFolder(sFile), sBase, sBase & ".xxx")
            End If
        Next
    End Sub

    Private Sub InstallCompatibilityFiles()

        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Installing compatibility files")

        ' With any other choice, or when updating VicPlus, nothing is copied but progress still
        ' moves by one.
        If rbCompatibility_Single.Checked And Not bUpdate_VicPlus Then
            If rbUT.Checked Then
                InstallCompFiles("UT")
            ElseIf rbPNW.Checked Then
                InstallCompFiles("PNW")
            ElseIf rbVanPlus.Checked Then
                InstallCompFiles("VanPlus")
            ElseIf rbVicPlus.Checked Then
                InstallCompFiles("VicPlus")
            Else
                InstallCompFiles("Default")

                ' BCRoads is copied before EVI, so with both chosen EVI's file is the one left
                ' where names clash.
                If rbBCRoads.Checked Or rbBCRoads_and_EVI.Checked Then InstallCompFiles("BCRoads")
                If rbEVI.Checked Or rbBCRoads_and_EVI.Checked Then InstallCompFiles("EVI")

            End If
            'Note we are relying on the "overwrites existing file" rule being true to overwrite files from the previous compatibility stage
        End If

        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
    Private Sub InstallCompFiles(ByRef sName As String)
        Dim sSource As String = sFolder_Compatibility & "\" & sName

        CopyFiles(sSource & "\scenery", sFolder_Main_Scenery, "", False)
        CopyFiles(sSource & "\texture", sFolder_Main_Texture, "", False)

    End Sub
    Private Sub InstallMiscFiles()

        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Installing miscellaneous files")

        CopyFiles(sFolder_Archive & "AI\Flight Plans", sFolder_Install & "\AI", "", False)
        CopyFile(ADDON_NAME & " User Manual.pdf", sFolder_Install, False)
        CopyFile(sFolder_Archive & "halo.bmp", sFolder_Install, False)
        CopyFile(sFolder_Archive & "EULA.txt", sFolder_Install, False)

        'Update Checker
        CopyFiles(sFolder_Archive & "Update Checker", sFolder_Install & "\Update Checker", "", False)
        CopyFile(sFolder_Archive & "config.dat", sFolder_Install & "\Update Checker", False)

        'Mipmap
        CopyFiles(sFolder_Archive & "Mipmap Manager", sFolder_Install & "\Mipmap Manager", "", False)

        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
    'FS_Installer_Fixes
    Private Sub InstallVIVABase()

        ' The progress text and step appear even when VIVA is not selected.
        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Installing VIVA Base")

        If chkVIVA.Checked Then
            Dim sDefaultType As String
            Dim sScenery As String = tbPath_VIVA.Text & "\scenery"
            Dim sFolder_Viva_Source As String = sFolder_Archive & "VIVA Base\scenery\scenery_" & sVer

            If My.Computer.FileSystem.DirectoryExists(sScenery) Then
                'If the VIVA Base is already installed we need to ensure that our replacement files here do not have problems from alternates left behind
                DeleteFiles(sScenery, "AF2_*.bgl")
                DeleteFiles(sScenery, "ADE_CYYJ*.bgl")
                DeleteFiles(sScenery, "0_CYYJ-Viva*.bgl")
                DeleteFiles(sScenery, "CYYJ-Viva*.bgl")
                DeleteFiles(sScenery, "CVX_CYYJ-Viva*.bgl")
            Else
                My.Computer.FileSystem.CreateDirectory(sScenery)
            End If

            ' The common version files go first. The variant folder is copied afterwards so that
            ' its files overwrite these where names match.
            CopyFiles(sFolder_Viva_Source, sScenery, "", False)
            If rbViva_Org.Checked Then
                'VIVA Original
                sFolder_Viva_Source += "\Original"
                ' The UT defaults are used only when the UT check box is both enabled and checked.
                If chkUT.Checked And chkUT.Enabled Then
                    sDefaultType = "\UT"
                Else
                    sDefaultType = "\Default"
                End If
                CopyFiles(sFolder_Viva_Source & sDefaultType, sScenery, "", False)
            Else
                'Must be the alternate VIVA version
                sFolder_Viva_Source += "\Alex&Sam"
            End If
            'Ensure that CVX files are copied - overwriting non-CVX files if they exist (should not in CVX design)
            CopyFiles(sFolder_Viva_Source, sScenery, "", False)
        End If

        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
    Private Sub InstallAI()

        My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Installing AI")

        SaveAI(CUSTOM_AI_1, chkCustomAI_1.Checked, False)
        SaveAI(CUSTOM_AI_2, chkCustomAI_2.Checked, False)
        SaveAI(CUSTOM_AI_3, chkCustomAI_3.Checked, False)
        SaveAI(CUSTOM_AI_4, chkCustomAI_4.Checked, False)
        SaveAI(CUSTOM_AI_5, chkCustomAI_5.Checked, False)
        SaveAI(CUSTOM_AI_6, chkCustomAI_6.Checked, False)

        ' VFC AI is offered only for CYYJ. The freeware choice installs only the C172 and reads
        ' the C172 TNG box.
        If bCYYJ And chkAI_VFC.Checked Then
            If rbAI_VFC_HTAI.Checked Then 'The "High Tech vs Low Tech" option
                SaveAI("VFC-HTAI-C152", True, chkAI_VFC_TNG_152.Checked)
                SaveAI("VFC-HTAI-C172", True, chkAI_VFC_TNG_172.Checked)
            Else
                SaveAI("VFC-Freeware-C172", True, chkAI_VFC_TNG_172.Checked)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the AI aircraft folders to the aircraft path and the traffic BGLs to scenery, for
    ''' each folder named in sCategory.
    ''' </summary>
    Private Sub SaveAI(ByVal sCategory As String, ByVal bEnable As Boolean, ByVal bVFC_TNG As Boolean)
        Dim sTNG As String
        Dim sParentPath As String
        Dim sProp As String
        Dim sTextureFile, sTextureFolder As String
        Dim sBase As String

        ' Each "|"-separated name is an alternate folder under "AI". Every one that exists is
        ' processed, and a missing one is skipped.
        For Each sItem As String In Split(sCategory, "|") 'This code is designed to allow the specification of alternate folders
            sParentPath = sFolder_Archive & "AI\" & sItem.Trim

            ' With Save All, unchecked items are copied too, but bEnable is still passed as Not
            ' bEnable to the BGL copy below.
            If (bEnable Or chkSaveAll.Checked) And FolderExists(sParentPath, False) Then

                'XML
                If chkInstallACs.Checked Then
                    If FolderExists(tbPath_AC.Text, False) Then
                        For Each sPath As String In My.Computer.FileSystem.GetDirectories(sParentPath)
                            If chkInstallACs.Enabled And chkInstallACs.Checked Then
                                ' The substring keeps the leading backslash. For example,
                                ' "...\AI\VFC\Cessna" becomes tbPath_AC & "\Cessna", so the folder
                                ' keeps its name under the aircraft path.
                                sProp = tbPath_AC.Text & sPath.Substring(sPath.LastIndexOf("\"))
                                If sProp <> "" Then
                                    CopyFolder(sPath, sProp, False)
                                    If sVer = "FSX" Then
                                        ' Copy pre-sized textures for propellers, but first make sure the XML textures folder contains required *.bmp files
                                        For Each sTextureFile In My.Computer.FileSystem.GetFiles(sParentPath, FileIO.SearchOption.SearchTopLevelOnly, "prop*_FSX.bmp") 'Texture files must start with "prop" and are appended with "_FSX.bmp"
                                            sBase = GetLastPathElement(sTextureFile)
                                            ' Removes "_FSX.bmp" (8 characters), so
                                            ' "prop1_FSX.bmp" becomes "prop1.bmp".
                                            sBase = sBase.Substring(0, sBase.Length - 8) & ".bmp" 'Find the default version of the file
                                            For Each sTextureFolder In My.Computer.FileSystem.GetDirectories(sProp) 'Assume the textures file will in the same folder as the *.air file
                                                ' Prefixing "\" shifts the found index by one, so
                                                ' Substring starts just after the last backslash.
                                                ' For example, "C:\AC\Texture.1" yields "Texture.1".
                                                If sTextureFolder.Substring(("\" & sTextureFolder).LastIndexOf("\")).StartsWith("Texture", StringComparison.OrdinalIgnoreCase) Then
                                                    If FileExists(sTextureFolder & "\" & sBase, False) Then 'Only copy files if the target already exists (to avoid. if a person has manually deleted unused aircraft)
                                                        CopyFile(sTextureFile, sTextureFolder, False)
                                                        ' The FSX texture is copied under its own name
                                                        ' first, then renamed to the default name it is
                                                        ' meant to replace.
                                                        RenameFile(sTextureFolder, GetLastPathElement(sTextureFile), sBase)
                                                    End If
                                                End If
                                            Next
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If

                'BGL
                If bVFC_TNG Then sTNG = "_tng" Else sTNG = ""
                ' With sVer "FSX" the pattern is "traffic*_tng_FSX.bgl" for TNG and
                ' "traffic*_FSX.bgl" otherwise.
                CopyFiles(sParentPath, sFolder_Main_Scenery, "traffic*" & sTNG & "_" & sVer & ".bgl", Not bEnable)
            End If

        Next

        ' Progress moves once per call, not once per alternate folder.
        My.Forms.ProgressBar.IncProgressBar(1)
    End Sub
    Private Sub RestorePrevious()
        'Restore backup
        If FolderExists(sFolder_bak, False) Then

            My.Forms.ProgressBar.UpdateProgressBar(-1, -1, "Restoring installation")

            'Clear any changes made in this process
            DeleteFolder(sFolder_Main, False)
            ' Everything this installer may have written is removed before the backup is copied
            ' back, including the whole folder named in the VIVA path box.
            DeleteFolder(sFolder_Landclass, False)
            DeleteFolder(sFolder_Compatibility, False)
            DeleteFolder(sFolder_OptionalScenery, False)
            DeleteFolder(tbPath_VIVA.Text, False)

            DeleteFile(sFolder_Install & "\" & ADDON_NAME & " User Manual.pdf")
            DeleteFile(sFolder_Install & "\halo.bmp")
            DeleteFile(sFolder_Install & "\EULA.txt")
            DeleteFolder(sFolder_Install & "\Update Checker", False)
            DeleteFolder(sFolder_Install & "\Mipmap Manager", False)
            DeleteFolder(sFolder_Install & "\AI", False)

            'Restore everything to initial state
            CopyFolder(sFolder_bak & "\VIVA Base", tbPath_VIVA.Text, False)
            ' The VIVA Base backup is copied to the VIVA path and then removed from the backup, so
            ' the bulk copy below does not put it inside the install folder.
            DeleteFolder(sFolder_bak & "\VIVA Base", False)
            CopyFolder(sFolder_bak, sFolder_Install, False)

            'Restore scenery library
            'Delete SWS then overwrite with our original copy.
            DeleteFolder(sFolder_Install & "\SWS", False)
            ' The bulk copy also placed the SWS backup under the install folder. It is removed
            ' there and copied to the scenery library folder instead.
            CopyFolder(sFolder_bak & "\SWS", sFolder_SWS, False)

            My.Forms.ProgressBar.IncProgressBar(1)
        End If
    End Sub

    Private Sub Form_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.MouseClick
        ' This runs on mouse clicks, despite its name.
        Me.Focus() 'Ensure the form is the active window by forceing a focus on this form
    End Sub
    ''' <summary>
    ''' Enables are recomputed whenever the form is activated or gets focus.
    ''' </summary>
    Private Sub Form_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated, Me.GotFocus
        HandleEnables()
    End Sub
    Private Sub Form_Closing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        'Possible values are: e.CloseReason; e.Cancel

        Dim oFile As IO.StreamReader = Nothing
        Dim sLine As String

        ' Temporary files are removed only when the box is checked. In either case the End
        ' statement below stops the whole program at once.
        If chkDelTemp.Checked Then
            Try
                'Clean up temp documents
                'Note the Contents file gets a list of all the files and folders that were in the Archive before the Installer extracted anything (so the whole folder can be deleted).
                'Alternatively, if the Contents files contains a file (and NOT a folder) only THAT file is deleted

                oFile = My.Computer.FileSystem.OpenTextFileReader("Contents.txt", System.Text.Encoding.Default) 'Default ASCII
                Do While Not oFile.EndOfStream
                    sLine = oFile.ReadLine.Trim
                    ' A line containing a dot is taken as a file, so a folder name with a dot is
                    ' handled as a file. A folder line deletes only its first segment, so
                    ' "Data\Sub" removes all of "Data".
                    If sLine.Contains(".") Then
                        'Assume listing a file
                        If Not sLine.Equals("Contents.txt", StringComparison.OrdinalIgnoreCase) AndAlso
                          Not sLine.Equals("Installer.exe", StringComparison.OrdinalIgnoreCase) Then
                            'Don;t delte the listing file, or this program
                            DeleteFile(sFolder_Archive & sLine)
                        End If
                    ElseIf sLine <> "" Then
                        'Assume listing of folder (delimited by lack of "." or "\" - stop "GetDirectories" from complaining about a null file name
                        'Note to also delete files in a sub-folder we need to bake out to the first folder level
                        DeleteFolder(sFolder_Archive & sLine.Substring(0, (sLine & "\").IndexOf("\")), False)
                    End If
                Loop
                ' The reader is closed before Contents.txt itself is deleted, because the file
                ' stays open until then.
                oFile.Close()
                oFile.Dispose()
                DeleteFile(sFolder_Archive & "Contents.txt")
            Catch ex As Exception
                ' An error stops the loop, so entries after the failing one remain, and so does
                ' Contents.txt.
                MsgBox("Unable to read file list (""Contents.txt"") or to clear one or more temporary files." & vbCrLf & vbCrLf & ex.Message)
                If oFile IsNot Nothing Then
                    oFile.Close()
                    oFile.Dispose()
                End If
            End Try
        End If

        End
    End Sub

    Private Function FindSceneryLibrary() As String
        ' Returns the full path of scenery.cfg, or an empty string after telling the user it was
        ' not found.
        Dim sFSFolder As String
        Dim sPath As String
        Dim dtNewest As Date
        Dim dtNext As Date
        Dim lCommons_Count As New List(Of String)

        'Find the FSX Scenery Library file
        If rbFS9.Checked And sPath_FS9 <> "" Then 'If we are an configuring a sim for FS9
            sFSFolder = sPath_FS9 & "\scenery.cfg"
            If Not FileExists(sFSFolder, False) Then sFSFolder = ""
        ElseIf rbFSX.Checked And sPath_FSX <> "" Then 'If we are an configuring a sim for FSX
            sFSFolder = ""
            sPath = ""
            ' Any real write time is later than this minimum, so the first file found is always
            ' taken.
            dtNewest = New Date(0)

            For i As Integer = 0 To 2 'Check 3 potential locations (we use the most recently updated file, but prioritize system over user specific)
                ' An error at one location skips only that location.
                Try
                    Select Case i
                        Case 0
                            sFSFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
                        Case 1
                            sFSFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)
                        Case 2
                            sFSFolder = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
                    End Select

                    sFSFolder = sFSFolder & "\Microsoft\FSX\scenery.cfg"

                    If FileExists(sFSFolder, False) Then
                        dtNext = My.Computer.FileSystem.GetFileInfo(sFSFolder).LastWriteTime
                        If dtNext > dtNewest Then
                            dtNewest = dtNext
                            sPath = sFSFolder
                        End If
                        ' A scenery.cfg in CommonApplicationData ends the search at once. Its date
                        ' is not compared, the user locations are never checked, and the
                        ' multiple-copies prompt cannot appear.
                        If i = 0 Then Exit For 'The system copy takes priority over user specific copies
                        ' Only the two user locations are counted, so the prompt appears only when
                        ' both hold a scenery.cfg.
                        lCommons_Count.Add(sFSFolder & " (" & dtNext.ToString & ")")
                    End If
                Catch
                    'Ignore
                End Try
            Next

            sFSFolder = sPath
            If lCommons_Count.Count > 1 And Not bMsgIssued_SL Then
                ' Cancel returns an empty path, which also brings up the "Unable to locate"
                ' message below.
                If MsgBox("More than one copy of the Scenery Library found.  The one most-recently modified will be updated", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                    sFSFolder = ""
                Else
                    ' This is set only on OK, so later calls skip the prompt. After Cancel the
                    ' prompt is shown again.
                    bMsgIssued_SL = True 'We have already informed the user about multiple files; avoid nagging. 
                End If
            End If
        Else
            sFSFolder = ""
        End If
        If sFSFolder = "" Then
            'FS Library not found
            MsgBox("Unable to locate " & IIf(rbFSX.Checked, "FSX", "FS9") & " Scenery Library")
        End If

        Return sFSFolder
    End Function
End Class
