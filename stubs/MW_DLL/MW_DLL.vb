' Stand-in for MW_DLL, the native Windows image library that Mipmap Manager calls, which can't be
' had here. It loads BMP, DDS and TGA files, writes 32-bit TGA files, and writes BMP and DDS files
' in the formats that Mipmap Manager asks for, with a full mipmap chain or none. DXT1/3/5 blocks
' are encoded and decoded by the NuGet package BCnEncoder.Net. Only the members that Mipmap Manager
' calls are here.
Imports System.Text
Imports BCnEncoder.Decoder
Imports BCnEncoder.Encoder
Imports BCnEncoder.Shared
Imports CommunityToolkit.HighPerformance

''' <summary>
''' What a load found: the size, and in Comment the source's format ("BMP 24 bit", "DDS DXT5",
''' "BMP 16 bit (565)", "BMP 256 Colours", ...), blank-padded.
''' </summary>
Public Class Pic
    Public Comment As Char() = New Char(255) {}
    Public Width As Integer
    Public Height As Integer
End Class

Public Module MWGFX
    Friend Const ERR_READ As Integer = 1
    Friend Const ERR_WRITE As Integer = 2
    Friend Const ERR_FORMAT As Integer = 3

    ''' <summary>
    ''' Loads sSource into p and writes it to sDest (TGA, DDS or BMP by its extension) in nFormat,
    ''' without mipmaps. Returns 0, or -ERR_READ / -ERR_WRITE / -ERR_FORMAT.
    ''' </summary>
    Public Function Pic_Convert(ByVal sSource As String, ByVal sDest As String, ByVal p As Pic, ByVal nOption1 As Integer, ByVal nOption2 As Integer, ByVal nFormat As Integer, ByVal nOption3 As Integer) As Integer
        Dim img As Image = Image.Load(sSource, p)
        If img Is Nothing Then Return -ERR_READ
        Return -Image.Save(New List(Of Image) From {img}, nFormat, False, sDest)
    End Function

    ''' <summary>
    ''' Loads a BMP, DDS or TGA file into p and writes it as a 32-bit TGA. Returns 0 or an error code.
    ''' </summary>
    Public Function TargaFromAny(ByVal sTga As String, ByVal sSource As String, ByVal p As Pic) As Integer
        Dim img As Image = Image.Load(sSource, p)
        If img Is Nothing Then Return ERR_READ
        Return Image.Save(New List(Of Image) From {img}, MWDDS.TF_RGB8888, False, sTga)
    End Function

    Public Function TargaMessage(ByVal nError As Integer) As String
        Select Case Math.Abs(nError)
            Case ERR_READ : Return "Error in dll: unable to read the source file"
            Case ERR_WRITE : Return "Error in dll: unable to write the target file"
            Case ERR_FORMAT : Return "Error in dll: the target format is not supported"
        End Select
        Return "Error in dll: " & nError.ToString
    End Function

    ''' <summary>
    ''' An open-file dialog for .bmp and .dds files. The chosen path goes into sb with "\"
    ''' separators after its root; on Cancel sb keeps what it held.
    ''' </summary>
    Public Sub MWOpenImageDialog(ByVal sFolder As String, ByVal sb As StringBuilder)
        Using dlg As New Windows.Forms.OpenFileDialog
            dlg.Filter = "Images (*.bmp;*.dds)|*.bmp;*.dds"
            dlg.InitialDirectory = sFolder
            If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
                sb.Length = 0
                sb.Append(dlg.FileName.Substring(0, 1) & dlg.FileName.Substring(1).Replace("/", "\"))
            End If
        End Using
    End Sub
End Module

Public Module MWDDS
    Friend Const TF_DXT1 As Integer = 11
    Friend Const TF_DXT3 As Integer = 12
    Friend Const TF_DXT5 As Integer = 13
    Friend Const TF_RGB4444 As Integer = 14
    Friend Const TF_RGB1555 As Integer = 15
    Friend Const TF_RGB565 As Integer = 16
    Friend Const TF_RGB8888 As Integer = 17
    Friend Const TF_RGB888 As Integer = 18
    Friend Const TF_8Bit As Integer = 20

    ''' <summary>
    ''' Writes the TGA's image to sTarget as a DDS file in nFormat, with a full mipmap chain when
    ''' nMipmaps is 1. nDither 1 dithers where the format loses colour depth. Returns 0 on success.
    ''' </summary>
    Public Function TGAcompressDDS(ByVal sTga As String, ByVal nFormat As Integer, ByVal nMipmaps As Integer, ByVal nDither As Integer, ByVal sTarget As String) As Integer
        Return Compress(sTga, nFormat, nMipmaps, nDither, sTarget & "|dds")
    End Function

    ''' <summary>
    ''' As TGAcompressDDS, writing a BMP file; its mipmaps follow the base image.
    ''' </summary>
    Public Function TGAcompressBMP(ByVal sTga As String, ByVal nFormat As Integer, ByVal nMipmaps As Integer, ByVal nDither As Integer, ByVal sTarget As String) As Integer
        Return Compress(sTga, nFormat, nMipmaps, nDither, sTarget & "|bmp")
    End Function

    Private Function Compress(ByVal sTga As String, ByVal nFormat As Integer, ByVal nMipmaps As Integer, ByVal nDither As Integer, ByVal sTargetAndType As String) As Integer
        Dim img As Image = Image.Load(sTga, New Pic)
        If img Is Nothing Then Return ERR_READ
        Dim levels As New List(Of Image) From {img}
        If nMipmaps = 1 Then
            Do While img.Width > 1 Or img.Height > 1
                img = img.HalfSize()
                levels.Add(img)
            Loop
        End If
        Return Image.Save(levels, nFormat, nDither = 1, sTargetAndType)
    End Function
