' Shows a modal viewer that pages through the images attached to one record, fetches image bytes
' only when an image is shown, and lets the user add images through an import dialog or delete the
' current one. After loading, a one-shot timer runs DisplayInit, which lays out the controls,
' loads the image fields and the user's create and delete rights, loads the image list, and shows
' image 1. Every call to a stored procedure goes through the one shared m_oRENSAFENCommXML object,
' which is given the five connection settings each time. Private helpers return 0 on success and 1
' on failure, leaving the message in m_sLastError for the caller to show. m_cImages and the
' 1-based m_lCurrentImage are the shared state that the navigation, add and delete handlers change
' before they call DisplayCurrentImage again.
Imports LordaRel
Imports MUGPDACommXML
Imports DranoBex
Imports MUGPDAImportUI
Imports MUGPDADisplayForm
Imports JalmeLio
Imports MUGPDAIFImportUI

Public Class frmImage

    '*********************************************************
    'Class:   frmImage
    '
    'This form is used to display images
    '*********************************************************

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' CommURL, SQLServer, DSN, DBUserName and DBPassword are copied onto m_oRENSAFENCommXML before
    ''' every procedure and blob call, and are also passed to modLog and clsImportUI. They must be
    ''' set before Display is called.
    ''' </summary>
    Private m_sCommURL As String
    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property

    Private m_sSQLServer As String
    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property

    Private m_sDSN As String
    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property

    Private m_sDBUserName As String
    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property

    Private m_sDBPassword As String
    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Private m_sSite As String
    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property

    Private m_sSI_ID As String
    Public Property SI_ID() As String
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' UserName and Site are sent to the rights checks, the image list query, the blob fetches, the
    ''' delete and the view log. Password is only handed on to clsImportUI.
    ''' </summary>
    Private m_sUserName As String
    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property

    Private m_sPassword As String
    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Private m_sTop_D_ID As String
    Public Property Top_D_ID() As String
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property

    Private m_sParent_D_ID As String
    Public Property Parent_D_ID() As String
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property

    Private m_sD_ID As String
    Public Property D_ID() As String
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' The three record ids start as empty strings rather than Nothing, so clsImportUI gets "" for
    ''' any of them the caller never set.
    ''' </summary>
    Private m_sTop_R_ID As String = ""
    Public Property Top_R_ID() As String
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property

    Private m_sParent_R_ID As String = ""
    Public Property Parent_R_ID() As String
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property

    Private m_sR_ID As String = ""
    Public Property R_ID() As String
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property

    ''' <summary>
    ''' One instance serves every call. Columns, Data, NumRows, ReturnValue and LastError are read
    ''' right after the ExecuteProcedure they belong to, before the next call replaces them.
    ''' </summary>
    Private m_oRENSAFENCommXML As New clsMUGPDACommXML

    '**************************************************************************************
    ' TopLevelInsert
    ' - Passed if the next object is at the top level of a table 
    '       - There is no currently selected record 
    '       - There is no currently selected parent table
    '**************************************************************************************
    Private m_bTopLevelInsert As Boolean = False
    Public Property TopLevelInsert() As Boolean
        Get
            TopLevelInsert = m_bTopLevelInsert
        End Get
        Set(ByVal Value As Boolean)
            m_bTopLevelInsert = Value
        End Set
    End Property

    '**************************************************************************************
    ' RecordDB
    ' - Passed if the next object is at the top level of a table 
    ' - A RecordDB holds a record data to populate field values in the Data Capture
    '       - If the next object is at the top level of a table RecordDB is a storage area 
    '***************************************************************************************
    Private m_oRecordDB As clsDranoBex = Nothing
    ''' <summary>
    ''' Read only in btnAdd_Click, where GetFieldVal supplies FI_ID when the chosen field is on this
    ''' form's own table. If it is Nothing there, the call raises and the click's error handler
    ''' reports it.
    ''' </summary>
    Public Property RecordDB() As clsDranoBex
        Get
            RecordDB = m_oRecordDB
        End Get
        Set(ByVal Value As clsDranoBex)
            m_oRecordDB = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by CheckUserRights and read by EnableButtons. Each flag is True only if its rights check
    ''' call succeeded and returned 0.
    ''' </summary>
    Private m_bObjectCreateRights As Boolean
    Private m_bObjectDeleteRights As Boolean
    Private m_bObjectDeleteCaptureRights As Boolean

    ''' <summary>
    ''' When the caller supplies this collection, DisplayInit skips RetrieveImageFields. An empty
    ''' collection stops initialization with an error, and btnAdd_Click does nothing.
    ''' </summary>
    Private m_cImageFields As Collection = Nothing
    Public Property ImageFields() As Collection
        Get
            ImageFields = m_cImageFields
        End Get
        Set(ByVal Value As Collection)
            m_cImageFields = Value
        End Set
    End Property

    ''' <summary>
    ''' When the caller supplies this collection, DisplayInit skips RetrieveImages. The add handler
    ''' replaces it with a fresh query, and the delete handler removes single items from it.
    ''' </summary>
    Private m_cImages As Collection = Nothing
    Public Property Images() As Collection
        Get
            Images = m_cImages
        End Get
        Set(ByVal Value As Collection)
            m_cImages = Value
        End Set
    End Property

    ''' <summary>
    ''' 1-based position in m_cImages, matching Collection indexing. DisplayCurrentImage clamps it
    ''' to 1..Count before use.
    ''' </summary>
    Private m_lCurrentImage As Long

    ''' <summary>
    ''' InputPanel1 is disabled during DisplayInit. Its state from before that is kept here and put
    ''' back in frmImage_Closing.
    ''' </summary>
    Private m_bInputPanelEnabled As Boolean

    ''' <summary>
    ''' The largest picture box size, worked out in PlaceControls. DisplayCurrentImage scales each
    ''' image to fit inside it, so PlaceControls must run first.
    ''' </summary>
    Private m_lMAXPbWidth As Long
    Private m_lMAXPbHeight As Long

    Private m_oJalmeLio As New clsJalmeLio

    Private m_sLastError As String
    ''' <summary>
    ''' Blocks until the form closes, because ShowDialog is modal.
    ''' </summary>
    Public Sub Display()
        ShowDialog()
    End Sub

    Private Sub frmImage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        m_bInputPanelEnabled = InputPanel1.Enabled

        ' Initialization is left to a 10 ms timer, so Load returns and the form can paint before
        ' the slow remote calls in DisplayInit run.
        Timer1.Interval = 10
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        ' Switched off first so the tick runs only once.
        Timer1.Enabled = False

        Dim lRtn As Integer


        lRtn = DisplayInit()

        ' DisableButtons has already turned every button off, so Cancel is turned back on to let
        ' the user close the form after a failed start.
        If lRtn Then
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            btnCancel.Enabled = True
            Exit Sub
        End If


    End Sub

    ''' <summary>
    ''' Runs the startup sequence in a fixed order. Layout comes first, then fields, then rights,
    ''' then images, then the first display, and the buttons last. Every exit after a failure hides
    ''' the status display and returns 1, with m_sLastError already set by the step that failed.
    ''' </summary>
    Private Function DisplayInit() As Integer

        On Error GoTo ErrorHandler

        Dim lRtn As Integer

        m_oJalmeLio.DisplayStatus(Me.Text, "Initializing")

        InputPanel1.Enabled = False

        PlaceControls()

        ' Buttons stay off while data loads, so no handler can act on a half-filled m_cImages or
        ' on rights not yet checked.
        lRtn = DisableButtons()
        If lRtn Then
            m_oJalmeLio.HideStatus()
            DisplayInit = 1
            Exit Function
        End If

        If m_cImageFields Is Nothing Then

            lRtn = RetrieveImageFields()
            If lRtn Then
                m_oJalmeLio.HideStatus()
                DisplayInit = 1
                Exit Function
            End If

        End If

        ' A table with no usable image fields is treated as a failure. Both an empty
        ' caller-supplied collection and a query that leaves only disabled rows end up here.
        If m_cImageFields.Count = 0 Then
            m_oJalmeLio.HideStatus()

            m_sLastError = "There are no Image Fields available for the current table."
            DisplayInit = 1
            Exit Function
        End If

        ' The rights are checked on every start, even when the caller supplied the fields or the
        ' images.
        lRtn = CheckUserRights(m_sUserName, m_sSite)
        If lRtn Then
            m_oJalmeLio.HideStatus()
            DisplayInit = 1
            Exit Function
        End If

        If (m_cImages Is Nothing) Then


            m_oJalmeLio.DisplayStatus(Me.Text, "Retrieving Images")

            lRtn = RetrieveImages()
            If (lRtn) Then
                m_oJalmeLio.HideStatus()
                DisplayInit = 1
                Exit Function
            End If

        End If

        m_lCurrentImage = 1

        ' This sets Previous and Next itself, which is why EnableButtons only touches Add, Delete
        ' and Cancel.
        lRtn = DisplayCurrentImage()
        If lRtn Then
            m_oJalmeLio.HideStatus()
            DisplayInit = 1
            Exit Function
        End If

        ' Runs after the first display succeeds. If any step fails, Add and Delete stay disabled.
        lRtn = EnableButtons()
        If lRtn Then
            m_oJalmeLio.HideStatus()
            DisplayInit = 1
            Exit Function
        End If

        m_oJalmeLio.HideStatus()

        DisplayInit = 0

        Exit Function


