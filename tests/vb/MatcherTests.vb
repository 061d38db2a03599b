Imports MUGPDAFPMatcher

''' <summary>
''' The matcher facade (MUGPDAFPMatcher) with each plug-in it names in MUGPDAWkst.ini, which every test
''' rewrites and Dispose restores.
''' </summary>
Public Class MatcherTests
    Implements IDisposable

    ''' <summary>
    ''' Resolved beside the matcher assembly. The next field relies on this one, and initialisers
    ''' run in declaration order.
    ''' </summary>
    Private ReadOnly m_sIni As String = Path.Combine(Path.GetDirectoryName(GetType(clsMUGPDAFPMatcher).Assembly.Location), "MUGPDAWkst.ini")
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test keeps its own copy of the original
    ''' text for Dispose to restore.
    ''' </summary>
    Private ReadOnly m_sIniText As String = File.ReadAllText(m_sIni)
    ''' <summary>
    ''' A fresh temporary folder per test instance; the Guid in its name keeps runs apart.
    ''' </summary>
    Private ReadOnly m_sDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "matcher" & Guid.NewGuid().ToString("N"))).FullName

    ''' <summary>
    ''' Restores the ini and removes every print and template file the test made.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FormDriver.Reset()
        File.WriteAllText(m_sIni, m_sIniText)
        Directory.Delete(m_sDir, True)
    End Sub

    ' Writes the matcher settings (the other lines stay) and creates the facade; for DWPFP the two
    ' message boxes its InitMatcher shows on first use are answered, their texts in cBoxes.
    Private Function NewMatcher(ByVal sMatcher As String, Optional ByVal sThreshold As String = "60", Optional ByVal sDisplay As String = "False", Optional ByVal cBoxes As List(Of Func(Of String)) = Nothing) As clsMUGPDAFPMatcher
        ' Splitting on both CR and LF with empty entries removed also drops blank lines. Every
        ' line starting with FP is removed, so FP settings from an earlier call never pile up.
        Dim cLines As List(Of String) = m_sIniText.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries).Where(Function(l) Not l.StartsWith("FP")).ToList()
        ' The three settings go first; e.g. NewMatcher("DWPFP", "100", "True") writes
        ' FPMatcher=DWPFP, FPMatchThreshold=100 and FPDisplayScore=True.
        cLines.InsertRange(0, {"FPMatcher=" & sMatcher, "FPMatchThreshold=" & sThreshold, "FPDisplayScore=" & sDisplay})
        File.WriteAllLines(m_sIni, cLines)
        ' Both handlers are queued before any call that can show the boxes, and each added
        ' function reads the text of its own box once that box has been answered.
        If sMatcher = "DWPFP" Then
            For i As Integer = 1 To 2
                Dim sText As String = Nothing
                FormDriver.WhenShown(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm",
                                     Sub(f)
                                         sText = FormDriver.MessageText(f)
                                         f.DialogResult = DialogResult.OK
                                     End Sub)
                If cBoxes IsNot Nothing Then cBoxes.Add(Function() sText)
            Next
        End If
        Return New clsMUGPDAFPMatcher
    End Function

    ' A synthetic 256x320 8-bit grey print: whorl ridges round a core, or an arch; a bright one
    ' has no pixel below 0x80.
    Private Function MakePrint(ByVal sName As String, ByVal bWhorl As Boolean, Optional ByVal bBright As Boolean = False) As String
        Const W As Integer = 256, H As Integer = 320
        ' VB array bounds are inclusive, so the length is 1078 + 256*320 = 82998 bytes: headers
        ' and palette first, then one byte per pixel.
        Dim ab(1077 + W * H) As Byte
        ' Written as little-endian Int32 values from offset 2, after the two-byte signature, in
        ' BMP header order. &H80001 packs one plane with 8 bits per pixel, and 1078 is the offset
        ' of the pixel data.
        Dim aiHeader() As Integer = {ab.Length, 0, 1078, 40, W, H, &H80001, 0, W * H, 2835, 2835, 256, 0}
        ab(0) = 66 : ab(1) = 77
        For i As Integer = 0 To aiHeader.Length - 1
            BitConverter.GetBytes(aiHeader(i)).CopyTo(ab, 2 + 4 * i)
        Next
        ' A grey palette: entry i has equal blue, green and red values of i, and its fourth byte
        ' stays 0. 256 entries of 4 bytes end at 54 + 1024 = 1078, where the pixels start.
        For i As Integer = 0 To 255
            ab(54 + 4 * i) = CByte(i) : ab(55 + 4 * i) = CByte(i) : ab(56 + 4 * i) = CByte(i)
        Next
        For y As Integer = 0 To H - 1
            For x As Integer = 0 To W - 1
                ' dx and dy measure from the core, at the horizontal centre and 45% of the height.
                ' ex and ey place the point against an ellipse centred lower, at 55%, with radii
                ' of 44% of the width and 47% of the height.
                Dim dx As Double = x - W / 2, dy As Double = y - H * 0.45
                Dim ex As Double = dx / (W * 0.44), ey As Double = (y - H * 0.55) / (H * 0.47)
                ' For a whorl the phase is the distance from the core with dy stretched by 1.2
                ' (1.44 squared), which gives elliptical rings. For an arch it is the row, bent by
                ' a Gaussian bump of up to 40 near the centre. Dividing by 8.5 gives one ridge
                ' every 8.5 pixels.
                Dim dPhase As Double = If(bWhorl, Math.Sqrt(dx * dx + 1.44 * dy * dy), y + 40 * Math.Exp(-dx * dx / 8192)) / 8.5
                ' Pixels outside the ellipse are 215; inside, 120 + 95*cos ranges from 25 to 215.
                ' A bright print halves the value and adds 128, e.g. 25 gives 12 + 128 = 140 and
                ' 215 gives 107 + 128 = 235. Row H-1-y is written because BMP rows are stored
                ' bottom up.
                ab(1078 + (H - 1 - y) * W + x) = CByte(If(ex * ex + ey * ey > 1, 215, 120 + 95 * Math.Cos(2 * Math.PI * dPhase)) \ If(bBright, 2, 1) + If(bBright, 128, 0))
            Next
        Next
        Dim sFile As String = Path.Combine(m_sDir, sName)
        File.WriteAllBytes(sFile, ab)
        Return sFile
    End Function

    <Theory, InlineData("Crossmatch"), InlineData("DWPFP")>
    Public Sub EnrollWriteLoadAndVerifyPrints(ByVal sMatcher As String)
        Dim sPrint As String = MakePrint("whorl.bmp", True)
        Dim sTemplate As String = Path.Combine(m_sDir, "whorl.tpl")
        Dim bMatch As Boolean
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        ' Each call returns 0 on success. The whorl's template is written, then an arch is
        ' enrolled in its place, so the load below must bring the whorl back.
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(sPrint))
        Assert.Equal(0, oMatcher.WriteTemplateToFile(sTemplate))
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(MakePrint("arch.bmp", False)))
        Assert.Equal(0, oMatcher.LoadTemplateFromFile(sTemplate))
        File.Copy(sPrint, Path.Combine(m_sDir, "copy.bmp"))
        ' A copy of the whorl under another name matches, and the arch does not.
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(Path.Combine(m_sDir, "copy.bmp"), bMatch))
        Assert.True(bMatch)
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(Path.Combine(m_sDir, "arch.bmp"), bMatch))
        Assert.False(bMatch)
        ' Bright prints: their bytes reach the matcher unchanged.
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(MakePrint("bright.bmp", True, True)))
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(Path.Combine(m_sDir, "bright.bmp"), bMatch))
        Assert.True(bMatch)
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(MakePrint("brightarch.bmp", False, True), bMatch))
        Assert.False(bMatch)
    End Sub

    <Theory, InlineData("Crossmatch"), InlineData("DWPFP")>
    Public Sub TemplateFilesOfOnePrintMatch(ByVal sMatcher As String)
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        Dim bMatch As Boolean
        For Each sName As String In {"a", "b"}
            ' a.bmp is a whorl and b.bmp an arch; each is saved as a template right after it is
            ' enrolled.
            Assert.Equal(0, oMatcher.EnrollFingerFromFile(MakePrint(sName & ".bmp", sName = "a")))
            Assert.Equal(0, oMatcher.WriteTemplateToFile(Path.Combine(m_sDir, sName & ".tpl")))
        Next
        ' Enrolling a.bmp again gives a2.tpl, a second template of the same print.
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(Path.Combine(m_sDir, "a.bmp")))
        Assert.Equal(0, oMatcher.WriteTemplateToFile(Path.Combine(m_sDir, "a2.tpl")))
        Assert.Equal(0, oMatcher.VerifyTemplatesFromFiles(Path.Combine(m_sDir, "a.tpl"), Path.Combine(m_sDir, "a2.tpl"), bMatch))
        Assert.True(bMatch)
        Assert.Equal(0, oMatcher.VerifyTemplatesFromFiles(Path.Combine(m_sDir, "a.tpl"), Path.Combine(m_sDir, "b.tpl"), bMatch))
        Assert.False(bMatch)
        ' The enrolled print (a) stays enrolled through comparisons of others, a failed one too.
        For Each sSecond As String In {"b.tpl", "none.tpl"}
            ' The result is ignored: none.tpl does not exist, so the second pass covers a failed
            ' comparison.
            oMatcher.VerifyTemplatesFromFiles(Path.Combine(m_sDir, "b.tpl"), Path.Combine(m_sDir, sSecond), bMatch)
            Assert.Equal(0, oMatcher.VerifyFingerFromFile(Path.Combine(m_sDir, "a.bmp"), bMatch))
            Assert.True(bMatch)
        Next
    End Sub

    ' The same print scores 100: a threshold of 100 matches, 101 does not.
    <Theory, InlineData("Crossmatch"), InlineData("DWPFP")>
    Public Sub ScoreEqualToThresholdMatchesAndDisplayScoreShowsIt(ByVal sMatcher As String)
        Dim sPrint As String = MakePrint("whorl.bmp", True)
        Dim bMatch As Boolean
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher, "100", "True")
        ' Queued before the verify that shows the score box, which appears because FPDisplayScore
        ' is True.
        Dim oScore As Func(Of String) = FormDriver.AnswerMessage("Display Score", DialogResult.OK)
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(sPrint))
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(sPrint, bMatch))
        Assert.True(bMatch)
        Assert.Equal("Score: 100", oScore())
        ' A new facade reads the rewritten ini, with a threshold of 101, one above the score, and
        ' the score display off.
        oMatcher = NewMatcher(sMatcher, "101")
        Assert.Equal(0, oMatcher.EnrollFingerFromFile(sPrint))
        Assert.Equal(0, oMatcher.VerifyFingerFromFile(sPrint, bMatch))
        Assert.False(bMatch)
    End Sub

    <Theory, InlineData("Crossmatch"), InlineData("DWPFP")>
    Public Sub MissingFilesReturnOneWithLastError(ByVal sMatcher As String)
        Dim sMissing As String = Path.Combine(m_sDir, "none.bmp")
        Dim bMatch As Boolean
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        Assert.Equal(1, oMatcher.EnrollFingerFromFile(sMissing))
        ' LastError holds the text of the most recent failure, which names the missing path.
        Assert.Equal("Image File does not exist for enroll - " & sMissing & ".", oMatcher.LastError())
        ' Both template paths point to the missing .bmp, so the error concerns loading a template.
        Assert.Equal(1, oMatcher.VerifyTemplatesFromFiles(sMissing, sMissing, bMatch))
        Assert.Equal("Template File does not exist to load - " & sMissing & ".", oMatcher.LastError())
    End Sub

    <Theory, InlineData("Crossmatch"), InlineData("DWPFP")>
    Public Sub VerifyBeforeEnrollFails(ByVal sMatcher As String)
        Dim bMatch As Boolean
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        ' A fresh facade has nothing enrolled, so verifying fails with 1.
        Assert.Equal(1, oMatcher.VerifyFingerFromFile(MakePrint("whorl.bmp", True), bMatch))
        Assert.Equal("Finger must be enrolled before verification takes place.", oMatcher.LastError())
    End Sub

    <Fact>
    Public Sub DWPFPInitMatcherShowsTwoMessageBoxes()
        Dim cBoxes As New List(Of Func(Of String))
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher("DWPFP", cBoxes:=cBoxes)
        ' NewMatcher has already queued the two box handlers; InitMatcher shows the boxes in this
        ' order.
        Assert.Equal(0, oMatcher.InitMatcher())
        Assert.Equal("get max template size", cBoxes(0)())
        Assert.Equal("m_iMaxTemplateSize = 2048", cBoxes(1)())
    End Sub

    <Theory, InlineData("Identix"), InlineData("Cogent")>
    Public Sub UnlicensedMatchersRefuseEveryOperation(ByVal sMatcher As String)
        Dim sPrint As String = MakePrint("whorl.bmp", True)
        Dim bMatch As Boolean
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        ' Each call is made in turn and must return 1, with the licence message naming the matcher
        ' whatever the call.
        For Each oCall As Func(Of Integer) In {Function() oMatcher.EnrollFingerFromFile(sPrint), Function() oMatcher.LoadTemplateFromFile(sPrint), Function() oMatcher.WriteTemplateToFile(sPrint),
                                               Function() oMatcher.VerifyFingerFromFile(sPrint, bMatch), Function() oMatcher.VerifyTemplatesFromFiles(sPrint, sPrint, bMatch)}
            Assert.Equal(1, oCall())
            Assert.Equal(sMatcher & " fingerprint matching software is not licensed on this unit.", oMatcher.LastError())
        Next
    End Sub

    <Theory, InlineData("", "No FPMatcher in configuration file."), InlineData("Acme", "FPMatcher not supported for print handling: 'Acme'")>
    Public Sub BlankOrUnknownMatcherIsReportedAndEveryCallFails(ByVal sMatcher As String, ByVal sMessage As String)
        Dim bMatch As Boolean
        ' Queued before NewMatcher, because the problem is reported while the facade is
        ' constructed and its text is checked right after.
        Dim oText As Func(Of String) = FormDriver.AnswerMessage("FPMatcher", DialogResult.OK)
        Dim oMatcher As clsMUGPDAFPMatcher = NewMatcher(sMatcher)
        Assert.Equal(sMessage, oText())
        ' All six results, InitMatcher included, must be 1 for a blank or unknown FPMatcher.
        For Each iResult As Integer In {oMatcher.InitMatcher(), oMatcher.EnrollFingerFromFile("x.bmp"), oMatcher.LoadTemplateFromFile("x.tpl"), oMatcher.WriteTemplateToFile("x.tpl"),
                                        oMatcher.VerifyFingerFromFile("x.bmp", bMatch), oMatcher.VerifyTemplatesFromFiles("x.tpl", "x.tpl", bMatch)}
            Assert.Equal(1, iResult)
        Next
    End Sub

End Class