End Module

''' <summary>
''' An image held as RGBA pixels, top row first, with the readers and writers of the file formats.
''' </summary>
Friend Class Image
    Friend Width As Integer
    Friend Height As Integer
    Friend Pixels As ColorRgba32()

    Private Const BMP_HEADER As Integer = 14 + 108          ' file header and BITMAPV4HEADER
    Private Shared ReadOnly Bayer As Integer() = {0, 8, 2, 10, 12, 4, 14, 6, 3, 11, 1, 9, 15, 7, 13, 5}

    Friend Sub New(ByVal nWidth As Integer, ByVal nHeight As Integer)
        Width = nWidth
        Height = nHeight
        Pixels = New ColorRgba32(nWidth * nHeight - 1) {}
    End Sub

    ''' <summary>
    ''' Each pixel of the next mipmap is the average of the 2 x 2 pixels it covers.
    ''' </summary>
    Friend Function HalfSize() As Image
        Dim half As New Image(Math.Max(1, Width \ 2), Math.Max(1, Height \ 2))
        For y As Integer = 0 To half.Height - 1
            For x As Integer = 0 To half.Width - 1
                Dim r As Integer = 0, g As Integer = 0, b As Integer = 0, a As Integer = 0
                For Each c As ColorRgba32 In {Pixel(2 * x, 2 * y), Pixel(2 * x + 1, 2 * y), Pixel(2 * x, 2 * y + 1), Pixel(2 * x + 1, 2 * y + 1)}
                    r += c.r : g += c.g : b += c.b : a += c.a
                Next
                half.Pixels(y * half.Width + x) = New ColorRgba32(CByte(r \ 4), CByte(g \ 4), CByte(b \ 4), CByte(a \ 4))
            Next
        Next
        Return half
    End Function

    Private Function Pixel(ByVal x As Integer, ByVal y As Integer) As ColorRgba32
        Return Pixels(Math.Min(y, Height - 1) * Width + Math.Min(x, Width - 1))
    End Function

