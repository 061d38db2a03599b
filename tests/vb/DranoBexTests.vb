''' <summary>
''' DranoBex on the sample table Person (D_ID 2) of the server stand-in: Jane Roe (R_ID 2, two
''' images, state 1) and John Doe (R_ID 3, no images) under Incident record 1.
''' </summary>
Public Class DranoBexTests

    ''' <summary>
    ''' These are output buffers shared by the Retrieve calls; xUnit builds a new instance for each
    ''' test, so they start empty in every test.
    ''' </summary>
    Private sColumns() As String
    Private sData() As String
    Private lRows As Long

    ''' <summary>
    ''' Builds an instance for table D_ID 2 with the given R_ID and fails the test at once if Init
    ''' does not return 0; an empty R_ID stands for a record not yet saved.
    ''' </summary>
    Private Shared Function Person(ByVal sR_ID As String) As DranoBex.clsDranoBex
        Dim oRecordDB As New DranoBex.clsDranoBex With {.CommURL = RemoteServer.URL, .Site = "HQ", .UserName = "officer", .D_ID = "2", .R_ID = sR_ID}
        Assert.Equal(0, oRecordDB.Init())
        Return oRecordDB
    End Function

    ''' <summary>A new Person record under Incident 1, named sName.</summary>
    Private Shared Function NewPerson(ByVal sName As String) As DranoBex.clsDranoBex
        Dim oRecordDB As DranoBex.clsDranoBex = Person("")
        oRecordDB.Top_R_ID = "1"
        oRecordDB.Parent_R_ID = "1"
        oRecordDB.SetFieldVal("Name", sName)
        ' InsertAndUpdate assigns the new record's R_ID, which callers then read from the returned
        ' object.
        Assert.Equal(0, oRecordDB.InsertAndUpdate())
        Return oRecordDB
    End Function

    Private Function Marks(ByVal oRecordDB As DranoBex.clsDranoBex) As String
        ' Collects every code that is on, in GetCodeOn's 1-based order, joined by spaces; the
        ' trailing space is trimmed, so Jane Roe gives "SCAR TAT" and a record with no codes gives
        ' "".
        Dim sMarks As String = ""
        For i As Long = 1 To oRecordDB.GetNumCodesOn("Marks")
            sMarks &= oRecordDB.GetCodeOn("Marks", i) & " "
        Next
        Return sMarks.Trim()
    End Function

    <Fact>
    Public Sub InitLoadsTheTableDefinitionOnce()
        Dim oRecordDB As DranoBex.clsDranoBex = Person("2")
        Assert.Equal("Person", oRecordDB.TableName)
        Assert.Equal("PersonCheckRec", oRecordDB.CheckRecProc)
        Assert.Equal(6L, oRecordDB.GetNumFields())
        Assert.Equal("Marks", oRecordDB.GetFieldTag(3))
        Assert.True(oRecordDB.IsFieldCoded("Sex"))
        Assert.Equal(3L, oRecordDB.GetNumCodes("Marks"))
        ' A second Init, even for another table, keeps the first definition.
        oRecordDB.D_ID = "1"
        Assert.Equal(0, oRecordDB.Init())
        Assert.Equal("Person", oRecordDB.TableName)
        Assert.Equal(6L, oRecordDB.GetNumFields())
    End Sub

    <Fact>
    Public Sub InitOfAnUnknownTableFails()
        ' No site or user is set. Init fails on the table lookup alone, and Retrieve then refuses
        ' to run because Init did not complete.
        Dim oRecordDB As New DranoBex.clsDranoBex With {.CommURL = RemoteServer.URL, .D_ID = "99"}
        Assert.Equal(1, oRecordDB.Init())
        Assert.Equal("Unable to find database", oRecordDB.LastError())
        Assert.Equal(1, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal("DranoBex was not inited", oRecordDB.LastError())
    End Sub

    <Fact>
    Public Sub RetrieveFillsTextCodedAndMultiSelectValues()
        Dim oRecordDB As DranoBex.clsDranoBex = Person("2")
        Dim sValue As String = ""
        Assert.Equal(0, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal(1L, lRows)
        oRecordDB.GetFieldVal("Name", sValue)
        Assert.Equal("Jane Roe", sValue)
        Assert.True(oRecordDB.GetFieldCodeOn("Sex", "F"))
        Assert.Equal(1L, oRecordDB.GetNumCodesOn("Sex"))
        Assert.Equal("SCAR TAT", Marks(oRecordDB))
        oRecordDB.GetFieldVal("Photo", sValue)
        Assert.Equal("2", sValue)
    End Sub

    ''' <summary>Sex and Marks are coded by their CT_ID, but their code rows are withheld.</summary>
    <Fact>
    Public Sub CodedFieldsWithoutCodeRowsAreRetrievedAndSaved()
        Dim sProc As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sql", "procs", "FieldsCodeRetrieveAll.sql")
        Dim sSaved As String = File.ReadAllText(sProc)
        Dim sValue As String = ""
        ' Rewrites the code-listing procedure on disk so its query gets an extra condition ahead
        ' of ORDER BY that drops Sex and Marks; Finally restores the saved text so later tests see
        ' the full procedure.
        File.WriteAllText(sProc, sSaved.Replace("ORDER BY", "AND f.Tag NOT IN ('Sex', 'Marks') ORDER BY"))
        Try
            Dim oRecordDB As DranoBex.clsDranoBex = Person("2")
            Assert.Equal(0, oRecordDB.Retrieve(sColumns, sData, lRows))
            oRecordDB.GetFieldVal("Name", sValue)
            Assert.Equal("Jane Roe", sValue)
            ' Saving a new record also works with the code rows missing; its R_ID lands above
            ' those of the sample records 2 and 3.
            Assert.True(CLng(NewPerson("Ned Poe").R_ID) > 3)
        Finally
            File.WriteAllText(sProc, sSaved)
        End Try
    End Sub

    <Fact>
    Public Sub RetrieveRefusesMoreThanOneRow()
        ' PersonRet gives every record when no R_ID is given.
        Dim oRecordDB As DranoBex.clsDranoBex = Person("")
        ' The call fails but still reports the row count in lRows.
        Assert.Equal(1, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal("Returned more than 1 row", oRecordDB.LastError())
        Assert.True(lRows > 1)
    End Sub

    <Fact>
    Public Sub InsertAndUpdateSavesValuesAndMultiSelectChanges()
        Dim oRecordDB As DranoBex.clsDranoBex = Person("")
        Dim sValue As String = ""
        oRecordDB.Parent_R_ID = "1"
        oRecordDB.Top_R_ID = "1"
        oRecordDB.SetFieldVal("Name", "Sam Poe")
        oRecordDB.SetFieldCodeOn("Sex", "M")
        oRecordDB.SetFieldCodeOn("Marks", "SCAR")
        oRecordDB.SetFieldCodeOn("Marks", "MOLE")
        ' R_ID is empty, so this call inserts the record and sets R_ID; the second call below,
        ' with R_ID now set, updates the same record instead of adding one.
        Assert.Equal(0, oRecordDB.InsertAndUpdate())
        Dim sR_ID As String = oRecordDB.R_ID
        Assert.True(CLng(sR_ID) > 3)

        oRecordDB.SetFieldVal("Name", "Sam Q. Poe")
        ' Marks goes from SCAR and MOLE to MOLE and TAT.
        oRecordDB.SetFieldCodeOff("Marks", "SCAR")
        oRecordDB.SetFieldCodeOn("Marks", "TAT")
        Assert.Equal(0, oRecordDB.InsertAndUpdate())
        Assert.Equal(sR_ID, oRecordDB.R_ID)

        Dim oRead As DranoBex.clsDranoBex = Person(sR_ID)
        Assert.Equal(0, oRead.Retrieve(sColumns, sData, lRows))
        oRead.GetFieldVal("Name", sValue)
        Assert.Equal("Sam Q. Poe", sValue)
        ' A coded field's value reads back as its code.
        oRead.GetFieldVal("Sex", sValue)
        Assert.Equal("M", sValue)
        ' Marks lists codes in GetCodeOn order, which here gives TAT before MOLE, not the order in
        ' which they were set.
        Assert.Equal("TAT MOLE", Marks(oRead))
    End Sub

    <Fact>
    Public Sub CheckRequiredFieldsNamesTheFirstEmptyRequiredField()
        Dim oRecordDB As DranoBex.clsDranoBex = Person("")
        Dim sField As String = ""
        Dim iNotFilled As Integer
        ' Missing fields do not make the call fail: it returns 0, puts the count in iNotFilled and
        ' puts the first empty field's tag in sField.
        Assert.Equal(0, oRecordDB.CheckRequiredFields(sField, iNotFilled))
        Assert.Equal(1, iNotFilled)
        Assert.Equal("Name", sField)
        oRecordDB.SetFieldVal("Name", "Ann Poe")
        Assert.Equal(0, oRecordDB.CheckRequiredFields(sField, iNotFilled))
        Assert.Equal(0, iNotFilled)
    End Sub

    <Fact>
    Public Sub CheckRecReturnsTheProceduresOKAndMessage()
        Dim iOK As Integer
        Dim sMessage As String = Nothing
        ' A return of 0 only means the check ran. iOK and sMessage carry the procedure's verdict:
        ' 0 with a reason for record 3, and 1 with an empty message for record 2.
        Assert.Equal(0, Person("3").CheckRec(iOK, sMessage))
        Assert.Equal(0, iOK)
        Assert.Equal("The record has no images.", sMessage)
        Assert.Equal(0, Person("2").CheckRec(iOK, sMessage))
        Assert.Equal(1, iOK)
        Assert.Equal("", sMessage)
    End Sub

    <Fact>
    Public Sub RetrieveAllListsAParentsRecordsAndNeedsAParent()
        Dim oRecordDB As DranoBex.clsDranoBex = Person("")
        Assert.Equal(1, oRecordDB.RetrieveAll(sColumns, sData, lRows))
        Assert.Equal("Parent R_ID has not been defined", oRecordDB.LastError())
        oRecordDB.Parent_R_ID = "1"
        Assert.Equal(0, oRecordDB.RetrieveAll(sColumns, sData, lRows))
        Dim iName As Integer = Array.IndexOf(sColumns, "Name")
        Dim oNames As New List(Of String)
        For lRow As Long = 0 To lRows - 1
            ' sColumns ends with an empty slot, so UBound(sColumns) equals the real column count
            ' and serves as the row stride; with n columns, row r starts at r * n.
            oNames.Add(sData(CInt(lRow * UBound(sColumns)) + iName))
        Next
        ' Other tests add records under Incident 1 on the same server, so only the first two names
        ' are fixed.
        Assert.Equal({"Jane Roe", "John Doe"}, oNames.Take(2))
    End Sub

    <Fact>
    Public Sub DeleteUnDeleteAndExpunge()
        Dim oRecordDB As DranoBex.clsDranoBex = NewPerson("Del Poe")
        ' Delete keeps the record: Retrieve still succeeds with zero rows, RetrieveDeleted finds
        ' it, and UnDelete brings it back.
        Assert.Equal(0, oRecordDB.Delete())
        Assert.Equal(0, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal(0L, lRows)
        Assert.Equal(0, oRecordDB.RetrieveDeleted(sColumns, sData, lRows))
        Assert.Equal(1L, lRows)
        Assert.Equal(0, oRecordDB.UnDelete())
        Assert.Equal(0, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal(1L, lRows)
        ' Expunge removes the record for good, so even RetrieveState finds no row and fails.
        Assert.Equal(0, oRecordDB.Expunge())
        Assert.Equal(0, oRecordDB.Retrieve(sColumns, sData, lRows))
        Assert.Equal(0L, lRows)
        Dim lState As Long
        Assert.Equal(1, oRecordDB.RetrieveState(lState))
        Assert.StartsWith("State could not be retrieved for R_ID (wrong number of rows retrieved - 0)", oRecordDB.LastError())
    End Sub

    <Fact>
    Public Sub RetrieveStateReadsTheRecordsState()
        Dim lState As Long
        Assert.Equal(0, Person("2").RetrieveState(lState))
        Assert.Equal(1L, lState)
    End Sub

End Class
