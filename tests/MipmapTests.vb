Imports BCnEncoder.Encoder
Imports BCnEncoder.Shared
Imports Manager = Mipmap_Manager.MipmapManager

''' <summary>
''' Mipmap Manager's jobs, run through its window as the program shows it, on images the tests make.
''' </summary>
Public Class MipmapTests
    Implements IDisposable

    ''' <summary>
    ''' The program's ini file, its Work\FileList.txt listing and its Report.txt are all looked for
    ''' beside the test binaries, so every path below is built from sBin.
    ''' </summary>
    Private ReadOnly sBin As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c)
    Private ReadOnly sIni As String = Path.Combine(sBin, "Mipmap Manager.ini")
    ''' <summary>
    ''' sSave is a "Save" folder inside a new folder and is never created here, so the first Go run
    ''' in M4 is asked whether to create it.
    ''' </summary>
    Private ReadOnly sSource As String = NewFolder()
    Private ReadOnly sSave As String = Path.Combine(NewFolder(), "Save")
    ''' <summary>
    ''' answers records the text of each message the program shows (Messages). Tests can set Answer
    ''' to pick the reply and Dialog to act on the next dialog that opens.
    ''' </summary>
    Private ReadOnly answers As New Answerer
    Private form As Manager

    ''' <summary>
    ''' Closing the form writes the ini file (M1 checks this), so the ini is deleted only after the
    ''' close, leaving the next test with no stored folders.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If form IsNot Nothing AndAlso Not form.IsDisposed Then form.Close()
        answers.Dispose()
        File.Delete(sIni)
    End Sub

    ''' <summary>
    ''' With no source path no ini is written, so the form opens with empty folders and both action
    ''' buttons disabled. A Nothing save path is written as an empty "Save path=" value.
    ''' </summary>
    Private Function Open(Optional ByVal sSourcePath As String = Nothing, Optional ByVal sSavePath As String = Nothing) As Manager
        File.Delete(sIni)
        If sSourcePath IsNot Nothing Then File.WriteAllLines(sIni, {"Source path=" & sSourcePath, "Save path=" & sSavePath})
        ' The default instance from My.Forms is disposed when it closes and is made anew on the
        ' next access, which lets M1 open the form a second time.
        form = Global.Mipmap_Manager.My.MyProject.Forms.MipmapManager
        form.Show()
        WaitFor(Function() form.Visible)
        Return form
    End Function

