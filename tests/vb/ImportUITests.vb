Imports MUGPDAImportUI.clsImportUI
Imports MUGPDAImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType

''' <summary>
''' clsImportUI (MUGPDAImportUI) and the capture plug-ins it creates: DAP (MUGPDAFingerImportUIDAP), DSVII (MelneMex), BEU, CN70, Mi3c.
''' </summary>
Public Class ImportUITests

    ''' <summary>
    ''' Shared so the handlers queued by Press can reach the instance under test; ImportUI sets it
    ''' each time it builds one.
    ''' </summary>
    Private Shared m_oImportUI As MUGPDAImportUI.clsImportUI
    ''' <summary>
    ''' Texts of message boxes answered by Press; cleared at the start of every WithHardware run.
    ''' </summary>
    Private Shared m_cMessages As New List(Of String)
    ''' <summary>
    ''' Type name of the plug-in seen while the capture form was shown; stays Nothing when no
    ''' capture form with the awaited button appears.
    ''' </summary>
    Private Shared m_sPlugIn As String
    ''' <summary>
    ''' Sorted, comma-joined captions of the enabled buttons at the moment Press last acted on the
    ''' capture form.
    ''' </summary>
    Private Shared m_sEnabled As String

    ''' <summary>Runs oAct with this Hardware in bin/MUGPDAWkst.ini, then restores the file.</summary>
    Private Shared Sub WithHardware(ByVal sHardware As String, ByVal oAct As Action)
        ' The ini is looked up beside the assembly that holds LordaRel.clsDevice, and its whole
        ' text is kept so the Finally block can put it back.
        Dim sIni As String = Path.Combine(Path.GetDirectoryName(GetType(LordaRel.clsDevice).Assembly.Location), "MUGPDAWkst.ini")
        Dim sOld As String = File.ReadAllText(sIni)
        ' The shared fields outlive a test, so they are reset before oAct runs.
        m_cMessages.Clear()
        m_sPlugIn = Nothing
        Try
            ' (?m) makes ^ match at every line start, so only the value of each Hardware= line is
            ' replaced, up to its line break; e.g. "Hardware=DAP" becomes "Hardware=CN70". With no
            ' such line the text is written back unchanged.
            File.WriteAllText(sIni, Text.RegularExpressions.Regex.Replace(sOld, "(?m)^Hardware=[^\r\n]*", "Hardware=" & sHardware))
            oAct()
        Finally
            ' Runs even when an assertion inside oAct throws, so a failed test does not leave the
            ' next one running with this hardware.
            File.WriteAllText(sIni, sOld)
            FormDriver.Reset()
        End Try
    End Sub

    ''' <summary>
    ''' Builds the instance under test with fixed site, user and id values, BMP images and no
    ''' compression, and stores it in m_oImportUI for Press. bReturn sets
    ''' ReturnImageByteArrayToCaller: the DAP tests show that True hands the print back in
    ''' ImageByteArray, while False leaves it Nothing after a save.
    ''' </summary>
    Private Shared Function ImportUI(ByVal eType As MUGPDAImportType, ByVal bReturn As Boolean) As MUGPDAImportUI.clsImportUI
        m_oImportUI = New MUGPDAImportUI.clsImportUI With {.DisplayType = eType, .ReturnImageByteArrayToCaller = bReturn,
            .ImageType = MUGPDAImageType.MUGPDAImageType_BMP, .Compress = False, .CommURL = RemoteServer.URL,
            .Site = "HQ", .SI_ID = "1", .UserName = "officer", .D_ID = "1", .R_ID = "1"}
        Return m_oImportUI
    End Function

    ''' <summary>
    ''' Reads the private m_oIFImportUI field by reflection to see which plug-in Display created or
    ''' kept. If the field is renamed, GetField returns Nothing and this line throws.
    ''' </summary>
    Private Shared Function PlugIn(ByVal oImportUI As MUGPDAImportUI.clsImportUI) As Object
        Return GetType(MUGPDAImportUI.clsImportUI).GetField("m_oIFImportUI", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oImportUI)
    End Function

    Private Shared Function ButtonOf(ByVal f As Form, ByVal sText As String) As Button
        ' Matches the exact caption; returns Nothing when the form has no such button.
        Return f.Controls.OfType(Of Button)().FirstOrDefault(Function(b) b.Text = sText)
    End Function

    ''' <summary>
    ''' Clicks the capture form's buttons of these captions in turn, each once enabled, noting the
    ''' plug-in and the enabled buttons. A message box is noted and answered, then Cancel is next.
    ''' </summary>
    Private Shared Sub Press(ByVal ParamArray sButtons() As String)
        ' Only the first caption is handled by this call; the rest are queued one at a time from
        ' inside the handler.
        Dim sButton As String = sButtons(0)
        ' Fires either for a message box or once the wanted button exists and is enabled, so a
        ' disabled button is waited on rather than clicked.
        FormDriver.WhenShown(Function(f) f.Visible AndAlso (f.GetType().Name = "MessageBoxForm" OrElse (ButtonOf(f, sButton) IsNot Nothing AndAlso ButtonOf(f, sButton).Enabled)),
            Sub(f)
                ' A message box ends the sequence: it is answered OK, Cancel is queued for the
                ' form underneath, and any remaining captions are dropped.
                If f.GetType().Name = "MessageBoxForm" Then
                    m_cMessages.Add(FormDriver.MessageText(f))
                    f.DialogResult = DialogResult.OK
                    Press("Cancel")
                    Return
                End If
                ' Read while the form is up, because Display has created the plug-in by then; the
                ' KeepAlive tests show it may be released once Display returns.
                If m_oImportUI IsNot Nothing AndAlso PlugIn(m_oImportUI) IsNot Nothing Then m_sPlugIn = PlugIn(m_oImportUI).GetType().Name
                ' Example: a form with only Cancel enabled gives "Cancel", and enabled OK and
                ' Cancel give "Cancel,OK".
                m_sEnabled = String.Join(",", f.Controls.OfType(Of Button)().Where(Function(b) b.Enabled).Select(Function(b) b.Text).OrderBy(Function(s) s))
                ' The next caption is queued before the click, because the click can move the form
                ' into the state the next handler waits for; e.g. Press("Save", "OK") clicks Save,
                ' then waits for OK to become enabled.
                If sButtons.Length > 1 Then Press(sButtons.Skip(1).ToArray())
                ButtonOf(f, sButton).PerformClick()
            End Sub)
    End Sub

    ''' <summary>
    ''' Each row pairs a Hardware value and display type with the plug-in class Display must create.
    ''' Cancel ends the capture so Display returns False, and the plug-in name is the one taken
    ''' while the form was shown.
    ''' </summary>
    <Theory>
    <InlineData("DSVIISC", MUGPDAImportType.MUGPDAImportType_Image, "clsMUGPDAImageImportUIDSVII")>
    <InlineData("DSVIISC", MUGPDAImportType.MUGPDAImportType_Finger, "clsMelneMex")>
    <InlineData("BEU", MUGPDAImportType.MUGPDAImportType_Finger, "clsMUGPDAFingerImportUIBEU")>
    <InlineData("DAP", MUGPDAImportType.MUGPDAImportType_Finger, "clsMUGPDAFingerImportUIDAP")>
    <InlineData("MC75", MUGPDAImportType.MUGPDAImportType_Image, "clsDorleTec")>
    <InlineData("MC75", MUGPDAImportType.MUGPDAImportType_Finger, "clsGarleTix")>
    <InlineData("CN70", MUGPDAImportType.MUGPDAImportType_Image, "clsDorleTec")>
    <InlineData("CN70", MUGPDAImportType.MUGPDAImportType_Finger, "clsMUGPDAFingerImportUICN70")>
    <InlineData("Mi3c", MUGPDAImportType.MUGPDAImportType_Finger, "clsMUGPDAFingerImportUIMi3c")>
    Public Sub DisplayCreatesThePlugInOfTheHardwareAndType(ByVal sHardware As String, ByVal eType As MUGPDAImportType, ByVal sPlugIn As String)
        WithHardware(sHardware, Sub()
                                    Dim oImportUI = ImportUI(eType, True)
                                    ' Queued before Display, which does not return while its form
                                    ' is up.
                                    Press("Cancel")
                                    Assert.False(oImportUI.Display())
                                    Assert.Equal(sPlugIn, m_sPlugIn)
                                End Sub)
    End Sub

    ''' <summary>
    ''' Each row gives a hardware and type that Display turns down with a message box, after which
    ''' it returns False; the DAP row with type 0 covers a value outside the enumeration.
    ''' </summary>
    <Theory>
    <InlineData("MV100", MUGPDAImportType.MUGPDAImportType_Finger, "MV100 not supported.")>
    <InlineData("XYZ", MUGPDAImportType.MUGPDAImportType_Finger, "Hardware not supported for Import: 'XYZ'")>
    <InlineData("DAP", 0, "Invalid DisplayType for Import: '0'")>
    <InlineData("BEU", MUGPDAImportType.MUGPDAImportType_Image, "Image import not supported yet.")>
    <InlineData("DAP", MUGPDAImportType.MUGPDAImportType_Image, "Image import not supported yet.")>
    <InlineData("Mi3c", MUGPDAImportType.MUGPDAImportType_Image, "Image import not supported yet.")>
    Public Sub DisplayRefusesWithAMessage(ByVal sHardware As String, ByVal eType As MUGPDAImportType, ByVal sMessage As String)
        WithHardware(sHardware, Sub()
                                    ' The answering handler is queued first; the returned function
                                    ' gives the text of the answered box afterwards.
                                    Dim fText = FormDriver.AnswerMessage("ImportUI", DialogResult.OK)
                                    Assert.False(ImportUI(eType, True).Display())
                                    Assert.Equal(sMessage, fText())
                                End Sub)
    End Sub

    <Fact>
    Public Sub KeepAliveReusesTheCN70FingerPlugInUntilDeInit()
        WithHardware("CN70", Sub()
                                 Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True)
                                 ' With KeepAlive on, the CN70 finger plug-in survives Display, is
                                 ' reused by the next call and lasts until DeInit clears it.
                                 oImportUI.KeepAlive = True
                                 Press("Cancel")
                                 oImportUI.Display()
                                 Dim oFirst As Object = PlugIn(oImportUI)
                                 Assert.NotNull(oFirst)
                                 Press("Cancel")
                                 oImportUI.Display()
                                 Assert.Same(oFirst, PlugIn(oImportUI))
                                 oImportUI.DeInit()
                                 Assert.Null(PlugIn(oImportUI))
                             End Sub)
    End Sub

    <Fact>
    Public Sub ACallWithoutKeepAliveReleasesTheKeptMC75FingerScreen()
        WithHardware("MC75", Sub()
                                 Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True)
                                 oImportUI.KeepAlive = True
                                 Press("Cancel")
                                 oImportUI.Display()
                                 Dim oKept As Object = PlugIn(oImportUI)
                                 ' A call with KeepAlive off after a kept one deinitialises the
                                 ' kept plug-in without any message box; oKept still refers to it
                                 ' for the check below.
                                 oImportUI.KeepAlive = False
                                 Press("Cancel")
                                 oImportUI.Display()
                                 Assert.Empty(m_cMessages)
                                 ' DeInit of the kept screen drops its form.
                                 Assert.Null(oKept.GetType().GetField("m_oFingerImportForm", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(oKept))
                             End Sub)
    End Sub

    <Fact>
    Public Sub KeepAliveIsDroppedForDAP()
        WithHardware("DAP", Sub()
                                Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True)
                                ' For DAP, KeepAlive is turned back off: after Display the plug-in
                                ' is gone and the property reads False.
                                oImportUI.KeepAlive = True
                                Press("Cancel")
                                oImportUI.Display()
                                Assert.Null(PlugIn(oImportUI))
                                Assert.False(oImportUI.KeepAlive)
                            End Sub)
    End Sub

    <Fact>
    Public Sub DapCaptureShowsThePrintAndOkReturnsItsBytesAndRightIndex()
        WithHardware("DAP", Sub()
                                Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True)
                                Dim oShown As Size
                                ' OK is awaited until it is enabled, which on this form follows a
                                ' shown print.
                                FormDriver.WhenShown(Function(f) f.Text = "DAP Finger Import" AndAlso ButtonOf(f, "OK") IsNot Nothing AndAlso ButtonOf(f, "OK").Enabled,
                                    Sub(f)
                                        Dim pb As PictureBox = f.Controls.OfType(Of PictureBox)().Single()
                                        ' oShown stays Size.Empty when the picture box is hidden,
                                        ' so the size assertion also proves the print was
                                        ' displayed.
                                        If pb.Visible Then oShown = pb.Image.Size
                                        ButtonOf(f, "OK").PerformClick()
                                    End Sub)
                                Assert.True(oImportUI.Display())
                                Assert.Empty(m_cMessages)
                                Assert.Equal(New Size(256, 320), oShown)
                                Assert.Equal("RI", oImportUI.Finger)
                                Assert.Equal(MUGPDAImageType.MUGPDAImageType_BMP, oImportUI.ImageType)
                                ' The returned bytes must decode to a bitmap of the same size as
                                ' finger.bmp in the device folder, with the same red value at the
                                ' centre pixel (128,160).
                                Using oPrint As New Bitmap(New MemoryStream(oImportUI.ImageByteArray)), oPlaten As New Bitmap(DeviceFolder.PathOf("finger.bmp"))
                                    Assert.Equal(oPlaten.Size, oPrint.Size)
                                    Assert.Equal(oPlaten.GetPixel(128, 160).R, oPrint.GetPixel(128, 160).R)
                                End Using
                            End Sub)
    End Sub

    <Fact>
    Public Sub DapCaptureCancelledReturnsFalseAndKeepsTheCallersValues()
        WithHardware("DAP", Sub()
                                Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True)
                                ' Values preset by the caller; Cancel must leave both untouched.
                                oImportUI.ImageByteArray = {1, 2, 3}
                                oImportUI.Finger = "LT"
                                Press("Cancel")
                                Assert.False(oImportUI.Display())
                                Assert.Equal(New Byte() {1, 2, 3}, oImportUI.ImageByteArray)
                                Assert.Equal("LT", oImportUI.Finger)
                            End Sub)
    End Sub

    <Fact>
    Public Sub DapCaptureInSaveModeEnrollsThePrintThenOkReturnsTrue()
        WithHardware("DAP", Sub()
                                ' With ReturnImageByteArrayToCaller False the form saves: Save
                                ' enrolls the print, then OK closes it, Display returns True and
                                ' no bytes are handed back.
                                Dim oImportUI = ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, False)
                                Press("Save", "OK")
                                Dim bSaved As Boolean = oImportUI.Display()
                                Assert.Empty(m_cMessages)
                                Assert.True(bSaved)
                                Assert.Null(oImportUI.ImageByteArray)
                            End Sub)
    End Sub

    <Fact>
    Public Sub DsviiFingerCaptureStopsAtTheLicenceLeavingOnlyCancel()
        WithHardware("DSVIISC", Sub()
                                    ' The licence message box comes first. Press records its text
                                    ' and queues Cancel, so m_sEnabled reflects the form after the
                                    ' failure, where only Cancel is enabled.
                                    Press("Cancel")
                                    Assert.False(ImportUI(MUGPDAImportType.MUGPDAImportType_Finger, True).Display())
                                    Assert.StartsWith("Fingerprint Camera Initialization failed", m_cMessages.Single())
                                    Assert.Contains("licence", m_cMessages.Single())
                                    Assert.Equal("Cancel", m_sEnabled)
                                End Sub)
    End Sub

End Class
