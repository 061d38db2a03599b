' Loads one configured record type and its field definitions, then reads, writes, deletes and
' changes the state of its rows. All of this goes through stored procedures run by
' clsMUGPDACommXML, and the field definitions and current values live in a clsRENSAFENRecord. Init
' has to succeed first: it reads the table name, the optional hook procedure names, the field list
' and each field's code list, and many other methods refuse to run until it has. The Retrieve
' methods clear and refill the record from one row, and callers change values through the
' pass-through field methods. InsertAndUpdate then writes the record back, records each
' multi-select code change and takes the returned R_ID. Each database call builds a new parameter
' collection and a new clsMUGPDACommXML from the same connection fields, and the Integer database
' methods report 0 on success and 1 on failure, leaving the message for LastError.
Option Explicit On

Imports MUGPDACommXML
Imports RENSAFENRecord
Imports RENSAFENLinkedList

Public Class clsDranoBex

    ''' <summary>
    ''' Connection settings. Every method assigns these five fields onto each clsMUGPDACommXML it
    ''' creates, so a change made through the properties takes effect on the next call, even after
    ''' Init. Nothing in this class checks their values.
    ''' </summary>
    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String

    Private m_sSI_ID As String
    ''' <summary>
    ''' Sent as the LocationCode parameter by every call except those in Init, FillValueList,
    ''' RetrieveByState and RetrieveState.
    ''' </summary>
    Private m_sSite As String
    ''' <summary>
    ''' Sent only to the PreFill, PostFill and CheckRec procedures as Workstation_L_IDStr. The
    ''' initialiser makes an unset value go out as an empty string.
    ''' </summary>
    Private m_sWorkstation_L_ID As String = ""

    ''' <summary>
    ''' Sent as the UserName parameter by the same calls that send m_sSite as LocationCode.
    ''' </summary>
    Private m_sUserName As String
    Private m_sPassword As String

    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    ''' <summary>
    ''' Passed to all three Init queries and to the delete, state and multi-select code insert
    ''' procedures. Init reads it only on its first successful run, so changing D_ID afterwards does
    ''' not reload the fields.
    ''' </summary>
    Private m_sD_ID As String

    ''' <summary>
    ''' Sent to the hook procedures and to InsUpd when a parent is set. When there is no parent,
    ''' InsertAndUpdate makes it equal to the new R_ID.
    ''' </summary>
    Private m_sTop_R_ID As String
    ''' <summary>
    ''' An empty string here means no parent. RetrieveAll, RetrieveAllEx and DeleteByParent then
    ''' fail, and InsertAndUpdate switches to the shorter parameter list that has no TopR_IDStr or
    ''' ParentR_IDStr.
    ''' </summary>
    Private m_sParent_R_ID As String = ""
    ''' <summary>
    ''' Names the row for the Retrieve methods, the delete, expunge and state calls and the hooks.
    ''' InsertAndUpdate replaces it with the id its procedure returns.
    ''' </summary>
    Private m_sR_ID As String

    ''' <summary>
    ''' Largest InsUpdProcPosition among the enabled fields, worked out again by each successful
    ''' Init. InsertAndUpdate numbers its fixed trailing parameters after this value. Zero means no
    ''' field is sent to InsUpd at all.
    ''' </summary>
    Private m_iMaxInsUpdPos As Integer = 0

    ''' <summary>
    ''' Set from the DatabasesRetrieve row in Init and used as the prefix of the per-table
    ''' procedures. For a TableName of X the calls go to XRet, XRetEx, XRetDeleted, XRetParent,
    ''' XRetParentEx, XInsUpd and XRetByState.
    ''' </summary>
    Private m_sTableName As String

    ''' <summary>
    ''' Names of optional procedures, filled in by Init. While one is empty, PreFill, PostFill or
    ''' CheckRec returns 0 without calling the database.
    ''' </summary>
    Private m_sPreFillProc As String = ""
    Private m_sPostFillProc As String = ""
    Private m_sCheckRecProc As String = ""

    ''' <summary>
    ''' Read from the DatabasesRetrieve row, with "" when that column is missing. They are only
    ''' stored and exposed through properties.
    ''' </summary>
    Private m_sImportLabel As String
    Private m_sExportLabel As String

    ''' <summary>
    ''' Holds the field definitions built by Init and the current values. ClearRecord resets it, the
    ''' Retrieve methods fill it, and InsertAndUpdate and CheckRequiredFields read it; the
    ''' pass-through methods at the end work on it directly.
    ''' </summary>
    Private m_oRecord As New clsRENSAFENRecord
    ''' <summary>
    ''' Set to True only at the end of a successful Init, or when Init finds no field rows. It is
    ''' the guard checked by the methods that need field definitions.
    ''' </summary>
    Private m_bInited As Boolean = False

    ''' <summary>
    ''' Only failure paths assign this, and nothing clears it on success. It therefore means
    ''' something only after a method has returned 1, or after CheckRec has failed.
    ''' </summary>
    Private m_sLastError As String = ""

    ''' <summary>
    ''' Connection properties such as this one have no checks. Init and every later call read the
    ''' backing field at call time.
    ''' </summary>
    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property
    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property
    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property
    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property
    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Sent as LocationCode, as described at the field.
    ''' </summary>
    Public Property Site() As String
        Get
            Site = m_sSite
        End Get
        Set(ByVal Value As String)
            m_sSite = Value
        End Set
    End Property
    Public Property SI_ID() As String
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal Value As String)
            m_sSI_ID = Value
        End Set
    End Property
    Public Property Workstation_L_ID() As String
        Get
            Workstation_L_ID = m_sWorkstation_L_ID
        End Get
        Set(ByVal Value As String)
            m_sWorkstation_L_ID = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Value As String)
            m_sUserName = Value
        End Set
    End Property
    Public Property Password() As String
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Value As String)
            m_sPassword = Value
        End Set
    End Property

    Public Property Top_D_ID() As String
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_D_ID = Value
        End Set
    End Property
    Public Property Parent_D_ID() As String
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_D_ID = Value
        End Set
    End Property
    Public Property D_ID() As String
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal Value As String)
            m_sD_ID = Value
        End Set
    End Property

    Public Property Top_R_ID() As String
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal Value As String)
            m_sTop_R_ID = Value
        End Set
    End Property
    Public Property Parent_R_ID() As String
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal Value As String)
            m_sParent_R_ID = Value
        End Set
    End Property
    Public Property R_ID() As String
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal Value As String)
            m_sR_ID = Value
        End Set
    End Property
    ''' <summary>
    ''' Init overwrites this with the largest enabled position, so a value set here lasts only until
    ''' the next first-time Init. InsertAndUpdate uses it to number its trailing parameters.
    ''' </summary>
    Public Property MaxInsUpdPos() As Integer
        Get
            MaxInsUpdPos = m_iMaxInsUpdPos
        End Get
        Set(ByVal Value As Integer)
            m_iMaxInsUpdPos = Value
        End Set
    End Property

    ''' <summary>
    ''' Init overwrites this from the DatabasesRetrieve row. Setting it before Init has no lasting
    ''' effect, and setting it after Init redirects every per-table procedure call.
    ''' </summary>
    Public Property TableName() As String
        Get
            TableName = m_sTableName
        End Get
        Set(ByVal Value As String)
            m_sTableName = Value
        End Set
    End Property

    ''' <summary>
    ''' These three properties are also overwritten by Init, each with "" when its column is missing
    ''' from the DatabasesRetrieve row.
    ''' </summary>
    Public Property PreFillProc() As String
        Get
            PreFillProc = m_sPreFillProc
        End Get
        Set(ByVal Value As String)
            m_sPreFillProc = Value
        End Set
    End Property
    Public Property PostFillProc() As String
        Get
            PostFillProc = m_sPostFillProc
        End Get
        Set(ByVal Value As String)
            m_sPostFillProc = Value
        End Set
    End Property
    Public Property CheckRecProc() As String
        Get
            CheckRecProc = m_sCheckRecProc
        End Get
        Set(ByVal Value As String)
            m_sCheckRecProc = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by Init and otherwise only passed through.
    ''' </summary>
    Public Property ImportLabel() As String
        Get
            ImportLabel = m_sImportLabel
        End Get
        Set(ByVal Value As String)
            m_sImportLabel = Value
        End Set
    End Property
    Public Property ExportLabel() As String
        Get
            ExportLabel = m_sExportLabel
        End Get
        Set(ByVal Value As String)
            m_sExportLabel = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the last failure message as it stands. A successful call does not reset it, so check
    ''' the method's return value first.
    ''' </summary>
    Public Function LastError() As String
        LastError = m_sLastError
    End Function

    '--------------------------------------------------------------------------------------------
    ' Initialise for the given D_ID
    '--------------------------------------------------------------------------------------------
    Public Function Init() As Integer

        Const sFunctionName As String = "Init"

        Dim lRowIndex As Long
        Dim sC_ID As String
        Dim sCode As String
        Dim sTag As String
        Dim sColumnName As String
        Dim sCT_ID As String
        Dim sFieldTypeCode As String
        Dim sF_ID As String
        Dim sRelationalD_ID As String
        Dim lInsUpdProcPos As Long
        Dim lCode_Index As Long
        Dim lColumnName_Index As Long
        Dim lF_ID_Index As Long
        Dim lC_ID_Index As Long
        Dim lTag_Index As Long
        Dim lCT_ID_Index As Long
        Dim lRelationalD_ID_Index As Long
        Dim lInsUpdProcPos_Index As Long
        Dim lDisabled_Index As Long
        Dim lFieldTypeCode_Index As Long
        Dim lNumColumns As Long
        Dim lDisabled As Long
        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lColIndex As Long
        Dim sPrompt As String
        Dim lPrompt_Index As Long
        Dim lMaxLen_Index As Long
        Dim lMaxLen As Long
        Dim lRequired_Index As Long
        Dim lRequired As Long
        Dim clsRecordField As clsField
        Dim clsFieldList As clsFieldList
        Dim clsValue As clsValue
        Dim clsValueList As clsValueList
        Dim sCurrentTag As String
        Dim lReturn As Integer

        ' Loads the database row, its fields and their code lists for D_ID. Every early exit keeps
        ' this at 1, so reaching ProcExit from an error branch still reports failure;
        ' only the explicit settings to 0 mean success. Runtime errors land in ProcError, with
        ' Err.Description as LastError.
        Init = 1

        ' Any runtime error in the three queries or the conversions below, such as CLng on text it
        ' cannot convert, jumps to ProcError, and Init still returns 1.
        On Error GoTo ProcError

        ' A second Init returns success at once without going to the database again, so the field
        ' list stays the one loaded for the D_ID current at the first success.
        If m_bInited Then
            Init = 0
            GoTo ProcExit
        End If

        ColCollection = New Collection

        ' Like the other calls here that read a result set, this one numbers its parameters from
        ' 0. The calls that read output parameters number theirs from 1.
        clsCommParam = New clsCommDBParam("D_ID", 0, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' One D_ID parameter is declared; the code then expects exactly one result row.
            lReturn = .ExecuteProcedure("DatabasesRetrieve", True, False, 1, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        If clsCommDBXML.NumRows <> 1 Then '  this shouldn't happen
            m_sLastError = "Unable to find database"
            GoTo ProcExit
        End If

        ' The code treats 0 from FindIndex as "column not found" and any other value as the
        ' column's zero-based position plus one. For example, 3 means TableName is at Data(2).
        ' TableName is the only column whose absence fails Init.
        lColIndex = FindIndex(clsCommDBXML.Columns(), "TableName")
        If lColIndex = 0 Then
            m_sLastError = "Unable to find TableName in result set"
            GoTo ProcExit
        End If
        lColIndex = lColIndex - 1
        ' With exactly one row, the column's position is also its index into the flat Data array.
        m_sTableName = clsCommDBXML.Data(lColIndex)


        ' The hook procedure names and labels are optional: a missing column gives "", which later
        ' makes PreFill, PostFill and CheckRec succeed without calling anything.
        lColIndex = FindIndex(clsCommDBXML.Columns(), "PreFillProc")
        If lColIndex = 0 Then
            m_sPreFillProc = ""
        Else
            m_sPreFillProc = clsCommDBXML.Data(lColIndex - 1)
        End If
        lColIndex = FindIndex(clsCommDBXML.Columns(), "PostFillProc")
        If lColIndex = 0 Then
            m_sPostFillProc = ""
        Else
            m_sPostFillProc = clsCommDBXML.Data(lColIndex - 1)
        End If
        lColIndex = FindIndex(clsCommDBXML.Columns(), "CheckRecProc")
        If lColIndex = 0 Then
            m_sCheckRecProc = ""
        Else
            m_sCheckRecProc = clsCommDBXML.Data(lColIndex - 1)
        End If

        lColIndex = FindIndex(clsCommDBXML.Columns(), "ImportLabel")
        If lColIndex = 0 Then
            m_sImportLabel = ""
        Else
            m_sImportLabel = clsCommDBXML.Data(lColIndex - 1)
        End If
        lColIndex = FindIndex(clsCommDBXML.Columns(), "ExportLabel")
        If lColIndex = 0 Then
            m_sExportLabel = ""
        Else
            m_sExportLabel = clsCommDBXML.Data(lColIndex - 1)
        End If

        '  Now retrieve the fields
        ColCollection = New Collection

        ' New collection and new clsMUGPDACommXML for the field query; the DatabasesRetrieve
        ' results have already been copied into fields.
        clsCommParam = New clsCommDBParam("D_ID", 0, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("FieldsRetrieveAll", True, False, 1, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        ' With no field rows, Init still succeeds and marks itself initialised, but it skips the
        ' code query, so the record has no fields and m_iMaxInsUpdPos stays 0.
        If clsCommDBXML.NumRows <= 0 Then
            Init = 0
            m_bInited = True
            GoTo ProcExit
        End If

        ' The code uses UBound of the column array as the column count, both for the scan below
        ' and as the row stride into Data.
        lNumColumns = UBound(clsCommDBXML.Columns)

        ' -1 means a column is absent. Each lookup below reads a column only when its index is 0
        ' or more.
        lTag_Index = -1
        lColumnName_Index = -1
        lCT_ID_Index = -1
        lRelationalD_ID_Index = -1

        lDisabled_Index = -1
        lPrompt_Index = -1
        lF_ID_Index = -1
        lFieldTypeCode_Index = -1
        lInsUpdProcPos_Index = -1
        lMaxLen_Index = -1
        lRequired_Index = -1


        ' Reset before the scan so the maximum reflects only this result set.
        m_iMaxInsUpdPos = 0
        ' Finds each expected column by exact name. Columns with other names are ignored, and the
        ' order of the result columns does not matter.
        For lColIndex = 0 To lNumColumns - 1
            If clsCommDBXML.Columns(lColIndex) = "Tag" Then
                lTag_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "ColumnName" Then
                lColumnName_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "CT_ID" Then
                lCT_ID_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "Relational_D_ID" Then
                lRelationalD_ID_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "InsUpdProcPosition" Then
                lInsUpdProcPos_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "Disabled" Then
                lDisabled_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "FieldTypeCode" Then
                lFieldTypeCode_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "F_ID" Then
                lF_ID_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "Prompt" Then
                lPrompt_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "MaxLen" Then
                lMaxLen_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "Required" Then
                lRequired_Index = lColIndex
            End If
        Next


        For lRowIndex = 0 To clsCommDBXML.NumRows - 1
            ' Data is one flat array in row order, so row r starts at r times the column count.
            ' With 11 columns, row 2 starts at 22 and its Tag at Tag_Index 3 is Data(25).
            lColIndex = lRowIndex * lNumColumns
            ' Reset for every row, so a missing Disabled column treats every field as enabled.
            lDisabled = 0
            If lDisabled_Index >= 0 Then
                lDisabled = clsCommDBXML.Data(lColIndex + lDisabled_Index)
            End If

            ' A disabled row is never inserted into the record. Any code rows for its tag are
            ' dropped later, because FindNode will not find it.
            If lDisabled = 0 Then

                If lTag_Index >= 0 Then
                    ' Values whose column is absent are not reset per row, so they keep the
                    ' previous row's value, or their initial value on the first row.
                    sTag = clsCommDBXML.Data(lColIndex + lTag_Index)
                End If
                If lColumnName_Index >= 0 Then
                    sColumnName = clsCommDBXML.Data(lColIndex + lColumnName_Index)
                End If
                If lCT_ID_Index >= 0 Then
                    sCT_ID = clsCommDBXML.Data(lColIndex + lCT_ID_Index)
                End If
                If lRelationalD_ID_Index >= 0 Then
                    sRelationalD_ID = clsCommDBXML.Data(lColIndex + lRelationalD_ID_Index)
                End If

                ' An empty InsUpdProcPosition becomes 0, which keeps the field out of InsUpd and
                ' out of CheckRequiredFields. Any other text must convert with CLng, or Init ends
                ' in ProcError.
                If lInsUpdProcPos_Index >= 0 Then
                    Dim sInsUpdProcPos As String
                    sInsUpdProcPos = clsCommDBXML.Data(lColIndex + lInsUpdProcPos_Index)
                    If sInsUpdProcPos = "" Then
                        lInsUpdProcPos = 0
                    Else
                        lInsUpdProcPos = CLng(sInsUpdProcPos)
                    End If
                End If
                ' Tracks the largest position. For example, enabled fields at positions 2, 5 and 0
                ' leave m_iMaxInsUpdPos at 5.
                If lInsUpdProcPos > m_iMaxInsUpdPos Then
                    m_iMaxInsUpdPos = lInsUpdProcPos
                End If

                If lFieldTypeCode_Index >= 0 Then
                    sFieldTypeCode = clsCommDBXML.Data(lColIndex + lFieldTypeCode_Index)
                End If
                If lF_ID_Index >= 0 Then
                    sF_ID = clsCommDBXML.Data(lColIndex + lF_ID_Index)
                End If

                If lPrompt_Index >= 0 Then
                    sPrompt = clsCommDBXML.Data(lColIndex + lPrompt_Index)
                End If

                ' MaxLen and Required go through CLng, so an empty or non-numeric cell in either
                ' column raises and ends Init through ProcError.
                If lMaxLen_Index >= 0 Then
                    lMaxLen = CLng(clsCommDBXML.Data(lColIndex + lMaxLen_Index))
                End If

                ' Unlike the other columns, a missing Required column explicitly gives 0, which
                ' CheckRequiredFields treats as not required.
                If lRequired_Index >= 0 Then
                    lRequired = CLng(clsCommDBXML.Data(lColIndex + lRequired_Index))
                Else
                    lRequired = 0
                End If

                ' A new clsField is built for each enabled row and filled from the values read
                ' above.
                clsRecordField = New clsField
                clsRecordField.F_ID = sF_ID
                clsRecordField.Tag = sTag
                clsRecordField.ColumnName = sColumnName
                clsRecordField.Relational_D_ID = sRelationalD_ID
                clsRecordField.CT_ID = sCT_ID
                clsRecordField.FieldTypeCode = sFieldTypeCode
                clsRecordField.Prompt = sPrompt
                clsRecordField.MaxLen = lMaxLen

                ' A CT_ID longer than one character marks the field as coded. For example "12" is
                ' coded but "7" or "" is not. MultiSelect is set only for coded fields whose
                ' FieldTypeCode is exactly MultiSelectList.
                If Len(clsRecordField.CT_ID) > 1 Then
                    clsRecordField.Coded = True
                    If sFieldTypeCode = "MultiSelectList" Then
                        clsRecordField.MultiSelect = True
                    End If
                End If

                ' Positions above 0 decide which fields InsertAndUpdate sends and at which
                ' parameter number. CheckRequiredFields skips fields at 0.
                clsRecordField.InsUpdProcPosition = lInsUpdProcPos

                clsRecordField.Required = lRequired

                ' Fields are inserted in result row order. The index-based pass-through methods
                ' later address fields through m_oRecord.
                m_oRecord.InsertField(clsRecordField)

            End If

        Next

        '  Now for the codes

        ColCollection = New Collection

        ' Third query: the code list for every field under this D_ID, keyed by field Tag.
        clsCommParam = New clsCommDBParam("D_ID", 0, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("FieldsCodeRetrieveAll", True, False, 1, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        ' No code rows is still a success. Init jumps past the code loop and marks itself
        ' initialised.
        If clsCommDBXML.NumRows <= 0 Then
            GoTo InitDone
        End If

        lNumColumns = UBound(clsCommDBXML.Columns)

        lTag_Index = -1
        lCode_Index = -1
        lC_ID_Index = -1

        ' Same scan as for the fields, reusing lTag_Index with this result set's own positions.
        For lColIndex = 0 To lNumColumns - 1
            If clsCommDBXML.Columns(lColIndex) = "Tag" Then
                lTag_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "Code" Then
                lCode_Index = lColIndex
            ElseIf clsCommDBXML.Columns(lColIndex) = "C_ID" Then
                lC_ID_Index = lColIndex
            End If
        Next

        For lRowIndex = 0 To clsCommDBXML.NumRows - 1
            lColIndex = lRowIndex * lNumColumns

            If lTag_Index >= 0 Then
                sTag = clsCommDBXML.Data(lColIndex + lTag_Index)
            End If
            If lCode_Index >= 0 Then
                sCode = clsCommDBXML.Data(lColIndex + lCode_Index)
            End If
            If lC_ID_Index >= 0 Then
                sC_ID = clsCommDBXML.Data(lColIndex + lC_ID_Index)
            End If

            ' The field lookup runs only when the tag changes, so rows for one tag are best kept
            ' together. A tag that comes back later looks its field up again and appends to the
            ' same list, because an existing ValueList is reused.
            If sTag <> sCurrentTag Then
                sCurrentTag = sTag
                clsFieldList = m_oRecord.Head
                ' FindNode looks up a field by its Tag. m_oRecord.Head gives the field list that
                ' FindNode searches.
                clsRecordField = clsFieldList.FindNode(sTag)
                If Not clsRecordField Is Nothing Then
                    ' Any field that receives code rows is marked coded, even one whose CT_ID was
                    ' too short to mark it in the field loop. MultiSelect is not changed here.
                    clsRecordField.Coded = True
                    clsValueList = clsRecordField.ValueList
                    If clsValueList Is Nothing Then
                        clsValueList = New clsValueList
                        clsRecordField.ValueList = clsValueList
                    End If
                Else
                    ' Codes for a tag with no enabled field are skipped until the tag changes
                    ' again.
                    clsValueList = Nothing
                End If
            End If

            If Not clsValueList Is Nothing Then
                clsValue = New clsValue
                clsValue.Code = sCode
                clsValue.C_ID = sC_ID
                ' Each code starts off. The Retrieve methods and the pass-through setters turn
                ' codes on later by setting Value to "ON".
                clsValue.Value = ""
                clsValueList.AddNode(clsValue)
            End If


        Next

' Both the normal end of the code loop and the "no code rows" case arrive here.
InitDone:

        m_bInited = True

        Init = 0

' Early failure exits land here with Init still 1.
ProcExit:
        Exit Function

' Reached only through On Error; the return value stays 1 and LastError takes the runtime error's
' description.
ProcError:
        m_sLastError = Err.Description
    End Function

    Public Function Retrieve(ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Long) As Integer

        Const sFunctionName As String = "Retrieve"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lUBColumns As Long
        Dim lColIndex As Long
        Dim lReturn As Integer
        Dim sCode As String
        Dim clsFieldList As clsFieldList
        Dim clsField As clsField
        Dim clsValueList As clsValueList
        Dim clsValue As clsValue
        Dim clsNode As clsNode

        Retrieve = 1

        ' Clears all values and original values before loading, so values from an earlier row
        ' never carry into this one. Its own result is not checked; the inited test that follows
        ' repeats its guard.
        ClearRecord()

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        ' Three input parameters, numbered 0 to 2, with the count of 3 passed below.
        clsCommParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 1, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 2, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' Runs TableName plus "Ret"; RetrieveEx and RetrieveDeleted differ only in the suffix.
            lReturn = .ExecuteProcedure(m_sTableName & "Ret", True, False, 3, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        ' The raw result goes back to the caller through the ByRef arrays whatever happens next,
        ' including when more than one row comes back.
        Columns = clsCommDBXML.Columns()
        Data = clsCommDBXML.Data()
        NumRows = clsCommDBXML.NumRows()

        ' Used as the column count. Because only row 0 is read below, Data(0) up to Data(count -
        ' 1) are exactly that row's cells.
        lUBColumns = UBound(Columns)

        ' More than one row fails after the arrays have already been handed back, and the record
        ' is left cleared.
        If NumRows > 1 Then '  this shouldn't happen
            m_sLastError = "Returned more than 1 row"
            GoTo ProcError
        End If

        ' Zero rows is a success that leaves every value cleared.
        If NumRows = 1 And Not m_oRecord Is Nothing Then

            clsFieldList = m_oRecord.Head
            If Not clsFieldList Is Nothing Then
                ' Each result column whose name matches a field Tag updates that field. Columns
                ' with no matching field are ignored.
                For lColIndex = 0 To lUBColumns - 1
                    sCode = Data(lColIndex)
                    ' Empty cells are skipped, so the field keeps the cleared state ClearRecord
                    ' gave it.
                    If sCode <> "" Then
                        clsField = clsFieldList.FindNode(Columns(lColIndex))
                        If clsField Is Nothing Then
                        Else
                            If clsField.Coded = True Then
                                clsValueList = clsField.ValueList
                                '  This is a codes field, therefore turn the value on
                                If clsValueList Is Nothing Then
                                    ' No code rows were loaded, so there is no value to turn on.
                                ElseIf clsField.MultiSelect = False Then
                                    ' For a single-select coded field the cell holds the code
                                    ' itself. Setting both Value and OriginalValue to "ON" marks
                                    ' it selected and unchanged, so a later InsertAndUpdate sees
                                    ' no change for this value.
                                    clsValue = clsValueList.FindNode(sCode)
                                    If clsValue Is Nothing Then
                                    Else
                                        clsValue.Value = "ON"
                                        clsValue.OriginalValue = "ON"
                                    End If
                                Else
                                    ' For a multi-select field the cell is passed to FillValueList
                                    ' as the FI_ID, which stamps it on every code and turns on
                                    ' those stored for it.
                                    lReturn = FillValueList(sCode, clsValueList)
                                End If
                            Else
                                ' A plain field keeps its value in the first node of its
                                ' ValueList. The list and the node are created on first use.
                                clsValueList = clsField.ValueList
                                If clsValueList Is Nothing Then
                                    clsValueList = New clsValueList
                                    clsField.ValueList = clsValueList
                                End If
                                clsNode = clsValueList.Head
                                If clsNode Is Nothing Then
                                    clsValue = New clsValue
                                    clsValueList.AddNode(clsValue)
                                Else
                                    clsValue = clsNode.DataItem
                                End If
                                ' The fixed code VALXXX marks the node as holding a free value
                                ' rather than a code. InsertAndUpdate and CheckRequiredFields read
                                ' the first node's Value for uncoded fields.
                                clsValue.Code = "VALXXX"
                                clsValue.Value = sCode
                            End If
                        End If
                    End If
                Next lColIndex
            End If
        End If
        ' Success is set only after the whole loop; failures jump past it with the result still 1.
        Retrieve = 0

' The failure target. No On Error is set in this method, so a runtime error raises to the caller
' instead of landing here.
ProcError:
    End Function
    ''' <summary>
    ''' Same steps as Retrieve: clear, check inited, call with LocationCode, UserName and R_ID, then
    ''' load row 0 into the record. It calls TableName plus "RetEx" and shares Retrieve's rules on
    ''' zero or many rows.
    ''' </summary>
    Public Function RetrieveEx(ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Long) As Integer

        Const sFunctionName As String = "RetrieveEx"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lUBColumns As Long
        Dim lColIndex As Long
        Dim lReturn As Integer
        Dim sCode As String
        Dim clsFieldList As clsFieldList
        Dim clsField As clsField
        Dim clsValueList As clsValueList
        Dim clsValue As clsValue
        Dim clsNode As clsNode

        RetrieveEx = 1

        ClearRecord()

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 1, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 2, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure(m_sTableName & "RetEx", True, False, 3, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        Columns = clsCommDBXML.Columns()
        Data = clsCommDBXML.Data()
        NumRows = clsCommDBXML.NumRows()

        lUBColumns = UBound(Columns)

        If NumRows > 1 Then '  this shouldn't happen
            m_sLastError = "Returned more than 1 row"
            GoTo ProcError
        End If

        If NumRows = 1 And Not m_oRecord Is Nothing Then

            clsFieldList = m_oRecord.Head
            If Not clsFieldList Is Nothing Then
                For lColIndex = 0 To lUBColumns - 1
                    sCode = Data(lColIndex)
                    If sCode <> "" Then
                        clsField = clsFieldList.FindNode(Columns(lColIndex))
                        If clsField Is Nothing Then
                        Else
                            If clsField.Coded = True Then
                                clsValueList = clsField.ValueList
                                '  This is a codes field, therefore turn the value on
                                If clsValueList Is Nothing Then
                                    ' No code rows were loaded, so there is no value to turn on.
                                ElseIf clsField.MultiSelect = False Then
                                    clsValue = clsValueList.FindNode(sCode)
                                    If clsValue Is Nothing Then
                                    Else
                                        clsValue.Value = "ON"
                                        clsValue.OriginalValue = "ON"
                                    End If
                                Else
                                    lReturn = FillValueList(sCode, clsValueList)
                                End If
                            Else
                                clsValueList = clsField.ValueList
                                If clsValueList Is Nothing Then
                                    clsValueList = New clsValueList
                                    clsField.ValueList = clsValueList
                                End If
                                clsNode = clsValueList.Head
                                If clsNode Is Nothing Then
                                    clsValue = New clsValue
                                    clsValueList.AddNode(clsValue)
                                Else
                                    clsValue = clsNode.DataItem
                                End If
                                clsValue.Code = "VALXXX"
                                clsValue.Value = sCode
                            End If
                        End If
                    End If
                Next lColIndex
            End If
        End If
        RetrieveEx = 0

ProcError:
    End Function
    ''' <summary>
    ''' Same steps and rules as Retrieve, against TableName plus "RetDeleted".
    ''' </summary>
    Public Function RetrieveDeleted(ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Long) As Integer

        Const sFunctionName As String = "RetrieveDeleted"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lUBColumns As Long
        Dim lColIndex As Long
        Dim lReturn As Integer
        Dim sCode As String
        Dim clsFieldList As clsFieldList
        Dim clsField As clsField
        Dim clsValueList As clsValueList
        Dim clsValue As clsValue
        Dim clsNode As clsNode

        RetrieveDeleted = 1

        ClearRecord()

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 1, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 2, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure(m_sTableName & "RetDeleted", True, False, 3, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        Columns = clsCommDBXML.Columns()
        Data = clsCommDBXML.Data()
        NumRows = clsCommDBXML.NumRows()

        lUBColumns = UBound(Columns)

        If NumRows > 1 Then '  this shouldn't happen
            m_sLastError = "Returned more than 1 row"
            GoTo ProcError
        End If

        If NumRows = 1 And Not m_oRecord Is Nothing Then

            clsFieldList = m_oRecord.Head
            If Not clsFieldList Is Nothing Then
                For lColIndex = 0 To lUBColumns - 1
                    sCode = Data(lColIndex)
                    If sCode <> "" Then
                        clsField = clsFieldList.FindNode(Columns(lColIndex))
                        If clsField Is Nothing Then
                        Else
                            If clsField.Coded = True Then
                                clsValueList = clsField.ValueList
                                '  This is a codes field, therefore turn the value on
                                If clsValueList Is Nothing Then
                                    ' No code rows were loaded, so there is no value to turn on.
                                ElseIf clsField.MultiSelect = False Then
                                    clsValue = clsValueList.FindNode(sCode)
                                    If clsValue Is Nothing Then
                                    Else
                                        clsValue.Value = "ON"
                                        clsValue.OriginalValue = "ON"
                                    End If
                                Else
                                    lReturn = FillValueList(sCode, clsValueList)
                                End If
                            Else
                                clsValueList = clsField.ValueList
                                If clsValueList Is Nothing Then
                                    clsValueList = New clsValueList
                                    clsField.ValueList = clsValueList
                                End If
                                clsNode = clsValueList.Head
                                If clsNode Is Nothing Then
                                    clsValue = New clsValue
                                    clsValueList.AddNode(clsValue)
                                Else
                                    clsValue = clsNode.DataItem
                                End If
                                clsValue.Code = "VALXXX"
                                clsValue.Value = sCode
                            End If
                        End If
                    End If
                Next lColIndex
            End If
        End If
        RetrieveDeleted = 0

ProcError:
    End Function

    ''' <summary>
    ''' Marks the multi-select codes stored under FI_ID. Every value in the list gets this FI_ID,
    ''' and then each code returned by FieldInstanceCodesRetrieveAll that exists in the list is set
    ''' to "ON" in both Value and OriginalValue. It returns 0 on success, including when no codes
    ''' come back, and 1 with LastError set when the call fails or the Code column is missing.
    ''' </summary>
    Private Function FillValueList(ByRef FI_ID As String, ByRef ValueList As clsValueList) As Integer

        Const sFunctionName As String = "FillValueList"

        '  Fill in the FI_ID for all values

        Dim lRowIndex As Long
        Dim clsValue As clsValue
        Dim clsNode As clsNode

        FillValueList = 1

        ' The FI_ID is stamped before the query, so even a failed query leaves every value
        ' carrying it. InsertAndUpdate later sends the first value's FI_ID for this field.
        clsNode = ValueList.Head
        Do While Not clsNode Is Nothing
            clsValue = clsNode.DataItem
            clsValue.FI_ID = FI_ID
            clsNode = clsNode.NextNode
        Loop

        '  Now turn on the values whose codes are held for the FI_ID

        Dim sCode As String
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer
        Dim ColCollection As Collection
        Dim lNumColumns As Long
        Dim lCode_Index As Long

        ColCollection = New Collection

        ' Parameters start at 0 here, as for the other result-set reads.
        clsCommParam = New clsCommDBParam("FI_ID", 0, False, FI_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("FieldInstanceCodesRetrieveAll", True, False, 1, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        ' No stored codes means nothing to turn on, and the result is still success.
        If clsCommDBXML.NumRows <= 0 Then
            GoTo CheckForMoreValues
        End If

        lNumColumns = UBound(clsCommDBXML.Columns)

        ' Same FindIndex convention as in Init: 0 means missing, otherwise the zero-based position
        ' is the result minus 1.
        lCode_Index = FindIndex(clsCommDBXML.Columns(), "Code")
        If lCode_Index = 0 Then
            m_sLastError = "Cannot find code column in field code list"
            GoTo ProcError
        End If
        lCode_Index = lCode_Index - 1

        ' Row r's Code cell is at r times the column count plus the Code position. For example,
        ' with 4 columns and Code at 1, row 2 reads Data(9). Codes the list does not hold are
        ' ignored.
        For lRowIndex = 0 To clsCommDBXML.NumRows - 1
            sCode = clsCommDBXML.Data(lRowIndex * lNumColumns + lCode_Index)
            clsValue = ValueList.FindNode(sCode)
            If clsValue Is Nothing Then
            Else
                clsValue.Value = "ON"
                clsValue.OriginalValue = "ON"
            End If
        Next
CheckForMoreValues:


' Both the loop end and the no-rows case fall through to here and report success.
ProcExit:
        FillValueList = 0

' Failure exits arrive here with the result still 1 and LastError already set.
ProcError:
    End Function


    ''' <summary>
    ''' Returns every row under m_sParent_R_ID from TableName plus "RetParent" straight to the
    ''' caller. Unlike Retrieve, it neither clears nor fills the record.
    ''' </summary>
    Public Function RetrieveAll(ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Long) As Integer

        Const sFunctionName As String = "RetrieveAll"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lUBColumns As Long
        Dim lReturn As Integer

        RetrieveAll = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ' An empty parent id fails before any call is made.
        If m_sParent_R_ID = "" Then
            m_sLastError = "Parent R_ID has not been defined"
            GoTo ProcError
        End If


        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 1, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        ' Three input parameters, numbered 0 to 2, matching the count of 3 passed below.
        clsCommParam = New clsCommDBParam("Parent_R_ID", 2, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure(m_sTableName & "RetParent", True, False, 3, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        ' All rows are returned as one flat array in row order, with Columns giving the names and
        ' NumRows the row count.
        Columns = clsCommDBXML.Columns()
        Data = clsCommDBXML.Data()
        NumRows = clsCommDBXML.NumRows()

        lUBColumns = UBound(Columns)

        RetrieveAll = 0

ProcError:
    End Function
    ''' <summary>
    ''' Same as RetrieveAll, but runs TableName plus "RetParentEx".
    ''' </summary>
    Public Function RetrieveAllEx(ByRef Columns() As String, ByRef Data() As String, ByRef NumRows As Long) As Integer

        Const sFunctionName As String = "RetrieveAllEx"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lUBColumns As Long
        Dim lReturn As Integer

        RetrieveAllEx = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        If m_sParent_R_ID = "" Then
            m_sLastError = "Parent R_ID has not been defined"
            GoTo ProcError
        End If


        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 0, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 1, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Parent_R_ID", 2, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure(m_sTableName & "RetParentEx", True, False, 3, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        Columns = clsCommDBXML.Columns()
        Data = clsCommDBXML.Data()
        NumRows = clsCommDBXML.NumRows()

        lUBColumns = UBound(Columns)

        RetrieveAllEx = 0

ProcError:
    End Function

    ''' <summary>
    ''' Resets Value and OriginalValue of every value of every field to "" but keeps the fields and
    ''' their code nodes, so definitions loaded by Init survive. Because both values become equal,
    ''' InsertAndUpdate sees no pending multi-select changes until new values are set.
    ''' </summary>
    Public Function ClearRecord() As Integer

        Const sFunctionName As String = "ClearRecord"

        Dim clsFieldList As clsFieldList
        Dim clsField As clsField
        Dim clsNode As clsNode
        Dim clsValueNode As clsNode
        Dim clsValue As clsValue
        Dim clsValueList As clsValueList

        ClearRecord = 1

        ' Fails before Init. The Retrieve methods call this first and then make the same check
        ' themselves.
        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ' A missing record or field list counts as already clear and returns 0.
        If m_oRecord Is Nothing Then
            ClearRecord = 0
            GoTo ProcExit
        End If

        clsFieldList = m_oRecord.Head
        If clsFieldList Is Nothing Then
            ClearRecord = 0
            GoTo ProcExit
        End If

        ' Walks the field nodes and, for each field with a ValueList, every value node. Fields
        ' with no list are skipped.
        clsNode = clsFieldList.Head
        Do While Not clsNode Is Nothing
            clsField = clsNode.DataItem
            clsValueList = clsField.ValueList
            If Not clsValueList Is Nothing Then
                clsValueNode = clsValueList.Head
                Do While Not clsValueNode Is Nothing
                    clsValue = clsValueNode.DataItem
                    ' Clearing OriginalValue as well means a code that was on before the clear is
                    ' not seen as removed on the next InsertAndUpdate.
                    clsValue.Value = ""
                    clsValue.OriginalValue = ""
                    clsValueNode = clsValueNode.NextNode
                Loop
            End If
            clsNode = clsNode.NextNode
        Loop

        ClearRecord = 0

ProcExit:
' Both labels sit together, so every exit leaves whatever result was last assigned.
ProcError:
    End Function
    ''' <summary>
    ''' ClearCodes, ClearAllCodes and ClearAllFields pass straight to m_oRecord without the inited
    ''' check used by the database methods.
    ''' </summary>
    Public Sub ClearCodes(ByRef Tag As String)

        m_oRecord.ClearCodes(Tag)

    End Sub
    Public Sub ClearAllCodes()

        m_oRecord.ClearAllCodes()

    End Sub
    Public Sub ClearAllFields()

        m_oRecord.ClearAllFields()

    End Sub
    ''' <summary>
    ''' Runs the optional PreFillProc with the current location, user, the three R_ID values,
    ''' workstation and D_ID. It does nothing to the record and reads nothing back.
    ''' </summary>
    Public Function PreFill() As Integer

        Const sFunctionName As String = "PreFill"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        PreFill = 1

        ' Runtime errors go to ProcError, which builds a message with the error number and text.
        ' The call itself does not need Init, although only Init fills m_sPreFillProc.
        On Error GoTo ProcError

        ' An empty procedure name means there is nothing to run, and the result is success.
        If m_sPreFillProc = "" Then
            PreFill = 0
            GoTo ProcExit
        End If

        ColCollection = New Collection

        ' Seven parameters numbered 1 to 7; the count passed below must match the highest
        ' position.
        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("TopR_IDStr", 3, False, m_sTop_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("ParentR_IDStr", 4, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_IDStr", 5, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Workstation_L_IDStr", 6, False, m_sWorkstation_L_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 7, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' The procedure name comes from the database row, not from a table-name suffix.
            lReturn = .ExecuteProcedure(m_sPreFillProc, False, True, 7, ColCollection)
        End With
        ' ProcExit only exits, so the result stays 1 here.
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        PreFill = 0

ProcExit:
        Exit Function

' Reached only through On Error; the result stays 1.
ProcError:
        m_sLastError = "Error (Prefill): " & CStr(Err.Number) & " - " & Err.Description
    End Function
    ''' <summary>
    ''' Mirror of PreFill for PostFillProc: same seven parameters and the same rules for an empty
    ''' name, failure and runtime errors.
    ''' </summary>
    Public Function PostFill() As Integer

        Const sFunctionName As String = "PostFill"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        PostFill = 1

        On Error GoTo ProcError

        If m_sPostFillProc = "" Then
            PostFill = 0
            GoTo ProcExit
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("TopR_IDStr", 3, False, m_sTop_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("ParentR_IDStr", 4, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_IDStr", 5, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Workstation_L_IDStr", 6, False, m_sWorkstation_L_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 7, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure(m_sPostFillProc, False, True, 7, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        PostFill = 0

ProcExit:
        Exit Function

ProcError:
        m_sLastError = "Error (Postfill): " & CStr(Err.Number) & " - " & Err.Description
    End Function

    Public Function CheckRec(ByRef OK As Integer, ByRef Message As String) As Integer

        Const sFunctionName As String = "CheckRecord"

        '-------------------------------------------------------------------------------
        '  This procedure will return, for a given database, if a record can be posted
        '-------------------------------------------------------------------------------

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer
        Dim sPos As String

        ' A breadcrumb for the error message. "*" means the failure came before or during the
        ' call, and p1a to p2b name the output read that failed.
        sPos = "*"

        ' OK starts at 1 and Message at "", and they keep those values when no CheckRecProc is set
        ' or when the call fails, so callers see OK = 1 in those cases.
        OK = 1
        Message = ""

        CheckRec = 1

        On Error GoTo ProcError

        ' With no check procedure the record passes and the method returns 0.
        If m_sCheckRecProc = "" Then
            CheckRec = 0
            GoTo ProcExit
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("TopR_IDStr", 3, False, m_sTop_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("ParentR_IDStr", 4, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_IDStr", 5, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Workstation_L_IDStr", 6, False, m_sWorkstation_L_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 7, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)

        ' OK and Message take positions 8 and 9 after the usual seven inputs. The trailing True
        ' marks them as values read back afterwards with GetParameter.
        clsCommParam = New clsCommDBParam("OK", 8, False, "0", vbNullString, True)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Message", 9, False, "", vbNullString, True)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' Nine parameters in all, so the count is 9.
            lReturn = .ExecuteProcedure(m_sCheckRecProc, False, True, 9, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcExit
        End If

        sPos = "p1a"
        ' Reads position 8 into the shared clsCommParam variable. The value is converted
        ' implicitly to Integer, so text that cannot convert raises and is reported with position
        ' p1b.
        clsCommDBXML.GetParameter(8, clsCommParam)
        sPos = "p1b"
        OK = clsCommParam.Value
        sPos = "p2a"
        clsCommDBXML.GetParameter(9, clsCommParam)
        sPos = "p2b"
        ' Message goes through ToString, so a null value here raises and is reported at p2b.
        Message = clsCommParam.Value.ToString()
        CheckRec = 0

ProcExit:
        Exit Function

' The message includes the breadcrumb, for example "Error (CheckRec - p1b): ...", naming the step
' that failed.
ProcError:
        m_sLastError = "Error (CheckRec - " & sPos & "): " & CStr(Err.Number) & " - " & Err.Description
    End Function

    ''' <summary>
    ''' Writes the record through TableName plus "InsUpd" and keeps the R_ID it returns. It then
    ''' copies returned image values and multi-select FI_IDs into the record and sends one delete or
    ''' insert call for each multi-select code whose on/off state changed. Any failed call stops the
    ''' method with 1 and LastError set, and steps already done are not undone.
    ''' </summary>
    Public Function InsertAndUpdate() As Integer

        Const sFunctionName As String = "InsertAndUpdate"

        '  First insert the record
        '  Then update any multiselect codes

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer
        Dim bFound As Boolean
        Dim clsFieldList As clsFieldList
        Dim clsNode As clsNode
        Dim clsValueNode As clsNode
        Dim clsField As clsField
        Dim clsValueList As clsValueList
        Dim clsValue As clsValue


        InsertAndUpdate = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        ' Fields are sent only when some field has a position above 0. Otherwise the procedure
        ' gets just the fixed trailing parameters.
        If m_iMaxInsUpdPos > 0 Then
            clsFieldList = m_oRecord.Head
            clsNode = clsFieldList.Head
            Do While Not clsNode Is Nothing
                ' Cleared for every node, so a field whose position is 0 adds nothing.
                clsCommParam = Nothing
                clsField = clsNode.DataItem
                ' Each sent field goes at its own InsUpdProcPosition, using ColumnName as the
                ' parameter name.
                If clsField.InsUpdProcPosition > 0 Then
                    clsValueList = clsField.ValueList
                    ' A field with no ValueList, or an empty one, is sent as "".
                    If clsValueList Is Nothing Then
                        clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, "", vbNullString)
                    Else
                        clsValueNode = clsValueList.Head
                        If clsValueNode Is Nothing Then
                            clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, "", vbNullString)
                        ElseIf clsField.Coded = True Then
                            ' A multi-select field sends the FI_ID of its first value.
                            ' FillValueList or a previous InsertAndUpdate puts the same FI_ID on
                            ' every value of the list.
                            If clsField.MultiSelect = True Then
                                clsValue = clsValueNode.DataItem
                                clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, clsValue.FI_ID, vbNullString)
                            Else
                                '  Find the one that's 'on'
                                bFound = False
                                ' A single-select field sends the C_ID of the first value that is
                                ' "ON". With no value on, the existing fallback sends "".
                                Do Until bFound = True Or clsValueNode Is Nothing
                                    clsValue = clsValueNode.DataItem
                                    If clsValue.Value = "ON" Then
                                        clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, clsValue.C_ID, vbNullString)
                                        bFound = True
                                    End If
                                    clsValueNode = clsValueNode.NextNode
                                Loop
                                '  If there is nothing 'on', then set the value to ""
                                If bFound = False Then
                                    clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, "", vbNullString)
                                End If
                            End If
                        Else
                            ' A plain field sends the Value of its first node, where Retrieve and
                            ' the setters keep it.
                            clsValue = clsValueNode.DataItem
                            clsCommParam = New clsCommDBParam(clsField.ColumnName, clsField.InsUpdProcPosition, False, clsValue.Value, vbNullString)
                        End If
                    End If

                    ' Image and MultiSelectList parameters are marked as output so their returned
                    ' values can be read back after the call.
                    If clsField.FieldTypeCode = "Image" Or clsField.FieldTypeCode = "MultiSelectList" Then
                        clsCommParam.IsOutParameter = True
                    End If

                    If Not clsCommParam Is Nothing Then
                        ColCollection.Add(clsCommParam)
                    End If
                End If
                clsNode = clsNode.NextNode
            Loop

        End If

        '  Add the LocationCode
        clsCommParam = New clsCommDBParam("LocationCode", m_iMaxInsUpdPos + 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommParam = New clsCommDBParam("UserName", m_iMaxInsUpdPos + 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)

        ' With a parent, the fixed parameters take max+1 to max+5, with R_IDStr last and returned.
        ' Without one, R_IDStr is at max+3. For example, with m_iMaxInsUpdPos = 6 a child sends 11
        ' parameters and reads R_ID from 11, and a top-level record sends 9 and reads from 9.
        If m_sParent_R_ID <> "" Then

            clsCommParam = New clsCommDBParam("TopR_IDStr", m_iMaxInsUpdPos + 3, False, m_sTop_R_ID, vbNullString)
            ColCollection.Add(clsCommParam)
            clsCommParam = New clsCommDBParam("ParentR_IDStr", m_iMaxInsUpdPos + 4, False, m_sParent_R_ID, vbNullString)
            ColCollection.Add(clsCommParam)
            ' R_IDStr is sent with the current R_ID and marked for reading back, so the procedure
            ' can return a new id for a new record.
            clsCommParam = New clsCommDBParam("R_IDStr", m_iMaxInsUpdPos + 5, False, m_sR_ID, vbNullString, True)
            ColCollection.Add(clsCommParam)

        Else

            clsCommParam = New clsCommDBParam("R_IDStr", m_iMaxInsUpdPos + 3, False, m_sR_ID, vbNullString, True)
            ColCollection.Add(clsCommParam)

        End If


        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' The count passed must equal the highest position used, which is why it follows the
            ' same parent test as the parameters.
            If m_sParent_R_ID <> "" Then
                lReturn = .ExecuteProcedure(m_sTableName & "InsUpd", False, True, m_iMaxInsUpdPos + 5, ColCollection)
            Else
                lReturn = .ExecuteProcedure(m_sTableName & "InsUpd", False, True, m_iMaxInsUpdPos + 3, ColCollection)
            End If
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If


        '  Retrieve the R_ID
        If m_sParent_R_ID <> "" Then
            ' Overwrites m_sR_ID, so later calls such as Retrieve, Delete and the multi-select
            ' insert below act on the returned id.
            clsCommDBXML.GetParameter(m_iMaxInsUpdPos + 5, clsCommParam)
            m_sR_ID = clsCommParam.Value
        Else
            clsCommDBXML.GetParameter(m_iMaxInsUpdPos + 3, clsCommParam)
            m_sR_ID = clsCommParam.Value
            ' A record without a parent is its own top, so Top_R_ID follows the new R_ID.
            m_sTop_R_ID = m_sR_ID
        End If


        '-----------------------------------------------------------------------
        '   If an image was added, the FI_ID will now be in the Value
        '-----------------------------------------------------------------------
        Dim sFI_ID As String

        ' Runs before the multi-select updates because those updates replace clsCommDBXML. Every
        ' read of the InsUpd output parameters has to happen here first.
        If m_iMaxInsUpdPos > 0 Then
            clsFieldList = m_oRecord.Head
            clsNode = clsFieldList.Head
            Do While Not clsNode Is Nothing
                clsField = clsNode.DataItem
                clsValueList = clsField.ValueList
                ' For an image field the returned value of its parameter replaces the first
                ' value's Value. The list and node are created when missing, and the node is
                ' tagged VALXXX like other plain values.
                If clsField.InsUpdProcPosition > 0 And clsField.FieldTypeCode = "Image" Then
                    If clsValueList Is Nothing Then
                        clsValueList = New clsValueList
                        clsValue = New clsValue
                        clsValueList.AddNode(clsValue)
                        clsField.ValueList = clsValueList
                    End If
                    clsValueNode = clsValueList.Head
                    clsValue = clsValueNode.DataItem
                    clsValue.Code = "VALXXX"
                    clsCommDBXML.GetParameter(clsField.InsUpdProcPosition, clsCommParam)
                    clsValue.Value = clsCommParam.Value
                ElseIf clsField.InsUpdProcPosition > 0 And clsField.FieldTypeCode = "MultiSelectList" And Not clsValueList Is Nothing Then
                    clsCommDBXML.GetParameter(clsField.InsUpdProcPosition, clsCommParam)
                    sFI_ID = clsCommParam.Value
                    clsValueNode = clsValueList.Head
                    Do While Not clsValueNode Is Nothing
                        clsValue = clsValueNode.DataItem
                        clsValue.FI_ID = sFI_ID
                        clsValueNode = clsValueNode.NextNode
                    Loop
                End If
                clsNode = clsNode.NextNode
            Loop
        End If
        '-----------------------------------------------------------------------

        '-----------------------------------------------------------------------
        '   Do multiselect updates
        '-----------------------------------------------------------------------

        If m_iMaxInsUpdPos > 0 Then
            clsFieldList = m_oRecord.Head
            clsNode = clsFieldList.Head
            Do While Not clsNode Is Nothing
                clsField = clsNode.DataItem
                clsValueList = clsField.ValueList
                ' Compares each multi-select value's OriginalValue with its Value. Only values
                ' that differ cause a call, so running InsertAndUpdate twice sends each change
                ' once.
                If clsField.InsUpdProcPosition > 0 And clsField.FieldTypeCode = "MultiSelectList" And Not clsValueList Is Nothing Then
                    clsValueNode = clsValueList.Head
                    Do While Not clsValueNode Is Nothing
                        Dim sOldValue As String
                        Dim sNewValue As String
                        clsValue = clsValueNode.DataItem
                        sOldValue = clsValue.OriginalValue
                        sNewValue = clsValue.Value
                        If sOldValue <> sNewValue Then
                            ' A value that was "ON" and now differs is removed with
                            ' FieldInstCodesDelByFI_ID_C_ID, using four parameters numbered 1 to
                            ' 4.
                            If sOldValue = "ON" Then
                                ColCollection = New Collection
                                clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("FI_ID", 3, False, clsValue.FI_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("C_ID", 4, False, clsValue.C_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommDBXML = New clsMUGPDACommXML
                                With clsCommDBXML
                                    .CommURL = m_sCommURL
                                    .SQLServer = m_sSQLServer
                                    .DSN = m_sDSN
                                    .DBUserName = m_sDBUserName
                                    .DBPassword = m_sDBPassword
                                    lReturn = .ExecuteProcedure("FieldInstCodesDelByFI_ID_C_ID", False, True, 4, ColCollection)
                                End With
                                If lReturn <> 0 Then
                                    m_sLastError = clsCommDBXML.LastError
                                    GoTo ProcError
                                End If
                            ElseIf sNewValue = "ON" Then
                                ColCollection = New Collection
                                clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("FI_ID", 3, False, clsValue.FI_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("C_ID", 4, False, clsValue.C_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("D_ID", 5, False, m_sD_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("R_ID", 6, False, m_sR_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("F_ID", 7, False, clsField.F_ID, vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommParam = New clsCommDBParam("FIC_ID", 8, False, "", vbNullString)
                                ColCollection.Add(clsCommParam)
                                clsCommDBXML = New clsMUGPDACommXML
                                With clsCommDBXML
                                    .CommURL = m_sCommURL
                                    .SQLServer = m_sSQLServer
                                    .DSN = m_sDSN
                                    .DBUserName = m_sDBUserName
                                    .DBPassword = m_sDBPassword
                                    lReturn = .ExecuteProcedure("FieldInstanceCodesInsert", False, True, 8, ColCollection)
                                End With
                                If lReturn <> 0 Then
                                    m_sLastError = clsCommDBXML.LastError
                                    GoTo ProcError
                                End If
                            End If
                            ' Syncing OriginalValue after each successful call means a failure
                            ' part-way leaves the earlier changes marked as saved, and a retry
                            ' sends only the rest. A change between two values neither of which is
                            ' "ON" makes no call but is still synced.
                            clsValue.OriginalValue = clsValue.Value
                        End If
                        clsValueNode = clsValueNode.NextNode
                    Loop
                End If
                clsNode = clsNode.NextNode
            Loop
        End If
        '-----------------------------------------------------------------------

        InsertAndUpdate = 0

ProcError:
    End Function

    ''' <summary>
    ''' Finds the first required field, in record order among fields with InsUpdProcPosition above
    ''' 0, that has no value. Its Prompt goes into FieldRequired and RequiredNotFilled is set to 1.
    ''' The method returns 0 whether or not such a field is found, and 1 only when Init has not run.
    ''' FieldRequired is left untouched when every required field is filled.
    ''' </summary>
    Public Function CheckRequiredFields(ByRef FieldRequired As String, ByRef RequiredNotFilled As Integer) As Integer

        Const sFunctionName As String = "CheckRequiredFields"

        Dim clsFieldList As clsFieldList
        Dim clsNode As clsNode
        Dim clsValueNode As clsNode
        Dim clsField As clsField
        Dim clsValueList As clsValueList
        Dim clsValue As clsValue
        Dim bFound As Boolean

        CheckRequiredFields = 1
        RequiredNotFilled = 0

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If


        ' Fields at position 0 are never checked, matching the set InsertAndUpdate sends. When no
        ' field has a position, everything passes.
        If m_iMaxInsUpdPos > 0 Then
            clsFieldList = m_oRecord.Head
            clsNode = clsFieldList.Head
            Do While Not clsNode Is Nothing
                clsField = clsNode.DataItem
                If clsField.InsUpdProcPosition > 0 Then
                    clsValueList = clsField.ValueList
                    ' Required must be exactly 1 to count. A field with no list, or an empty list,
                    ' is unfilled.
                    If clsValueList Is Nothing Then
                        If clsField.Required = 1 Then
                            FieldRequired = clsField.Prompt
                            RequiredNotFilled = 1
                            CheckRequiredFields = 0
                            GoTo ProcExit
                        End If
                    Else
                        clsValueNode = clsValueList.Head
                        If clsValueNode Is Nothing Then
                            If clsField.Required = 1 Then
                                FieldRequired = clsField.Prompt
                                RequiredNotFilled = 1
                                CheckRequiredFields = 0
                                GoTo ProcExit
                            End If
                        ElseIf clsField.Coded = True Then
                            '  Find the one that's 'on'
                            bFound = False
                            ' A coded field, single or multi-select, counts as filled when any of
                            ' its values is "ON".
                            Do Until bFound = True Or clsValueNode Is Nothing
                                clsValue = clsValueNode.DataItem
                                If clsValue.Value = "ON" Then
                                    bFound = True
                                End If
                                clsValueNode = clsValueNode.NextNode
                            Loop
                            If bFound = False Then
                                If clsField.Required = 1 Then
                                    FieldRequired = clsField.Prompt
                                    RequiredNotFilled = 1
                                    CheckRequiredFields = 0
                                    GoTo ProcExit
                                End If
                            End If
                        Else
                            ' A plain field is unfilled when its first node's Value is "". For
                            ' example, a required text field whose value was never set stops the
                            ' check here.
                            clsValue = clsValueNode.DataItem
                            If clsValue.Value = "" Then
                                If clsField.Required = 1 Then
                                    FieldRequired = clsField.Prompt
                                    RequiredNotFilled = 1
                                    CheckRequiredFields = 0
                                    GoTo ProcExit
                                End If
                            End If
                        End If
                    End If
                End If
                clsNode = clsNode.NextNode
            Loop
        End If
        ' Reached only after every checked field passes, leaving RequiredNotFilled at 0.
        CheckRequiredFields = 0

ProcExit:
ProcError:
    End Function

    ''' <summary>
    ''' Marks the current R_ID deleted through DatabasesDeleteRec with Deleted = "1". It needs Init
    ''' and a non-empty R_ID and does not touch the record in memory.
    ''' </summary>
    Public Function Delete() As Integer

        Const sFunctionName As String = "Delete"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        Delete = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        If m_sR_ID = "" Then
            m_sLastError = "R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 4, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        ' Five parameters numbered 1 to 5, matching the count passed below.
        clsCommParam = New clsCommDBParam("Deleted", 5, False, CStr(1), vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesDeleteRec", False, True, 5, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        Delete = 0

ProcError:
    End Function

    ''' <summary>
    ''' Same as Delete, but for every row under m_sParent_R_ID through DatabasesDeleteRecByParent;
    ''' an empty parent id fails before any call.
    ''' </summary>
    Public Function DeleteByParent() As Integer

        Const sFunctionName As String = "DeleteByParent"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        DeleteByParent = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        If m_sParent_R_ID = "" Then
            m_sLastError = "Parent_R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Parent_R_ID", 4, False, m_sParent_R_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Deleted", 5, False, CStr(1), vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesDeleteRecByParent", False, True, 5, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        DeleteByParent = 0

ProcError:
    End Function


    ''' <summary>
    ''' Sends Deleted = "0" to DatabasesUnDeleteRec for the current R_ID. Unlike Delete, it checks
    ''' only that R_ID is set and does not require Init.
    ''' </summary>
    Public Function UnDelete() As Integer

        Const sFunctionName As String = "UnDelete"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        UnDelete = 1

        If m_sR_ID = "" Then
            m_sLastError = "R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 4, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("Deleted", 5, False, CStr(0), vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesUnDeleteRec", False, True, 5, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        UnDelete = 0

ProcError:
    End Function

    ''' <summary>
    ''' Calls DatabasesExpungeRec with four parameters for the current R_ID. It requires only a
    ''' non-empty R_ID, not Init.
    ''' </summary>
    Public Function Expunge() As Integer

        Const sFunctionName As String = "Expunge"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        Expunge = 1

        If m_sR_ID = "" Then
            m_sLastError = "R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 4, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesExpungeRec", False, True, 4, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        Expunge = 0

ProcError:
    End Function
    ''' <summary>
    ''' Calls the same DatabasesExpungeRec as Expunge but adds ExpungeCode at position 5 and passes
    ''' a count of 5. The code is passed through as given.
    ''' </summary>
    Public Function ExpungeEX(ByRef ExpungeCode As String) As Integer

        Const sFunctionName As String = "ExpungeEx"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        ExpungeEX = 1

        If m_sR_ID = "" Then
            m_sLastError = "R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 4, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("ExpungeCode", 5, False, ExpungeCode, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesExpungeRec", False, True, 5, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        ExpungeEX = 0

ProcError:
    End Function

    ''' <summary>
    ''' Calls DatabasesUnverifyRec for the current R_ID with four parameters. Like the other
    ''' row-level calls without a guard, it needs only R_ID, not Init.
    ''' </summary>
    Public Function UnVerify() As Integer

        Const sFunctionName As String = "UnVerify"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer

        UnVerify = 1

        If m_sR_ID = "" Then
            m_sLastError = "R_ID has not been defined"
            GoTo ProcError
        End If

        ColCollection = New Collection

        clsCommParam = New clsCommDBParam("LocationCode", 1, False, m_sSite, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("UserName", 2, False, m_sUserName, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("D_ID", 3, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 4, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesUnverifyRec", False, True, 4, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        UnVerify = 0

ProcError:
    End Function

    '--------------------------------------------------------------------------------------------
    ' Retrieve R_ID for a given Databases.State
    '--------------------------------------------------------------------------------------------
    Public Function RetrieveByState(ByVal CurrentState As Long, ByRef NewState As Long, ByRef R_ID As String) As Integer

        Const sFunctionName As String = "RetrieveByState"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer
        Dim sNewState As String

        RetrieveByState = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        ' CurrentState goes in as text at position 1. NewState and R_ID at 2 and 3 are sent empty
        ' and marked for reading back.
        clsCommParam = New clsCommDBParam("CurrentState", 1, False, CStr(CurrentState), vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("NewState", 2, False, "", vbNullString, True)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 3, False, "", vbNullString, True)
        ColCollection.Add(clsCommParam)
        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            ' The procedure is TableName plus "RetByState", so Init has to have set the table
            ' name, which the inited check makes sure of.
            lReturn = .ExecuteProcedure(m_sTableName & "RetByState", False, True, 3, ColCollection)
        End With

        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        ' The returned NewState is converted only when IsNumeric accepts it; anything else,
        ' including "", gives 0. For example, "3" gives 3.
        clsCommDBXML.GetParameter(2, clsCommParam)
        sNewState = clsCommParam.Value
        If IsNumeric(sNewState) = True Then
            NewState = CLng(sNewState)
        Else
            NewState = 0
        End If

        ' The returned id goes into the ByRef R_ID argument only. m_sR_ID and the record are left
        ' unchanged.
        clsCommDBXML.GetParameter(3, clsCommParam)
        R_ID = clsCommParam.Value

        RetrieveByState = 0

ProcError:
    End Function

    '--------------------------------------------------------------------------------------------
    ' Retrieve State for current R_ID
    '--------------------------------------------------------------------------------------------
    Public Function RetrieveState(ByRef State As Long) As Integer

        Const sFunctionName As String = "RetrieveState"

        Dim ColCollection As Collection
        Dim clsCommParam As clsCommDBParam
        Dim clsCommDBXML As clsMUGPDACommXML
        Dim lReturn As Integer
        Dim lUBColumns As Long

        RetrieveState = 1

        If Not m_bInited Then
            m_sLastError = "DranoBex was not inited"
            GoTo ProcError
        End If

        ColCollection = New Collection

        ' D_ID and R_ID at positions 0 and 1, as for the other result-set reads, with a count of
        ' 2.
        clsCommParam = New clsCommDBParam("D_ID", 0, False, m_sD_ID, vbNullString)
        ColCollection.Add(clsCommParam)
        clsCommParam = New clsCommDBParam("R_ID", 1, False, m_sR_ID, vbNullString)
        ColCollection.Add(clsCommParam)

        clsCommDBXML = New clsMUGPDACommXML

        With clsCommDBXML
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            lReturn = .ExecuteProcedure("DatabasesStateRetrieve", True, False, 2, ColCollection)
        End With
        If lReturn <> 0 Then
            m_sLastError = clsCommDBXML.LastError
            GoTo ProcError
        End If

        '  Should only return one row
        If clsCommDBXML.NumRows <> 1 Then
            m_sLastError = "State could not be retrieved for R_ID (wrong number of rows retrieved - " & _
                clsCommDBXML.NumRows & ")."
            GoTo ProcError
        End If

        '  Should only return 1 column
        lUBColumns = UBound(clsCommDBXML.Columns())
        ' The code treats UBound of the column array as the column count, so 1 means the single
        ' state column expected here.
        If lUBColumns <> 1 Then
            m_sLastError = "State could not be retrieved for R_ID (wrong number of columns retrieved - " & lUBColumns & ")."
            GoTo ProcError
        End If

        ' The lone cell converts implicitly to Long. This method has no On Error handler, so text
        ' that cannot convert raises to the caller instead of returning 1.
        State = clsCommDBXML.Data(0)

        RetrieveState = 0

ProcError:
    End Function

    ''' <summary>
    ''' This and the following methods pass straight to m_oRecord without the inited check, so their
    ''' effect before Init depends on the record as Init has not yet filled it. Values set here are
    ''' what InsertAndUpdate and CheckRequiredFields read.
    ''' </summary>
    Public Sub SetFieldVal(ByRef Tag As String, ByRef Value As String)

        m_oRecord.SetFieldVal(Tag, Value)

    End Sub
    Public Sub GetFieldVal(ByRef Tag As String, ByRef Value As String)

        m_oRecord.GetFieldVal(Tag, Value)

    End Sub
    ''' <summary>
    ''' Turning codes on and off changes the values' Value. InsertAndUpdate compares it with
    ''' OriginalValue to decide which multi-select codes to insert or delete.
    ''' </summary>
    Public Sub SetFieldCodeOn(ByRef Tag As String, ByRef Code As String)

        m_oRecord.SetFieldCodeOn(Tag, Code)

    End Sub
    Public Sub SetFieldCodeOff(ByRef Tag As String, ByRef Code As String)

        m_oRecord.SetFieldCodeOff(Tag, Code)

    End Sub
    Public Function GetFieldCodeOn(ByRef Tag As String, ByRef Code As String) As Boolean

        GetFieldCodeOn = m_oRecord.GetFieldCodeOn(Tag, Code)

    End Function
    Public Function GetNumCodesOn(ByRef Tag As String) As Long

        GetNumCodesOn = m_oRecord.GetNumCodesOn(Tag)

    End Function
    Public Function GetNumCodes(ByRef Tag As String) As Long

        GetNumCodes = m_oRecord.GetNumCodes(Tag)

    End Function
    Public Function GetCodeOn(ByRef Tag As String, ByVal Count As Long) As String

        GetCodeOn = m_oRecord.GetCodeOn(Tag, Count)

    End Function
    Public Function GetCode(ByRef Tag As String, ByVal Count As Long) As String

        GetCode = m_oRecord.GetCode(Tag, Count)

    End Function
    Public Function IsFieldCoded(ByRef Tag As String) As Boolean

        IsFieldCoded = m_oRecord.IsFieldCoded(Tag)

    End Function
    Public Sub GetFieldDatabase(ByRef Tag As String, ByRef Relational_D_ID As String)

        m_oRecord.GetFieldDatabase(Tag, Relational_D_ID)

    End Sub
    ''' <summary>
    ''' The index-based methods that follow address fields through m_oRecord in the order Init
    ''' inserted them.
    ''' </summary>
    Public Function GetNumFields() As Long

        GetNumFields = m_oRecord.GetNumFields()

    End Function
    Public Function GetFieldTag(ByVal Index As Long) As String

        GetFieldTag = m_oRecord.GetFieldTag(Index)

    End Function
    Public Sub GetFieldDatabaseIndex(ByVal Index As Long, ByRef Relational_D_ID As String)

        m_oRecord.GetFieldDatabaseIndex(Index, Relational_D_ID)

    End Sub
    Public Sub SetFieldValIndex(ByVal Index As Long, ByRef Value As String)

        m_oRecord.SetFieldValIndex(Index, Value)

    End Sub
    Public Sub GetFieldValIndex(ByVal Index As Long, ByRef Value As String)

        m_oRecord.GetFieldValIndex(Index, Value)

    End Sub
    Public Sub SetFieldCodeOnIndex(ByVal Index As Long, ByRef Code As String)

        m_oRecord.SetFieldCodeOnIndex(Index, Code)

    End Sub
    Public Sub SetFieldCodeOffIndex(ByVal Index As Long, ByRef Code As String)

        m_oRecord.SetFieldCodeOffIndex(Index, Code)

    End Sub
    Public Function GetFieldCodeOnIndex(ByVal Index As Long, ByRef Code As String) As Boolean

        GetFieldCodeOnIndex = m_oRecord.GetFieldCodeOnIndex(Index, Code)

    End Function
    Public Function GetNumCodesOnIndex(ByVal Index As Long) As Long

        GetNumCodesOnIndex = m_oRecord.GetNumCodesOnIndex(Index)

    End Function
    Public Function GetCodeOnIndex(ByVal Index As Long, ByVal Count As Long) As String

        GetCodeOnIndex = m_oRecord.GetCodeOnIndex(Index, Count)

    End Function
    Public Function IsFieldCodedIndex(ByVal Index As Long) As Boolean

        IsFieldCodedIndex = m_oRecord.IsFieldCodedIndex(Index)

    End Function
    Public Sub GetFieldPrompt(ByRef Tag As String, ByRef Prompt As String)

        m_oRecord.GetFieldPrompt(Tag, Prompt)

    End Sub
    Public Sub GetFieldCT_ID(ByRef Tag As String, ByRef CT_ID As String)

        m_oRecord.GetFieldCT_ID(Tag, CT_ID)

    End Sub
    ''' <summary>
    ''' Returns the field's InsUpdProcPosition, which decides whether and where InsertAndUpdate
    ''' sends it.
    ''' </summary>
    Public Sub GetFieldInsUpd(ByRef Tag As String, ByRef InsUpd As Integer)

        m_oRecord.GetFieldInsUpd(Tag, InsUpd)

    End Sub
    Public Sub GetFieldMaxLen(ByRef Tag As String, ByRef FieldMaxLen As Long)

        m_oRecord.GetFieldMaxLen(Tag, FieldMaxLen)

    End Sub
    Public Sub GetFieldTypeCode(ByRef Tag As String, ByRef FieldTypeCode As String)

        m_oRecord.GetFieldTypeCode(Tag, FieldTypeCode)

    End Sub
    Public Sub GetFieldId(ByRef Tag As String, ByRef F_ID As String)

        m_oRecord.GetFieldId(Tag, F_ID)

    End Sub
    ''' <summary>
    ''' GetCodeId and GetCodeById translate between a code and its C_ID within one field's list. The
    ''' C_ID is what InsertAndUpdate sends for single-select fields.
    ''' </summary>
    Public Sub GetCodeId(ByRef Tag As String, ByRef Code As String, ByRef C_ID As String)

        m_oRecord.GetCodeId(Tag, Code, C_ID)

    End Sub
    Public Sub GetCodeById(ByRef Tag As String, ByRef C_ID As String, ByRef Code As String)

        m_oRecord.GetCodeById(Tag, C_ID, Code)

    End Sub
    Public Function GetFieldTagById(ByRef F_ID As String) As String

        GetFieldTagById = m_oRecord.GetFieldTagById(F_ID)

    End Function
End Class