#Region "Test images"
    ''' <summary>
    ''' A BMP of 8 (grey palette), 16 (565), 24 or 32 bits with a colour gradient.
    ''' </summary>
    Private Shared Sub MakeBmp(ByVal sPath As String, ByVal nBits As Integer, Optional ByVal nSize As Integer = 8)
        ' Each BMP row is padded to a multiple of 4 bytes: for 8 pixels of 24 bits, (192 + 31) \
        ' 32 = 6 words, which is 24 bytes.
        Dim nStride As Integer = ((nSize * nBits + 31) \ 32) * 4
        ' 54 is the 14-byte file header plus the 40-byte info header. 8-bit images add a
        ' 256-entry, 4-byte palette (1024), and 16-bit images add three 4-byte colour masks (12).
        Dim nOffset As Integer = 54 + If(nBits = 8, 1024, If(nBits = 16, 12, 0))
        Dim data(nOffset + nStride * nSize - 1) As Byte
        data(0) = AscW("B"c) : data(1) = AscW("M"c)
        BitConverter.GetBytes(data.Length).CopyTo(data, 2)
        BitConverter.GetBytes(nOffset).CopyTo(data, 10)
        ' Each pair is (offset, value): header size, width, positive height (rows stored
        ' bottom-up), planes 1 in the low word with the bit count in the high word, and
        ' compression 3 (bitfields) for 16-bit, otherwise 0.
        For Each field As Integer() In {({14, 40}), ({18, nSize}), ({22, nSize}), ({26, 1 + (nBits << 16)}), ({30, If(nBits = 16, 3, 0)})}
            BitConverter.GetBytes(field(1)).CopyTo(data, field(0))
        Next
        If nBits = 16 Then
            ' Red, green and blue masks for 5-6-5 pixels, written just after the 54-byte headers.
            BitConverter.GetBytes(&HF800).CopyTo(data, 54) : BitConverter.GetBytes(&H7E0).CopyTo(data, 58) : BitConverter.GetBytes(&H1F).CopyTo(data, 62)
        End If
        ' The upper bound of -1 skips the loop unless the image is 8-bit, in which case palette
        ' entry i is the grey i,i,i.
        For i As Integer = 0 To If(nBits = 8, 255, -1)
            data(54 + 4 * i) = CByte(i) : data(55 + 4 * i) = CByte(i) : data(56 + 4 * i) = CByte(i)
        Next
        For y As Integer = 0 To nSize - 1
            For x As Integer = 0 To nSize - 1
                ' The byte offset of pixel x is x * nBits, then integer-divided by 8: x = 3 at 24
                ' bits gives 9.
                Dim nAt As Integer = nOffset + y * nStride + x * nBits \ 8
                ' Little-endian, this gives blue from x, green from y, red 128 and alpha 255. With
                ' nSize 8 and x = 4, blue is 4 * 255 \ 8 = 127. 24-bit images copy only the first
                ' three bytes, which drops the alpha.
                Dim nValue As Integer = (x * 255 \ nSize) Or ((y * 255 \ nSize) << 8) Or (128 << 16) Or (255 << 24)
                If nBits = 16 Then nValue = ((x * 31 \ nSize) << 11) Or ((y * 63 \ nSize) << 5) Or 16
                ' 8-bit pixels are palette indexes along the diagonal. The largest, at x = y = 7,
                ' is 14 * 255 \ 16 = 223, so it fits in a byte.
                If nBits = 8 Then nValue = (x + y) * 255 \ (2 * nSize)
                ' Only the low nBits \ 8 bytes of the value are stored, at least one.
                Array.Copy(BitConverter.GetBytes(nValue), 0, data, nAt, Math.Max(1, nBits \ 8))
            Next
        Next
        File.WriteAllBytes(sPath, data)
    End Sub

    ''' <summary>
    ''' A DDS in DXT1 or DXT5, with a full mipmap chain or none.
    ''' </summary>
    Private Shared Sub MakeDds(ByVal sPath As String, ByVal format As CompressionFormat, ByVal bMipmaps As Boolean)
        ' Bc1 and Bc3 are the formats the program lists as DXT1 and DXT5.
        Dim encoder As New BcEncoder(format)
        encoder.OutputOptions.GenerateMipMaps = bMipmaps
        encoder.OutputOptions.FileFormat = OutputFileFormat.Dds
        Dim pixels(16 * 16 - 1) As ColorRgba32
        For i As Integer = 0 To pixels.Length - 1
            pixels(i) = New ColorRgba32(CByte(i Mod 256), CByte(i \ 16 * 16), 60, 255)
        Next
        Using fs As FileStream = File.Create(sPath)
            ' The flat array is wrapped as 16 rows by 16 columns, so the listings report these
            ' files as 16 x 16.
            encoder.EncodeToStream(New CommunityToolkit.HighPerformance.ReadOnlyMemory2D(Of ColorRgba32)(pixels, 16, 16), fs)
        End Using
    End Sub

    ''' <summary>
    ''' Four BMP depths and two DDS files are spread over the root and Sub, so listings with
    ''' subfolders show "Sub\" paths. Only dxt5.dds carries mipmaps.
    ''' </summary>
    Private Sub MakeTextures()
        Directory.CreateDirectory(Path.Combine(sSource, "Sub"))
        MakeBmp(Path.Combine(sSource, "grey.bmp"), 8)
        MakeBmp(Path.Combine(sSource, "r565.bmp"), 16)
        MakeBmp(Path.Combine(sSource, "rgb.bmp"), 24)
        MakeBmp(Path.Combine(sSource, "Sub", "rgba.bmp"), 32)
        MakeDds(Path.Combine(sSource, "Sub", "dxt1.dds"), CompressionFormat.Bc1, False)
        MakeDds(Path.Combine(sSource, "dxt5.dds"), CompressionFormat.Bc3, True)
    End Sub
