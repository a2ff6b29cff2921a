Imports System.IO
Imports Ionic.Zip

Partial Public Class FS_Installer
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' With neither flag set, only an exact match returns 1. A delete that finds nothing
    ''' returns 0.
    ''' </summary>
    Private Function SceneryLibrary(ByVal sLocal As String, ByVal bCreate As Boolean, ByVal sName As String, ByVal bDelete As Boolean, ByVal bEnable As Boolean) As Integer
        'read the scenery.cfg file. If bCreate, add the folder to the scenery.cfg.
        'if bDelete, remove the entry of the specified folder
        '1 = exists, created or deleted, 0 = not found, -1 = error
        Dim bFound As Boolean = False
        Dim sFile() As String = Nothing
        Dim sPath_Library As String = FindSceneryLibrary()
        ' An empty library path or an empty sLocal is an error (-1), not a miss (0).
        If sPath_Library = "" Or sLocal = "" Then Return -1
        If Not ReadTextFile_Line(sPath_Library, sFile) Then Return -1
        Dim sRoot As String
        If rbFS9.Checked Then
            sRoot = sPath_FS9
        Else
            sRoot = sPath_FSX
        End If

        'find the last entry in the FS9.library and the last layer
        'assume they must be in sequence, so first found = last found
        'unless we are deleting an entry - then note where it is - but keep searching for the last entry
        Dim I As Integer
        Dim iLine As Integer
        Dim iLastEntry As Integer
        Dim iLastArea As Integer
        Dim iLastLayer As Integer
        Dim iDelete As Integer
        Dim sLine As String
        Dim sTemp As String
        iLastArea = 0
        iLastLayer = 0
        iLastEntry = -1 'last entry in existing file
        I = 0
        iDelete = -1 'starting line to delete
        Do Until I >= sFile.Length
            sLine = Trim(sFile(I))
            If sLine.TrimStart.StartsWith("[Area.", StringComparison.OrdinalIgnoreCase) Then
                'find the last [area.

                iLastEntry = I
                ' Val reads the leading digits after "[Area.", so "[Area.012]" gives 12.
                ' Taking the maximum gives the new entry a number above every existing one,
                ' even when entries are out of order.
                iLastArea = System.Math.Max(iLastArea, CInt(Val(sLine.Substring(6))))
            ElseIf sLine.TrimStart.StartsWith("Local", StringComparison.OrdinalIgnoreCase) Then
                sTemp = GetStringValue(sLine)
                ' Local may be stored relative to the simulator root, so it is compared both
                ' as written and with sRoot prefixed. This is a prefix test, so a delete
                ' removes every entry whose path starts with sLocal. The exists check below
                ' needs an exact match.
                If sTemp.StartsWith(sLocal, StringComparison.OrdinalIgnoreCase) OrElse (sRoot & "\" & sTemp).StartsWith(sLocal, StringComparison.OrdinalIgnoreCase) Then
                    'Local exists
                    If bDelete And iLastEntry >= 0 Then
                        'delete the entry
                        'find the next entry
                        iLine = iLastEntry + 1
                        ' An entry runs from its [Area. header to the line before the next
                        ' header, or to the end of the file. The header line is blanked too,
                        ' but iDelete starts one line later, so the header's slot stays behind
                        ' as a single blank separator.
                        Do Until iLine >= sFile.Length OrElse sFile(iLine).TrimStart.StartsWith("[Area.", StringComparison.OrdinalIgnoreCase)
                            'find the start of the next [area. tag
                            If iDelete = -1 Then
                                'presrve the first blank line before [area.. tag
                                iDelete = iLine
                            End If
                            'null out this line
                            iLine = iLastEntry
                            Do
                                sFile(iLine) = ""
                                iLine += 1
                                If iLine >= sFile.Length Then GoTo Deleted
                            Loop Until sFile(iLine).TrimStart.StartsWith("[Area.", StringComparison.OrdinalIgnoreCase)
                            'null out the blank spaces and up to the next [area. tag
                            GoTo Deleted
                        Loop
Deleted:
                        ' The scan resumes at the next [Area. header, which I += 1 below lands
                        ' on, so later matching entries are deleted as well. iDelete keeps
                        ' only the first one's position.
                        I = iLine - 1
                    ElseIf sLocal.Equals(sTemp, StringComparison.OrdinalIgnoreCase) OrElse sLocal.Equals(sRoot & "\" & sTemp, StringComparison.OrdinalIgnoreCase) Then
                        ' With bCreate a match does not end the scan, so a new entry is
                        ' appended even when one already exists.
                        If Not bCreate Then
                            'does exist - return success
                            Return 1
                        End If
                    End If
                End If

            ElseIf bCreate Then
                ' Layer lines are only tracked when creating. "Layer=12" gives 12, and the new
                ' entry takes the maximum plus one.
                If sLine.TrimStart.StartsWith("Layer", StringComparison.OrdinalIgnoreCase) Then
                    'get the latest layer in the Library - assume sequential
                    iLastLayer = System.Math.Max(iLastLayer, CInt(GetNumericValue(sLine)))
                End If
            End If

            I += 1

        Loop

        ' bCreate is tested before bDelete. If both are set, the entry is appended and any
        ' lines blanked above are never written.
        If bCreate Then
            'create location
            'add to the library
            'remove root from sLocal
            If sLocal.StartsWith(sRoot) Then sLocal = sLocal.Substring(sRoot.Length + 1).TrimEnd
            ' Format "#000" pads to at least three digits, so area 13 is written as
            ' "[Area.013]" and 1234 stays "1234". The leading vbCrLf separates the new entry
            ' from the previous one.
            sTemp = vbCrLf & "[Area." & Format(iLastArea + 1, "#000") & "]" & vbCrLf & "Title=" & sName & vbCrLf & "Local=" & sLocal & vbCrLf & "Active=" & IIf(bEnable, "TRUE", "FALSE") & vbCrLf & "Required=FALSE" & vbCrLf & "Layer=" & (iLastLayer + 1).ToString & vbCrLf
            ' WriteTextFile has no Catch, so a failed write raises an exception here rather
            ' than returning -1.
            If WriteTextFile(sPath_Library, sTemp, True) Then
                Return 1
            Else
                Return -1
            End If

        ElseIf bDelete And iDelete >= 0 Then
            'it's in the existing file - delete it
            iLine = iDelete
            For I = iDelete To sFile.Length - 1
                ' Keep a line unless it is blank and follows a blank line. This collapses the
                ' blank runs left by the deletion: "x","","","","y" becomes "x","","y".
                If I = 0 Or sFile(I).Trim <> "" Or sFile(I - 1).Trim() <> "" Then
                    sFile(iLine) = sFile(I)
                    iLine += 1
                End If
            Next
            ReDim Preserve sFile(iLine - 1)
            ' Deleting first means WriteTextFile finds no file to read a byte-order mark from,
            ' so the rewritten library is always written with Encoding.Default.
            DeleteFile(sPath_Library)
            If WriteTextFile(sPath_Library, Join(sFile, vbCrLf), False) Then
                Return 1
            Else
                Return -1
            End If
        Else
            'does not exist - return successful even if failed delete
            Return 0
        End If

    End Function
    ''' <summary>
    ''' returns contents of sLine as a string
    ''' </summary>
    ''' <remarks>
    ''' Assumes every line in FS9.library is a standard entry in the form:
    ''' "variable = value
    ''' quote marks always correctly close - no quote mark within text (i.e title)
    ''' </remarks>
    Friend Function GetStringValue(ByVal sLine As String, Optional ByVal bQuoted As Boolean = False) As String
        'get the quoted entry on a line - assume if starts with quotemark then ends with quotemark
        Dim I As Integer
        ' upr stays 0 when the line has no "=", so the result is "".
        Dim upr As Integer = 0
        I = sLine.IndexOf("=")
        If I >= 0 Then
            sLine = sLine.Substring(I + 1).Trim
            I = 0
            ' With bQuoted, the text between the first quote and the next one is returned:
            ' Title = "Foo" x gives Foo. A value with no opening or no closing quote gives "".
            If bQuoted Then
                If sLine.StartsWith("""") Then
                    I = 1
                    upr = sLine.Substring(1).IndexOf("""") + 1
                End If
            Else
                ' Unquoted, everything after the first "=" is the value, so "Local=a=b" gives
                ' "a=b".
                upr = sLine.Length
            End If
        End If
        If I >= 0 And upr > I Then  'if equal then there is a null string
            Return sLine.Substring(I, upr - I).Trim()
        Else
            Return ""
        End If
    End Function

    Friend Function GetNumericValue(ByRef sLine As String, Optional ByVal bQuoted As Boolean = False) As Double
        ' Val stops at the first character that cannot be part of a number, and gives 0 when
        ' none is found.
        Return Val(GetStringValue(sLine, bQuoted))
    End Function

    ''' <summary>
    ''' With no backslash, the part after a drive colon is returned; with neither, the whole
    ''' string. A trailing backslash gives "".
    ''' </summary>
    Friend Function GetLastPathElement(ByRef sPath As String) As String
        'assume it's a file, or is it?
        Dim I As Integer = sPath.LastIndexOf("\")
        If I < 0 Then I = sPath.IndexOf(":")
        Return sPath.Substring(I + 1)
    End Function

    ''' <summary>
    ''' A missing file returns False with no message. A read error shows a message and also
    ''' returns False.
    ''' </summary>
    Friend Function ReadTextFile_Line(ByVal sPath As String, ByRef sFile() As String) As Boolean
        'returns a single dimensioned array with the line of the file, even if there is a vBcrLf in the middle of the line
        'not tested with embedded vbCtl chracters (only <Enter>)
        If My.Computer.FileSystem.FileExists(sPath) Then

            Try
                ' Lines are split only on CR LF, so a file with bare LF endings comes back as
                ' a single element.
                sFile = Split(My.Computer.FileSystem.ReadAllText(sPath, System.Text.Encoding.Default), vbCrLf)
                Return True
            Catch ex As Exception
                MsgBox("Unable to read " & sPath & vbCrLf & vbCrLf & ex.Message)
            End Try
        End If

        Return False
    End Function

    Friend Function WriteTextFile(ByVal sPath As String, ByRef sFile As String, ByRef bAppend As Boolean, Optional ByVal enc As System.Text.Encoding = Nothing) As Boolean
        'write a text file - but if the file exists, rewrite it with the same encoding as the original file
        Dim fsIn As FileStream = Nothing
        Dim by(3) As Byte

        ' There is no Catch, so any open or write error propagates to the caller. True is the
        ' only value ever returned.
        Try
            If enc Is Nothing Then
                'default to ANSI
                enc = System.Text.Encoding.Default
                If FileExists(sPath, False) Then
                    'open the existing file to get the encoding first
                    fsIn = New FileStream(sPath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    ' Files shorter than 4 bytes skip detection and are written with
                    ' Encoding.Default.
                    If fsIn.CanSeek AndAlso fsIn.Read(by, 0, 4) = 4 Then
                        'read the first 4 bytes to determinw the encoding
                        If by(0) = &HEF And by(1) = &HBB And by(2) = &HBF Then
                            enc = System.Text.Encoding.UTF8
                        ElseIf by(0) = &HFF And by(1) = &HFE Then
                            enc = System.Text.Encoding.Unicode
                        ElseIf by(0) = &HFE And by(1) = &HFF Then
                            enc = System.Text.Encoding.BigEndianUnicode
                        ElseIf by(0) = 0 And by(1) = 0 And by(2) = &HFE And by(3) = &HFF Then
                            ' This is UTF-32 big-endian, written with a byte-order mark.
                            enc = New System.Text.UTF32Encoding(True, True)
                        End If
                        'if none of the above, then keep the default ANSI
                    End If
                    fsIn.Close()
                End If
            End If

            My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, enc)
            Return True
        Finally
            If fsIn IsNot Nothing Then fsIn.Close()
        End Try

    End Function

    Friend Function FileExists(ByRef sPath As String, ByVal bMsg As Boolean) As Boolean

        Try
            If Not My.Computer.FileSystem.FileExists(sPath) Then
                If bMsg Then MsgBox("Can't find file """ & sPath & """")
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to access file." & vbCrLf & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

    Friend Function FolderExists(ByRef sFolder As String, ByVal bMsg As Boolean) As Boolean

        Try
            If Not My.Computer.FileSystem.DirectoryExists(sFolder) Then
                If bMsg Then MsgBox("Can't find folder """ & sFolder & """")
                Return False
            End If
            Return True
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to access folder." & vbCrLf & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The file is copied into sFolder_Dest under its own name, overwriting any existing copy.
    ''' A missing source returns 0 whether or not bMsg is set, because without bMsg the function
    ''' ends with no Return. A copy error always shows a message and returns -1.
    ''' </summary>
    Friend Function CopyFile(ByVal sFile_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Integer
        'NOTE: CALLER MUST VALIDATE SFOLDER_DEST

        Try
            If FileExists(sFile_Source, False) Then
                My.Computer.FileSystem.CopyFile(sFile_Source, sFolder_Dest & "\" & GetLastPathElement(sFile_Source), True)
                Return 1
            Else
                If bMsg Then
                    MsgBox("File """ & sFile_Source & """ not found.")
                    Return 0
                End If
            End If
        Catch ex As Exception
            MsgBox("Unable to copy files """ & sFile_Source & """." & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try

    End Function

    Friend Function CopyFiles(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sWildcards As String, ByVal bDisable As Boolean) As Boolean
        'NOTE: CALLER MUST VALIDATE SFOLDER_DEST
        Dim bSuccess As Boolean = False

        If My.Computer.FileSystem.DirectoryExists(sFolder_Source) Then
            If sWildcards = "" Then sWildcards = "*.*"
            ' A failure stops the loop, and files copied before it stay in place.
            Try
                Dim sFile_Source As String
                Dim sFile_Dest As String
                For Each sFile_Source In My.Computer.FileSystem.GetFiles(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sWildcards)
                    sFile_Dest = sFolder_Dest & "\" & GetLastPathElement(sFile_Source)
                    My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True)
                    ' Disabling renames the copied file to name.xxx and replaces any name.xxx
                    ' already in the destination.
                    If bDisable Then DisableFile(sFile_Dest)
                Next
                bSuccess = True
            Catch ex As Exception
                MsgBox("Unable to copy files." & vbCrLf & vbCrLf & ex.Message)
            End Try
        End If

        Return bSuccess

    End Function

    Private Sub MoveFile(ByVal sPath As String, ByVal sFolder_Dest As String)

        If My.Computer.FileSystem.FileExists(sPath) Then
            ' Prefixing "\" shifts the index by one, so the substring starts just past the
            ' last backslash: "C:\a\b.txt" gives "b.txt". A path with no backslash is used
            ' whole.
            My.Computer.FileSystem.MoveFile(sPath, sFolder_Dest & "\" & sPath.Substring(("\" & sPath).LastIndexOf("\")), True)
        End If

    End Sub

    Private Sub MoveFiles(ByVal sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sMask As String)

        If My.Computer.FileSystem.DirectoryExists(sFolder_Source) Then
            If sMask = "" Then sMask = "*.*"
            Dim sFile As String
            For Each sFile In My.Computer.FileSystem.GetFiles(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sMask)
                MoveFile(sFile, sFolder_Dest)
            Next

        End If

    End Sub

    Friend Function CopyFolder(ByRef sFolder_Source As String, ByVal sFolder_Dest As String, ByVal bMsg As Boolean) As Boolean
        'NOTE: CALLER MUST VALIDATE SFOLDER_DEST
        Dim bSuccess As Boolean = False

        Try
            If FolderExists(sFolder_Source, False) Then
                ' Overwrite True merges into an existing destination and replaces files with
                ' the same names.
                My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
                bSuccess = True
            ElseIf bMsg Then
                MsgBox("Folder """ & sFolder_Source & """ not found.")
            End If
        Catch ex As Exception
            MsgBox("Unable to copy folder """ & sFolder_Source & """." & vbCrLf & vbCrLf & ex.Message)
        End Try

        Return bSuccess

    End Function

    Friend Sub CopyFolders(ByVal sFolder_Source As String, ByVal sFolder_Dest As String, ByVal sMask As String, ByVal bPB As Boolean)
        'copy all folders in sFolder_Source to sFolder_Dest subject to the wildcard
        'CALLER MUST CHECK THAT NO OTHER DIRS EXIST WITH THE SAME NAME IN SFOLDER_DEST
        If FolderExists(sFolder_Source, False) Then
            If sMask = "" Then sMask = "*"
            Dim sFolder As String
            For Each sFolder In My.Computer.FileSystem.GetDirectories(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sMask)
                ' CopyFolder catches its own errors, so one failed folder does not stop the
                ' rest. The progress bar still advances for the failed folder.
                CopyFolder(sFolder, sFolder_Dest & "\" & GetLastPathElement(sFolder), False)
                If bPB Then My.Forms.ProgressBar.IncProgressBar(1)
            Next
        End If

    End Sub

    ''' <summary>
    ''' The source folder itself is left in place; only its contents are moved.
    ''' </summary>
    Friend Sub MoveFolder(ByRef sFolder_Source As String, ByVal sFolder_Dest As String)
        'rename() wasn't working, so do a move
        'I think the issue is that this code is running in a module, so the process window is holding up a handle to sFolder_Source
        'is delay helps. callng move from another directory is a better work around
        If FolderExists(sFolder_Source, False) Then
            Dim sFolder As String
            For Each sFolder In My.Computer.FileSystem.GetDirectories(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                My.Computer.FileSystem.MoveDirectory(sFolder, sFolder_Dest & "\" & GetLastPathElement(sFolder), True)
            Next
            Dim sFile As String
            For Each sFile In My.Computer.FileSystem.GetFiles(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly)
                MoveFile(sFile, sFolder_Dest)
            Next
        End If

    End Sub

    Private Sub RenameFile(ByVal sFolder As String, ByVal sName_Old As String, ByRef sName_New As String)
        'check sFolder has been set before calling this sub
        If FileExists(sFolder & "\" & sName_Old, False) Then
            ' RenameFile takes a bare name and does not replace an existing file, so any file
            ' already holding sName_New is deleted first.
            DeleteFile(sFolder & "\" & sName_New)
            My.Computer.FileSystem.RenameFile(sFolder & "\" & sName_Old, sName_New)
        End If

    End Sub

    Private Sub DeleteFile(ByVal sPath As String)


        If My.Computer.FileSystem.FileExists(sPath) Then
            My.Computer.FileSystem.DeleteFile(sPath)
        End If

    End Sub

    Private Sub DeleteFiles(ByVal sFolder As String, ByVal sMask As String)
        ' delete files in folder specified by mask
        If My.Computer.FileSystem.DirectoryExists(sFolder) Then
            If sMask = "" Then sMask = "*.*"
            Dim sPath As String
            For Each sPath In My.Computer.FileSystem.GetFiles(sFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sMask)
                ' With no Catch, the first file that cannot be deleted stops the loop with an
                ' exception.
                My.Computer.FileSystem.DeleteFile(sPath)
            Next
        End If

    End Sub

    Private Sub DeleteCorrespondingFiles(ByVal sFolder_Delete As String, ByVal sFolder_Check As String, ByVal sMask As String)
        'delete corresponding files to allow for changes subfolder names when copying objects folder without deleting the prior version
        'sFolder_Delete - implies the compiler has set it, sFolder_Check - implies the user has set and needs to be checked
        If My.Computer.FileSystem.DirectoryExists(sFolder_Check) Then
            If sMask = "" Then sMask = "*.*"
            Dim sPath As String
            For Each sPath In My.Computer.FileSystem.GetFiles(sFolder_Check, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories, sMask)
                ' Files are found in every subfolder of sFolder_Check but deleted only from
                ' the top of sFolder_Delete, matched by name. The substring keeps its leading
                ' backslash, so "C:\Chk\x\a.bmp" gives sFolder_Delete & "\a.bmp", and
                ' sFolder_Delete needs no trailing backslash.
                DeleteFile(sFolder_Delete & sPath.Substring(sPath.LastIndexOf("\")))
            Next
        End If

    End Sub

    Friend Function DeleteFolder(ByVal sFolder As String, ByVal bMsg As Boolean) As Boolean
        'delete folder from FS
        Dim bSuccess As Boolean = False

        Try
            ' A folder that does not exist counts as deleted and returns True.
            If FolderExists(sFolder, False) Then _
                My.Computer.FileSystem.DeleteDirectory(sFolder, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            bSuccess = True
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to delete folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
        End Try

        Return bSuccess
    End Function

    Private Sub DisableFile(ByVal sPath As String)
        'rename the file and add .xxx if not already done
        If Not sPath.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) AndAlso My.Computer.FileSystem.FileExists(sPath) Then
            ' The rename cannot overwrite, so an existing name.xxx is removed first.
            ' RenameFile takes only the new file name.
            DeleteFile(sPath & ".xxx")
            My.Computer.FileSystem.RenameFile(sPath, sPath.Substring(sPath.LastIndexOf("\") + 1) & ".xxx")
        End If
    End Sub

    Private Sub ReEnableFile(ByVal sPath As String)
        'only enable if the file does NOT exists - this confirms there is a unique copy
        If sPath.EndsWith(".xxx", StringComparison.OrdinalIgnoreCase) Then sPath = sPath.Substring(0, sPath.Length - 4)
        ' The name is accepted with or without ".xxx". The rename happens only when the plain
        ' name is absent, so an enabled copy is never overwritten.
        If Not My.Computer.FileSystem.FileExists(sPath) And My.Computer.FileSystem.FileExists(sPath & ".xxx") Then
            My.Computer.FileSystem.RenameFile(sPath & ".xxx", sPath.Substring(sPath.LastIndexOf("\") + 1))
        End If
    End Sub

    Private Function FolderEmpty(ByVal sFolder As String, ByVal bMsg As Boolean) As Boolean
        'True if folder empty, or does not exist
        'False if can't determine or has files
        If FolderExists(sFolder, False) Then
            Try
                ' Files are counted in all subfolders, so a tree holding only empty folders
                ' counts as empty.
                Return My.Computer.FileSystem.GetFiles(sFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchAllSubDirectories).Count = 0
            Catch ex As Exception
                If bMsg Then MsgBox("Unable to access folder." & vbCrLf & vbCrLf & ex.Message)
                Return False
            End Try
        Else
            Return True
        End If
    End Function

    Friend Function BackupFile(ByRef sPath As String) As Boolean
        'create a backup .bak file
        Try
            ' An empty path or a missing file is not an error and returns True. An existing
            ' .bak is overwritten.
            If sPath <> "" Then
                If My.Computer.FileSystem.FileExists(sPath) Then
                    'backup the existing file
                    My.Computer.FileSystem.CopyFile(sPath, sPath & ".bak", True)
                End If
            End If

            Return True

        Catch ex As Exception
            MsgBox("Unable to write " & sPath & vbCrLf & vbCrLf & ex.Message)
            Return False
        End Try

    End Function

    Friend Function GetFileFolder(ByRef sPath As String) As String
        Dim sFolder As String = ""
        Dim I As Integer = sPath.LastIndexOf("\") 'may have embedded doubled backslashes \\ when added - always start with last \\
        If I < 0 Then I = sPath.IndexOf(":")

        If I >= 0 Then
            ' "C:\a\b.txt" gives "C:\a", without a trailing backslash. A path with neither "\"
            ' nor ":" gives "".
            sFolder = sPath.Substring(0, I)
        End If

        Return sFolder

    End Function

    Friend Function IsZip(ByVal sFile As String, ByVal bCheckContents As Boolean, ByVal bMsg As Boolean) As Boolean

        Try
            If FileExists(sFile, False) AndAlso ZipFile.IsZipFile(sFile, bCheckContents) Then
                Return True
            Else
                If bMsg Then MsgBox("The file """ & sFile & """ does not exist or is not a valid .zip file")
                Return False
            End If
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to test file """ & sFile & """." & vbCrLf & vbCrLf & ex.Message)
            Return False
        End Try
    End Function

    Friend Function UnzipFile(ByVal sFile_Compressed As String, ByVal sFolder As String, ByVal bMsg As Boolean) As Integer
        Dim iSuccess As Integer = 0
        If FileExists(sFile_Compressed, bMsg) Then
            Try
                Using zip As ZipFile = ZipFile.Read(sFile_Compressed)
                    Dim e As ZipEntry
                    For Each e In zip
                        e.Extract(sFolder)
                        ' This returns 1 once any entry is extracted, 0 when the archive has
                        ' no entries or the file is missing, and -1 on error. Entries
                        ' extracted before an error stay on disk.
                        iSuccess = 1
                    Next
                End Using
            Catch ex As Exception
                If bMsg Then MsgBox("Unable to unzip file """ & sFile_Compressed & """." & vbCrLf & vbCrLf & ex.Message)
                Return -1
            End Try
        Else : Return 0
        End If
        Return iSuccess
    End Function

End Class
