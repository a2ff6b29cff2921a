' Converts BMP and DDS images in a source folder, and optionally its subfolders, into new BMP or
' DDS files that keep each image's detected format, with or without mipmaps. It can also list
' those images with their format and size. Each file goes from the native MW_DLL library into a
' work-folder Targa file, and is then compressed again to a target in a save folder or, in update
' mode, over the source file. The source folder, save folder and file mask are fields shared by
' the event handlers and are kept in step with the text boxes. EnableControls is called after each
' change to keep the buttons consistent with them. Both folders are loaded from an INI file on
' start and written back on close.
Imports System.Text
Imports System.IO
Public Class MipmapManager
    ''' <summary>
    ''' Format codes passed to the MW_DLL compressors; GetSaveFormat turns a format string from
    ''' GetFileFormat into one of these, and returns 0 for anything it does not recognise.
    ''' </summary>
    Private Const TF_DXT1_na As Integer = 10
    Private Const TF_DXT1 As Integer = 11
    Private Const TF_DXT3 As Integer = 12
    Private Const TF_DXT5 As Integer = 13
    Private Const TF_RGB4444 As Integer = 14
    Private Const TF_RGB1555 As Integer = 15
    Private Const TF_RGB565 As Integer = 16
    Private Const TF_RGB8888 As Integer = 17
    Private Const TF_RGB888 As Integer = 18
    Private Const TF_RGB555 As Integer = 19

    Private Const TF_8Bit As Integer = 20

    Private Const TF_TGA As Integer = -1

    Private Const VERSION As String = "0.05"
    Private Const APP_NAME As String = "Mipmap Manager"
    ''' <summary>
    ''' Keys of the two "key=value" lines in Mipmap Manager.ini, shared by the loader through
    ''' GetIniVar and by SaveIniFile.
    ''' </summary>
    Private Const INI_PATH_SOURCE As String = "Source path"
    Private Const INI_PATH_SAVE As String = "Save path"

    Private sFolder_Source As String = ""
    Private sFolder_Save As String = ""
    ''' <summary>
    ''' Scratch folder under the program folder; sPath_Temp is the throwaway output of the
    ''' conversion that ListImages uses only to read each image's header data.
    ''' </summary>
    Private sFolder_Work As String = Application.StartupPath() + "\Work"
    Private sPath_Temp As String = sFolder_Work + "\Temp.bmp"
    ''' <summary>
    ''' File pattern passed to every GetFiles search; "*.*" means every file, and the real type
    ''' filter is applied later by extension.
    ''' </summary>
    Private sMask As String = "*.*"

    ''' <summary>
    ''' Checked after each file in Go_Clicked, which resets it to False before it starts; when True
    ''' the loop stops and the abort message is shown instead of the report.
    ''' </summary>
    Friend bAbort As Boolean

    Private Sub MakeTextures_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim arrIni As New List(Of String)

        Text = APP_NAME + " - Version " + VERSION
        rbMipmaps_Yes.Checked = True

        ' The folders are read only when the INI file yields at least one line, so a first run
        ' starts with empty folders and the buttons that need them stay disabled.
        If ReadTextFile_List(Application.StartupPath() + "\Mipmap Manager.ini", arrIni) > 0 Then
            sFolder_Source = GetIniVar(INI_PATH_SOURCE, arrIni)
            tbPath_Source.Text = sFolder_Source
            sFolder_Save = GetIniVar(INI_PATH_SAVE, arrIni)
            tbPath_Save.Text = sFolder_Save
        End If
        EnableControls()
    End Sub

    ''' <summary>
    ''' The folders are saved before anything else, so they are kept even if closing the progress
    ''' bar or the listing fails.
    ''' </summary>
    Private Sub Form_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        SaveIniFile()
        ProgressBar.CloseProgressBar()
        CloseListing()
    End Sub

    ''' <summary>
    ''' Returns the text after the first "=" of the first line that starts with sField, ignoring
    ''' case, and whose next non-blank character is "="; returns "" when no line matches.
    ''' </summary>
    Friend Function GetIniVar(ByVal sField As String, ByRef listVar As List(Of String)) As String
        Dim i As Integer
        Dim s As String

        For i = 0 To listVar.Count - 1
            s = listVar.Item(i)
            ' For example "source path = C:\Tex" matches the field "Source path" and gives
            ' "C:\Tex", while "Source paths=x" does not match because "s" follows the key.
            If s.StartsWith(sField, StringComparison.InvariantCultureIgnoreCase) AndAlso s.Substring(sField.Length).Trim()(0) = "=" Then
                Return s.Substring(s.IndexOf("=") + 1).Trim()
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes both folders every time, so a field that is empty on close is stored as an empty
    ''' value and loads back as empty.
    ''' </summary>
    Private Sub SaveIniFile()
        Dim listVar As New List(Of String)

        listVar.Add(INI_PATH_SOURCE + "=" + sFolder_Source)
        listVar.Add(INI_PATH_SAVE + "=" + sFolder_Save)
        WriteTextFile_List(Application.StartupPath() + "\Mipmap Manager.ini", listVar)
    End Sub

    ''' <summary>
    ''' The text box is changed only on OK with a non-empty path, and that change fires its
    ''' TextChanged handler, so the matching folder field is updated through the handler rather than
    ''' here.
    ''' </summary>
    Private Sub ChooseFolder(ByVal tbFolder As TextBox, sStart As String, ByVal fShowNew As Boolean)
        Dim sPath As String
        Dim objDisplay As New System.Windows.Forms.FolderBrowserDialog

        objDisplay.SelectedPath = sStart
        If fShowNew Then
            objDisplay.ShowNewFolderButton = True
        End If

        If objDisplay.ShowDialog = Windows.Forms.DialogResult.OK Then
            sPath = objDisplay.SelectedPath
            If sPath <> "" Then
                tbFolder.Text = sPath
            End If
        End If
        objDisplay.Dispose()
    End Sub

    ''' <summary>
    ''' The subfolder box is enabled only when the source folder exists and has at least one
    ''' subdirectory; the listing and processing code use its Checked state only while it is
    ''' enabled.
    ''' </summary>
    Private Sub EnableControls()
        chkSubDir.Enabled = sFolder_Source <> "" AndAlso FolderExists(sFolder_Source, False) AndAlso My.Computer.FileSystem.GetDirectories(sFolder_Source).Count > 0
        chkMipmaps_Dither.Enabled = rbMipmaps_Yes.Checked
        tbPath_Save.Enabled = Not chkUpdate.Checked
        btnPath_Save.Enabled = Not chkUpdate.Checked
        btnListFiles.Enabled = sFolder_Source <> ""
        ' Processing needs a source folder and either update mode, which writes back into the
        ' source, or a save folder.
        btnGo.Enabled = btnListFiles.Enabled And (chkUpdate.Checked Or sFolder_Save <> "")
    End Sub

    ''' <summary>
    ''' Sets sMask either from a file picked in the dialog or from the mask text box when it loses
    ''' focus, then makes the mask usable as a search pattern.
    ''' </summary>
    Private Sub GetMask_Filename(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tbMask.LostFocus, btnFileName.Click
        Dim i As Integer
        Dim sb As New StringBuilder(sMask, 260)

        If sender Is btnFileName Then 'Select file.
            ' The dialog starts from the current mask and writes the chosen path back into the
            ' same 260-character buffer.
            MW_DLL.MWGFX.MWOpenImageDialog(sFolder_Source, sb)
            sMask = sb.ToString()
            i = sMask.LastIndexOf("\")
            ' A full path to an existing file is split: its folder becomes the source folder and
            ' its name becomes the mask, so only that one file is matched. Setting the text box
            ' also runs GetSourceFolder.
            If i >= 0 AndAlso FileExists(sMask, False) Then
                sFolder_Source = sMask.Substring(0, i)
                tbPath_Source.Text = sFolder_Source
                sMask = sMask.Substring(i + 1)
            End If
            tbMask.Text = sMask
        Else
            sMask = tbMask.Text
        End If

        ' An empty mask becomes "*.*" and a mask without a dot gets ".*", so "tree" becomes
        ' "tree.*" and matches tree.bmp and tree.dds.
        If sMask = "" Then
            sMask = "*.*"
        Else
            If sMask.IndexOf(".") < 0 Then
                sMask += ".*"
            End If
        End If

        EnableControls()
    End Sub


    Private Sub chkUpdate_Clicked(sender As Object, e As EventArgs) Handles chkUpdate.Click
        EnableControls()
    End Sub


    Private Sub rbMipmaps_Clicked(sender As Object, e As EventArgs) Handles rbMipmaps_Yes.Click, rbMipmaps_No.Click
        EnableControls()
    End Sub

    ''' <summary>
    ''' Both the browse button and typing end with the folder read back from the text box, so the
    ''' field always equals what the box shows.
    ''' </summary>
    Private Sub GetSourceFolder(ByVal sender As Object, ByVal e As EventArgs) Handles tbPath_Source.TextChanged, btnPath_Source.Click
        If sender Is btnPath_Source Then
            ChooseFolder(tbPath_Source, sFolder_Source, False)
        End If
        sFolder_Source = tbPath_Source.Text
        EnableControls()
    End Sub

    Private Sub GetSaveFolder(ByVal sender As Object, ByVal e As EventArgs) Handles tbPath_Save.TextChanged, btnPath_Save.Click
        If sender Is btnPath_Save Then
            ChooseFolder(tbPath_Save, sFolder_Save, False)
        End If
        sFolder_Save = tbPath_Save.Text
        EnableControls()
    End Sub

    ''' <summary>
    ''' Builds a text listing of each BMP and DDS file under the mask, with its mipmap flag, format
    ''' and size, writes it to Work\FileList.txt and opens it with the program the system associates
    ''' with .txt files.
    ''' </summary>
    Private Sub ListImages(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnListFiles.Click
        Dim i As Integer
        Dim s_file, sMessage, sFormat, sRelative As String
        Dim fAlpha As Boolean
        Dim nHeight, nWidth As Integer
        Dim p As New MW_DLL.Pic
        Dim objProcess As Process = Nothing
        Dim aryProcess As New List(Of String)

        sFormat = ""
        nHeight = 0
        nWidth = 0
        fAlpha = False
        ' Any listing still open in Notepad is closed first, so the file can be rewritten and only
        ' the new listing is shown.
        CloseListing() 'Close a possible previous listing

        Dim objSearchOption As FileIO.SearchOption
        If chkSubDir.Enabled And chkSubDir.Checked Then
            objSearchOption = FileIO.SearchOption.SearchAllSubDirectories
        Else
            objSearchOption = FileIO.SearchOption.SearchTopLevelOnly
        End If

        ProgressBar.NewProgressBar(My.Computer.FileSystem.GetFiles(sFolder_Source, objSearchOption, sMask).Count, "")

        Try
            For Each s_file In My.Computer.FileSystem.GetFiles(sFolder_Source, objSearchOption, sMask)
                ' Only .bmp and .dds files count, and any file whose name contains "Fresnel" is
                ' skipped; the progress bar is advanced only for these, so it may stop short of
                ' the count it was started with.
                If (s_file.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase) Or s_file.EndsWith(".dds", StringComparison.OrdinalIgnoreCase)) And GetLastPathElement(s_file).IndexOf("Fresnel", StringComparison.OrdinalIgnoreCase) < 0 Then
                    ' The "+ 1" drops the separator after the source folder, so C:\Tex\sub\a.dds
                    ' under C:\Tex becomes "sub\a.dds".
                    sRelative = s_file.Substring(sFolder_Source.Length + 1)

                    'clear the comments
                    For i = 0 To p.Comment.Length - 1
                        ' The same Pic object is reused for every file, so blanking its comment
                        ' stops text from the previous image from being parsed for this one.
                        p.Comment(i) = Chr(32)
                    Next

                    ' A negative result from the conversion means the file could not be read and
                    ' is listed as such; on success only the header data placed in p is used.
                    If MW_DLL.MWGFX.Pic_Convert(s_file, sPath_Temp, p, 1, 1, TF_RGB8888, 1) >= 0 Then
                        GetFileFormat(s_file, p, sFormat, fAlpha, nHeight, nWidth)
                        If sFormat <> "" Then
                            ' The asterisk shows the value GetFileFormat returns through its
                            ' mipmap parameter, which is what the "M" column of the header means.
                            sMessage = IIf(fAlpha, "* ", "  ")
                            If sFormat = "8" Or sFormat = "24" Or sFormat = "32" Then
                                sMessage += sFormat + "-bit"
                            Else
                                sMessage += sFormat
                            End If
                            ' Bit depths are shown as "8-bit", "24-bit" or "32-bit", other formats
                            ' as their raw text, e.g. "* DXT5" padded to ten characters followed
                            ' by "512 x 256".
                            sMessage = sMessage.PadRight(10, Chr(32)) + nWidth.ToString() + " x " + nHeight.ToString()
                        Else
                            i = s_file.LastIndexOf(".")
                            If i > 0 And i < (s_file.Length - 1) Then
                                sMessage = "  " + s_file.Substring(i + 1).ToUpper() + " file"
                            Else
                                sMessage = "  " + "Unknown type"
                            End If
                        End If
                        ' Each line is padded to 22 characters before " - " and the relative path,
                        ' so the paths line up under the "File" header.
                        aryProcess.Add(sMessage.PadRight(22, Chr(32)) + " - " + sRelative)
                    Else
                        aryProcess.Add("Unable to load file - " + sRelative)
                    End If

                    ProgressBar.IncProgressBar(1)
                End If
            Next
            ProgressBar.CloseProgressBar()
            Beep()

            'DISPLAY LIST
            Dim sName As String = Application.StartupPath() + "\Work\FileList.txt"
            ' The two header lines are added only when at least one file was found, so an empty
            ' result gives a message instead of a file.
            If aryProcess.Count > 0 Then
                aryProcess.Insert(0, "M Format    W x H             File")
                aryProcess.Insert(1, "----------------------------------------------------")
                If WriteTextFile_List(sName, aryProcess) Then
                    Try
                        objProcess = New Process With {.EnableRaisingEvents = True}
                        objProcess.StartInfo().FileName = sName
                        objProcess.StartInfo().WindowStyle = ProcessWindowStyle.Normal
                        objProcess.Start()
                    Catch ex As Exception
                        MsgBox("Unable to show file listing." + vbNewLine + ex.Message, MsgBoxStyle.Critical)
                    End Try
                    Exit Sub
                End If
            Else
                MsgBox("No files in folder(s).")
                Exit Sub
            End If
        Catch ex As AccessViolationException
            MsgBox(" A memory access violation has occurred.  This happens occasionally for unexplained reasons.  Mipmap Manager will now close.")
            End

        End Try
    End Sub

    ''' <summary>
    ''' Recompresses every matching BMP or DDS file into the same format it already has, writing to
    ''' the save folder with the source's subfolder layout, or in place when updating. Per-file
    ''' errors are collected into Report.txt.
    ''' </summary>
    Private Sub Go_Clicked(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGo.Click
        Dim s_file, sSubFolder, sStub, sStart, sName, sFolder_Target, sFile_Target, sFile_TGA, sFile_Temp, sError, sMessage As String
        Dim arrIgnore(), sLine, sExtension, sFile_Backup, sFile_Alpha, sResult, sSubFolder_Previous, sFormat As String
        Dim objProcess1 As Process = Nothing
        Dim objProcess2 As Process = Nothing
        Dim aryProcess As New List(Of String)
        Dim nCnt, nFormat, nHeight, nWidth As Integer
        Dim fMipmaps, fBump, fAlpha As Boolean
        Dim p As New MW_DLL.Pic
        Dim objSearchOption As FileIO.SearchOption

        arrIgnore = Nothing
        fAlpha = False
        sFormat = ""
        sMessage = ""
        ' The abort flag is cleared before the loop, so an abort from an earlier run does not stop
        ' this one.
        bAbort = False

        'SET UP FOLDER ***************************************
        sStart = Application.StartupPath() + "\Work"
        CreateFolder(sStart)

        ' Same search setup and mask rules as ListImages and GetMask_Filename, applied again in
        ' case the mask was never normalised.
        If chkSubDir.Enabled And chkSubDir.Checked Then
            objSearchOption = FileIO.SearchOption.SearchAllSubDirectories
        Else
            objSearchOption = FileIO.SearchOption.SearchTopLevelOnly
        End If

        If sMask = "" Then
            sMask = "*.*"
        ElseIf sMask.IndexOf(".") < 0 Then
            sMask += ".*"
        End If

        'Set up cycle *******************************************
        If FolderExists(sFolder_Source, True) Then
            ' The prompt repeats until the folder exists or the user cancels. An in-place update
            ' needs no save folder.
            Do While Not chkUpdate.Checked AndAlso Not FolderExists(sFolder_Save, False)
                If MsgBox("Save folder does not exist.  Do you want to create it?", MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then Exit Sub
                CreateFolder(sFolder_Save)
            Loop

            'Save files into strings
            sFile_TGA = sStart + "\TGA.tga"
            ' Fixed scratch files in the Work folder; every source file is converted into the same
            ' TGA and backed up into the same backup.bmp, so each file must be finished before the
            ' next starts.
            sFile_Temp = sStart + "\24Bit.bmp"
            sFile_Alpha = sStart + "\alpha.bmp"
            sFile_Backup = sStart + "\backup.bmp"

            ProgressBar.NewProgressBar(My.Computer.FileSystem.GetFiles(sFolder_Source, objSearchOption, sMask).Count, "")

            nCnt = 0
            sSubFolder = "*"
            For Each s_file In My.Computer.FileSystem.GetFiles(sFolder_Source, objSearchOption, sMask)
                Try
                    ' The last three characters decide the type, and they are also reused as the
                    ' output extension, so a target always gets a lowercase ".bmp" or ".dds".
                    sExtension = s_file.Substring(s_file.Length - 3).ToLower()
                    If sExtension.Equals("bmp") Or sExtension.Equals("dds") Then 'Use extension
                        sResult = ""
                        sLine = s_file.Substring(sFolder_Source.Length + 1)
                        sStub = GetLastPathElement(s_file)
                        sFolder_Target = GetFileFolder(s_file)
                        ' sSubFolder starts as "*", which no relative folder can equal. The first
                        ' file therefore always counts as a change of folder.
                        sSubFolder_Previous = sSubFolder
                        If Not sLine.Equals(sStub, StringComparison.OrdinalIgnoreCase) Then
                            ' For source C:\Tex and file C:\Tex\sub\a.dds, sLine is "sub\a.dds"
                            ' and sStub "a.dds", which gives sSubFolder "\sub".
                            sSubFolder = "\" + sLine.Substring(0, sLine.Length - sStub.Length - 1)
                        ElseIf sSubFolder = "*" Then
                            sSubFolder = ""
                        End If

                        If Not sSubFolder.Equals(sSubFolder_Previous, StringComparison.OrdinalIgnoreCase) Then
                            sFormat = Nothing
                            ' Format.txt is reread only when a file's subfolder differs from the
                            ' previous file's, and sFormat is cleared at the same time.
                            ReadTextFile_Line(sFolder_Source + sSubFolder + "\" + "Format.txt", arrIgnore)
                        End If

                        ' The last four characters are dropped, which matches the three-letter
                        ' extension check on sExtension.
                        sName = sStub.Substring(0, sStub.Length - 4)

                        'Make a Targa file (1)
                        sError = getMWGFXErrorMessage(MW_DLL.MWGFX.TargaFromAny(sFile_TGA, s_file, p), "Convert to TGA")


                        '******************************* PROCESS FILE ********************************
                        GetFileFormat(s_file, p, sFormat, fMipmaps, nHeight, nWidth)
                        ' A file goes on only if the Targa conversion succeeded and a format
                        ' string was found; files failing either test are skipped without a report
                        ' line.
                        If sError = "" And sFormat <> "" Then
                            If chkUpdate.Checked() Then
                                sFile_Target = sFolder_Source
                            Else
                                sFile_Target = sFolder_Save
                            End If
                            ' The target keeps the file's subfolder below either the save folder
                            ' or, when updating, the source folder itself. sExtension supplies
                            ' the lowercase extension.
                            sFile_Target = sFile_Target + sSubFolder + "\" + sName + "." + sExtension
                            ' A zero code means the format string was not recognised and sends the
                            ' file to the "Unrecognized source file format" branch.
                            nFormat = GetSaveFormat(sFormat)
                            If nFormat Then 'New image file
                                ' The mipmap value that GetFileFormat detected is replaced here by
                                ' the user's choice, and dithering is used only when mipmaps are
                                ' wanted.
                                fMipmaps = rbMipmaps_Yes.Checked
                                fBump = fMipmaps And chkMipmaps_Dither.Checked

                                ' The target is backed up and deleted only after the Targa copy
                                ' exists; in update mode the target is the source file itself, so
                                ' this order keeps the image data available.
                                DeleteFile(sFile_Backup)
                                CopyFile(sFile_Target, sFile_Backup, False)
                                DeleteFile(sFile_Target) 'Delete old file and copy over a good one later
                                CreateFolder(GetFileFolder(sFile_Target))

                                ' sFile_Target ends with the lowercased sExtension, so this
                                ' case-sensitive test also matches a source named .DDS.
                                If sFile_Target.EndsWith(".dds") Then
                                    ' CInt(True) is -1 in Visual Basic, so -CInt turns the flags
                                    ' into 1 for True and 0 for False for the native call.
                                    If MW_DLL.MWDDS.TGAcompressDDS(sFile_TGA, nFormat, -CInt(fMipmaps), -CInt(fBump), sFile_Target) <> 0 Then 'Make a DDS file (2)
                                        sError = GenericErrorMessage("Create extended BMP")
                                    End If
                                Else
                                    If MW_DLL.MWDDS.TGAcompressBMP(sFile_TGA, nFormat, -CInt(fMipmaps), -CInt(fBump), sFile_Target) <> 0 Then
                                        sError = GenericErrorMessage("Create extended BMP")
                                    End If
                                End If

                                'Copy back old file and tell me what happened
                                If Not FileExists(sFile_Target, False) Then
                                    ' If the compressor left no output, the backed-up original is
                                    ' restored, so a failed file keeps its old content, or stays
                                    ' absent if there was no target before.
                                    CopyFile(sFile_Backup, sFile_Target, False) 'File didn't exist after processing, so copy it back again
                                Else
                                    If sFile_Target.EndsWith(".bmp") And sError <> "" Then 'The BMP compressor may report an error although it wrote the file
                                        sError = ""
                                    End If
                                End If

                                ' Only files without an error count toward nCnt; each failure adds
                                ' a line with its relative path and message.
                                If sError <> "" Then
                                    sMessage += s_file.Substring(sFolder_Source.Length + 1) + " - " + sError + vbNewLine
                                Else
                                    nCnt += 1
                                End If
                            Else
                                sError = GenericErrorMessage("Unrecognized source file format") 'We had a source file, but this application didn't recognise the format
                                sMessage += s_file.Substring(sFolder_Source.Length + 1) + " - " + sError + vbNewLine
                            End If
                        End If
                    End If
                Catch ex As Exception
                    MsgBox(s_file + vbNewLine + vbNewLine + ex.Message)
                End Try

                ' The flag is checked after every file, even one that threw, so an abort takes
                ' effect between files and never in the middle of one.
                If bAbort Then
                    Exit For
                Else
                    ProgressBar.IncProgressBar(1)
                End If
            Next

            ProgressBar.CloseProgressBar()
            Beep()

            ' Abort takes priority over errors; otherwise the error report is opened, and only a
            ' run with no errors gets a plain message.
            If bAbort Then
                MsgBox(nCnt.ToString() + " files processed. Aborted")
            ElseIf sMessage <> "" Then
                WriteTextFile(Application.StartupPath() + "\Report.txt", "The following errors were encountered:" + vbNewLine + vbNewLine + sMessage, False)
                objProcess2 = New Process
                objProcess2.StartInfo.FileName = Application.StartupPath + "\Report.txt"
                objProcess2.Start()
            ElseIf nCnt = 0 Then
                MsgBox("No files processed.")
            Else
                MsgBox("All files processed.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' A non-zero library result becomes the library's message text followed by the step in
    ''' parentheses, e.g. "(Convert to TGA)"; zero gives "", which callers treat as success.
    ''' </summary>
    Private Function getMWGFXErrorMessage(ByVal nResult As Integer, ByVal sPlace As String) As String
        If nResult Then Return MW_DLL.MWGFX.TargaMessage(nResult) + " (" + sPlace + ")"
        Return ""
    End Function

    Private Function GenericErrorMessage(ByVal sPlace As String) As String
        Return ("Processing error (" + sPlace + ")")
    End Function
    ''' <summary>
    ''' Reads the size from pic and the format from the text that the library stored in pic.Comment.
    ''' It then reads the file's own header to decide whether the file has mipmaps, which it returns
    ''' through bMipmaps.
    ''' </summary>
    Private Sub GetFileFormat(ByRef file As String, ByRef pic As MW_DLL.Pic, ByRef sFormat As String, ByRef bMipmaps As Boolean, ByRef nHeight As Integer, ByRef nWidth As Integer)
        Dim data(256) As Byte
        Dim s, t As String
        Dim a, n As Integer

        nHeight = pic.Height
        nWidth = pic.Width

        If file.EndsWith(".tga", StringComparison.OrdinalIgnoreCase) Then
            sFormat = "TGA"
            bMipmaps = False
        Else
            ' Only comments that start with "BMP" or "DDS" are parsed; any other comment gives an
            ' empty format, so the file is skipped by both callers.
            s = GetStringFromChars(pic.Comment, 0, pic.Comment.Length)
            If s.StartsWith("BMP") Or s.StartsWith("DDS") Then
                a = s.IndexOf("dxt", StringComparison.OrdinalIgnoreCase)
                If a > 0 Then
                    ' A "dxt" match takes four characters, so "DDS DXT5 ..." gives "DXT5", which
                    ' GetSaveFormat matches without regard to case.
                    sFormat = s.Substring(a, 4)
                Else
                    a = s.IndexOf("bit")
                    If a > 2 Then
                        ' The two characters starting three before "bit" are the depth, so
                        ' "24-bit" gives "24".
                        sFormat = s.Substring(a - 3, 2)
                        If sFormat = "16" Then
                            ' For 16-bit images the text after "bit" and one more character is
                            ' checked for a bracketed layout, e.g. "16-bit (565)" gives "565".
                            t = s.Substring(a + 4)
                            If t(0) = "(" Then
                                a = t.IndexOf(")")
                                If a > 0 Then sFormat = t.Substring(1, a - 1)
                            End If
                        End If
                    Else
                        ' Text with "256 Colours" and no "bit" is treated as the 8-bit format.
                        a = s.IndexOf("256 Colours")
                        If a > 0 Then
                            sFormat = "8"
                        Else
                            sFormat = ""
                        End If
                    End If
                End If
                bMipmaps = False

                'Read data files for MipMaps
                If ReadDataFile(file, data, 0, 256) > 0 Then
                    ' For BMP, the four bytes at offset 10 are the file's pixel-data offset; when
                    ' the header area is larger than the 256 bytes already read, it is read again
                    ' at full length.
                    If s.StartsWith("BMP") Then
                        n = BitConverter.ToInt32(data, 10)
                        If n > 256 Then
                            ReDim data(n)
                            ReadDataFile(file, data, 0, n)
                        End If
                        ' Offset 14 holds the size of the info header, so the scan covers only the
                        ' bytes between that header and the pixel data.
                        a = 14 + BitConverter.ToInt32(data, 14)
                        For i As Integer = a To BitConverter.ToInt32(data, 10) - 4
                            ' Where the four characters "FS70" occur, the integer 14 bytes after
                            ' the marker decides the flag: above zero means mipmaps.
                            If Chr(data(i)) = "F" AndAlso Chr(data(i + 1)) = "S" AndAlso Chr(data(i + 2)) = "7" AndAlso Chr(data(i + 3)) = "0" Then
                                bMipmaps = BitConverter.ToInt32(data, i + 14) > 0
                            End If
                        Next i
                    Else
                        ' For DDS, byte 28 is the header's mipmap count, counted from the start of
                        ' the file and including the four-byte magic; a count above one means more
                        ' than the base image.
                        bMipmaps = BitConverter.ToInt32(data, 28) > 1
                    End If
                End If
            Else
                sFormat = ""
            End If
        End If
    End Sub

    ''' <summary>
    ''' Matches without regard to case, and "444" and "4444" give the same code; anything else,
    ''' including "16" and "TGA", returns 0.
    ''' </summary>
    Private Function GetSaveFormat(ByVal sFormat As String) As Integer
        GetSaveFormat = 0
        Select Case sFormat.ToLower
            Case "8"
                GetSaveFormat = TF_8Bit
            Case "24"
                GetSaveFormat = TF_RGB888
            Case "32"
                GetSaveFormat = TF_RGB8888
            Case "dxt1"
                GetSaveFormat = TF_DXT1
            Case "dxt3"
                GetSaveFormat = TF_DXT3
            Case "dxt5"
                GetSaveFormat = TF_DXT5
            Case "444", "4444"
                GetSaveFormat = TF_RGB4444
            Case "1555"
                GetSaveFormat = TF_RGB1555
            Case "565"
                GetSaveFormat = TF_RGB565

        End Select
    End Function

    ''' <summary>
    ''' Closes the listing from an earlier ListImages call by killing every Notepad process whose
    ''' window title starts with "FileList.txt", with any unsaved edits in that window lost.
    ''' </summary>
    Private Sub CloseListing()
        Dim p As Process

        For Each p In Process.GetProcessesByName("NotePad")
            If p.MainWindowTitle.StartsWith("FileList.txt") Then p.Kill()
        Next
    End Sub
End Class
