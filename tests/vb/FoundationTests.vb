''' <summary>
''' Tests several UI and helper classes: the status popup, the fingerprint response and finger
''' selection dialogs, the working-area calculation, and the finger, palm code and configuration
''' helpers. Each Display call blocks while its dialog is open, so each dialog test queues its
''' FormDriver steps before calling it. The steps then act on the dialog from a timer during its
''' message loop, in the order they were queued. State that no public member exposes, such as the
''' popup form or a label's text, is reached by reflection or captured inside a step.
''' </summary>
Public Class JalmeLioTests

    <Fact>
    Public Sub DisplayStatusShowsCentredPopupAndHideStatusHidesIt()
        Dim oStatus As New JalmeLio.clsJalmeLio
        oStatus.DisplayStatus("Saving", "Connecting")
        ' The popup form is private, so reflection reads it from the field m_frmDisplayStatus.
        Dim frm As Form = CType(GetType(JalmeLio.clsJalmeLio).GetField("m_frmDisplayStatus", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oStatus), Form)
        Assert.True(frm.Visible)
        Assert.Equal("Saving", frm.Text)
        ' The status text is shown with " ..." appended.
        Assert.Equal("Connecting ...", frm.Controls.Find("lblStatus", True)(0).Text)
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The popup is centred horizontally on the primary screen's working area.
        Assert.Equal((oArea.Width - frm.Width) \ 2, frm.Left, 1)
        Dim oLocation As Point = frm.Location
        oStatus.DisplayStatus("Saving", "Sending")
        Assert.Equal("Sending ...", frm.Controls.Find("lblStatus", True)(0).Text)
        ' A second DisplayStatus reuses the same form: it changes only the label and leaves the
        ' form where it was.
        Assert.Equal(oLocation, frm.Location)
        oStatus.HideStatus()
        Assert.False(frm.Visible)
    End Sub

End Class

Public Class FingerVerifyResponseTests

    ' Shows the response, reads its text and whether the print shows, then closes it with a key.
    Private Shared Function ShowAndClose(ByVal eType As MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType, ByVal bMatch As Boolean, ByVal oBitmap As Bitmap, ByVal eKey As Keys, ByRef bPrintShown As Boolean) As PictureBox
        Dim bShown As Boolean
        Dim pb As PictureBox = Nothing
        Dim bClosed As Boolean
        ' The step is queued first because Display returns only after the dialog closes. It keeps
        ' the match label's text in the picture box's Tag, so the caller can read it from the
        ' returned box, and it subscribes to FormClosed before pressing the key.
        FormDriver.WhenShown("Search Response", Sub(f)
                                                    pb = FormDriver.Find(Of PictureBox)(f, "pbImage")
                                                    pb.Tag = FormDriver.Find(Of Label)(f, "lblMatch").Text
                                                    bShown = pb.Visible AndAlso pb.Image IsNot Nothing
                                                    AddHandler f.FormClosed, Sub() bClosed = True
                                                    FormDriver.PressKey(FormDriver.Find(Of Button)(f, "btnOK"), eKey)
                                                End Sub)
        ' Call lets Display be invoked as a statement on a freshly constructed object.
        Call New MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse().Display(eType, bMatch, oBitmap)
        ' Confirms that the pressed key closed the dialog.
        Assert.True(bClosed)
        bPrintShown = bShown
        Return pb
    End Function

    <Fact>
    Public Sub VerifyMatchShowsThePrintScaledToTheBox()
        Dim bShown As Boolean
        ' Enter closes the response here, and Escape does in the test below.
        Dim pb As PictureBox = ShowAndClose(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Verify, True, New Bitmap(400, 200), Keys.Enter, bShown)
        Assert.Equal("Prints Match", pb.Tag)
        Assert.True(bShown)
        ' The 400×200 print keeps its 2:1 shape when scaled into the box, so the width is within 2
        ' pixels of twice the height.
        Assert.InRange(pb.Width - 2 * pb.Height, -2, 2)
    End Sub

    ''' <summary>
    ''' With no match, the wording depends on the type: Verify says the prints do not match and
    ''' Search says there is no match. The print is hidden in both cases.
    ''' </summary>
    <Theory>
    <InlineData(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Verify, "Prints Do Not Match")>
    <InlineData(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Search, "No Match")>
    Public Sub NoMatchNamesTheResultByTypeAndHidesThePrint(ByVal eType As MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType, ByVal sText As String)
        Dim bShown As Boolean = True
        Dim pb As PictureBox = ShowAndClose(eType, False, New Bitmap(40, 40), Keys.Escape, bShown)
        Assert.Equal(sText, pb.Tag)
        Assert.False(bShown)
    End Sub

End Class

