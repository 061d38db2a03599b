Imports System.Drawing.Imaging

''' <summary>
''' MelnoNia's viewer on the sample table Person of the server stand-in: Jane Roe (R_ID 2) has
''' two seeded images, John Doe (R_ID 3) none; officer has the object rights on Person, clerk none.
''' Tests that change images work on records and images of their own.
''' </summary>
Public Class MelnoNiaTests
    Implements IDisposable

    ''' <summary>
    ''' Runs after each test, because xUnit builds a new class instance for every test and disposes
    ''' it, so whatever FormDriver set up for one test is reset before the next one starts.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        FormDriver.Reset()
    End Sub

    ''' <summary>
    ''' Every viewer opens under the same site, top table and parent record "1". Only the user,
    ''' table (D_ID) and record (R_ID) vary, so the tests differ by rights and by which record's
    ''' images are shown.
    ''' </summary>
    Private Shared Function Viewer(ByVal sUserName As String, ByVal sD_ID As String, ByVal sR_ID As String) As MelnoNia.clsMelnoNia
        Return New MelnoNia.clsMelnoNia With {.CommURL = RemoteServer.URL, .Site = "HQ", .UserName = sUserName, .Top_D_ID = "1",
                                              .D_ID = sD_ID, .Top_R_ID = "1", .Parent_R_ID = "1", .R_ID = sR_ID}
    End Function

    ''' <summary>Queues oAct for the viewer once it has loaded (Cancel enabled), then closes it.</summary>
    Private Shared Sub WhenLoaded(ByVal oAct As Action(Of Form))
        ' The predicate also waits for Cancel to be enabled, not just for the form to be visible,
        ' so oAct sees the form after it has loaded. Clicking Cancel afterwards closes the form,
        ' so Display returns and the test's assertions run.
        FormDriver.WhenShown(Function(f) f.Visible AndAlso f.Name = "frmImage" AndAlso FormDriver.Find(Of Button)(f, "btnCancel").Enabled,
                             Sub(f)
                                 oAct(f)
                                 FormDriver.Find(Of Button)(f, "btnCancel").PerformClick()
                             End Sub)
    End Sub

    ''' <summary>Count, category, Previous and Next enabled, and the width of the shown image.</summary>
    Private Shared Function State(ByVal f As Form) As String
        ' The five values are joined with "|". Booleans print as True or False and a missing image
        ' as 0, so a record without images reads "No Images||False|False|0".
        Dim pb As PictureBox = FormDriver.Find(Of PictureBox)(f, "pbImage")
        Return FormDriver.Find(Of Label)(f, "lblImagesCount").Text & "|" & FormDriver.Find(Of Label)(f, "lblObjectCategory").Text & "|" &
               FormDriver.Find(Of Button)(f, "btnPrevious").Enabled & "|" & FormDriver.Find(Of Button)(f, "btnNext").Enabled & "|" &
               If(pb.Image Is Nothing, 0, pb.Image.Width)
    End Function

    ''' <summary>A new Person record under Incident 1 with an image of width iWidth in each field of sF_IDs.</summary>
    Private Shared Function NewRecordWithImages(ByVal iWidth As Integer, ParamArray sF_IDs() As String) As DranoBex.clsDranoBex
        ' R_ID starts blank and is read again after InsertAndUpdate, so the images saved below
        ' belong to the record just inserted.
        Dim oRecordDB As New DranoBex.clsDranoBex With {.CommURL = RemoteServer.URL, .Site = "HQ", .UserName = "officer", .D_ID = "2", .Top_R_ID = "1", .Parent_R_ID = "1", .R_ID = ""}
        ' Each setup call is asserted to return 0, so a failed step stops the test at its cause.
        Assert.Equal(0, oRecordDB.Init())
        oRecordDB.SetFieldVal("Name", "Viewer Test")
        Assert.Equal(0, oRecordDB.InsertAndUpdate())
        Dim oStream As New MemoryStream
        ' The bitmap keeps a 4:3 shape: width 320 gives 320x240 and width 40 gives 40x30. The same
        ' BMP bytes go into every listed field.
        Call New Bitmap(iWidth, iWidth * 3 \ 4).Save(oStream, ImageFormat.Bmp)
        For Each sF_ID As String In sF_IDs
            ' In the tests below, field "4" shows as category Mugshot and field "5" as "Scar, mark
            ' or tattoo".
            Assert.Equal(0, New MUGPDACommXML.clsMUGPDACommXML With {.CommURL = RemoteServer.URL}.SaveImage("HQ", "1", "officer", "1", "", "2", "1", "", oRecordDB.R_ID, sF_ID, "", "bmp", False, oStream.ToArray()))
        Next
        Return oRecordDB
    End Function

    ''' <summary>The rows a procedure gives for one parameter.</summary>
    Private Shared Function Rows(ByVal sProcedure As String, ParamArray oParams() As MUGPDACommXML.clsCommDBParam) As MUGPDACommXML.clsMUGPDACommXML
        ' ExecuteProcedure takes the parameters as a VB Collection together with their count.
        Dim cParams As New Collection
        For Each oParam In oParams
            cParams.Add(oParam)
        Next
        Dim oComm As New MUGPDACommXML.clsMUGPDACommXML With {.CommURL = RemoteServer.URL}
        Assert.Equal(0, oComm.ExecuteProcedure(sProcedure, True, False, cParams.Count, cParams))
        ' The communicator itself is returned, so callers read Data or NumRows from this one call.
        Return oComm
    End Function

    <Fact>
    Public Sub DisplayShowsTheFirstImageWithItsCategoryAndPages()
        ' Pages forward and then back. Previous is disabled on the first image and Next on the
        ' last, and going back restores the first state exactly. Both seeded images are 24 wide.
        Dim oSeen As New List(Of String)
        WhenLoaded(Sub(f)
                       oSeen.Add(State(f))
                       FormDriver.Find(Of Button)(f, "btnNext").PerformClick()
                       oSeen.Add(State(f))
                       FormDriver.Find(Of Button)(f, "btnPrevious").PerformClick()
                       oSeen.Add(State(f))
                   End Sub)
        Viewer("officer", "2", "2").Display()
        Assert.Equal({"Image 1 of 2|Mugshot|False|True|24", "Image 2 of 2|Scar, mark or tattoo|True|False|24", "Image 1 of 2|Mugshot|False|True|24"}, oSeen)
    End Sub

    <Fact>
    Public Sub FullLoadsTheFullSizeImageOnceAndEachFetchIsLogged()
        ' Width 320 makes the full image differ from the reduced one that is shown first.
        Dim sR_ID As String = NewRecordWithImages(320, "4").R_ID
        ' Data(0) serves as the O_ID whose action-log rows count the image fetches.
        Dim sO_ID As String = Rows("ObjectsRetrieveRecordViewsSR", New MUGPDACommXML.clsCommDBParam("D_ID", 0, False, "2", Nothing),
                                   New MUGPDACommXML.clsCommDBParam("R_ID", 1, False, sR_ID, Nothing)).Data(0)
        Dim oSeen As New List(Of String)
        WhenLoaded(Sub(f)
                       ' Shown reduced, then clicks on Full: on, off, on.
                       For i As Integer = 0 To 3
                           If i > 0 Then FormDriver.Click(FormDriver.Find(Of CheckBox)(f, "chkFullSize"))
                           oSeen.Add(FormDriver.Find(Of PictureBox)(f, "pbImage").Image.Width & " " &
                                     Rows("ActionLogRetrieve", New MUGPDACommXML.clsCommDBParam("O_ID", 0, False, sO_ID, Nothing)).NumRows)
                       Next
                   End Sub)
        Viewer("officer", "2", sR_ID).Display()
        ' The reduced image is 240 wide; the full one, once fetched, is shown from then on.
        Assert.Equal({"240 1", "320 2", "320 2", "320 2"}, oSeen)
    End Sub

    <Theory>
    <InlineData("officer", True)>
    <InlineData("clerk", False)>
    Public Sub TheUsersRightsEnableAddAndDelete(ByVal sUserName As String, ByVal bRights As Boolean)
        ' Both flags start opposite to the expected value, so if the callback never ran the
        ' assertions fail instead of passing by default.
        Dim bAdd As Boolean = Not bRights
        Dim bDelete As Boolean = Not bRights
        WhenLoaded(Sub(f)
                       bAdd = FormDriver.Find(Of Button)(f, "btnAdd").Enabled
                       bDelete = FormDriver.Find(Of Button)(f, "btnDelete").Enabled
                   End Sub)
        Viewer(sUserName, "2", "2").Display()
        Assert.Equal(bRights, bAdd)
        Assert.Equal(bRights, bDelete)
    End Sub

    ''' <summary>Queues picking the image field with this prompt in the chooser.</summary>
    Private Shared Sub ChooseField(ByVal sPrompt As String)
        ' The item is picked by exact list text. FindStringExact gives -1 when the prompt is
        ' absent, which clears the selection before OK is clicked.
        FormDriver.WhenShown(Function(f) f.Visible AndAlso f.Name = "frmChooseImageField" AndAlso FormDriver.Find(Of Button)(f, "btnOK").Enabled,
                             Sub(f)
                                 Dim lst As ListBox = FormDriver.Find(Of ListBox)(f, "lstImageField")
                                 lst.SelectedIndex = lst.FindStringExact(sPrompt)
                                 FormDriver.Find(Of Button)(f, "btnOK").PerformClick()
                             End Sub)
    End Sub

    <Fact>
    Public Sub AddRefusesAFieldHoldingAnImageAndCapturesIntoAnEmptyOne()
        ' The new record has an image only in field "5", so an Add aimed at that field is refused
        ' and an Add into the empty photo field can capture.
        Dim oRecordDB As DranoBex.clsDranoBex = NewRecordWithImages(40, "5")
        Dim oSeen As New List(Of String)
        WhenLoaded(Sub(f)
                       FormDriver.Find(Of Button)(f, "btnAdd").PerformClick()
                       oSeen.Add(State(f))
                       FormDriver.Find(Of Button)(f, "btnAdd").PerformClick()
                       oSeen.Add(State(f))
                       FormDriver.Find(Of Button)(f, "btnNext").PerformClick()
                       oSeen.Add(State(f))
                   End Sub)
        ' The handlers are queued in the order the dialogs appear: chooser, refusal message,
        ' chooser again, then the import form.
        ChooseField("Scar photo")
        ' The returned function is called after Display to read the message text that was shown.
        Dim sMessage As Func(Of String) = FormDriver.AnswerMessage("Image", DialogResult.OK)
        ChooseField("Photo")
        ' The camera (MC75) has taken camera.jpg (portrait); OK saves it for the record and field.
        FormDriver.WhenShown(Function(f) f.Visible AndAlso f.Name = "frmImageImport" AndAlso FormDriver.Find(Of Button)(f, "btnOK").Enabled,
                             Sub(f) FormDriver.PressKey(FormDriver.Find(Of Button)(f, "btnOK"), Keys.Enter))
        ' The ini file beside the assembly of LordaRel.clsDevice has its Hardware line rewritten
        ' for this run. Finally restores it even if Display throws, so other tests see the
        ' original setting.
        Dim sIni As String = Path.Combine(Path.GetDirectoryName(GetType(LordaRel.clsDevice).Assembly.Location), "MUGPDAWkst.ini")
        Dim sSaved As String = File.ReadAllText(sIni)
        Try
            File.WriteAllText(sIni, Text.RegularExpressions.Regex.Replace(sSaved, "(?m)^Hardware=[^\r\n]*", "Hardware=MC75"))
            With Viewer("officer", "2", oRecordDB.R_ID)
                .RecordDB = oRecordDB
                .Display()
            End With
        Finally
            File.WriteAllText(sIni, sSaved)
        End Try
        Assert.Equal("An Image is already stored in that Field.  The image must be deleted before another can be taken.", sMessage())
        ' After capture the count grows to 2 while the view stays on the existing image. Next
        ' shows the captured image, 180 wide.
        Assert.Equal({"Image 1 of 1|Scar, mark or tattoo|False|False|40", "Image 1 of 2|Scar, mark or tattoo|False|True|40", "Image 2 of 2|Mugshot|True|False|180"}, oSeen)
    End Sub

    <Fact>
    Public Sub DeleteAsksAndRemovesTheImage()
        ' With images in fields 4 and 5, Delete acts on the Mugshot shown first, which leaves only
        ' the scar image.
        Dim sR_ID As String = NewRecordWithImages(40, "4", "5").R_ID
        Dim sState As String = Nothing
        WhenLoaded(Sub(f)
                       FormDriver.Find(Of Button)(f, "btnDelete").PerformClick()
                       sState = State(f)
                   End Sub)
        ' Answering Yes to the confirmation lets the delete go through.
        FormDriver.AnswerMessage("Delete Image?", DialogResult.Yes)
        Viewer("officer", "2", sR_ID).Display()
        Assert.Equal("Image 1 of 1|Scar, mark or tattoo|False|False|40", sState)
        ' The row count checks that the deletion reached the database and not only the form: one
        ' of the two image rows remains.
        Assert.Equal(1L, Rows("ObjectsRetrieveRecordViewsSR", New MUGPDACommXML.clsCommDBParam("D_ID", 0, False, "2", Nothing),
                              New MUGPDACommXML.clsCommDBParam("R_ID", 1, False, sR_ID, Nothing)).NumRows)
    End Sub

    <Fact>
    Public Sub ATableWithoutImageFieldsIsRefused()
        ' D_ID "1" has no image fields. The refusal message is queued first, and the empty handler
        ' still closes the viewer if it appears.
        Dim sMessage As Func(Of String) = FormDriver.AnswerMessage("Image", DialogResult.OK)
        WhenLoaded(Sub(f)
                   End Sub)
        Viewer("officer", "1", "1").Display()
        Assert.Equal("There are no Image Fields available for the current table.", sMessage())
    End Sub

    <Fact>
    Public Sub ARecordWithoutImagesShowsNoImages()
        Dim sState As String = Nothing
        WhenLoaded(Sub(f) sState = State(f))
        Viewer("officer", "2", "3").Display()
        Assert.Equal("No Images||False|False|0", sState)
    End Sub

End Class