#Region "Loading"
    ''' <summary>
    ''' Returns Nothing when the file can't be read or its format is not one this library reads.
    ''' </summary>
    Friend Shared Function Load(ByVal sPath As String, ByVal p As Pic) As Image
        Dim img As Image = Nothing
        Dim sFormat As String = ""
        Try
            Dim data As Byte() = IO.File.ReadAllBytes(sPath)
            If data.Length >= 54 AndAlso data(0) = AscW("B"c) AndAlso data(1) = AscW("M"c) Then
                img = LoadBmp(data, sFormat)
            ElseIf data.Length >= 128 AndAlso Encoding.ASCII.GetString(data, 0, 4) = "DDS " Then
                img = LoadDds(data, sFormat)
            ElseIf sPath.EndsWith(".tga", StringComparison.OrdinalIgnoreCase) Then
                img = LoadTga(data, sFormat)
            End If
        Catch ex As Exception
            img = Nothing
        End Try
        If img Is Nothing Then Return Nothing
        p.Width = img.Width
        p.Height = img.Height
        For i As Integer = 0 To p.Comment.Length - 1
            p.Comment(i) = If(i < sFormat.Length, sFormat(i), " "c)
        Next
        Return img
    End Function

    Private Shared Function LoadBmp(ByVal data As Byte(), ByRef sFormat As String) As Image
        Dim nOffset As Integer = BitConverter.ToInt32(data, 10)
        Dim nHeaderSize As Integer = BitConverter.ToInt32(data, 14)
        Dim nWidth As Integer = BitConverter.ToInt32(data, 18)
        Dim nHeight As Integer = BitConverter.ToInt32(data, 22)
        Dim nBits As Integer = BitConverter.ToInt16(data, 28)
        Dim nCompression As Integer = BitConverter.ToInt32(data, 30)
        Dim masks As UInteger() = {&HFF0000UI, &HFF00UI, &HFFUI, &HFF000000UI}
        If nBits = 16 Then masks = {&H7C00UI, &H3E0UI, &H1FUI, 0UI}
        If nCompression = 3 Then
            ' Bit-field masks sit in the header when it has room for them, else right after it.
            Dim nMaskAt As Integer = If(nHeaderSize >= 56, 14 + 40, 14 + nHeaderSize)
            For i As Integer = 0 To If(nHeaderSize >= 56, 3, 2)
                masks(i) = BitConverter.ToUInt32(data, nMaskAt + 4 * i)
            Next
            If nHeaderSize < 56 Then masks(3) = 0UI
        ElseIf nCompression <> 0 Then
            Return Nothing
        End If

        Dim bTopDown As Boolean = nHeight < 0
        nHeight = Math.Abs(nHeight)
        Dim img As New Image(nWidth, nHeight)
        Dim nStride As Integer = ((nWidth * nBits + 31) \ 32) * 4
        Dim nPalette As Integer = 14 + nHeaderSize
        Select Case nBits
            Case 8 : sFormat = "BMP 256 Colours"
            Case 16 : sFormat = "BMP 16 bit " & MaskName(masks)
            Case 24, 32 : sFormat = "BMP " & nBits.ToString & " bit"
            Case Else : Return Nothing
        End Select
        For y As Integer = 0 To nHeight - 1
            Dim nRow As Integer = nOffset + If(bTopDown, y, nHeight - 1 - y) * nStride
            For x As Integer = 0 To nWidth - 1
                Select Case nBits
                    Case 8
                        Dim i As Integer = nPalette + 4 * data(nRow + x)
                        img.Pixels(y * nWidth + x) = New ColorRgba32(data(i + 2), data(i + 1), data(i), 255)
                    Case 24
                        Dim i As Integer = nRow + 3 * x
                        img.Pixels(y * nWidth + x) = New ColorRgba32(data(i + 2), data(i + 1), data(i), 255)
                    Case Else
                        Dim nBytes As Integer = nBits \ 8
                        img.Pixels(y * nWidth + x) = Unpack(If(nBytes = 2, BitConverter.ToUInt16(data, nRow + 2 * x), BitConverter.ToUInt32(data, nRow + 4 * x)), masks)
                End Select
            Next
        Next
        Return img
    End Function

    Private Shared Function LoadDds(ByVal data As Byte(), ByRef sFormat As String) As Image
        Dim nHeight As Integer = BitConverter.ToInt32(data, 12)
        Dim nWidth As Integer = BitConverter.ToInt32(data, 16)
        Dim nFlags As Integer = BitConverter.ToInt32(data, 80)
        Dim sFourCC As String = Encoding.ASCII.GetString(data, 84, 4)
        Dim nBits As Integer = BitConverter.ToInt32(data, 88)
        Dim img As New Image(nWidth, nHeight)

        If (nFlags And &H4) <> 0 Then
            Dim fmt As CompressionFormat
            Select Case sFourCC
                Case "DXT1" : fmt = CompressionFormat.Bc1WithAlpha
                Case "DXT3" : fmt = CompressionFormat.Bc2
                Case "DXT5" : fmt = CompressionFormat.Bc3
                Case Else : Return Nothing
            End Select
            sFormat = "DDS " & sFourCC
            Dim nSize As Integer = ((nWidth + 3) \ 4) * ((nHeight + 3) \ 4) * If(sFourCC = "DXT1", 8, 16)
            Dim blocks(nSize - 1) As Byte
            Array.Copy(data, 128, blocks, 0, nSize)
            img.Pixels = New BcDecoder().DecodeRaw(blocks, nWidth, nHeight, fmt)
            Return img
        End If

        Dim masks As UInteger() = {BitConverter.ToUInt32(data, 92), BitConverter.ToUInt32(data, 96), BitConverter.ToUInt32(data, 100), If((nFlags And &H1) <> 0, BitConverter.ToUInt32(data, 104), 0UI)}
        Select Case nBits
            Case 16 : sFormat = "DDS 16 bit " & MaskName(masks)
            Case 24, 32 : sFormat = "DDS " & nBits.ToString & " bit"
            Case Else : Return Nothing
        End Select
        Dim nBytes As Integer = nBits \ 8
        For i As Integer = 0 To nWidth * nHeight - 1
            Dim nAt As Integer = 128 + i * nBytes
            Dim nValue As UInteger = data(nAt) Or (CUInt(data(nAt + 1)) << 8)
            If nBytes > 2 Then nValue = nValue Or (CUInt(data(nAt + 2)) << 16)
            If nBytes > 3 Then nValue = nValue Or (CUInt(data(nAt + 3)) << 24)
            img.Pixels(i) = Unpack(nValue, masks)
        Next
        Return img
    End Function

    Private Shared Function LoadTga(ByVal data As Byte(), ByRef sFormat As String) As Image
        Dim nWidth As Integer = BitConverter.ToUInt16(data, 12)
        Dim nHeight As Integer = BitConverter.ToUInt16(data, 14)
        Dim nBytes As Integer = data(16) \ 8
        If data(2) <> 2 Or (nBytes <> 3 And nBytes <> 4) Then Return Nothing
        Dim bTopDown As Boolean = (data(17) And &H20) <> 0
        Dim img As New Image(nWidth, nHeight)
        sFormat = "TGA " & data(16).ToString & " bit"
        For y As Integer = 0 To nHeight - 1
            Dim nRow As Integer = 18 + data(0) + If(bTopDown, y, nHeight - 1 - y) * nWidth * nBytes
            For x As Integer = 0 To nWidth - 1
                Dim i As Integer = nRow + x * nBytes
                img.Pixels(y * nWidth + x) = New ColorRgba32(data(i + 2), data(i + 1), data(i), If(nBytes = 4, data(i + 3), CByte(255)))
            Next
        Next
        Return img
    End Function

    Private Shared Function MaskName(ByVal masks As UInteger()) As String
        If masks(0) = &HF800UI Then Return "(565)"
        If masks(3) = &H8000UI Then Return "(1555)"
        If masks(3) = &HF000UI Then Return "(4444)"
        Return "(555)"
    End Function

    ''' <summary>
    ''' The position of a (non-zero) mask's lowest bit.
    ''' </summary>
    Private Shared Function MaskShift(ByVal nMask As UInteger) As Integer
        Dim nShift As Integer = 0
        Do While ((nMask >> nShift) And 1UI) = 0
            nShift += 1
        Loop
        Return nShift
    End Function

    Private Shared Function Unpack(ByVal nValue As UInteger, ByVal masks As UInteger()) As ColorRgba32
        Dim c(3) As Byte
        For i As Integer = 0 To 3
            If masks(i) = 0 Then
                c(i) = 255
            Else
                Dim nShift As Integer = MaskShift(masks(i))
                Dim nMax As UInteger = masks(i) >> nShift
                c(i) = CByte(((nValue And masks(i)) >> nShift) * 255UI \ nMax)
            End If
        Next
        Return New ColorRgba32(c(0), c(1), c(2), c(3))
    End Function
