''' <summary>
''' Tests the magnetic stripe sample's Form1 modally. Each test queues FormDriver handlers that act
''' when the form with this caption is shown, then ShowForm1 runs ShowDialog. ShowDialog returns
''' only after a handler closes the form or a 15 second watchdog does. The non-public MagStripe1
''' reader is reached by reflection to check that it is enabled while the form runs and disabled
''' after exit. The swipe test sets MUGPDA_DEVICE_DIR to a temporary folder holding a card file, and
''' the list box then shows that file's lines.
''' </summary>
Public Class MagStripeSampleTests

    Private Const CAPTION As String = "VB_MagStripeControlSample1"

    ' Shows Form1; a watchdog closes it (and fails the test) if the queued steps never finish.
    Private Shared Function ShowForm1() As Form
        Dim frm As New VB_MagStripeControlSample1.Form1
        Dim bTimedOut As Boolean
        ' 15000 ms. The Tick handler flags the timeout and turns the reader off before closing the
        ' form.
        Dim oWatchdog As New Timer With {.Interval = 15000}
        AddHandler oWatchdog.Tick, Sub()
                                       bTimedOut = True
                                       Reader(frm).EnableMagstripe = False
                                       frm.Close()
                                   End Sub
        oWatchdog.Start()
        Try
            frm.ShowDialog()
        Finally
            oWatchdog.Dispose()
            ' Clears handlers that never fired, whether the form was closed normally or by the
            ' watchdog.
            FormDriver.Reset()
        End Try
        Assert.False(bTimedOut, "Form1 did not get to the expected state")
        Return frm
    End Function

    Private Shared Function Reader(ByVal frm As Form) As MagStripe.MagStripe
        ' MagStripe1 is a non-public instance property of the form, so it is read by reflection.
        Return CType(frm.GetType().GetProperty("MagStripe1", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(frm), MagStripe.MagStripe)
    End Function

    <Fact>
    Public Sub StartScalesTheWindowToTheWorkingAreaAndFocusesTheList()
        Dim oSize As Size
        Dim sActive As String = Nothing
        FormDriver.WhenShown(CAPTION, Sub(f)
                                          oSize = f.Size
                                          sActive = f.ActiveControl.Name
                                          FormDriver.Find(Of Button)(f, "ButtonExit").PerformClick()
                                      End Sub)
        ShowForm1()
        Dim oArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        Assert.InRange(oSize.Width, 241, oArea.Width)
        Assert.InRange(oSize.Height, 269, oArea.Height)
        Assert.Equal("listBox1", sActive)
    End Sub

    <Fact>
    Public Sub SwipesKeepTheLastTenAndTheStatusBarShowsTheReader()
        Dim sDir As String = Path.Combine(Path.GetTempPath(), "magstripe-test")
        Directory.CreateDirectory(sDir)
        Dim sFile As String = Path.Combine(sDir, "magstripe.txt")
        ' Eleven lines, "card 1" to "card 11". The first handler waits until the eleventh is
        ' listed, then appends a twelfth for the second handler to wait on.
        File.WriteAllLines(sFile, Enumerable.Range(1, 11).Select(Function(i) "card " & i))
        Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", sDir)
        Dim sStatus As String = Nothing
        Dim oItems As String() = Nothing
        Try
            FormDriver.WhenShown(Function(f) f.Visible AndAlso f.Text = CAPTION AndAlso FormDriver.Find(Of ListBox)(f, "listBox1").Items.Contains("card 11"),
                                 Sub(f)
                                     sStatus = FormDriver.Find(Of StatusBar)(f, "StatusBar1").Text
                                     File.AppendAllText(sFile, "card 12" & Environment.NewLine)
                                 End Sub)
            FormDriver.WhenShown(Function(f) f.Visible AndAlso f.Text = CAPTION AndAlso FormDriver.Find(Of ListBox)(f, "listBox1").Items.Contains("card 12"),
                                 Sub(f)
                                     oItems = FormDriver.Find(Of ListBox)(f, "listBox1").Items.Cast(Of String).ToArray()
                                     FormDriver.Find(Of Button)(f, "ButtonExit").PerformClick()
                                 End Sub)
            ShowForm1()
        Finally
            ' Cleared before the folder is deleted, even when ShowForm1 fails.
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
            Directory.Delete(sDir, True)
        End Try
        Assert.Equal("Ready: swipe a card", sStatus)
        ' Twelve cards are read and ten are kept: cards 1 and 2 drop off, leaving 3 to 12 in
        ' order.
        Assert.Equal(Enumerable.Range(3, 10).Select(Function(i) "card " & i), oItems)
    End Sub

    <Theory>
    <InlineData(Keys.None)>
    <InlineData(Keys.Enter)>
    Public Sub ExitByClickOrEnterDisablesTheReaderAndCloses(ByVal eKey As Keys)
        Dim bEnabledBefore As Boolean
        FormDriver.WhenShown(CAPTION, Sub(f)
                                          bEnabledBefore = Reader(f).EnableMagstripe
                                          Dim btn As Button = FormDriver.Find(Of Button)(f, "ButtonExit")
                                          ' Keys.None stands for a mouse click; Enter is sent as a
                                          ' key press to the button.
                                          If eKey = Keys.None Then btn.PerformClick() Else FormDriver.PressKey(btn, eKey)
                                      End Sub)
        Dim frm As Form = ShowForm1()
        Assert.True(bEnabledBefore)
        Assert.False(Reader(frm).EnableMagstripe)
        Assert.False(frm.Visible)
    End Sub

End Class
