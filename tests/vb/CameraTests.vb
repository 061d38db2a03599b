Public Class CameraTests

    ''' <summary>
    ''' Matches only the visible import form whose named button is enabled, so a handler waits until
    ''' the form is ready for that button rather than firing on an earlier state.
    ''' </summary>
    Private Shared Function IsCaptureForm(ByVal f As Form, ByVal sButton As String) As Boolean
        Return f.Visible AndAlso f.Name = "frmImageImport" AndAlso FindControl(f, sButton).Enabled
    End Function

    ''' <summary>
    ''' Searches child controls recursively and takes the first match; an unknown name gives an
    ''' empty array, and indexing it throws.
    ''' </summary>
    Private Shared Function FindControl(ByVal f As Form, ByVal sName As String) As Control
        Return f.Controls.Find(sName, True)(0)
    End Function

    Private Shared Sub PressKey(ByVal oControl As Control, ByVal eKey As Keys)
        ' OnKeyDown is protected, so it is invoked by reflection to make the control react as if
        ' the key were pressed, without focus or a real keyboard.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(oControl, {New KeyEventArgs(eKey)})
    End Sub

    ''' <summary>Answers a message box and cancels the form, so a failure ends the test.</summary>
    Private Shared Function CancelOnMessage() As Func(Of String)
        ' Stays Nothing until a message box appears, so the assertion message is Nothing when none
        ' was shown.
        Dim sText As String = Nothing
        FormDriver.WhenShown(Function(f) f.Visible AndAlso f.GetType().Name = "MessageBoxForm",
                             Sub(f)
                                 sText = FormDriver.MessageText(f)
                                 f.DialogResult = DialogResult.OK
                                 ' A second handler clicks Cancel once the form has it enabled
                                 ' again, so Display returns rather than waiting forever after a
                                 ' failure.
                                 FormDriver.WhenShown(Function(g) IsCaptureForm(g, "btnCancel"), Sub(g) CType(FindControl(g, "btnCancel"), Button).PerformClick())
                             End Sub)
        ' Read lazily: called after Display returns, it gives whatever text was captured by then.
        Return Function() sText
    End Function

    Private Shared Function Photo(ByVal f As Form) As Image
        Return CType(FindControl(f, "pbImage"), PictureBox).Image
    End Function

    <Fact>
    Public Sub CaptureShowsThePhotoInPortraitAndOKReturnsTheCompressedJpeg()
        Dim sTitle As String = "", oFirst As Size, oSecond As Size
        Dim sOther As String = Path.Combine(Path.GetTempPath(), "CameraTestsOther")
        Directory.CreateDirectory(sOther)
        ' A landscape 100 x 50 scene in a separate folder; the form turns it a quarter turn, so
        ' the second capture is expected at 50 x 100.
        Using oSmall As New Bitmap(100, 50)
            oSmall.Save(Path.Combine(sOther, "camera.jpg"), Imaging.ImageFormat.Jpeg)
        End Using
        FormDriver.WhenShown(Function(f) IsCaptureForm(f, "btnOK"),
                             Sub(f)
                                 sTitle = f.Text
                                 oFirst = Photo(f).Size
                                 'the camera now sees another scene
                                 Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", sOther)
                                 CType(FindControl(f, "btnAction"), Button).PerformClick()
                                 oSecond = Photo(f).Size
                                 PressKey(FindControl(f, "btnOK"), Keys.Enter)
                             End Sub)
        Dim oMessage As Func(Of String) = CancelOnMessage()
        ' With ReturnImageByteArrayToCaller set, the result comes back in ImageByteArray, which is
        ' checked further down.
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New DorleTec.clsDorleTec With {.ReturnImageByteArrayToCaller = True}
        Dim sCmp As String = Path.Combine(sOther, "photo.cmp")
        Try
            Assert.True(oImport.Display(), oMessage())
            Assert.Equal("Symbol Image Import", sTitle)
            Assert.Equal(New Size(240, 320), oFirst)
            Assert.Equal(New Size(50, 100), oSecond)
            Assert.Equal(MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG, oImport.ImageType)
            File.WriteAllBytes(sCmp, oImport.ImageByteArray)
            ' The returned bytes are compressed; decoding them back to a jpg must give the
            ' portrait 50 x 100 photo of the second capture.
            Assert.Equal(0, New MUGPDAHuffman.clsMUGPDAHuffman().DecodeFile(sCmp, sCmp & ".jpg"))
            Using oJpeg As New Bitmap(sCmp & ".jpg")
                Assert.Equal(Imaging.ImageFormat.Jpeg, oJpeg.RawFormat)
                Assert.Equal(New Size(50, 100), oJpeg.Size)
            End Using
        Finally
            FormDriver.Reset()
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
            Directory.Delete(sOther, True)
        End Try
    End Sub

    <Fact>
    Public Sub CancelledCameraKeepsTheFormOpenAndEscapeReturnsFalseOnCN70()
        Dim sIni As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MUGPDAWkst.ini")
        Dim sSaved As String = File.ReadAllText(sIni)
        Dim bOpen As Boolean, bNoPhoto As Boolean, sTitle As String = "", oSize As Size
        ' Hardware=CN70 in the ini beside the tests makes the form use the CN70 title and the
        ' landscape 320 x 240 size; the saved text is written back in Finally.
        File.WriteAllText(sIni, Text.RegularExpressions.Regex.Replace(sSaved, "Hardware=.*", "Hardware=CN70"))
        Dim sEmpty As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CameraTestsEmpty")).FullName
        ' An empty folder has no camera.jpg, so the camera dialog returns Cancel and the form must
        ' stay open with no photo.
        Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", sEmpty)
        FormDriver.WhenShown(Function(f) IsCaptureForm(f, "btnAction"),
                             Sub(f)
                                 bOpen = f.Visible
                                 bNoPhoto = Photo(f) Is Nothing
                                 ' Clearing the variable makes the next capture use the default
                                 ' device folder, which does have a photo.
                                 Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
                                 CType(FindControl(f, "btnAction"), Button).PerformClick()
                                 sTitle = f.Text
                                 oSize = Photo(f).Size
                                 PressKey(f, Keys.Escape)
                             End Sub)
        ' Assert.Same later checks that a cancelled Display leaves this very array, and the BMP
        ' type, in place.
        Dim bKept() As Byte = {1, 2, 3}
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New DorleTec.clsDorleTec With {.ReturnImageByteArrayToCaller = True, .ImageByteArray = bKept,
            .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP}
        Try
            Assert.False(oImport.Display())
            Assert.True(bOpen And bNoPhoto)
            Assert.Equal("CN70 Image Import", sTitle)
            Assert.Equal(New Size(320, 240), oSize)
            Assert.Same(bKept, oImport.ImageByteArray)
            Assert.Equal(MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, oImport.ImageType)
        Finally
            FormDriver.Reset()
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
            File.WriteAllText(sIni, sSaved)
        End Try
    End Sub

    <Fact>
    Public Sub OKAfterACancelledFirstCaptureReturnsNoPhotoOfAnEarlierSession()
        Using oOld As New Bitmap(30, 40)
            ' A stale image from an earlier session; pressing OK with no capture must report this
            ' message rather than return that file.
            oOld.Save(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MUGPDAImage.bmp"), Imaging.ImageFormat.Bmp)
        End Using
        Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CameraTestsEmpty")).FullName)
        FormDriver.WhenShown(Function(f) IsCaptureForm(f, "btnOK"), Sub(f) CType(FindControl(f, "btnOK"), Button).PerformClick())
        Dim oMessage As Func(Of String) = CancelOnMessage()
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New DorleTec.clsDorleTec With {.ReturnImageByteArrayToCaller = True}
        Try
            Assert.False(oImport.Display())
            Assert.Equal("Bmp writing failed.  Bmp file does not exist.", oMessage())
        Finally
            FormDriver.Reset()
            Environment.SetEnvironmentVariable("MUGPDA_DEVICE_DIR", Nothing)
        End Try
    End Sub

    <Fact>
    Public Sub OKSendsThePhotoToTheServerWhereItCanBeFetchedBack()
        FormDriver.WhenShown(Function(f) IsCaptureForm(f, "btnOK"), Sub(f) CType(FindControl(f, "btnOK"), Button).PerformClick())
        ' The record IDs and the server URL set here are what the upload uses, and what the
        ' queries below look the photo up by.
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New DorleTec.clsDorleTec With {.CommURL = RemoteServer.URL, .Site = "HQ", .SI_ID = "1",
            .UserName = "officer", .Top_D_ID = "1", .Parent_D_ID = "1", .D_ID = "2", .Top_R_ID = "1", .Parent_R_ID = "1", .R_ID = "50", .F_ID = "4"}
        Dim oMessage As Func(Of String) = CancelOnMessage()
        Try
            Assert.True(oImport.Display(), oMessage())
        Finally
            FormDriver.Reset()
        End Try

        Dim oComm As New MUGPDACommXML.clsMUGPDACommXML With {.CommURL = RemoteServer.URL}
        Dim cParams As New Collection From {New MUGPDACommXML.clsCommDBParam("D_ID", 1, False, "2", vbNullString), New MUGPDACommXML.clsCommDBParam("R_ID", 2, False, "50", vbNullString)}
        ' Fetches the record views of D_ID 2 and R_ID 50; the last row is taken as the one just
        ' added.
        Assert.Equal(0, oComm.ExecuteProcedure("ObjectsRetrieveRecordViewsSR", True, False, 2, cParams))
        ' Data is one flat array, so a row starts at its index times iStride; for example, with
        ' three rows and an iStride of 5, the last row starts at 10.
        Dim iStride As Integer = UBound(oComm.Columns), iRow As Integer = CInt(oComm.NumRows - 1) * iStride
        Assert.Equal("4", oComm.Data(iRow + Array.IndexOf(oComm.Columns, "F_ID")))
        Dim bRetrieved As Boolean, bFull() As Byte = Nothing, bReduced() As Byte = Nothing
        ' The row's first value is passed as the blob's key for both the full and the reduced
        ' fetch.
        Assert.Equal(0, oComm.RetrieveFullBlob("HQ", "officer", oComm.Data(iRow), bRetrieved, bFull))
        Assert.Equal(0, oComm.RetrieveBlob("HQ", "officer", oComm.Data(iRow), bRetrieved, bReduced))
        Using oFull As New Bitmap(New MemoryStream(bFull)), oReduced As New Bitmap(New MemoryStream(bReduced))
            Assert.Equal(New Size(240, 320), oFull.Size)
            ' The reduced image is three quarters of the full one on each side: 240 x 320 becomes
            ' 180 x 240.
            Assert.Equal(New Size(180, 240), oReduced.Size)
        End Using
    End Sub

End Class