' Catches runtime errors raised in this method, such as a Nothing m_cImageFields, and turns them
' into the 1 return with a message.
ErrorHandler:
        m_oJalmeLio.HideStatus()

        m_sLastError = "frmImage.DisplayInit: " & _
            CStr(Err.Number) & " - " & Err.Description
        DisplayInit = 1
    End Function

    ''' <summary>
    ''' Stacks the controls from the bottom of the working area upward, then gives the picture box
    ''' the space left above them. For example, lTop 0, lHeight 300, button height 20 and label
    ''' heights 15 give Cancel top 275, the count label top 252, the category label top 229, and a
    ''' maximum picture height of 229 - (5 + 8) = 216.
    ''' </summary>
    Private Sub PlaceControls()

        Dim lTop As Long
        Dim lLeft As Long
        Dim lWidth As Long
        Dim lHeight As Long

        Dim oRENSAFENDisplayForm As New clsMUGPDADisplayForm
        ' lTop, lLeft, lHeight and lWidth are read after this call, so it must fill them with the
        ' usable area for this form, given InputPanel1.
        oRENSAFENDisplayForm.GetWorkingDimensions(Me, lTop, lLeft, lHeight, lWidth, InputPanel1)

        btnCancel.Top = lTop + lHeight - (btnCancel.Height + 5)
        btnDelete.Top = btnCancel.Top
        btnAdd.Top = btnCancel.Top
        chkFullSize.Top = btnCancel.Top


        lblImagesCount.Top = btnCancel.Top - (lblImagesCount.Height + 8)
        btnPrevious.Top = lblImagesCount.Top
        btnNext.Top = lblImagesCount.Top
        lblObjectCategory.Top = lblImagesCount.Top - (lblObjectCategory.Height + 8)

        pbImage.Top = lTop + 5

        ' The full working width is allowed. lLeft is not used, and DisplayCurrentImage centres
        ' the box on the form instead.
        m_lMAXPbWidth = lWidth
        m_lMAXPbHeight = lblObjectCategory.Top - (pbImage.Top + 8)
        pbImage.Width = CInt(m_lMAXPbWidth)
        pbImage.Height = CInt(m_lMAXPbHeight)


        ' Lets the new layout paint before DisplayInit goes on to its blocking calls.
        System.Windows.Forms.Application.DoEvents()

    End Sub

    ''' <summary>
    ''' chkFullSize is left enabled, so its handler can still fire while the buttons are off.
    ''' </summary>
    Private Function DisableButtons() As Integer

        On Error GoTo ErrorHandler

        btnPrevious.Enabled = False
        btnNext.Enabled = False
        btnAdd.Enabled = False
        btnDelete.Enabled = False
        btnCancel.Enabled = False

        DisableButtons = 0
        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.DisableButtons: " & _
        CStr(Err.Number) & " - " & Err.Description
        DisableButtons = 1
    End Function

    Private Function EnableButtons() As Integer

        On Error GoTo ErrorHandler

        btnAdd.Enabled = m_bObjectCreateRights

        ' Delete is allowed with full delete rights, or with delete-capture rights when the form
        ' was opened for a top-level insert. For example, no ObjectDelete right but TopLevelInsert
        ' True and the ObjectDeleteCapture right granted still enables the button.
        btnDelete.Enabled = m_bObjectDeleteRights Or (m_bTopLevelInsert And m_bObjectDeleteCaptureRights)

        btnCancel.Enabled = True

        EnableButtons = 0
        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.EnableButtons: " & _
        CStr(Err.Number) & " - " & Err.Description
        EnableButtons = 1

    End Function

    ''' <summary>
    ''' Loads the fields of the current table (m_sD_ID) through FieldsRetrieveForObj and keeps only
    ''' the rows whose Disabled value is 0, each as a clsField. The result is a flat string array
    ''' laid out row after row.
    ''' </summary>
    Private Function RetrieveImageFields() As Integer

        On Error GoTo ErrorHandler

        Dim cParams As Collection
        Dim lRtn As Integer

        Dim lRowCounter As Long
        Dim lColumns As Long
        Dim lRows As Long
        Dim lCurrentIndex As Long

        Dim lF_IDColumn As Long
        Dim lPromptColumn As Long
        Dim lObjectCategoryCodeColumn As Long
        Dim lObjectCategory_F_IDColumn As Long
        Dim lTagColumn As Long
        Dim lD_IDColumn As Long
        Dim lColumnNameColumn As Long
        Dim lDisabledColumn As Long

        Dim sColumns() As String
        Dim sData() As String

        Dim oField As clsField

        ' Starts as the failure value, so any early exit reports failure unless it is overwritten.
        RetrieveImageFields = 1

        cParams = New Collection

        Dim oCommDBParam As New clsCommDBParam("D_ID", 0, False, m_sD_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("FieldsRetrieveForObj", True, False, 1, cParams)
        End With


        ' On a failed call the comm object's own message is passed on unchanged.
        If lRtn Then
            m_sLastError = m_oRENSAFENCommXML.LastError
            RetrieveImageFields = 1
            Exit Function
        End If


        sColumns = m_oRENSAFENCommXML.Columns()

        sData = m_oRENSAFENCommXML.Data()

        lRows = m_oRENSAFENCommXML.NumRows()
        ' The row stride is UBound(sColumns), and each column's offset inside a row is FindIndex
        ' minus one. For example, with UBound 8 and Prompt found at 3, row 2's prompt is at 2*8 +
        ' 2 = 18.
        lColumns = UBound(sColumns)

        lF_IDColumn = modColumns.FindIndex(sColumns, "F_ID") - 1
        lPromptColumn = modColumns.FindIndex(sColumns, "Prompt") - 1
        lObjectCategoryCodeColumn = modColumns.FindIndex(sColumns, "ObjectCategoryCode") - 1
        lObjectCategory_F_IDColumn = modColumns.FindIndex(sColumns, "ObjectCategory_F_ID") - 1
        lTagColumn = modColumns.FindIndex(sColumns, "Tag") - 1
        lD_IDColumn = modColumns.FindIndex(sColumns, "D_ID") - 1
        lColumnNameColumn = modColumns.FindIndex(sColumns, "ColumnName") - 1
        lDisabledColumn = modColumns.FindIndex(sColumns, "Disabled") - 1


        ' Replaces any earlier collection, so calling this again does not pile up duplicates.
        m_cImageFields = New Collection

        For lRowCounter = 0 To lRows - 1

            lCurrentIndex = lRowCounter * lColumns

            ' A Disabled value of "0" keeps the row and "1" skips it. A value that is not numeric
            ' makes CDbl raise, and the error handler returns 1.
            If CDbl(sData(lCurrentIndex + lDisabledColumn)) = 0 Then

                oField = New clsField

                oField.F_ID = sData(lCurrentIndex + lF_IDColumn)
                oField.Prompt = sData(lCurrentIndex + lPromptColumn)
                oField.ObjectCategoryCode = sData(lCurrentIndex + lObjectCategoryCodeColumn)
                oField.ObjectCategory_F_ID = sData(lCurrentIndex + lObjectCategory_F_IDColumn)
                oField.Tag = sData(lCurrentIndex + lTagColumn)
                oField.D_ID = sData(lCurrentIndex + lD_IDColumn)
                oField.ColumnName = sData(lCurrentIndex + lColumnNameColumn)

                m_cImageFields.Add(oField)

            End If

        Next

        RetrieveImageFields = 0

        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.RetrieveImageFields: " & _
            CStr(Err.Number) & " - " & Err.Description
        RetrieveImageFields = 1

    End Function

    ''' <summary>
    ''' Runs GroupActionsCheckUserEx three times, for ObjectCreate, ObjectDelete and
    ''' ObjectDeleteCapture, each for this site, user and table. It sets one flag per action. The
    ''' UserName and Site parameters are not read; the member fields are sent instead. A denied or
    ''' failed check only clears its flag and does not make the method fail.
    ''' </summary>
    Private Function CheckUserRights(ByRef UserName As String, ByRef Site As String) As Integer

        On Error GoTo ErrorHandler

        Dim cParams As New Collection

        Dim oCommDBParam As clsCommDBParam

        Dim lRtn As Integer

        oCommDBParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
        cParams.Add(oCommDBParam)
        oCommDBParam = New clsCommDBParam("UserName", 2, False, m_sUserName, Nothing, False)
        cParams.Add(oCommDBParam)
        oCommDBParam = New clsCommDBParam("SecurityActionCode", 3, False, "ObjectCreate", Nothing, False)
        cParams.Add(oCommDBParam)
        oCommDBParam = New clsCommDBParam("D_ID", 4, False, m_sD_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("GroupActionsCheckUserEx", False, True, 4, cParams)
        End With

        ' The flag starts True and is cleared when the call fails or the procedure's return value
        ' is not 0. Because VB's Or evaluates both sides, ReturnValue is converted even after a
        ' failed call, and a non-numeric value there jumps to the error handler.
        m_bObjectCreateRights = True
        If lRtn <> 0 Or CDbl(m_oRENSAFENCommXML.ReturnValue()) <> 0 Then
            m_bObjectCreateRights = False
        End If

        ' Each check builds a new parameter collection, so no parameter from the previous action
        ' is sent again.
        cParams = New Collection

        oCommDBParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("UserName", 2, False, m_sUserName, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("SecurityActionCode", 3, False, "ObjectDelete", Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("D_ID", 4, False, m_sD_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("GroupActionsCheckUserEx", False, True, 4, cParams)
        End With

        m_bObjectDeleteRights = True
        If lRtn <> 0 Or CDbl(m_oRENSAFENCommXML.ReturnValue()) <> 0 Then
            m_bObjectDeleteRights = False
        End If

        cParams = New Collection

        oCommDBParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("UserName", 2, False, m_sUserName, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("SecurityActionCode", 3, False, "ObjectDeleteCapture", Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("D_ID", 4, False, m_sD_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("GroupActionsCheckUserEx", False, True, 4, cParams)
        End With

        m_bObjectDeleteCaptureRights = True
        If lRtn <> 0 Or CDbl(m_oRENSAFENCommXML.ReturnValue()) <> 0 Then
            m_bObjectDeleteCaptureRights = False
        End If


        CheckUserRights = 0

        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.CheckUserRights: " & _
        CStr(Err.Number) & " - " & Err.Description
        CheckUserRights = 1

    End Function

    ''' <summary>
    ''' Lists the image objects of the current record (m_sD_ID, m_sR_ID) for this site and user
    ''' through ObjectsRetrieveRecordViewsSR. It builds one clsObject per row with the same
    ''' row-stride indexing as RetrieveImageFields. No image bytes are loaded here.
    ''' </summary>
    Private Function RetrieveImages() As Integer

        On Error GoTo ErrorHandler

        Dim cParams As Collection
        Dim oCommDBParam As clsCommDBParam

        Dim lRtn As Integer

        Dim lRowCounter As Long
        Dim lColumns As Long
        Dim lRows As Long
        Dim lCurrentIndex As Long

        'Data Columns
        Dim lO_IDColumn As Long
        Dim lIdColumn As Long
        Dim lIdentifierColumn As Long
        Dim lDescriptionColumn As Long
        Dim lNarrativeColumn As Long
        Dim lObjectTypeCodeColumn As Long
        Dim lObjectStatusCodeColumn As Long
        Dim lImportTypeCodeColumn As Long
        Dim lImportMethodCodeColumn As Long
        Dim lCompressionCodeColumn As Long
        Dim lObjectFormatCodeColumn As Long
        Dim lDisplayRotationColumn As Long
        Dim lLatitudeColumn As Long
        Dim lLongitudeColumn As Long
        Dim lD_IDColumn As Long
        Dim lF_IDColumn As Long

        Dim lObjectCategory_F_IDColumn As Long
        Dim lObjectCategoryCodeColumn As Long
        Dim lObjectCategoryCode_IDColumn As Long
        Dim lObjectCategoryDescColumn As Long
        Dim lPromptColumn As Long
        Dim lR_IDColumn As Long


        Dim sColumns() As String
        Dim sData() As String

        Dim oObject As clsObject

        RetrieveImages = 1

        cParams = New Collection


        ' The parameter positions here count from 0, as in RetrieveImageFields. The rights and
        ' delete calls count from 1.
        oCommDBParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("UserName", 1, False, m_sUserName, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("D_ID", 2, False, m_sD_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("R_ID", 3, False, m_sR_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("ObjectsRetrieveRecordViewsSR", True, False, 4, cParams)
        End With


        If lRtn Then
            m_sLastError = m_oRENSAFENCommXML.LastError
            RetrieveImages = 1
            Exit Function
        End If


        sColumns = m_oRENSAFENCommXML.Columns()

        sData = m_oRENSAFENCommXML.Data()

        lRows = m_oRENSAFENCommXML.NumRows()
        lColumns = UBound(sColumns)


        lO_IDColumn = modColumns.FindIndex(sColumns, "O_ID") - 1
        lIdColumn = modColumns.FindIndex(sColumns, "Id") - 1
        lIdentifierColumn = modColumns.FindIndex(sColumns, "Identifier") - 1
        lDescriptionColumn = modColumns.FindIndex(sColumns, "Description") - 1
        lNarrativeColumn = modColumns.FindIndex(sColumns, "Narrative") - 1
        lObjectTypeCodeColumn = modColumns.FindIndex(sColumns, "ObjectTypeCode") - 1
        lObjectStatusCodeColumn = modColumns.FindIndex(sColumns, "ObjectStatusCode") - 1
        lImportTypeCodeColumn = modColumns.FindIndex(sColumns, "ImportTypeCode") - 1
        lImportMethodCodeColumn = modColumns.FindIndex(sColumns, "ImportMethodCode") - 1
        lCompressionCodeColumn = modColumns.FindIndex(sColumns, "CompressionCode") - 1
        lObjectFormatCodeColumn = modColumns.FindIndex(sColumns, "ObjectFormatCode") - 1
        lDisplayRotationColumn = modColumns.FindIndex(sColumns, "DisplayRotation") - 1
        lLatitudeColumn = modColumns.FindIndex(sColumns, "Latittude") - 1
        lLongitudeColumn = modColumns.FindIndex(sColumns, "Longitude") - 1
        lD_IDColumn = modColumns.FindIndex(sColumns, "D_ID") - 1
        lF_IDColumn = modColumns.FindIndex(sColumns, "F_ID") - 1
        lObjectCategory_F_IDColumn = modColumns.FindIndex(sColumns, "ObjectCategory_F_ID") - 1
        lObjectCategoryCodeColumn = modColumns.FindIndex(sColumns, "ObjectCategoryCode") - 1
        lObjectCategoryCode_IDColumn = modColumns.FindIndex(sColumns, "ObjectCategoryCode_ID") - 1
        lObjectCategoryDescColumn = modColumns.FindIndex(sColumns, "ObjectCategoryDesc") - 1
        lPromptColumn = modColumns.FindIndex(sColumns, "Prompt") - 1
        lR_IDColumn = modColumns.FindIndex(sColumns, "R_ID") - 1


        ' Each call builds a new list, which is how btnAdd_Click picks up an image it has just
        ' imported.
        m_cImages = New Collection

        For lRowCounter = 0 To lRows - 1


            lCurrentIndex = lRowCounter * lColumns

            oObject = New clsObject

            oObject.O_ID = sData(lCurrentIndex + lO_IDColumn)
            oObject.Id = sData(lCurrentIndex + lIdColumn)
            oObject.Identifier = sData(lCurrentIndex + lIdentifierColumn)
            oObject.Description = sData(lCurrentIndex + lDescriptionColumn)
            oObject.Narrative = sData(lCurrentIndex + lNarrativeColumn)
            oObject.ObjectTypeCode = sData(lCurrentIndex + lObjectTypeCodeColumn)
            oObject.ObjectStatusCode = sData(lCurrentIndex + lObjectStatusCodeColumn)
            oObject.ImportTypeCode = sData(lCurrentIndex + lImportTypeCodeColumn)
            oObject.ImportMethodCode = sData(lCurrentIndex + lImportMethodCodeColumn)
            oObject.CompressionCode = sData(lCurrentIndex + lCompressionCodeColumn)
            oObject.ObjectFormatCode = sData(lCurrentIndex + lObjectFormatCodeColumn)
            oObject.DisplayRotation = sData(lCurrentIndex + lDisplayRotationColumn)
            oObject.Latittude = sData(lCurrentIndex + lLatitudeColumn)
            oObject.Longitude = sData(lCurrentIndex + lLongitudeColumn)
            oObject.D_ID = sData(lCurrentIndex + lD_IDColumn)
            oObject.F_ID = sData(lCurrentIndex + lF_IDColumn)
            oObject.ObjectCategory_F_ID = sData(lCurrentIndex + lObjectCategory_F_IDColumn)
            oObject.ObjectCategoryCode = sData(lCurrentIndex + lObjectCategoryCodeColumn)
            oObject.ObjectCategoryCode_ID = sData(lCurrentIndex + lObjectCategoryCode_IDColumn)
            oObject.ObjectCategoryDesc = sData(lCurrentIndex + lObjectCategoryDescColumn)
            oObject.Prompt = sData(lCurrentIndex + lPromptColumn)
            oObject.R_ID = sData(lCurrentIndex + lR_IDColumn)


            ' Bytes are fetched lazily. DisplayCurrentImage fetches them the first time this
            ' object is shown.
            oObject.IsBlobRetrieved = False

            m_cImages.Add(oObject)


        Next

        RetrieveImages = 0

        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.RetrieveImages: " & _
            CStr(Err.Number) & " - " & Err.Description
        RetrieveImages = 1

    End Function

    ''' <summary>
    ''' Shows m_cImages(m_lCurrentImage). It clamps the index, updates the labels and the Previous
    ''' and Next buttons, fetches the preview or full bytes if they are not cached yet, logs each
    ''' fetch as an ObjectView, and scales the bitmap into the picture box.
    ''' </summary>
    Private Function DisplayCurrentImage() As Integer

        On Error GoTo ErrorHandler

        Dim lRtn As Integer

        Dim oBLOBStream As IO.Stream
        Dim oImage As Drawing.Image

        Dim sError As String

        Dim dRatio As Double

        Dim oObject As clsObject


        DisplayCurrentImage = 1

        ' An empty list counts as success. The picture box is not cleared here, so btnDelete_Click
        ' clears it before calling.
        If m_cImages.Count = 0 Then

            lblImagesCount.Text = "No Images"
            lblObjectCategory.Text = ""
            btnPrevious.Enabled = False
            btnNext.Enabled = False

            DisplayCurrentImage = 0
            Exit Function

        End If

        ' Clamping covers deleting the last item. For example, with 3 images, deleting image 3
        ' leaves Count 2, and the index of 3 drops to 2.
        If m_lCurrentImage < 1 Then
            m_lCurrentImage = 1
        ElseIf m_lCurrentImage > m_cImages.Count Then
            m_lCurrentImage = m_cImages.Count
        End If


        oObject = m_cImages.Item(m_lCurrentImage)


        lblImagesCount.Text = "Image " & CStr(m_lCurrentImage) & " of " & CStr(m_cImages.Count)
        lblObjectCategory.Text = oObject.ObjectCategoryDesc


        If m_lCurrentImage = m_cImages.Count Then
            btnNext.Enabled = False
        Else
            btnNext.Enabled = True
        End If

        If m_lCurrentImage = 1 Then
            btnPrevious.Enabled = False
        Else
            btnPrevious.Enabled = True
        End If

        ' The full image is fetched only when Full Size is checked and it is not cached. The
        ' preview is fetched only when the box is unchecked and neither form is cached. Cached
        ' bytes are reused without a new fetch or log entry.
        If chkFullSize.Checked And (Not oObject.IsFullBlobRetrieved) Then

            With m_oRENSAFENCommXML
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword

                lRtn = .RetrieveFullBlob(m_sSite, m_sUserName, oObject.O_ID, oObject.IsFullBlobRetrieved, oObject.FullBlob)

            End With

            ' A failed fetch stops the display before anything is logged or drawn, and the
            ' previous picture stays on screen.
            If lRtn Then
                m_sLastError = m_oRENSAFENCommXML.LastError
                DisplayCurrentImage = 1
                Exit Function
            End If

            ' A logging failure also fails the display, even though the image bytes were already
            ' fetched.
            lRtn = modLog.LogActionWithObject(m_sCommURL, _
                                    m_sSQLServer, _
                                    m_sDSN, _
                                    m_sDBUserName, _
                                    m_sDBPassword, _
                                    m_sSite, _
                                    m_sUserName, _
                                    "ObjectView", _
                                    oObject.O_ID, _
                                    sError)
            If lRtn Then
                m_sLastError = "Logging Error: " & sError
                DisplayCurrentImage = 1
                Exit Function
            End If


        ElseIf (Not chkFullSize.Checked) And (Not oObject.IsBlobRetrieved) And (Not oObject.IsFullBlobRetrieved) Then

            With m_oRENSAFENCommXML
                .CommURL = m_sCommURL
                .SQLServer = m_sSQLServer
                .DSN = m_sDSN
                .DBUserName = m_sDBUserName
                .DBPassword = m_sDBPassword

                lRtn = .RetrieveBlob(m_sSite, m_sUserName, oObject.O_ID, oObject.IsBlobRetrieved, oObject.Blob)

            End With


            If lRtn Then
                m_sLastError = m_oRENSAFENCommXML.LastError
                DisplayCurrentImage = 1
                Exit Function
            End If

            lRtn = modLog.LogActionWithObject(m_sCommURL, _
                                    m_sSQLServer, _
                                    m_sDSN, _
                                    m_sDBUserName, _
                                    m_sDBPassword, _
                                    m_sSite, _
                                    m_sUserName, _
                                    "ObjectView", _
                                    oObject.O_ID, _
                                    sError)
            If lRtn Then
                m_sLastError = "Logging Error: " & sError
                DisplayCurrentImage = 1
                Exit Function
            End If
        End If

        ' Cached full-size bytes win even when Full Size is unchecked. So after an image has been
        ' seen at full size, unchecking the box keeps showing the full image.
        If oObject.IsFullBlobRetrieved Then
            oBLOBStream = New System.IO.MemoryStream(oObject.FullBlob)
        Else
            oBLOBStream = New System.IO.MemoryStream(oObject.Blob)
        End If

        oImage = New System.Drawing.Bitmap(oBLOBStream)

        ' First tries to fit the height, then falls back to fitting the width if that is too wide.
        ' For example, a maximum of 240x216 and a 640x480 image give 216/480 = 0.45, which makes
        ' 288 wide, too much, so the ratio becomes 240/640 = 0.375 and the image is drawn at
        ' 240x180.
        dRatio = m_lMAXPbHeight / oImage.Height
        If oImage.Width * dRatio > m_lMAXPbWidth Then

            dRatio = m_lMAXPbWidth / oImage.Width

            If oImage.Width * dRatio > m_lMAXPbWidth Then
                m_sLastError = "Error trying to scale the image"
                DisplayCurrentImage = 1
                Exit Function
            End If

        End If

        pbImage.Height = oImage.Height * dRatio
        pbImage.Width = oImage.Width * dRatio
        pbImage.Top = 5
        ' Centres horizontally on the whole form width. For example, a 240-wide form and a
        ' 180-wide box give Left 30.
        pbImage.Left = (Me.Width - pbImage.Width) / 2

        pbImage.SizeMode = PictureBoxSizeMode.StretchImage
        ' The old bitmap is disposed before it is replaced, so each image change does not leave a
        ' GDI bitmap in memory.
        If Not pbImage.Image Is Nothing Then pbImage.Image.Dispose()
        pbImage.Image = oImage

        DisplayCurrentImage = 0
        Exit Function


ErrorHandler:
        m_sLastError = "frmImage.DisplayCurrentImage: " & _
            CStr(Err.Number) & " - " & Err.Description
        DisplayCurrentImage = 1
    End Function

    ''' <summary>
    ''' Moves back only when not already on image 1. The status display is hidden on every path,
    ''' including when nothing moved.
    ''' </summary>
    Private Sub btnPrevious_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPrevious.Click

        On Error GoTo ErrorHandler

        Dim lRtn As Integer

        If m_lCurrentImage > 1 Then
            m_lCurrentImage = m_lCurrentImage - 1

            m_oJalmeLio.DisplayStatus(Me.Text, "Displaying Image")
            lRtn = DisplayCurrentImage()

            If lRtn Then
                m_oJalmeLio.HideStatus()
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If
        End If

        m_oJalmeLio.HideStatus()
        Exit Sub

ErrorHandler:
        m_oJalmeLio.HideStatus()
        MsgBox("frmImage.btnPrevious_Click: " & _
                CStr(Err.Number) & " - " & Err.Description, _
                MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        On Error GoTo ErrorHandler

        Dim lRtn As Integer

        ' Moves forward only when a later image exists, so the index never goes past Count here.
        If m_lCurrentImage < m_cImages.Count Then

            m_lCurrentImage = m_lCurrentImage + 1

            m_oJalmeLio.DisplayStatus(Me.Text, "Displaying Image")
            lRtn = DisplayCurrentImage()

            If lRtn Then
                m_oJalmeLio.HideStatus()
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

        End If

        m_oJalmeLio.HideStatus()
        Exit Sub

ErrorHandler:
        m_oJalmeLio.HideStatus()
        MsgBox("frmImage.btnNext_Click: " & _
                CStr(Err.Number) & " - " & Err.Description, _
                MsgBoxStyle.OkOnly, Me.Text)
    End Sub

    ''' <summary>
    ''' Lets the user pick an image field and opens clsImportUI to capture a compressed JPEG into
    ''' it, then reloads the list and shows image 1. A field on this form's own table is filled on
    ''' the current record, and only if that field holds no image yet. A field on another table gets
    ''' a new child record under the current record.
    ''' </summary>
    Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

        On Error GoTo ErrorHandler

        Dim bContinue As Boolean
        Dim lRtn As Integer

        Dim oField As clsField
        Dim sFI_ID As String

        Dim sD_ID As String
        Dim sF_ID As String

        Dim frmChooseImageField As New frmChooseImageField
        Dim oImportUI As clsImportUI

        Dim sParent_D_ID As String
        Dim sParent_R_ID As String
        Dim sR_ID As String

        Dim bImageExists As Boolean

        '*********************************************************************
        'Insert Level* is NOT in the beginning. 
        'Insert objects after beginning of the Insert Level has started:
        '   - Choose a Field
        '   - Check if an Image already exists in the Selected Field
        '*********************************************************************

        If m_cImageFields.Count = 0 Then
            Exit Sub
        End If

        ' oField is read after this call, so Display must set it whenever it returns True.
        bContinue = frmChooseImageField.Display(m_cImageFields, oField)

        If Not bContinue Then
            Exit Sub
        End If

        sD_ID = oField.D_ID
        sF_ID = oField.F_ID

        'If the Images Table is ON the same Table as the Selected Field
        If (sD_ID = m_sD_ID) Then


            ' Only this table's fields are checked for an existing image. A child-table field can
            ' take any number of images, since each import makes a new record.
            lRtn = CheckForImageInField(sF_ID, bImageExists)
            If lRtn Then
                MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

            If bImageExists Then
                MsgBox("An Image is already stored in that Field.  The image must be deleted before another can be taken.", MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

            sParent_D_ID = ""
            sParent_R_ID = ""
            ' The field's Tag is the key into RecordDB. The value found there is passed on as
            ' FI_ID.
            m_oRecordDB.GetFieldVal(oField.Tag, sFI_ID)
            sR_ID = m_sR_ID
        Else

            ' The current table and record become the parent. FI_ID and R_ID are left empty for
            ' the import to create.
            sParent_D_ID = m_sD_ID
            sParent_R_ID = m_sR_ID

            sFI_ID = ""
            sR_ID = ""

        End If


        oImportUI = New clsImportUI

        With oImportUI
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            .UserName = m_sUserName
            .Password = m_sPassword
            .Site = m_sSite
            .SI_ID = m_sSI_ID
            .Top_D_ID = m_sTop_D_ID
            .Parent_D_ID = sParent_D_ID
            .D_ID = sD_ID
            .Top_R_ID = m_sTop_R_ID
            .Parent_R_ID = sParent_R_ID
            .R_ID = sR_ID
            .F_ID = sF_ID
            .FI_ID = sFI_ID
            .Compress = True
            .ImageType = clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG
            .DisplayType = clsImportUI.MUGPDAImportType.MUGPDAImportType_Image


            bContinue = .Display()

        End With

        ' If the import was cancelled, the list is not reloaded.
        If Not bContinue Then
            Exit Sub
        End If


        ' Lets the form repaint after the import dialog closes, before the reload blocks.
        System.Windows.Forms.Application.DoEvents()

        m_oJalmeLio.DisplayStatus(Me.Text, "Retrieving Images")

        lRtn = RetrieveImages()
        If (lRtn) Then
            m_oJalmeLio.HideStatus()
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        m_oJalmeLio.DisplayStatus(Me.Text, "Displaying Image")
        ' The display goes back to image 1, not to the image just added.
        m_lCurrentImage = 1

        lRtn = DisplayCurrentImage()

        If lRtn Then
            m_oJalmeLio.HideStatus()
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        m_oJalmeLio.HideStatus()
        Exit Sub

ErrorHandler:
        m_oJalmeLio.HideStatus()
        MsgBox("frmImage.btnAdd_Click: " & _
                        CStr(Err.Number) & " - " & _
                        Err.Description, _
                        MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' Scans the loaded m_cImages for an object whose F_ID equals sF_ID as a string, stopping at
    ''' the first match. Only images in the list loaded for this record are seen.
    ''' </summary>
    Private Function CheckForImageInField(ByVal sF_ID As String, ByRef bImageExists As Boolean) As Integer

        On Error GoTo ErrorHandler

        Dim i As Long
        Dim oObject As clsObject

        CheckForImageInField = 1

        bImageExists = False

        For i = 1 To m_cImages.Count

            oObject = CType(m_cImages.Item(i), clsObject)
            If oObject.F_ID = sF_ID Then
                bImageExists = True
                Exit For
            End If

        Next

        CheckForImageInField = 0
        Exit Function

ErrorHandler:
        m_sLastError = "frmImage.CheckForImageInField: " & _
        CStr(Err.Number) & " - " & Err.Description
        CheckForImageInField = 1

    End Function

    ''' <summary>
    ''' After a Yes answer, removes the current image on the server with ObjectsDelete, then drops
    ''' it from m_cImages and redisplays without querying again.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        On Error GoTo ErrorHandler

        Dim cParams As Collection
        Dim oCommDBParam As clsCommDBParam

        Dim lRtn As Integer
        Dim oObject As clsObject

        If m_cImages.Count = 0 Then
            Exit Sub
        End If

        If MsgBox("Are you sure?", MsgBoxStyle.YesNo, "Delete Image?") <> MsgBoxResult.Yes Then
            Exit Sub
        End If


        ' The status display is shown only after the Yes answer, so a No exit leaves nothing to
        ' hide.
        m_oJalmeLio.DisplayStatus(Me.Text, "Deleting Image")

        oObject = m_cImages.Item(m_lCurrentImage)

        cParams = New Collection

        oCommDBParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("UserName", 2, False, m_sUserName, Nothing, False)
        cParams.Add(oCommDBParam)

        oCommDBParam = New clsCommDBParam("O_ID", 3, False, oObject.O_ID, Nothing, False)
        cParams.Add(oCommDBParam)

        With m_oRENSAFENCommXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword

            lRtn = .ExecuteProcedure("ObjectsDelete", False, True, 3, cParams)

        End With
        ' When the server call fails, the local list and the picture are left as they were.
        If lRtn Then
            m_oJalmeLio.HideStatus()
            MsgBox(m_oRENSAFENCommXML.LastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If


        ' Cleared so that if this was the last image, the empty-list branch of DisplayCurrentImage
        ' leaves no stale picture behind.
        pbImage.Image = Nothing

        ' Collection.Remove moves later items down by one, so the same index now shows the next
        ' image. Removing the last item is handled by the clamp in DisplayCurrentImage.
        m_cImages.Remove(CInt(m_lCurrentImage))

        m_oJalmeLio.DisplayStatus(Me.Text, "Displaying Image")

        lRtn = DisplayCurrentImage()
        If lRtn Then
            m_oJalmeLio.HideStatus()
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        m_oJalmeLio.HideStatus()
        Exit Sub

ErrorHandler:
        m_oJalmeLio.HideStatus()
        MsgBox("frmImage.btnDelete_Click: " & _
                    CStr(Err.Number) & " - " & _
                    Err.Description, _
                    MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' The bitmap is disposed before closing so its memory is freed when the form goes.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        If Not pbImage.Image Is Nothing Then
            pbImage.Image.Dispose()
            pbImage.Image = Nothing
        End If

        Close()
    End Sub

    ''' <summary>
    ''' Redraws the current image whenever the box changes. Checking it fetches and logs the full
    ''' image the first time; unchecking it shows the preview, or the full image if one is already
    ''' cached.
    ''' </summary>
    Private Sub chkFullSize_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkFullSize.CheckStateChanged

        On Error GoTo ErrorHandler
        Dim lRtn As Integer

        m_oJalmeLio.DisplayStatus(Me.Text, "Displaying Image")

        lRtn = DisplayCurrentImage()

        If lRtn Then
            m_oJalmeLio.HideStatus()
            MsgBox(m_sLastError, MsgBoxStyle.OkOnly, Me.Text)
            Exit Sub
        End If

        m_oJalmeLio.HideStatus()
        Exit Sub

ErrorHandler:
        m_oJalmeLio.HideStatus()
        MsgBox("frmImage.chkFullSize_CheckStateChanged: " & _
                CStr(Err.Number) & " - " & Err.Description, _
                MsgBoxStyle.OkOnly, Me.Text)

    End Sub

    ''' <summary>
    ''' Puts back the InputPanel1 state saved in frmImage_Load, which DisplayInit had turned off.
    ''' </summary>
    Private Sub frmImage_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        InputPanel1.Enabled = m_bInputPanelEnabled

    End Sub

End Class
