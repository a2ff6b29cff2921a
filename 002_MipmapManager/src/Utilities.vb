' Shared helpers for the program: file and folder dialogs, path splitting, text and binary file
' input and output, folder copying and deletion, sorted unique lists, a "[section]" and "key =
' value" configuration list parser, latitude and longitude conversion and great-circle math,
' registry lookup and timer setup. The module keeps no state of its own, and each routine works
' only on its arguments. Many routines report failures in a message box and return a status
' instead of throwing; the Integer ones usually return 1 for success, 0 for nothing found and -1
' for an error. All three write routines call BackupFile first and write nothing when it returns
' -1. The config helpers work in sequence: FindCfgSection locates a header line, then FindCfgItem,
' GetCfgItem and FindCfgSectionEnd work on the lines after it up to the next header.
Imports System.Drawing
Imports System.IO
Imports System.Math
Imports System.Text

Module Utilities
    'Browse for file and return name
    'Returned path would have to be updated and sInitialDirectory updated by caller
    Friend Function GetFileToOpen(ByRef sInitialDirectory As String, bUpdate As Boolean, ByRef sTitle As String) As String
        ' Returns the chosen full path, or "" on cancel or error. When bUpdate is set,
        ' ParseFilePath overwrites sInitialDirectory with the chosen file's folder, so the next
        ' call opens there; the two Nothing arguments tell it to skip the name and extension
        ' parts.
        Dim Ofd As New OpenFileDialog
        Dim sPath As String = ""
        ' Only the InitialDirectory assignment can reach the outer handler, hence the
        ' access-rights message there; failures while showing the dialog or parsing the path go to
        ' the inner handler.
        Try
            Ofd.InitialDirectory = sInitialDirectory
            Try
                If sTitle <> "" Then Ofd.Title = sTitle
                If Ofd.ShowDialog = DialogResult.OK Then
                    sPath = Ofd.FileName
                    If bUpdate Then ParseFilePath(sPath, sInitialDirectory, Nothing, Nothing)
                Else
                    sPath = ""
                End If
            Catch al As Exception
                MsgBox("Unable to open selected file. " & vbCrLf & vbCrLf & al.Message)
            End Try
        Catch ex As Exception
            MsgBox("Your access priviveges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")
        End Try
        ' Disposal sits after both handlers, so the dialog is released whether or not an error was
        ' reported.
        Ofd.Dispose()
        Return sPath
    End Function

    'Browse for folder and return name
    Friend Function BrowseFolders(ByRef sInitialDirectory As String, ByRef sDescription As String) As String
        ' Returns the selected folder, or "" on cancel or error; unlike GetFileToOpen it never
        ' changes sInitialDirectory, although that argument is passed by reference.
        Dim fbd As New FolderBrowserDialog
        Dim sPath As String = ""
        If sDescription <> "" Then fbd.Description = sDescription
        Try
            fbd.SelectedPath = sInitialDirectory
            If fbd.ShowDialog = DialogResult.OK Then sPath = fbd.SelectedPath
        Catch ex As Exception
            MsgBox("Your access priviveges do not include """ & sInitialDirectory & """. If you are not the Administrator, try running as Administrator.")
        End Try
        fbd.Dispose()
        Return sPath
    End Function

    'Parse file path into its component parts
    Friend Sub ParseFilePath(ByRef sPath As String, ByRef sDirectory As String, ByRef sFileName As String, ByRef sFileType As String)
        ' Each output is written only when the caller passes a non-Nothing variable for it. The
        ' split is at the last backslash, or else at a drive colon: "C:\maps\tile.dds" gives
        ' directory "C:\maps", name "tile" and type "dds", while "C:tile.dds" gives directory "C".
        ' A path with neither separator gives directory "".
        Dim iIndex As Integer
        iIndex = sPath.LastIndexOf("\")
        If iIndex < 0 Then iIndex = sPath.IndexOf(":") 'String may be in the form drive:filename
        If sDirectory IsNot Nothing Then
            If iIndex >= 0 Then sDirectory = sPath.Substring(0, iIndex) Else sDirectory = ""
        End If
        ' The appended space keeps Substring in range when the separator is the last character,
        ' and Trim removes it again along with any surrounding blanks.
        Dim sFName As String = (sPath & " ").Substring(iIndex + 1).Trim
        If sFileType IsNot Nothing Then
            ' Only the name part is searched for a dot, so dots in folder names don't count; a
            ' name without a dot gets type "" and keeps its full text.
            iIndex = sFName.LastIndexOf(".")
            If iIndex >= 0 Then
                sFileType = (sFName & " ").Substring(iIndex + 1).Trim
                If sFileName IsNot Nothing Then sFileName = sFName.Substring(0, iIndex)
            Else
                sFileType = ""
                If sFileName IsNot Nothing Then sFileName = sFName
            End If
        ElseIf sFileName IsNot Nothing Then
            ' When the type isn't wanted, the name keeps its extension.
            sFileName = sFName
        End If
    End Sub

    'Find the last path element (filename with extension) in a path
    Friend Function GetLastPathElement(ByRef sPath As String) As String
        Dim iIndex As Integer = sPath.LastIndexOf("\")
        If iIndex < 0 Then iIndex = sPath.IndexOf(":") 'String may be in the form drive:filename
        Return sPath.Substring(iIndex + 1)
    End Function

    'Find the folder (directory)
    Friend Function GetFileFolder(ByRef sPath As String) As String
        Dim iIndex As Integer = sPath.LastIndexOf("\")
        If iIndex < 0 Then iIndex = sPath.IndexOf(":") 'String may be in the form drive:filename
        If iIndex >= 0 Then Return sPath.Substring(0, iIndex) Else Return ""
    End Function

    'Find the file extension
    Friend Function GetFileType(ByRef sPath As String) As String
        ' Returns the trimmed text after the last dot, with its case unchanged ("tile.DDS" gives
        ' "DDS"), or "" when there is no dot.
        Dim iIndex As Integer = sPath.LastIndexOf(".")
        If iIndex >= 0 Then Return (sPath & " ").Substring(sPath.LastIndexOf(".") + 1).Trim Else Return ""
    End Function

    'Find the unique part of a file name
    Friend Function UniquePartOfFilename(ByRef sPath As String, sStartsWith As String, bFileType As Boolean) As String
        ' An empty sStartsWith returns "". Otherwise the file name loses its extension, and it
        ' also loses the prefix if it starts with sStartsWith (case ignored). The extension and
        ' its dot are put back only when the prefix matched and bFileType is set:
        ' "C:\t\ground_01.dds" with "ground_" and True gives "01.dds", and with a non-matching
        ' prefix it gives "ground_01".
        Dim sElement As String = ""
        Dim sExt As String = ""
        If sStartsWith <> "" Then
            sElement = GetLastPathElement(sPath)
            Dim iIndex As Integer = sElement.LastIndexOf(".")
            If iIndex >= 0 Then
                If bFileType Then sExt = sElement.Substring(iIndex)
                sElement = sElement.Substring(0, iIndex)
            End If
            If sElement.StartsWith(sStartsWith, StringComparison.InvariantCultureIgnoreCase) Then sElement = sElement.Substring(sStartsWith.Length) & sExt
        End If
        Return sElement
    End Function

    'Read a text file
    'Uses string
    Friend Function ReadTextFile(sPath As String, ByRef sFile As String()) As Integer
        ' Returns 1 with sFile replaced by the lines; 0, with no message, for an empty path or a
        ' missing file; and -1 after a message on a read error. Splitting on CR LF gives a final
        ' empty element when the file ends with a line break, and lines ended by a bare LF stay
        ' joined. ASCII decoding turns bytes above 127 into question marks.
        If FileExists(sPath, False) Then
            Try
                sFile = Split(My.Computer.FileSystem.ReadAllText(sPath, System.Text.Encoding.ASCII), vbCrLf)
                Return 1
            Catch ex As Exception
                MsgBox("Unable to read " & sPath & vbCrLf & ex.Message)
                Return -1
            End Try
        End If
        Return 0
    End Function

    'Read a text file
    'Uses string
    Friend Function ReadTextFile_Line(sPath As String, ByRef sFile As String()) As Integer
        ' Same result codes and splitting as ReadTextFile.
        If FileExists(sPath, False) Then
            Try
                sFile = Split(My.Computer.FileSystem.ReadAllText(sPath, System.Text.Encoding.ASCII), vbCrLf)
                Return 1
            Catch ex As Exception
                MsgBox("Unable to read " & sPath & vbCrLf & vbCrLf & ex.Message)
                Return -1
            End Try
        End If
        Return 0
    End Function

    'Read a text file
    'Uses List
    Friend Function ReadTextFile_List(sPath As String, ByRef listFile As List(Of String)) As Integer
        ' Appends to the caller's list instead of replacing it, so the list must already exist,
        ' and any clearing is left to the caller. Each line is trimmed, which drops indentation
        ' and trailing blanks. The result codes are the same as ReadTextFile's.
        Dim srIn As StreamReader = Nothing
        If FileExists(sPath, False) Then
            Try
                srIn = My.Computer.FileSystem.OpenTextFileReader(sPath, System.Text.Encoding.ASCII)
                While Not srIn.EndOfStream
                    listFile.Add(srIn.ReadLine.Trim)
                End While
                Return 1
            Catch ex As Exception
                MsgBox("Unable to read " & sPath & vbCrLf & ex.Message)
                Return -1
            Finally
                If Not srIn Is Nothing Then
                    srIn.Close()
                    srIn.Dispose()
                End If
            End Try
        End If
        Return 0
    End Function

    'Write a text file
    'Uses string
    Friend Function WriteTextFile(sPath As String, ByRef sFile As String, ByRef bAppend As Boolean) As Boolean
        ' The current contents are first copied to a .bak file; if that copy throws, nothing is
        ' written and False comes back. A missing file makes BackupFile return 0, which still lets
        ' the write go ahead. bAppend adds to the end instead of replacing.
        WriteTextFile = False
        If BackupFile(sPath) >= 0 Then
            Try
                My.Computer.FileSystem.WriteAllText(sPath, sFile, bAppend, System.Text.Encoding.ASCII)
                Return True
            Catch ex As Exception
                MsgBox("Unable to write " & sPath & vbCrLf & ex.Message)
            End Try
        End If
    End Function

    'Write a text file
    'Uses List
    Friend Function WriteTextFile_List(sPath As String, ByRef listFile As List(Of String)) As Boolean
        Dim swOut As StreamWriter = Nothing
        WriteTextFile_List = False
        If BackupFile(sPath) >= 0 Then
            Try
                ' The target folder is created first so that writing into a new folder can
                ' succeed. The file is then replaced, not appended to, and each list entry becomes
                ' one line.
                CreateFolder(GetFileFolder(sPath))
                swOut = My.Computer.FileSystem.OpenTextFileWriter(sPath, False, System.Text.Encoding.ASCII)
                For Each sLine As String In listFile
                    swOut.WriteLine(sLine)
                Next
                Return True
            Catch ex As Exception
                MsgBox("Unable to write " & sPath & vbCrLf & ex.Message)
            Finally
                If Not swOut Is Nothing Then
                    swOut.Close()
                    swOut.Dispose()
                End If
            End Try
        End If
    End Function

    'Read a data file
    Friend Function ReadDataFile(sPath As String, ByRef buffer As Byte(), nOffset As Int64, nBytesToRead As Integer) As Integer
        ' Returns 1 when at least one byte was read, even if that is fewer than requested. An
        ' empty path, a failed seek or a read of zero bytes leaves the default result 0. A missing
        ' file gives 0 after a message, and an exception gives -1. Passing -1 for nBytesToRead
        ' requests the file's full length.
        Dim dbfIn As FileStream = Nothing
        If sPath <> "" Then
            Try
                If System.IO.File.Exists(sPath) Then
                    dbfIn = IO.File.OpenRead(sPath)
                    If nBytesToRead = -1 Then nBytesToRead = dbfIn.Length
                    ' The buffer is replaced without Preserve, not extended. With a 512-byte
                    ' buffer (upper bound 511), a 511-byte request keeps it, and a request for 512
                    ' or more swaps in a new array of exactly that length and drops the old
                    ' contents.
                    If nBytesToRead > UBound(buffer) Then ReDim buffer(nBytesToRead - 1)
                    If Not dbfIn Is Nothing Then
                        ' Seeking is skipped for offset 0; otherwise the read happens only if the
                        ' stream lands exactly on the requested offset.
                        If nOffset = 0 OrElse dbfIn.Seek(nOffset, IO.SeekOrigin.Begin) = nOffset Then
                            If dbfIn.Read(buffer, 0, nBytesToRead) > 0 Then Return 1
                        End If
                    End If
                Else
                    MsgBox("File """ & sPath & """ does not exist.")
                    Return 0
                End If
            Catch ex As Exception
                MsgBox("Unable to read """ & sPath & """." & vbCrLf & ex.Message)
                Return -1
            Finally
                If Not dbfIn Is Nothing Then
                    dbfIn.Close()
                    dbfIn.Dispose()
                End If
            End Try
        End If
    End Function

    'Write a data file
    Friend Function WriteDataFile(sPath As String, buffer As Byte(), nOffset As Int64, nBytesToWrite As Integer) As Boolean
        ' Backs up the file, then overwrites bytes in place starting at nOffset. OpenWrite does
        ' not truncate, so bytes past the written range keep their old values, and the file grows
        ' only when the write runs past its end. Returns True when the position moved beyond
        ' nOffset, that is when at least one byte was written.
        Dim dbfOut As FileStream = Nothing
        WriteDataFile = False
        If sPath <> "" Then
            If BackupFile(sPath) >= 0 Then
                Try
                    dbfOut = System.IO.File.OpenWrite(sPath)
                    If Not dbfOut Is Nothing Then
                        If nOffset = 0 OrElse dbfOut.Seek(nOffset, IO.SeekOrigin.Begin) = nOffset Then
                            dbfOut.Write(buffer, 0, nBytesToWrite)
                            Return dbfOut.Position > nOffset
                        End If
                    End If
                Catch ex As Exception
                    MsgBox("Unable to write """ & sPath & """." & vbCrLf & ex.Message)
                Finally
                    If Not dbfOut Is Nothing Then
                        dbfOut.Close()
                        dbfOut.Dispose()
                    End If
                End Try
            End If
        End If
    End Function

    'Check whether a file already exists
    Friend Function FileExists(ByRef sPath As String, bMsg As Boolean) As Boolean
        ' An empty path returns False without a message; bMsg controls the messages for both a
        ' missing file and an exception, and both of those also return False.
        FileExists = False
        If sPath <> "" Then
            Try
                If My.Computer.FileSystem.FileExists(sPath) = True Then Return True
                If bMsg Then MsgBox("Can't find file """ & sPath & """")
            Catch ex As Exception
                If bMsg Then MsgBox("Unable to access file." & vbCrLf & vbCrLf & ex.Message)
            End Try
        End If
    End Function

    'Check whether a folder already exists
    Friend Function FolderExists(ByRef sFolder As String, bMsg As Boolean) As Boolean
        FolderExists = False
        If sFolder <> "" Then
            Try
                If My.Computer.FileSystem.DirectoryExists(sFolder) = True Then Return True
                If bMsg Then MsgBox("Can't find folder """ & sFolder & """")
            Catch ex As Exception
                If bMsg Then MsgBox("Unable to access folder." & vbCrLf & vbCrLf & ex.Message)
            End Try
        End If
    End Function

    'Copy one file to another
    Friend Function CopyFile(sFile_Source As String, sFile_Dest As String, bMsg As Boolean) As Integer
        ' Returns 1 after copying and overwriting any existing destination, 0 when the source is
        ' missing (with a message only if bMsg is set), and -1 on an exception, whose message
        ' appears regardless of bMsg.
        Try
            If FileExists(sFile_Source, False) Then
                My.Computer.FileSystem.CopyFile(sFile_Source, sFile_Dest, True)
                Return 1
            End If
            If bMsg Then MsgBox("File """ & sFile_Source & """ not found.")
            Return 0
        Catch ex As Exception
            MsgBox("Unable to copy files """ & sFile_Source & """." & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    'Copy one file to another folder
    Friend Function CopyFileToFolder(sPath_Source As String, sPath_DestFolder As String, bMsg As Boolean) As Integer
        Try
            If FileExists(sPath_Source, False) Then
                ' The destination is the folder plus the source's file name, so "C:\a\x.dds"
                ' copied to "D:\b" becomes "D:\b\x.dds".
                My.Computer.FileSystem.CopyFile(sPath_Source, sPath_DestFolder & "\" & GetLastPathElement(sPath_Source), True)
                Return 1
            End If
            If bMsg Then MsgBox("File """ & sPath_Source & """ not found.")
            Return 0
        Catch ex As Exception
            MsgBox("Unable to copy files """ & sPath_Source & """." & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    'Copy files with wildcards (not recursive)
    Friend Function CopyFiles_Wildcard(ByRef sFolder_Source As String, sFolder_Dest As String, sWildcards As String) As Boolean
        CopyFiles_Wildcard = False
        Try
            ' Each destination is built by cutting the source folder's length off the full path
            ' that GetFiles returns: with source "C:\a" and destination "D:\b", "C:\a\x.dds"
            ' becomes "D:\b\x.dds". Existing files are overwritten, and the first exception ends
            ' the loop and returns False after a message.
            For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sWildcards)
                My.Computer.FileSystem.CopyFile(sFile, sFolder_Dest & sFile.Substring(sFolder_Source.Length), True)
            Next
            Return True
        Catch ex As Exception
            MsgBox("Unable to copy files." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    'Copy a list of files to a folder
    'Returns the last file that could not be copied
    Friend Function CopyFiles_List(ByRef listFiles As List(Of String), sFolder_Dest As String) As String
        ' Copying goes on past failures. The result is "" when every file was copied, and
        ' otherwise the path of the last one that failed; a missing source fails silently, while
        ' an exception still shows CopyFile's message.
        CopyFiles_List = ""
        For iFile As Integer = 0 To listFiles.Count - 1
            If CopyFile(listFiles(iFile), sFolder_Dest & "\" & GetLastPathElement(listFiles(iFile)), False) <= 0 Then CopyFiles_List = listFiles(iFile)
        Next
    End Function

    'Create a folder
    Friend Function CreateFolder(ByRef sFolder As String) As Boolean
        ' True when the folder already exists or was created; False after a message if creation
        ' throws.
        CreateFolder = False
        Try
            If Not FolderExists(sFolder, False) Then My.Computer.FileSystem.CreateDirectory(sFolder)
            Return True
        Catch ex As Exception
            MsgBox("Unable to create folder." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    'Copy a folder
    Friend Function CopyFolder(ByRef sFolder_Source As String, sFolder_Dest As String, bMsg As Boolean) As Boolean
        ' Copies the whole folder tree, overwriting existing files. A missing source returns
        ' False, with a message only if bMsg is set.
        CopyFolder = False
        Try
            If FolderExists(sFolder_Source, False) Then
                My.Computer.FileSystem.CopyDirectory(sFolder_Source, sFolder_Dest, True)
                Return True
            Else
                If bMsg Then MsgBox("Folder """ & sFolder_Source & """ not found.")
            End If
        Catch ex As Exception
            MsgBox("Unable to copy files """ & sFolder_Source & """." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    'Copy folders with masks (not recursive)
    Friend Function CopyFolders(sFolder_Source As String, sFolder_Dest As String, sMask As String, bMsg As Boolean) As Boolean
        ' Copies each immediate subfolder that matches the mask (all of them when the mask is
        ' empty). The result is True whenever the source exists, whatever the individual copies
        ' return.
        If FolderExists(sFolder_Source, False) Then
            If sMask = "" Then sMask = "*"
            For Each sFolder As String In My.Computer.FileSystem.GetDirectories(sFolder_Source, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sMask)
                CopyFolder(sFolder, sFolder_Dest & "\" & sFolder.Substring(sFolder.LastIndexOf("\")), bMsg)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    'Delete one file
    Friend Function DeleteFile(ByRef sPath As String) As Integer
        Try
            If FileExists(sPath, False) Then
                My.Computer.FileSystem.DeleteFile(sPath)
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox("Unable to delete """ & sPath & """." & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    'Delete files with mask (not recursive)
    Friend Function DeleteFiles(sFolder As String, sMask As String) As Boolean
        ' There is no handler here, so a file that can't be deleted throws to the caller and the
        ' files after it are left in place. An empty mask becomes "*.*".
        If FolderExists(sFolder, False) Then
            If sMask = "" Then sMask = "*.*"
            For Each sFile As String In My.Computer.FileSystem.GetFiles(sFolder, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, sMask)
                My.Computer.FileSystem.DeleteFile(sFile)
            Next
            Return True
        Else
            Return False
        End If
    End Function

    'Delete all of the files in a folder
    Friend Function DeleteFilesInFolder(sFolder As String, so As Microsoft.VisualBasic.FileIO.SearchOption) As Integer
        ' so picks between the top folder only and all subfolders. Files are deleted permanently
        ' rather than sent to the recycle bin, and the folders themselves remain.
        Try
            If FolderExists(sFolder, False) Then
                For Each sFilePath As String In My.Computer.FileSystem.GetFiles(sFolder, so)
                    My.Computer.FileSystem.DeleteFile(sFilePath, Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs, Microsoft.VisualBasic.FileIO.RecycleOption.DeletePermanently)
                Next
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            MsgBox("Unable to delete files from folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    'Backup File
    Friend Function BackupFile(ByRef sPath As String) As Integer
        ' Copies the file to its own path plus ".bak" ("terrain.cfg" becomes "terrain.cfg.bak"),
        ' overwriting the previous backup, so only one generation is kept. Returns 1 after a
        ' backup, 0 when there is nothing to back up, and -1 after a message.
        Try
            If sPath <> "" AndAlso FileExists(sPath, False) Then
                My.Computer.FileSystem.CopyFile(sPath, sPath & ".bak", True)
                Return 1
            End If
            Return 0
        Catch ex As Exception
            MsgBox("Unable to write " & sPath & vbCrLf & ex.Message)
            Return -1
        End Try
    End Function

    'Delete a folder
    Friend Function DeleteFolder(sFolder As String, bMsg As Boolean) As Boolean
        ' Removes the folder with all its contents; a folder that didn't exist also gives True,
        ' and only an exception gives False.
        DeleteFolder = False
        Try
            If FolderExists(sFolder, False) Then My.Computer.FileSystem.DeleteDirectory(sFolder, Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
            Return True
        Catch ex As Exception
            If bMsg Then MsgBox("Unable to delete folder """ & sFolder & """." & vbCrLf & vbCrLf & ex.Message)
        End Try
    End Function

    'Add an item to a lts to make it unique
    'Sorts list
    'Returns true if new added
    Friend Function MakeUniqueList_Int(ByRef list As List(Of Integer), nItem As Integer) As Boolean
        ' The list must already be in ascending order for BinarySearch. A miss returns the bitwise
        ' complement of the insertion point, and Xor -1 undoes it: -3 becomes 2, so the value goes
        ' in at index 2 and the order holds. Returns True only when the value was inserted.
        If list IsNot Nothing Then
            Dim nIndex As Integer = list.BinarySearch(nItem)
            If nIndex < 0 Then list.Insert(nIndex Xor -1, nItem)
            Return nIndex < 0
        Else
            Return False
        End If
    End Function

    'Add an item to a lts to make it unique
    'Sorts list
    'Returns true if new added
    Friend Function MakeUniqueList_Str(ByRef list As List(Of String), sItem As String) As Boolean
        If list IsNot Nothing Then
            ' Works like the Integer version, but AsciiCompare does the ordering and matching, so
            ' the list must be sorted with that comparer; entries that differ only in case count
            ' as duplicates.
            Dim nIndex As Integer = list.BinarySearch(sItem, New AsciiCompare)
            If nIndex < 0 Then list.Insert(nIndex Xor -1, sItem)
            Return nIndex < 0
        Else
            Return False
        End If
    End Function

    'Add to list of items and increment counter, making each list item unique
    'Sorts list
    'Returns true if new added
    Friend Function MakeUniqueListandCount_Str(ByRef list As List(Of String), sItem As String, nInc As Integer) As Boolean
        If list IsNot Nothing Then
            ' Entries have the form "name,count". The bare name is normally not found, and the
            ' complement of the search result points just before any existing "name,..." entry,
            ' because AsciiCompare ranks a longer string after its own exact prefix. With "tile,3"
            ' in the list, adding "tile" with nInc 2 rewrites it to "tile,5", while adding "road"
            ' with 1 inserts "road,1".
            Dim nIndex As Integer = list.BinarySearch(sItem, New AsciiCompare)
            Dim nPos As Integer = -nIndex - 1
            If nPos >= list.Count OrElse Not list(nPos).StartsWith(sItem & ",") Then
                list.Insert(nPos, sItem & "," & nInc.ToString)
                Return True
            Else
                Dim sLine As String = list(nPos)
                Dim index As Integer = sLine.IndexOf(",") + 1
                ' Val reads the count after the first comma; text it cannot read counts as 0
                ' before the increment is added.
                list(nPos) = sLine.Substring(0, index) & (Val(sLine.Substring(index)) + nInc).ToString
                Return False
            End If
        Else
            Return False
        End If
    End Function

    'Create list message
    Friend Function UniqueListMsg(ByRef list As List(Of String), bList As Boolean) As String
        ' Sorts the caller's list in place before joining, and trims each item. With bList set,
        ' the result opens with two line breaks and puts each item on its own line; otherwise the
        ' items read as prose: b, a, c gives "a, b and c", two items give "a and b", one item
        ' gives just that item, and an empty list gives "".
        UniqueListMsg = ""
        Dim nItems As Integer = list.Count - 1
        If nItems >= 0 Then
            list.Sort(New AsciiCompare)
            If bList Then
                UniqueListMsg = vbCrLf
                For iItem As Integer = 0 To nItems
                    UniqueListMsg &= vbCrLf & list(iItem).Trim
                Next
            Else
                For iItem As Integer = 0 To nItems
                    Dim sComma As String
                    If iItem > 0 Then
                        If iItem = nItems Then sComma = " and " Else sComma = ", "
                    Else
                        sComma = ""
                    End If
                    UniqueListMsg &= sComma & list(iItem).Trim
                Next
            End If
        End If
    End Function

    'Create list message
    Friend Function UniqueListMsg(ByRef list As List(Of Integer), bList As Boolean) As String
        ' Integer form of the same message, sorted numerically: 3, 1, 2 gives "1, 2 and 3".
        UniqueListMsg = ""
        Dim nItems As Integer = list.Count - 1
        If nItems >= 0 Then
            list.Sort()
            If bList Then
                UniqueListMsg = vbCrLf
                For iItem As Integer = 0 To nItems
                    UniqueListMsg &= vbCrLf & list(iItem).ToString
                Next
            Else
                For iItem As Integer = 0 To nItems
                    Dim sComma As String
                    If iItem > 0 Then
                        If iItem = nItems Then sComma = " and " Else sComma = ", "
                    Else
                        sComma = ""
                    End If
                    UniqueListMsg &= sComma & list(iItem).ToString
                Next
            End If
        End If
    End Function

    'Create enrty for a List to Strings conversion
    Friend Function MsgNewLine(nItem As Integer, sItem As String) As String
        ' MsgNewLine(5, "Files: ") gives a line break followed by "Files: 5".
        Return vbCrLf & sItem & nItem.ToString
    End Function

    'Convert a list to strings
    Friend Sub AddListToString(ByRef list As List(Of String), ByRef sMsg As String)
        ' Appends each item and a line break to whatever sMsg already holds, then removes the
        ' final break, so a and b added to "" give "a", a break, then "b". An empty list leaves
        ' sMsg unchanged.
        If list.Count = 0 Then Exit Sub
        For Each sItem As String In list
            sMsg &= sItem & vbCrLf
        Next
        If sMsg.EndsWith(vbCrLf) Then sMsg = sMsg.Substring(0, sMsg.Length - 2) Else sMsg = sMsg.Substring(0, sMsg.Length - 1)
    End Sub

    'Convert strings to a list
    Friend Sub AddStringToList(s As String, ByRef list As List(Of String))
        ' Splits on CR LF and appends the pieces to the existing list. i2 is measured from the
        ' current start i1, and i1 then skips the two break characters. A trailing break adds a
        ' final empty entry, and an empty string adds one empty entry.
        Dim i1 As Integer = 0
        Dim i2 As Integer
        While True
            i2 = s.Substring(i1).IndexOf(vbCrLf)
            If i2 >= 0 Then
                list.Add(s.Substring(i1, i2))
                i1 += i2 + 2
            Else
                list.Add(s.Substring(i1))
                Exit While
            End If
        End While
    End Sub

    'Find a section in the listCfg
    'Returns the index of the section
    'If section not found, returnss -1
    Friend Function FindCfgSection(ByRef listCfg As List(Of String), iStart As Integer, sSection As String) As Integer
        ' Starts at iStart and looks for a line beginning with the name, adding the opening
        ' bracket when it is missing; the test is a case-insensitive prefix match, so "[Tex" also
        ' matches "[Textures]". The function name serves as the loop variable: when nothing
        ' matches, it ends at listCfg.Count, or at iStart if that is already past the end, and
        ' that value is turned into -1.
        If Not sSection.StartsWith("[") Then sSection = "[" & sSection
        For FindCfgSection = iStart To listCfg.Count - 1
            If listCfg(FindCfgSection).StartsWith(sSection, StringComparison.InvariantCultureIgnoreCase) Then Exit For
        Next
        If FindCfgSection >= listCfg.Count Then FindCfgSection = -1
    End Function

    'Find the end of section in the listCfg
    'Returns the index of the section end
    Friend Function FindCfgSectionEnd(ByRef listCfg As List(Of String), iStart As Integer) As Integer
        ' Returns the line just before the next line that starts with "[", or the list's last line
        ' when no header follows. With headers at 3 and 7 the result is 6, and a header on the
        ' final line returns its own index.
        For FindCfgSectionEnd = iStart + 1 To listCfg.Count - 1
            If listCfg(FindCfgSectionEnd).StartsWith("[") Then Exit For
        Next
        Return FindCfgSectionEnd - 1
    End Function

    'Find a line in the listCfg
    'If field not found, returnss -index of the section end next line
    Friend Function FindCfgItem(ByRef listCfg As List(Of String), nSectionIndex As Integer, sItem As String) As Integer
        ' A match needs a line that starts with sItem (case ignored) and then, after optional
        ' spaces, "=", so "Size" matches "Size = 4" but not "SizeX=4". When the item is found the
        ' index is positive. Otherwise the result is the negative index of the next header, or
        ' -Count at the end of the list, which marks where a new item could go. An empty name or
        ' an out-of-range section gives 0.
        FindCfgItem = 0
        If sItem <> "" AndAlso (nSectionIndex >= 0 And nSectionIndex <= listCfg.Count - 1) Then
            For FindCfgItem = nSectionIndex + 1 To listCfg.Count - 1
                If listCfg(FindCfgItem).StartsWith(sItem, StringComparison.InvariantCultureIgnoreCase) AndAlso listCfg(FindCfgItem).Substring(sItem.Length).TrimStart.StartsWith("=") Then Exit For
                If listCfg(FindCfgItem).StartsWith("[") Then Exit For
            Next
            If FindCfgItem >= listCfg.Count OrElse listCfg(FindCfgItem).StartsWith("[") Then FindCfgItem = -FindCfgItem
        End If
    End Function

    'Find item and return value
    Friend Function GetCfgItem(ByRef listCfg As List(Of String), nSectionIndex As Integer, sItem As String) As String
        ' Returns the text after the first "=", cut at the first " //" and trimmed: "Size = 1024
        ' // bytes" gives "1024". An item that isn't found, an invalid section index and an empty
        ' value all give "".
        If nSectionIndex >= 0 Then
            'Look for item
            Dim iLine As Integer = FindCfgItem(listCfg, nSectionIndex, sItem)
            If iLine > 0 Then
                Dim sLine As String = listCfg(iLine)
                'Found the item - get its value up to any comment
                Dim iIndex As Integer = sLine.IndexOf("=")
                sLine = (sLine & " ").Substring(iIndex + 1)
                iIndex = sLine.IndexOf(" //")
                If iIndex >= 0 Then sLine = sLine.Substring(0, iIndex)
                Return sLine.Trim
            End If
        End If
        Return ""
    End Function

    'Get cfg line variable name
    Friend Function GetCfgVarName(ByRef sCfg As String) As String
        ' At least one character must come before "=", so a line without "=" or one that starts
        ' with it gives "".
        Dim nIndex As Integer = sCfg.IndexOf("=")
        If nIndex > 0 Then Return sCfg.Substring(0, nIndex).Trim
        Return ""
    End Function

    'Get string value of fields from a line
    Friend Function GetStringValue(sLine As String, bMayBeQuoted As Boolean) As String
        ' Without "=", index stays -1 and the result is "". With bMayBeQuoted, the appended quote
        ' guarantees a closing quote: for Name = "Big Tile" x, index is 1 and index2 is 9, giving
        ' Big Tile, and an unquoted abc def runs to its end and is returned whole. Without
        ' bMayBeQuoted, the whole trimmed remainder is returned.
        Dim index As Integer = sLine.IndexOf("=")
        Dim index2 As Integer
        If index >= 0 Then
            sLine = sLine.Substring(index + 1).Trim
            index = 0
            If bMayBeQuoted Then
                If sLine.StartsWith("""") Then index = 1
                index2 = (sLine & """").Substring(1).IndexOf("""") + 1
            Else
                index2 = sLine.Length
            End If
        End If
        If index >= 0 And index2 > index Then Return sLine.Substring(index, index2 - index).Trim
        Return ""
    End Function

    'Get numeric value of fields from a line
    'Finds the start of the field value and get the value from there
    Friend Function GetNumericValue(ByRef sLine As String, bQuoted As Boolean) As Double
        ' Val stops at the first character it cannot read and always treats a period as the
        ' decimal point, so "12.5 m" gives 12.5 and an empty or non-numeric value gives 0.
        Return Val(GetStringValue(sLine, bQuoted))
    End Function

#Region "Radius routines"
    'returns the great circle distance and (optynally) the heading between
    'an origin and a destination, given their coordinates in radiants
    '****************************************************************
    Public Sub GreatCircle(Lat_Orig As Double, Lon_Orig As Double, Lat_Dest As Double, Lon_Dest As Double, ByRef nDistance As Double, ByRef nHeading As Double, bHeading As Boolean)
        ' Coordinates are in radians, with longitude increasing eastward. nDistance is the central
        ' angle in radians from the spherical law of cosines, and nHeading is the initial course
        ' in radians, clockwise from north; nHeading is set only when bHeading is True or when the
        ' two points coincide.
        Dim Delta_Lon As Double
        Dim Cos_Delta_Lon As Double
        Dim Sin_Lat_Orig As Double
        Dim Sin_Lat_Dest As Double
        Dim Cos_Lat_Orig As Double
        Dim Cos_Lat_Dest As Double
        Dim Cos_Dist As Double
        Delta_Lon = Lon_Dest - Lon_Orig
        Sin_Lat_Orig = Sin(Lat_Orig)
        Sin_Lat_Dest = Sin(Lat_Dest)
        Cos_Lat_Orig = Cos(Lat_Orig)
        Cos_Lat_Dest = Cos(Lat_Dest)
        Cos_Delta_Lon = Cos(0 - Delta_Lon)
        Cos_Dist = Sin_Lat_Orig * Sin_Lat_Dest + Cos_Lat_Orig * Cos_Lat_Dest * Cos_Delta_Lon
        ' Rounding can push the cosine slightly outside -1..1, where Acos returns NaN; clamping
        ' keeps the result defined.
        If Cos_Dist > 1 Then Cos_Dist = 1
        If Cos_Dist < -1 Then Cos_Dist = -1
        nDistance = Acos(Cos_Dist)
        If nDistance > 0 Then
            If bHeading Then
                ' At a pole the course formula would divide by nearly zero, so a fixed heading is
                ' used instead: PI from the north pole and 2 PI from the south.
                If Cos_Lat_Orig < 0.00001 Then
                    If Lat_Orig > 0 Then
                        nHeading = PI
                    Else
                        nHeading = 2 * PI
                    End If
                Else
                    ' Acos of this cosine gives a course between 0 and PI, and it is mirrored to 2
                    ' PI minus itself when the destination lies west or due north or south. From
                    ' (0, 0) to (0, 0.1) the distance is 0.1 and the cosine is 0, which gives
                    ' PI/2, due east.
                    Cos_Dist = (Sin_Lat_Dest - Sin_Lat_Orig * Cos(nDistance)) / (Sin(nDistance) * Cos_Lat_Orig)
                    If Cos_Dist > 1 Then Cos_Dist = 1
                    If Cos_Dist < -1 Then Cos_Dist = -1
                    nHeading = Acos(Cos_Dist)
                    If Sin(0 - Delta_Lon) >= 0 Then nHeading = 2 * PI - nHeading
                End If
            End If
        Else
            nHeading = 0#
        End If
    End Sub

    'Calculate quick distance between two lat, lon points
    Friend Function CoarseDistance(nLat1 As Double, nLon1 As Double, nLat2 As Double, nLon2 As Double) As Double
        ' A flat approximation for short ranges: 10800/PI converts radians to arc minutes, and
        ' longitude differences are scaled by the cosine of the mean latitude. One degree of
        ' latitude (about 0.01745 rad) gives 60, so the result is in arc minutes, roughly nautical
        ' miles.
        Dim d1 As Double = (nLat2 - nLat1) * (10800 / PI) 'Min of lat
        Dim d2 As Double = (nLon2 - nLon1) * (10800 / PI) * Cos((nLat1 + nLat2) / 2) 'Min of lon
        Return Sqrt(d1 * d1 + d2 * d2) 'min from (nLat1, nLon1) to (nLat2, nLon2)
    End Function
#End Region

    'Convert position string DD*MM.mmm to Radians
    Friend Function DDMMmmToRadians(sPos As String) As Double
        ' Expects a hemisphere letter, then degrees, an asterisk and minutes, as in N47* 30.5'.
        ' The first character is skipped, Val reads 47 and stops at the asterisk, and the text
        ' after the asterisk adds 30.5/60, giving 47.5083 degrees; a leading S or W negates the
        ' value. Nothing, or fewer than three characters, gives 0.
        DDMMmmToRadians = 0
        If sPos IsNot Nothing Then
            sPos = sPos.Trim
            If sPos.Length >= 3 Then
                DDMMmmToRadians = Val(sPos.Substring(1))
                Dim i As Integer = sPos.IndexOf("*")
                If i >= 0 Then DDMMmmToRadians += Val((sPos & " ").Substring(i + 1)) / 60
                If sPos(0) = "S" Or sPos(0) = "W" Then DDMMmmToRadians = -DDMMmmToRadians
            End If
        End If
        Return DDMMmmToRadians * (PI / 180)
    End Function

    'Convert Radians to position string DD*MM.mmm
    Friend Function RadiansToDDMMmm(nPos As Double, bLat As Boolean) As String
        ' The sign picks the hemisphere letter, and the magnitude splits into whole degrees and
        ' decimal minutes. 47.5 degrees of latitude gives N47* 30.00000', 5 degrees gives N05*
        ' 00.00000', and 100 degrees or more keeps all three digits.
        Dim sH As String
        If bLat Then
            If nPos < 0 Then sH = "S" Else sH = "N"
        Else
            If nPos < 0 Then sH = "W" Else sH = "E"
        End If
        nPos = Abs(nPos * (180 / PI))
        Dim nD As Double = Int(nPos)
        Return sH & Format(nD, "#00") & "* " & Format((nPos - nD) * 60, "00.00000") & "'"
    End Function

    'Returns a TTools format Lat or Lon string
    Friend Function PosToTToolsFormat(sPos As String) As String
        ' Without an asterisk, the text up to the first space gets an asterisk, followed by the
        ' rest and an apostrophe. Every comma then becomes a period, so N47* 30,5' gives N47*
        ' 30.5'.
        If sPos.IndexOf("*") = -1 Then
            Dim i As Integer = (sPos & " ").IndexOf(" ")
            sPos = sPos.Substring(0, i) & "*" & (sPos & " ").Substring(i + 1) & "'"
        End If
        Return sPos.Replace(","c, "."c)
    End Function

    'Get a flightsim registry item
    Friend Function GetRegItem(sKey As String, sItem As String, fStrip As Boolean) As String
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim sPath As String, sRegKey As String
        ' Opens the key under HKEY_LOCAL_MACHINE, then HKEY_CURRENT_USER, then HKEY_USERS, and
        ' uses the first one that opens. The loop runs at most twice: a first pass that finds
        ' nothing is repeated with Wow6432Node added after Software, and the second pass always
        ' ends it. An empty sItem only tests whether the key exists and returns FOUND, fStrip
        ' removes one trailing backslash, and a missing value ends up as "".
        sRegKey = "" : GetRegItem = ""

        Try
            Do
                sPath = "Software\" & sRegKey & "Microsoft\Microsoft Games\flight simulator\" & sKey
                regKey = My.Computer.Registry.LocalMachine.OpenSubKey(sPath)
                If regKey Is Nothing Then regKey = My.Computer.Registry.CurrentUser.OpenSubKey(sPath)
                ' FSWin64 stores the node in HKEY_USERS
                If regKey Is Nothing Then regKey = My.Computer.Registry.Users.OpenSubKey(sPath)
                If regKey IsNot Nothing Then
                    If sItem <> "" Then
                        GetRegItem = regKey.GetValue(sItem)
                        If GetRegItem IsNot Nothing Then
                            If fStrip AndAlso GetRegItem.EndsWith("\") Then
                                GetRegItem = GetRegItem.Substring(0, GetRegItem.Length - 1)
                            End If
                        End If
                    Else
                        GetRegItem = "FOUND"
                    End If
                    regKey.Close()
                End If
                If GetRegItem <> "" Or sRegKey <> "" Then Exit Do
                'Try a 64-bit Wow
                sRegKey = "Wow6432Node\"
            Loop
            If GetRegItem Is Nothing Then GetRegItem = ""
        Catch ex As Exception
            MsgBox("Your access priviveges do not include the system registry. If you are not the Administrator, try running as Administrator.")
        End Try
    End Function

    'Set up Timer
    Friend Sub MakeTimer(ByRef tmr As Timer, nInterval As Integer, p As System.EventHandler)
        ' Any existing timer is stopped and disposed first, so repeated calls don't leave earlier
        ' timers firing. The new timer starts at once and raises p every nInterval milliseconds.
        If tmr IsNot Nothing Then ClearTimer(tmr)
        tmr = New Timer
        AddHandler tmr.Tick, p
        tmr.Interval = nInterval
        tmr.Start()
    End Sub

    'Clear a timer
    Friend Sub ClearTimer(ByRef tmr As Timer)
        ' tmr is passed by reference, so the caller's variable becomes Nothing and a second call
        ' does nothing.
        If tmr IsNot Nothing Then
            tmr.Stop()
            tmr.Dispose()
            tmr = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Orders strings case-insensitively with the invariant culture, with one exception: when x is
    ''' longer and y matches its start exactly, including case, x ranks after y (Compare("tile,3",
    ''' "tile") returns 1). MakeUniqueListandCount_Str depends on this to land beside its
    ''' "name,count" entries.
    ''' </summary>
    Class AsciiCompare
        Implements IComparer(Of String)
        Friend Function Compare(x As String, y As String) As Integer Implements IComparer(Of String).Compare
            For i As Integer = 0 To x.Length - 1
                If i = y.Length Then Return 1
                If x.Chars(i) <> y.Chars(i) Then Return String.Compare(x, y, StringComparison.InvariantCultureIgnoreCase)
            Next
            Return String.Compare(x, y, StringComparison.InvariantCultureIgnoreCase)
        End Function
    End Class

    Friend Function GetStringFromChars(ByRef aChar() As Char, iChr As Integer, nChr As Integer) As String
        ' Collects characters from index iChr until a null character, the end of the array or nChr
        ' characters: A, B, null, C with iChr 0 and nChr 10 gives "AB". A negative nChr never
        ' reaches 0, so only a null or the end of the array stops it.
        GetStringFromChars = ""
        For i As Integer = iChr To UBound(aChar)
            If aChar(i) = vbNullChar Or nChr = 0 Then Exit For
            GetStringFromChars &= aChar(i)
            nChr -= 1
        Next
    End Function
End Module