#End Region

#Region "Saving"
    ''' <summary>
    ''' Writes levels (base image first) to sPath in nFormat. The file type comes from a "|bmp" or
    ''' "|dds" suffix, else from the extension. Returns 0 or an error code.
    ''' </summary>
    Friend Shared Function Save(ByVal levels As List(Of Image), ByVal nFormat As Integer, ByVal bDither As Boolean, ByVal sPath As String) As Integer
        Dim sType As String = IO.Path.GetExtension(sPath).TrimStart("."c).ToLower()
        If sPath.Contains("|") Then
            sType = sPath.Substring(sPath.LastIndexOf("|") + 1)
            sPath = sPath.Substring(0, sPath.LastIndexOf("|"))
        End If
        Dim data As Byte()
        Select Case sType
            Case "tga" : data = levels(0).ToTga()
            Case "dds" : data = ToDds(levels, nFormat, bDither)
            Case Else : data = ToBmp(levels, nFormat, bDither)
        End Select
        If data Is Nothing Then Return MWGFX.ERR_FORMAT
        Try
            Dim sFolder As String = IO.Path.GetDirectoryName(sPath)
            If sFolder <> "" Then IO.Directory.CreateDirectory(sFolder)
            IO.File.WriteAllBytes(sPath, data)
        Catch ex As Exception
            Return MWGFX.ERR_WRITE
        End Try
        Return 0
    End Function

    Private Function ToTga() As Byte()
        Dim data(18 + Width * Height * 4 - 1) As Byte
        data(2) = 2
        BitConverter.GetBytes(CUShort(Width)).CopyTo(data, 12)
        BitConverter.GetBytes(CUShort(Height)).CopyTo(data, 14)
        data(16) = 32
        data(17) = &H28                                    ' top row first, 8 alpha bits
        For i As Integer = 0 To Pixels.Length - 1
            data(18 + 4 * i) = Pixels(i).b
            data(19 + 4 * i) = Pixels(i).g
            data(20 + 4 * i) = Pixels(i).r
            data(21 + 4 * i) = Pixels(i).a
        Next
        Return data
    End Function

    ''' <summary>
    ''' Red, green, blue and alpha masks and bits per pixel of the uncompressed formats.
    ''' </summary>
    Private Shared Function FormatMasks(ByVal nFormat As Integer, ByRef nBits As Integer) As UInteger()
        Select Case nFormat
            Case MWDDS.TF_RGB8888 : nBits = 32 : Return {&HFF0000UI, &HFF00UI, &HFFUI, &HFF000000UI}
            Case MWDDS.TF_RGB888 : nBits = 24 : Return {&HFF0000UI, &HFF00UI, &HFFUI, 0UI}
            Case MWDDS.TF_RGB565 : nBits = 16 : Return {&HF800UI, &H7E0UI, &H1FUI, 0UI}
            Case MWDDS.TF_RGB1555 : nBits = 16 : Return {&H7C00UI, &H3E0UI, &H1FUI, &H8000UI}
            Case MWDDS.TF_RGB4444 : nBits = 16 : Return {&HF00UI, &HF0UI, &HFUI, &HF000UI}
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Packs a pixel into masks. With bDither, an ordered (4 x 4 Bayer) threshold replaces
    ''' rounding, so areas of one colour mix the two nearest levels.
    ''' </summary>
    Private Shared Function Pack(ByVal c As ColorRgba32, ByVal masks As UInteger(), ByVal x As Integer, ByVal y As Integer, ByVal bDither As Boolean) As UInteger
        Dim nValue As UInteger = 0
        Dim dThreshold As Double = If(bDither, (Bayer((y And 3) * 4 + (x And 3)) + 0.5) / 16, 0.5)
        Dim channels As Byte() = {c.r, c.g, c.b, c.a}
        For i As Integer = 0 To 3
            If masks(i) <> 0 Then
                Dim nShift As Integer = MaskShift(masks(i))
                Dim nMax As UInteger = masks(i) >> nShift
                Dim nLevel As UInteger = CUInt(Math.Min(nMax, Math.Floor(channels(i) * nMax / 255.0 + If(nMax = 255, 0.5, dThreshold))))
                nValue = nValue Or (nLevel << nShift)
            End If
        Next
        Return nValue
    End Function

    Private Shared Function ToDds(ByVal levels As List(Of Image), ByVal nFormat As Integer, ByVal bDither As Boolean) As Byte()
        Dim nBits As Integer
        Dim masks As UInteger() = FormatMasks(nFormat, nBits)
        Dim fmt As CompressionFormat
        Select Case nFormat
            Case MWDDS.TF_DXT1 : fmt = CompressionFormat.Bc1WithAlpha
            Case MWDDS.TF_DXT3 : fmt = CompressionFormat.Bc2
            Case MWDDS.TF_DXT5 : fmt = CompressionFormat.Bc3
            Case Else : If masks Is Nothing Then Return Nothing
        End Select
        Dim body As New IO.MemoryStream
        For Each level As Image In levels
            If masks Is Nothing Then
                Dim encoder As New BcEncoder(fmt)
                encoder.OutputOptions.GenerateMipMaps = False
                Dim blocks As Byte() = encoder.EncodeToRawBytes(New ReadOnlyMemory2D(Of ColorRgba32)(level.Pixels, level.Height, level.Width))(0)
                body.Write(blocks, 0, blocks.Length)
            Else
                For i As Integer = 0 To level.Pixels.Length - 1
                    body.Write(BitConverter.GetBytes(Pack(level.Pixels(i), masks, i Mod level.Width, i \ level.Width, bDither)), 0, nBits \ 8)
                Next
            End If
        Next

        Dim header(127) As Byte
        Dim base As Image = levels(0)
        Encoding.ASCII.GetBytes("DDS ").CopyTo(header, 0)
        Dim fields As Integer() = {124, &H1007 Or If(levels.Count > 1, &H20000, 0) Or If(masks Is Nothing, &H80000, &H8), base.Height, base.Width,
            If(masks Is Nothing, 0, base.Width * nBits \ 8), 0, levels.Count}
        For i As Integer = 0 To fields.Length - 1
            BitConverter.GetBytes(fields(i)).CopyTo(header, 4 + 4 * i)
        Next
        If masks Is Nothing Then
            Dim nLinearSize As Integer = ((base.Width + 3) \ 4) * ((base.Height + 3) \ 4) * If(nFormat = MWDDS.TF_DXT1, 8, 16)
            BitConverter.GetBytes(nLinearSize).CopyTo(header, 20)
        End If
        BitConverter.GetBytes(32).CopyTo(header, 76)
        If masks Is Nothing Then
            BitConverter.GetBytes(&H4).CopyTo(header, 80)
            Encoding.ASCII.GetBytes("DXT" & (nFormat - MWDDS.TF_DXT1) * 2 + 1).CopyTo(header, 84)
        Else
            BitConverter.GetBytes(&H40 Or If(masks(3) <> 0, &H1, 0)).CopyTo(header, 80)
            BitConverter.GetBytes(nBits).CopyTo(header, 88)
            For i As Integer = 0 To 3
                BitConverter.GetBytes(masks(i)).CopyTo(header, 92 + 4 * i)
            Next
        End If
        BitConverter.GetBytes(&H1000 Or If(levels.Count > 1, &H400008, 0)).CopyTo(header, 108)

        Dim data(127 + CInt(body.Length)) As Byte
        header.CopyTo(data, 0)
        body.ToArray().CopyTo(data, 128)
        Return data
    End Function

    ''' <summary>
    ''' A BMP with a BITMAPV4HEADER. With mipmaps, an "FS70" block (its Int32 mipmap count 14
    ''' bytes after the marker) sits between the header and the pixel data, which then starts past
    ''' byte 256, and each mipmap follows the base image in the same layout.
    ''' </summary>
    Private Shared Function ToBmp(ByVal levels As List(Of Image), ByVal nFormat As Integer, ByVal bDither As Boolean) As Byte()
        Dim nBits As Integer
        Dim masks As UInteger() = FormatMasks(nFormat, nBits)
        Dim palette As List(Of ColorRgba32) = Nothing
        Dim bPacked As Boolean
        If nFormat = MWDDS.TF_8Bit Then
            nBits = 8
            palette = MakePalette(levels(0), bPacked)
        ElseIf masks Is Nothing Then
            Return Nothing
        End If

        Dim nOffset As Integer = BMP_HEADER + If(palette Is Nothing, 0, 1024)
        If levels.Count > 1 Then nOffset = Math.Max(nOffset + 18, 260)
        Dim body As New IO.MemoryStream
        Dim nearest As New Dictionary(Of Integer, Byte)
        For Each level As Image In levels
            Dim nStride As Integer = ((level.Width * nBits + 31) \ 32) * 4
            For y As Integer = level.Height - 1 To 0 Step -1
                Dim row(nStride - 1) As Byte
                For x As Integer = 0 To level.Width - 1
                    Dim c As ColorRgba32 = level.Pixels(y * level.Width + x)
                    If palette IsNot Nothing Then
                        row(x) = PaletteIndex(c, palette, bPacked, nearest, x, y, bDither)
                    Else
                        Dim nValue As Byte() = BitConverter.GetBytes(Pack(c, masks, x, y, bDither))
                        Array.Copy(nValue, 0, row, x * nBits \ 8, nBits \ 8)
                    End If
                Next
                body.Write(row, 0, nStride)
            Next
        Next

        Dim data(nOffset + CInt(body.Length) - 1) As Byte
        data(0) = AscW("B"c) : data(1) = AscW("M"c)
        BitConverter.GetBytes(data.Length).CopyTo(data, 2)
        BitConverter.GetBytes(nOffset).CopyTo(data, 10)
        Dim base As Image = levels(0)
        Dim fields As Integer() = {108, base.Width, base.Height}
        For i As Integer = 0 To 2
            BitConverter.GetBytes(fields(i)).CopyTo(data, 14 + 4 * i)
        Next
        BitConverter.GetBytes(CShort(1)).CopyTo(data, 26)
        BitConverter.GetBytes(CShort(nBits)).CopyTo(data, 28)
        BitConverter.GetBytes(If(nBits = 16 Or nBits = 32, 3, 0)).CopyTo(data, 30)
        BitConverter.GetBytes(CInt(body.Length)).CopyTo(data, 34)
        If masks IsNot Nothing And nBits <> 24 Then
            For i As Integer = 0 To 3
                BitConverter.GetBytes(masks(i)).CopyTo(data, 54 + 4 * i)
            Next
        End If
        If palette IsNot Nothing Then
            BitConverter.GetBytes(256).CopyTo(data, 46)
            For i As Integer = 0 To palette.Count - 1
                data(BMP_HEADER + 4 * i) = palette(i).b
                data(BMP_HEADER + 4 * i + 1) = palette(i).g
                data(BMP_HEADER + 4 * i + 2) = palette(i).r
            Next
        End If
        If levels.Count > 1 Then
            Dim nMarker As Integer = nOffset - 18
            Encoding.ASCII.GetBytes("FS70").CopyTo(data, nMarker)
            BitConverter.GetBytes(levels.Count - 1).CopyTo(data, nMarker + 14)
        End If
        body.ToArray().CopyTo(data, nOffset)
        Return data
    End Function

    ''' <summary>
    ''' The base image's own colours when it has 256 or fewer, else 3-3-2 levels of red, green and
    ''' blue.
    ''' </summary>
    Private Shared Function MakePalette(ByVal img As Image, ByRef bPacked As Boolean) As List(Of ColorRgba32)
        Dim palette As New List(Of ColorRgba32)
        For Each c As ColorRgba32 In img.Pixels
            c = New ColorRgba32(c.r, c.g, c.b, 255)
            If Not palette.Contains(c) Then palette.Add(c)
            If palette.Count > 256 Then Exit For
        Next
        bPacked = palette.Count > 256
        If Not bPacked Then Return palette
        palette.Clear()
        For i As Integer = 0 To 255
            palette.Add(New ColorRgba32(CByte((i >> 5) * 255 \ 7), CByte(((i >> 2) And 7) * 255 \ 7), CByte((i And 3) * 255 \ 3), 255))
        Next
        Return palette
    End Function

    Private Shared Function PaletteIndex(ByVal c As ColorRgba32, ByVal palette As List(Of ColorRgba32), ByVal bPacked As Boolean, ByVal nearest As Dictionary(Of Integer, Byte), ByVal x As Integer, ByVal y As Integer, ByVal bDither As Boolean) As Byte
        If bPacked Then
            ' The 3-3-2 palette: the index is the packed colour, dithered like the 16-bit formats.
            Return CByte(Pack(c, {&HE0UI, &H1CUI, &H3UI, 0UI}, x, y, bDither))
        End If
        Dim nKey As Integer = (CInt(c.r) << 16) Or (CInt(c.g) << 8) Or c.b
        Dim nIndex As Byte
        If Not nearest.TryGetValue(nKey, nIndex) Then
            Dim nBest As Integer = Integer.MaxValue
            For i As Integer = 0 To palette.Count - 1
                Dim p As ColorRgba32 = palette(i)
                Dim nDistance As Integer = (CInt(p.r) - c.r) ^ 2 + (CInt(p.g) - c.g) ^ 2 + (CInt(p.b) - c.b) ^ 2
                If nDistance < nBest Then nBest = nDistance : nIndex = CByte(i)
            Next
            nearest(nKey) = nIndex
        End If
        Return nIndex
    End Function
#End Region
End Class
