''' <summary>
''' Exercises the print quality check through a file path. A readable print gives 0, with a score in
''' 1 to 100 and some minutiae, cores or deltas. A missing file gives 1 and an error text naming the
''' method. The readable case copies the device folder's sample BMP to a PNG in a fresh temporary
''' folder, which is deleted afterwards.
''' </summary>
Public Class QualityCheckTests

    <Fact>
    Public Sub ReadablePrintGivesZeroAndItsFigures()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "qc" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(sDir)
        Try
            Dim sFile As String = Path.Combine(sDir, "print.png")
            Using bmp As New Bitmap(DeviceFolder.PathOf("finger.bmp"))
                bmp.Save(sFile, Imaging.ImageFormat.Png)
            End Using
            Dim lScore, lMinutiae, lCores, lDeltas As Long
            Dim oCheck As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck
            Assert.Equal(0, oCheck.QualityCheckFC2(sFile, lScore, lMinutiae, lCores, lDeltas))
            Assert.InRange(lScore, 1L, 100L)
            Assert.True(lMinutiae + lCores + lDeltas > 0)
            ' The check must leave no qcfc2bp.bmp beside the input file.
            Assert.False(File.Exists(Path.Combine(sDir, "qcfc2bp.bmp")))
        Finally
            Directory.Delete(sDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub MissingFileGivesOneWithLastError()
        Dim lScore, lMinutiae, lCores, lDeltas As Long
        Dim oCheck As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck
        Assert.Equal(1, oCheck.QualityCheckFC2(Path.Combine(Path.GetTempPath(), "no-such-print.bmp"), lScore, lMinutiae, lCores, lDeltas))
        Assert.StartsWith("Error (MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck.QualityCheckFC2)", oCheck.LastError())
    End Sub

End Class
