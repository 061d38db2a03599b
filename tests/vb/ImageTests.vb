''' <summary>
''' Tests the image converter and the Huffman file coder by round-tripping small generated files in
''' the temp folder. Each test uses unique file names and deletes its files in Finally, whether or
''' not the asserts pass.
''' </summary>
Public Class ImageConvertTests

    Private Shared Function TempBase() As String
        ' A GUID makes each base name unique, so tests never share or overwrite each other's
        ' files.
        Return Path.Combine(Path.GetTempPath(), "ImageTests" & Guid.NewGuid().ToString("N"))
    End Function

    <Fact>
    Public Sub BmpConvertsToJpegAndToWsq()
        Dim sBase As String = TempBase()
        Dim oBmp As New Bitmap(30, 20)
        oBmp.SetPixel(3, 2, Color.White)
        oBmp.Save(sBase & ".bmp", Imaging.ImageFormat.Bmp)
        Dim oConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
        Try
            ' The source is given here as the base name without extension, and with .bmp in the
            ' WSQ call below. Both forms are accepted, and each output takes its target type's
            ' extension.
            Assert.Equal(0, oConvert.ConvertImage(sBase, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG, 0, 0, 0, 0, 0))
            Using oJpeg As New Bitmap(sBase & ".jpg")
                Assert.Equal(Imaging.ImageFormat.Jpeg, oJpeg.RawFormat)
                Assert.Equal(New Size(30, 20), oJpeg.Size)
            End Using
            Assert.Equal(0, oConvert.ConvertImage(sBase & ".bmp", MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ, 0, 0, 0, 0, 0))
            Dim bWsq() As Byte = File.ReadAllBytes(sBase & ".wsq")
            ' The WSQ output is a 12-byte header followed by one byte per pixel, row by row: 12 +
            ' 30 × 20 = 612 bytes, with the width stored at offset 4.
            Assert.Equal(12 + 30 * 20, bWsq.Length)
            Assert.Equal(30, BitConverter.ToInt32(bWsq, 4))
            ' The pixel set white at x 3, y 2 lands at 12 + 2 × 30 + 3 = 75 with the value 255.
            ' The first pixel was never set, so a new Bitmap leaves it transparent black, and it
            ' reads 0.
            Assert.Equal({CByte(0), CByte(255)}, {bWsq(12), bWsq(12 + 2 * 30 + 3)})
        Finally
            For Each sExt As String In {".bmp", ".jpg", ".wsq"}
                ' File.Delete ignores missing files, so this cleanup also works when a conversion
                ' failed early.
                File.Delete(sBase & sExt)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub MissingSourceOrUnsetTypeIsRefused()
        Dim oConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
        Assert.Equal(1, oConvert.ConvertImage(TempBase(), MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG, 0, 0, 0, 0, 0))
        Assert.Contains("not found", oConvert.LastError())
        ' Target type 0 is refused, and LastError names it; type 0 also has no file extension.
        Assert.Equal(1, oConvert.ConvertImage(TempBase(), MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, 0, 0, 0, 0, 0, 0))
        Assert.Contains("unknown image type 0", oConvert.LastError())
        Assert.Equal("", oConvert.GetImageTypeFileExtension(0))
    End Sub

End Class

Public Class HuffmanTests

    <Fact>
    Public Sub EncodeThenDecodeGivesBackTheBytes()
        Dim sIn As String = Path.GetTempFileName()
        ' A fixed seed makes the data the same on every run. Every third byte is random and the
        ' rest cycle through 0 to 6, so the 20001 bytes compress.
        Dim oRandom As New Random(5)
        Dim bData(20000) As Byte
        For i As Integer = 0 To bData.Length - 1
            bData(i) = CByte(If(i Mod 3 = 0, oRandom.Next(256), i Mod 7))
        Next
        File.WriteAllBytes(sIn, bData)
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        Try
            Assert.Equal(0, oHuffman.EncodeFile(sIn, sIn & ".cmp"))
            ' The encoded file must be smaller than the input.
            Assert.True(New FileInfo(sIn & ".cmp").Length < bData.Length)
            Assert.Equal(0, oHuffman.DecodeFile(sIn & ".cmp", sIn & ".out"))
            Assert.Equal(bData, File.ReadAllBytes(sIn & ".out"))
        Finally
            For Each sFile As String In {sIn, sIn & ".cmp", sIn & ".out"}
                File.Delete(sFile)
            Next
        End Try
    End Sub

    <Fact>
    Public Sub MissingInputIsRefused()
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        Dim sMissing As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"))
        Assert.Equal(1, oHuffman.EncodeFile(sMissing, sMissing & ".cmp"))
        Assert.Contains("not found", oHuffman.LastError())
        ' A failed encode leaves no output file behind.
        Assert.False(File.Exists(sMissing & ".cmp"))
    End Sub

End Class
