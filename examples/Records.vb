''' <summary>
''' Examples of record access (DranoBex) and the record image viewer (MelnoNia), against the
''' remote-server stand-in (bash run.sh MUGRemoteServer) at its default URL or the one given.
''' </summary>
Module Records

    ''' <summary>
    ''' Used when the caller passes Nothing; each method then gives this address to every client it
    ''' creates.
    ''' </summary>
    Private Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ''' <summary>
    ''' Each call builds a fresh client, so state held by an earlier object (R_ID, field values) is
    ''' not carried over.
    ''' </summary>
    Private Function NewRecordDB(ByVal sURL As String) As DranoBex.clsDranoBex
        Dim oRecordDB As New DranoBex.clsDranoBex
        oRecordDB.CommURL = sURL
        oRecordDB.Site = "HQ"
        oRecordDB.UserName = "officer"
        oRecordDB.D_ID = "2"
        Return oRecordDB
    End Function

    ''' <summary>
    ''' Show reads the object's current field values; a missing field leaves its variable as "", and
    ''' a record with no Marks codes prints "marks" with nothing after it.
    ''' </summary>
    Private Function Show(ByVal oRecordDB As DranoBex.clsDranoBex) As String
        Dim sName As String = ""
        Dim sSex As String = ""
        Dim sMarks As String = ""
        oRecordDB.GetFieldVal("Name", sName)
        oRecordDB.GetFieldVal("Sex", sSex)
        ' Codes are fetched by 1-based position from 1 to GetNumCodesOn; with zero codes the loop
        ' does not run.
        For i As Long = 1 To oRecordDB.GetNumCodesOn("Marks")
            sMarks &= " " & oRecordDB.GetCodeOn("Marks", i)
        Next
        Return "R_ID " & oRecordDB.R_ID & ": " & sName & ", " & sSex & ", marks" & sMarks
    End Function

    ''' <summary>
    ''' Check prints the step name and LastError only on failure and returns True for a zero result,
    ''' so callers can write If Not Check(...) Then Return 1.
    ''' </summary>
    Private Function Check(ByVal iResult As Integer, ByVal oRecordDB As DranoBex.clsDranoBex, ByVal sStep As String) As Boolean
        If iResult <> 0 Then Console.WriteLine(sStep & " failed: " & oRecordDB.LastError())
        Return iResult = 0
    End Function

    ' Init, Retrieve the seeded Person 2, insert a new Person under Incident 1 and update it,
    ' RetrieveAll of the incident, then Delete and UnDelete the new record.
    Function Record(ByVal sURL As String) As Integer
        Dim sColumns() As String = Nothing
        Dim sData() As String = Nothing
        Dim lRows As Long

        Dim oRecordDB As DranoBex.clsDranoBex = NewRecordDB(If(sURL, DEFAULT_URL))
        ' Init runs before TableName and GetNumFields are read and before any Retrieve.
        If Not Check(oRecordDB.Init(), oRecordDB, "Init") Then Return 1
        Console.WriteLine("Table " & oRecordDB.TableName & " with " & oRecordDB.GetNumFields() & " fields")
        ' Here R_ID is set after Init, while Images sets it before Init; both orders are used.
        oRecordDB.R_ID = "2"
        ' sColumns, sData and lRows are ByRef outputs that are reused across calls; only lRows
        ' from RetrieveAll is printed.
        If Not Check(oRecordDB.Retrieve(sColumns, sData, lRows), oRecordDB, "Retrieve") Then Return 1
        Console.WriteLine("Retrieved " & Show(oRecordDB))

        ' A second client is used so that nothing retrieved for Person 2 leaks into the new
        ' record.
        oRecordDB = NewRecordDB(If(sURL, DEFAULT_URL))
        If Not Check(oRecordDB.Init(), oRecordDB, "Init") Then Return 1
        oRecordDB.Top_R_ID = "1"
        oRecordDB.Parent_R_ID = "1"
        ' An empty R_ID together with Top/Parent R_ID 1 places the new Person under Incident 1;
        ' Show then prints R_ID after the insert.
        oRecordDB.R_ID = ""
        oRecordDB.SetFieldVal("Name", "Sam Poe")
        oRecordDB.SetFieldCodeOn("Sex", "M")
        oRecordDB.SetFieldCodeOn("Marks", "MOLE")
        If Not Check(oRecordDB.InsertAndUpdate(), oRecordDB, "InsertAndUpdate") Then Return 1
        Console.WriteLine("Inserted " & Show(oRecordDB))
        ' Turning MOLE off and TAT on swaps the one mark; the second InsertAndUpdate is made on
        ' the same object that the first call used.
        oRecordDB.SetFieldCodeOff("Marks", "MOLE")
        oRecordDB.SetFieldCodeOn("Marks", "TAT")
        If Not Check(oRecordDB.InsertAndUpdate(), oRecordDB, "InsertAndUpdate") Then Return 1
        ' Retrieving again makes Show print the values read back rather than those set locally.
        If Not Check(oRecordDB.Retrieve(sColumns, sData, lRows), oRecordDB, "Retrieve") Then Return 1
        Console.WriteLine("Updated " & Show(oRecordDB))

        ' The row count of the incident is printed before and after Delete and UnDelete on the
        ' same object, so the change can be compared.
        If Not Check(oRecordDB.RetrieveAll(sColumns, sData, lRows), oRecordDB, "RetrieveAll") Then Return 1
        Console.WriteLine("Incident 1 holds " & lRows & " records")
        If Not Check(oRecordDB.Delete(), oRecordDB, "Delete") Then Return 1
        If Not Check(oRecordDB.RetrieveAll(sColumns, sData, lRows), oRecordDB, "RetrieveAll") Then Return 1
        Console.WriteLine("After Delete incident 1 holds " & lRows & " records")
        If Not Check(oRecordDB.UnDelete(), oRecordDB, "UnDelete") Then Return 1
        If Not Check(oRecordDB.RetrieveAll(sColumns, sData, lRows), oRecordDB, "RetrieveAll") Then Return 1
        Console.WriteLine("After UnDelete incident 1 holds " & lRows & " records")
        Return 0
    End Function

    ' The viewer on Jane Roe's two images: shows the first, pages to the second, then closes.
    Function Images(ByVal sURL As String) As Integer
        Dim sColumns() As String = Nothing
        Dim sData() As String = Nothing
        Dim lRows As Long
        ' iStep counts the timer's button clicks; the method succeeds only at exactly 2 (Next,
        ' then Cancel).
        Dim iStep As Integer = 0

        Dim oRecordDB As DranoBex.clsDranoBex = NewRecordDB(If(sURL, DEFAULT_URL))
        ' R_ID 2 is set before Init, and the same retrieved object is handed to the viewer through
        ' RecordDB.
        oRecordDB.R_ID = "2"
        If Not Check(oRecordDB.Init(), oRecordDB, "Init") Then Return 1
        If Not Check(oRecordDB.Retrieve(sColumns, sData, lRows), oRecordDB, "Retrieve") Then Return 1

        Dim oViewer As New MelnoNia.clsMelnoNia
        With oViewer
            .CommURL = If(sURL, DEFAULT_URL)
            .Site = "HQ"
            .UserName = "officer"
            .Top_D_ID = "1"
            .D_ID = "2"
            .Top_R_ID = "1"
            .Parent_R_ID = "1"
            .R_ID = "2"
            .RecordDB = oRecordDB
        End With

        ' Pages on its own every 2.5 s once the viewer is loaded (Cancel enabled): Next, then Cancel.
        Dim oTimer As New Timer With {.Interval = 2500, .Enabled = True}
        ' Each tick looks for the viewer form again, so ticks that fire before it opens do
        ' nothing.
        AddHandler oTimer.Tick, Sub()
                                    Dim frm As Form = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Name = "frmImage")
                                    ' The tick waits until Cancel is enabled, which is taken as
                                    ' the sign that the viewer has loaded.
                                    If frm Is Nothing OrElse Not frm.Controls("btnCancel").Enabled Then Exit Sub
                                    Console.WriteLine(frm.Controls("lblImagesCount").Text & ": " & frm.Controls("lblObjectCategory").Text)
                                    iStep += 1
                                    ' Step 1 clicks Next and later steps click Cancel; if Next is
                                    ' disabled, Cancel is clicked at step 1, leaving iStep at 1
                                    ' and the result at 1.
                                    Dim btn As Button = frm.Controls(If(iStep = 1, "btnNext", "btnCancel"))
                                    If Not btn.Enabled Then btn = frm.Controls("btnCancel")
                                    ' The timer stops before Cancel is clicked, so no further tick
                                    ' touches the closing form.
                                    If btn.Name = "btnCancel" Then oTimer.Enabled = False
                                    btn.PerformClick()
                                End Sub
        oViewer.Display()
        Return If(iStep = 2, 0, 1)
    End Function

End Module