#End Region

    ''' <summary>
    ''' Runs List Files on sFolder and returns the listing's lines for the files.
    ''' </summary>
    Private Function ListFiles(ByVal sFolder As String) As String()
        form.tbPath_Source.Text = sFolder
        form.chkSubDir.Checked = True
        Dim sList As String = Path.Combine(sBin, "Work", "FileList.txt")
        ' The old listing is removed first, so the lines read back come from this click.
        File.Delete(sList)
        Click(form.btnListFiles)
        ' The first two lines of the listing are skipped, leaving one line per file.
        Return File.ReadAllLines(sList).Skip(2).ToArray()
    End Function

    <Fact>
    Public Sub M1_FoldersComeBackFromTheIniFile_AndAreWrittenBackOnClose()
        Open(sSource, sSave)
        Assert.Equal(sSource, form.tbPath_Source.Text)
        Assert.Equal(sSave, form.tbPath_Save.Text)
        Assert.True(form.btnListFiles.Enabled And form.btnGo.Enabled)
        ' Close writes the text box values, not the ones read at startup, so changing the save
        ' path here must show up in the ini.
        form.tbPath_Save.Text = sSource
        form.Close()
        Assert.Equal({"Source path=" & sSource, "Save path=" & sSource}, File.ReadAllLines(sIni))

        Open()
        Assert.False(form.btnListFiles.Enabled Or form.btnGo.Enabled)
        form.tbPath_Source.Text = sSource
        Assert.True(form.btnListFiles.Enabled)
        Assert.False(form.btnGo.Enabled)
        ' Go stays disabled with only a source folder until Update is checked, since no save
        ' folder is set.
        Click(form.chkUpdate)
        Assert.True(form.btnGo.Enabled)
    End Sub

    <Fact>
    Public Sub M2_MaskSelectAndSubFolders()
        MakeTextures()
        Open()
        ' Leaving the mask box turns a bare name into a name with any extension, so "tree" becomes
        ' "tree.*".
        TypeAndLeave(form.tbMask, "tree")
        Assert.Equal("tree.*", GetField(form, "sMask"))
        form.tbPath_Source.Text = Path.Combine(sSource, "Sub")
        ' Sub has no subfolders, so the subfolder option is disabled there and enabled again for
        ' sSource, which contains Sub.
        Assert.False(form.chkSubDir.Enabled)
        form.tbPath_Source.Text = sSource
        Assert.True(form.chkSubDir.Enabled)
        form.tbPath_Source.Text = Path.Combine(sSource, "Sub")
        Dim sChosen As String = Path.Combine(sSource, "Sub", "dxt1.dds")
        answers.Dialog = Sub(dlg)
                             ' The handler clears itself so that only the first dialog is
                             ' answered. BeginInvoke delays filling in the name until the dialog
                             ' is running, and the box chosen is the last control whose type is
                             ' exactly ComboBox.
                             answers.Dialog = Nothing
                             dlg.BeginInvoke(Sub()
                                                 dlg.Controls.OfType(Of ComboBox)().Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = Path.GetFileName(sChosen)
                                                 dlg.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
                                             End Sub)
                         End Sub
        Click(form.btnFileName)
        Assert.Equal("dxt1.dds", form.tbMask.Text)
        ' The chosen file's folder becomes the source, kept with its leading "/" and with "\" for
        ' the rest: "/tmp/x/Sub" is expected as "/tmp\x\Sub".
        Assert.Equal("/" & (sSource & "/Sub").Substring(1).Replace("/", "\"), form.tbPath_Source.Text)
        ' The mask now matches only dxt1.dds, and no "*" appears because it has no mipmaps.
        Assert.Equal({"DXT1    16 x 16      - dxt1.dds"}, ListFiles(form.tbPath_Source.Text).Select(Function(s) s.Trim()))
    End Sub

    <Fact>
    Public Sub M3_ListFiles_ListsFormatMipmapsAndSize()
        MakeTextures()
        File.WriteAllText(Path.Combine(sSource, "broken.bmp"), "not an image")
        File.WriteAllText(Path.Combine(sSource, "notes.txt"), "")
        Open()
        Dim lines As String() = ListFiles(sSource)
        ' The six textures plus broken.bmp make seven lines; notes.txt is not listed.
        Assert.Equal(7, lines.Length)
        ' A line reads: mipmap mark ("*" or blank), format, height x width, then the path relative
        ' to the source folder.
        For Each sLine As String In {"  8-bit   8 x 8        - grey.bmp", "  565     8 x 8        - r565.bmp", "  24-bit  8 x 8        - rgb.bmp",
                                     "* DXT5    16 x 16      - dxt5.dds", "  32-bit  8 x 8        - Sub\rgba.bmp", "  DXT1    16 x 16      - Sub\dxt1.dds",
                                     "Unable to load file - broken.bmp"}
            Assert.Contains(sLine, lines)
        Next
        Directory.CreateDirectory(Path.Combine(sSource, "Empty"))
        answers.Messages.Clear()
        form.tbPath_Source.Text = Path.Combine(sSource, "Empty")
        Click(form.btnListFiles)
        Assert.Equal({"No files in folder(s)."}, answers.Messages)
    End Sub
    <Fact>
    Public Sub M4_AddMipmapsIntoANewSaveFolder_ThenDeleteThemInPlace()
        MakeTextures()
        File.WriteAllText(Path.Combine(sSource, "broken.bmp"), "not an image")
        Open(sSource, sSave)
        form.chkSubDir.Checked = True
        Click(form.btnGo)
        Assert.Equal({"Save folder does not exist.  Do you want to create it?", "All files processed."}, answers.Messages)
        ' ListFiles also sets the source to sSave, so the in-place update below works on the saved
        ' copies.
        Dim lines As String() = ListFiles(sSave)
        Assert.Equal(6, lines.Length)
        ' Every saved copy, BMPs included, now has mipmaps and keeps its format and subfolder;
        ' broken.bmp is not among them.
        For Each sLine As String In {"* 8-bit   8 x 8        - grey.bmp", "* 565     8 x 8        - r565.bmp", "* 24-bit  8 x 8        - rgb.bmp",
                                     "* DXT5    16 x 16      - dxt5.dds", "* 32-bit  8 x 8        - Sub\rgba.bmp", "* DXT1    16 x 16      - Sub\dxt1.dds"}
            Assert.Contains(sLine, lines)
        Next

        Click(form.chkUpdate)
        Click(form.rbMipmaps_No)
        form.tbPath_Save.Text = ""
        answers.Messages.Clear()
        ' Every question is answered Cancel, yet the run still reports all files processed.
        answers.Answer = Function(s) DialogResult.Cancel
        Click(form.btnGo)
        Assert.Equal({"All files processed."}, answers.Messages)
        lines = ListFiles(sSave)
        Assert.Equal(6, lines.Length)
        ' A blank mark on every line shows that the mipmaps were removed in place.
        Assert.All(lines, Sub(sLine) Assert.StartsWith("  ", sLine))
    End Sub

    <Fact>
    Public Sub M4_AnUnwritableTargetIsReported_AndAbortStopsAfterTheCurrentFile()
        MakeTextures()
        ' A folder named rgb.bmp in sSave stops that file from being written. Report.txt is
        ' deleted first, so the error found comes from this run.
        Directory.CreateDirectory(Path.Combine(sSave, "rgb.bmp"))
        File.Delete(Path.Combine(sBin, "Report.txt"))
        Open(sSource, sSave)
        Try
            Click(form.btnGo)
        Catch ex As Reflection.TargetInvocationException
            ' Opening the report with the shell fails here, and Go_Clicked doesn't catch it.
        End Try
        Assert.Contains("rgb.bmp - Processing error (Create extended BMP)", File.ReadAllText(Path.Combine(sBin, "Report.txt")))
        ' The run goes on past the failed file.
        Assert.True(File.Exists(Path.Combine(sSave, "grey.bmp")))

        Directory.Delete(sSave, True)
        ' The save folder exists this time, so no create question joins the messages.
        Directory.CreateDirectory(sSave)
        answers.Messages.Clear()
        ' The run's progress window is the default instance made here; Abort is clicked as Show()
        ' raises VisibleChanged, after Go_Clicked has cleared bAbort, so the run stops after its first file.
        Dim pb As Mipmap_Manager.ProgressBar = Global.Mipmap_Manager.My.MyProject.Forms.ProgressBar
        ' The Visible test keeps the handler from clicking again when the window is hidden.
        AddHandler pb.VisibleChanged, Sub() If pb.Visible Then Click(pb.btnAbort)
        Click(form.btnGo)
        Assert.Single(Directory.GetFiles(sSave, "*", SearchOption.AllDirectories))
        Assert.Equal({"1 files processed. Aborted"}, answers.Messages)
    End Sub

    <Fact>
    Public Sub GetFileFormat_ReadsTheLoadersCommentAndTheMipmapMarks()
        Open()
        Dim sFolder As String = NewFolder()
        ' The DDS mipmap count is at offset 28: 1 means no mipmaps and 9 means a chain. Both BMPs
        ' put their pixels at 280 after a 40-byte header. Only bmpMip has "FS70" at 100 and 8 at
        ' 114, which the program reports as mipmaps.
        Dim dds(127) As Byte, ddsMip(127) As Byte, bmp(299) As Byte, bmpMip(299) As Byte
        BitConverter.GetBytes(1).CopyTo(dds, 28)
        BitConverter.GetBytes(9).CopyTo(ddsMip, 28)
        For Each data As Byte() In {bmp, bmpMip}
            BitConverter.GetBytes(280).CopyTo(data, 10)
            BitConverter.GetBytes(40).CopyTo(data, 14)
        Next
        Text.Encoding.ASCII.GetBytes("FS70").CopyTo(bmpMip, 100)
        BitConverter.GetBytes(8).CopyTo(bmpMip, 114)
        Dim files As New Dictionary(Of String, Byte()) From {{"plain.bmp", bmp}, {"mip.bmp", bmpMip}, {"plain.dds", dds}, {"mip.dds", ddsMip}, {"x.tga", dds}}
        For Each kv In files
            File.WriteAllBytes(Path.Combine(sFolder, kv.Key), kv.Value)
        Next
        ' Each case gives the loader's comment, the file, the expected format and the mipmap flag.
        ' "PNG 24 bit" and "BMP 2 Colours" give an empty format, and a .tga file gives "TGA"
        ' whatever its comment or bytes.
        For Each c As String() In {({"BMP 24 bit", "plain.bmp", "24", "False"}), ({"BMP 256 Colours", "mip.bmp", "8", "True"}),
                                   ({"BMP 16 bit (565)", "plain.bmp", "565", "False"}), ({"BMP 16 bit (4444)", "mip.bmp", "4444", "True"}),
                                   ({"DDS DXT5", "mip.dds", "DXT5", "True"}), ({"DDS 32 bit", "plain.dds", "32", "False"}),
                                   ({"PNG 24 bit", "plain.bmp", "", "False"}), ({"BMP 2 Colours", "plain.bmp", "", "False"}), ({"DDS DXT1", "x.tga", "TGA", "False"})}
            Dim p As New MW_DLL.Pic With {.Width = 4, .Height = 2}
            For i As Integer = 0 To p.Comment.Length - 1
                ' The comment's char array is filled with the text and padded with spaces.
                p.Comment(i) = If(i < c(0).Length, c(0)(i), " "c)
            Next
            Dim args As Object() = {Path.Combine(sFolder, c(1)), p, "DXT3", False, 0, 0}
            Invoke(form, "GetFileFormat", args)
            ' The ByRef outputs are read back from args: the starting "DXT3" and False are
            ' replaced, then height 2 and width 4 come from the Pic.
            Assert.Equal({c(2), c(3), "2", "4"}, {CStr(args(2)), CStr(args(3)), CStr(args(4)), CStr(args(5))})
        Next
    End Sub

    <Fact>
    Public Sub GetSaveFormat_MapsEachFormatItCanWrite()
        Open()
        ' Pairs of format text and save code. The DXT names match in any case, 444 and 4444 share
        ' 14, and 16 and 555 give 0.
        For Each c As Object() In {({"8", 20}), ({"24", 18}), ({"32", 17}), ({"dxt1", 11}), ({"DXT3", 12}), ({"Dxt5", 13}),
                                   ({"444", 14}), ({"4444", 14}), ({"1555", 15}), ({"565", 16}), ({"16", 0}), ({"555", 0})}
            Assert.Equal(c(1), Invoke(form, "GetSaveFormat", c(0)))
        Next
    End Sub

    <Fact>
    Public Sub Utilities_ReadAValue_JoinAList_AndStopAtTheNullOfAText()
        Assert.Equal("C:\Tex", Mipmap_Manager.Utilities.GetStringValue("Path = C:\Tex", False))
        Assert.Equal(12.5, Mipmap_Manager.Utilities.GetNumericValue("Size = 12.5", False))
        ' With True, only the quoted text after "=" is returned, without the quotes or what
        ' follows.
        Assert.Equal("abc", Mipmap_Manager.Utilities.GetStringValue("Name = ""abc"" x", True))
        Dim sMsg As String = "Done."
        ' An empty list leaves the text unchanged. Otherwise the items are joined by CRLF and
        ' appended straight after the existing text.
        Mipmap_Manager.Utilities.AddListToString(New List(Of String), sMsg)
        Assert.Equal("Done.", sMsg)
        Mipmap_Manager.Utilities.AddListToString(New List(Of String) From {"a", "b"}, sMsg)
        Assert.Equal("Done.a" & vbCrLf & "b", sMsg)
        ' The text stops at the first null char, even though five chars are allowed.
        Assert.Equal("BMP", Mipmap_Manager.Utilities.GetStringFromChars({"B"c, "M"c, "P"c, ChrW(0), ChrW(0)}, 0, 5))
    End Sub

    <Fact>
    Public Sub GetIniVar_TakesTheFirstKeyFollowedByEquals()
        Open()
        ' "Source pathname" is skipped because "=" does not follow the key. The match ignores case
        ' and the spaces around "=" and the value, and the first match wins over "second".
        Dim ini As New List(Of String) From {"Source pathname=x", "SOURCE PATH = C:\Tex ", "Source path=second", "Save path="}
        Assert.Equal("C:\Tex", form.GetIniVar("Source path", ini))
        Assert.Equal("", form.GetIniVar("Save path", ini))
        Assert.Equal("", form.GetIniVar("Other", ini))
    End Sub
End Class