Public Class FingerSelectTests

    <Fact>
    Public Sub PresetFingerOpensItsHandSelectedAndIsReturnedAfterOK()
        Dim bLeftShown As Boolean
        Dim oColor As Color
        FormDriver.WhenShown("Select Finger", Sub(f)
                                                  bLeftShown = FormDriver.Find(Of Panel)(f, "pLeftHand").Visible
                                                  oColor = FormDriver.Find(Of PictureBox)(f, "pbLI").BackColor
                                                  FormDriver.Find(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
        ' Presetting Finger to LI makes the dialog open on the left hand with pbLI in blue; OK
        ' keeps the preset and Display returns True.
        Dim oSelect As New MUGPDAFingerSelect.clsMUGPDAFingerSelect With {.Finger = "LI"}
        Assert.True(oSelect.Display())
        Assert.True(bLeftShown)
        Assert.Equal(Color.Blue, oColor)
        Assert.Equal("LI", oSelect.Finger)
    End Sub

    <Fact>
    Public Sub LimitedFingersPreselectTheFirstAndOnlyTheyCanBeChosen()
        FormDriver.WhenShown("Select Finger", Sub(f)
                                                  FormDriver.Click(FormDriver.Find(Of PictureBox)(f, "pbRT"))
                                                  FormDriver.Find(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
        ' Only RM and RR may be chosen, and RM, the first, is preselected; the click on pbRT is
        ' ignored, so OK returns RM.
        Dim oSelect As New MUGPDAFingerSelect.clsMUGPDAFingerSelect With {.LimitFingers = True, .LimitedFingers = {"RM", "RR"}, .NumLimitedFingers = 2}
        Assert.True(oSelect.Display())
        Assert.Equal("RM", oSelect.Finger)

        ' Each step is consumed once, so the second Display needs a step of its own; clicking an
        ' allowed finger changes the choice.
        FormDriver.WhenShown("Select Finger", Sub(f)
                                                  FormDriver.Click(FormDriver.Find(Of PictureBox)(f, "pbRR"))
                                                  FormDriver.Find(Of Button)(f, "btnOK").PerformClick()
                                              End Sub)
        Assert.True(oSelect.Display())
        Assert.Equal("RR", oSelect.Finger)
    End Sub

    <Fact>
    Public Sub OKWithoutAFingerIsRefused()
        Dim bOpenAfterOK As Boolean
        ' Three steps run in order. The first presses OK with no finger chosen. The second answers
        ' the warning box, whose caption is also Select Finger, and keeps its text. The third
        ' closes the dialog, which is still open.
        FormDriver.WhenShown("Select Finger", Sub(f) FormDriver.Find(Of Button)(f, "btnOK").PerformClick())
        Dim oMessage As Func(Of String) = FormDriver.AnswerMessage("Select Finger", DialogResult.OK)
        FormDriver.WhenShown("Select Finger", Sub(f)
                                                  bOpenAfterOK = f.Visible
                                                  f.Close()
                                              End Sub)
        Dim frm As New MUGPDAFingerSelect.frmFingerSelect
        ' Closing without a choice makes Display return False and leaves Finger empty.
        Assert.False(frm.Display())
        Assert.Equal("Please select a finger.", oMessage())
        Assert.True(bOpenAfterOK)
        Assert.Equal("", frm.Finger)
    End Sub

End Class

Public Class DisplayFormTests

    <Fact>
    Public Sub WorkingDimensionsLeaveOutTheInputPanelWhileItIsEnabled()
        ' With the input panel off, a 240×268 client area gives the whole area, starting at 0,0.
        Dim frm As New Form With {.ClientSize = New Size(240, 268)}
        Dim oPanel As New Microsoft.WindowsCE.Forms.InputPanel
        Dim lTop, lLeft, lHeight, lWidth As Long
        Dim oDisplay As New MUGPDADisplayForm.clsMUGPDADisplayForm
        oDisplay.GetWorkingDimensions(frm, lTop, lLeft, lHeight, lWidth, oPanel)
        Assert.Equal({0L, 0L, 268L, 240L}, {lTop, lLeft, lHeight, lWidth})
        oPanel.Enabled = True
        oDisplay.GetWorkingDimensions(frm, lTop, lLeft, lHeight, lWidth, oPanel)
        ' With the panel on, its height comes off the working height; a panel 80 pixels tall would
        ' leave 188. The width stays 240.
        Assert.Equal(268L - oPanel.Bounds.Height, lHeight)
        Assert.Equal(240L, lWidth)
    End Sub

End Class

Public Class LordaRelTests

    <Fact>
    Public Sub FingersMapLabelsAndNumbersBothWays()
        Dim oFingers As New LordaRel.clsFingers
        ' Every finger label survives a round trip through its number.
        For Each sLabel As String In {"RT", "RI", "RM", "RR", "RL", "LT", "LI", "LM", "LR", "LL"}
            Assert.Equal(sLabel, oFingers.GetPrintLabel(oFingers.GetPrintNumber(sLabel)))
        Next
        Assert.Equal(LordaRel.clsFingers.Fingers.LeftIndex, oFingers.GetPrintNumber("LI"))
        ' An unknown label maps to Invalid, and a value with no label, such as LeftSlap, maps back
        ' to "".
        Assert.Equal(LordaRel.clsFingers.Fingers.Invalid, oFingers.GetPrintNumber("XX"))
        Assert.Equal("", oFingers.GetPrintLabel(LordaRel.clsFingers.Fingers.LeftSlap))
    End Sub

    <Fact>
    Public Sub PalmFieldLooksUpCodeAndDescriptionByC_ID()
        Dim oField As New LordaRel.clsPalmField
        ' Codes are looked up by C_ID, and an unknown C_ID gives "".
        oField.Codes.Add(New LordaRel.clsCode With {.C_ID = "7", .Code = "RP", .Description = "Right Palm"})
        oField.Codes.Add(New LordaRel.clsCode With {.C_ID = "8", .Code = "LP", .Description = "Left Palm"})
        Assert.Equal("LP", oField.GetCodeByC_ID("8"))
        Assert.Equal("Right Palm", oField.GetDescriptionByC_ID("7"))
        Assert.Equal("", oField.GetCodeByC_ID("9"))
    End Sub

    <Fact>
    Public Sub ConfigReadsTheMatcherSettingsAndReportsAMissingFile()
        Dim sFile As String = Path.GetTempFileName()
        ' Settings are key=value lines. FPMatchThreshold comes back as the text "75", while
        ' FPDisplayScore is read as a Boolean.
        File.WriteAllLines(sFile, {"FPMatcher=DWPFP", "FPMatchThreshold=75", "FPDisplayScore=True"})
        Dim oConfig As New LordaRel.clsConfig
        Assert.Equal(0, oConfig.LoadConfiguration(sFile))
        Assert.Equal("DWPFP", oConfig.FPMatcher)
        Assert.Equal("75", oConfig.FPMatchThreshold)
        Assert.True(oConfig.FPDisplayScore)
        File.Delete(sFile)
        ' Once the file is deleted, loading returns 1; a fresh object is used to check that
        ' LastError is then set.
        Assert.Equal(1, New LordaRel.clsConfig().LoadConfiguration(sFile))
        Dim oMissing As New LordaRel.clsConfig
        oMissing.LoadConfiguration(sFile)
        Assert.NotEqual("", oMissing.LastError())
    End Sub

    <Fact>
    Public Sub ConfigDataGivesPresentEmptyAndAbsentKeys()
        Dim sFile As String = Path.GetTempFileName()
        ' Spaces around the key, the = and the value are trimmed. A key with nothing after the =
        ' gives "", and a key absent from the file gives the text "Key not found!" rather than an
        ' error.
        File.WriteAllLines(sFile, {"FIO URL = http://127.0.0.1/x ", "No Password =", "# comment"})
        Dim oData As New LordaRel.clsConfigData
        Assert.Equal(0, oData.LoadDataFromFileLl(sFile))
        Assert.Equal("http://127.0.0.1/x", oData.GetValue("FIO URL"))
        Assert.Equal("", oData.GetValue("No Password"))
        Assert.Equal("Key not found!", oData.GetValue("Fingers"))
        File.Delete(sFile)
        ' A missing file makes the load return 1 and sets the error text.
        Assert.Equal(1, oData.LoadDataFromFileLl(sFile))
        Assert.NotEqual("", oData.GetConfigLastError())
    End Sub

    <Fact>
    Public Sub DeviceGivesTheHardwareOfTheWorkstationSettings()
        ' Reads the expected value straight from MUGPDAWkst.ini beside the test binaries;
        ' Substring(9) drops the nine characters of "Hardware=".
        Dim sHardware As String = File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MUGPDAWkst.ini")).First(Function(s) s.StartsWith("Hardware=")).Substring(9)
        Assert.Equal(sHardware, New LordaRel.clsDevice().GetHardware())
    End Sub

    <Fact>
    Public Sub ConfigNumberComesFromTheDeviceIdentity()
        Assert.Equal("MC75A6-PD0", LordaRel.SSdeviceInfos.ClassRetrieveConfigNumber.ConfigNumber)
        ' Pointing MUGPDA_DEVICE_DIR at the temp folder makes the identity lookup fail, and
        ' ConfigNumber then returns the error text instead of throwing. Finally clears the
        ' variable so other tests see the default lookup.
        Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Path.GetTempPath())
        Try
            Assert.Equal("Error in call to ss.Get", LordaRel.SSdeviceInfos.ClassRetrieveConfigNumber.ConfigNumber)
        Finally
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
        End Try
    End Sub

End Class
