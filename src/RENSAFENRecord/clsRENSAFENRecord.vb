''' <summary>
''' A record: its fields in load order (Head, never Nothing) and their values. Coded fields hold
''' codes that are ON or off; uncoded fields hold one text value under the code VALXXX. A Tag or
''' code that is not there makes a getter return "" (0, False) and a setter do nothing. Index and
''' Count start at 1.
''' </summary>
Public Class clsRENSAFENRecord

    ''' <summary>
    ''' Created with the record, so Head never returns Nothing; a record with no fields simply has
    ''' an empty list.
    ''' </summary>
    Private m_oFieldList As New clsFieldList

    Public ReadOnly Property Head() As clsFieldList
        Get
            Head = m_oFieldList
        End Get
    End Property

    ''' <summary>
    ''' Fields are appended at the tail, so load order fixes the 1-based Index that FieldAt and
    ''' every ...Index method use.
    ''' </summary>
    Public Sub InsertField(ByVal oField As clsField)
        m_oFieldList.AddNode(oField)
    End Sub

    ''' <summary>
    ''' Walks from the head counting from 1. An Index of 0, a negative Index or one past the end
    ''' returns Nothing; with three fields, FieldAt(3) is the last and FieldAt(4) is Nothing.
    ''' </summary>
    Private Function FieldAt(ByVal Index As Long) As clsField
        Dim oNode As clsNode = m_oFieldList.Head
        Dim lCount As Long = 1

        Do While Not oNode Is Nothing
            If lCount = Index Then
                Return oNode.DataItem
            End If
            lCount = lCount + 1
            oNode = oNode.NextNode
        Loop
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns Nothing when the Tag is absent, the field has no value list, or the code is not in
    ''' it; every caller reads Nothing as "leave unchanged" or "".
    ''' </summary>
    Private Function FindValue(ByVal Tag As String, ByVal Code As String) As clsValue
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        If oField Is Nothing OrElse oField.ValueList Is Nothing Then
            Return Nothing
        End If
        Return oField.ValueList.FindNode(Code)
    End Function

    ''' <summary>
    ''' The Count-th value of the field, counting all values or only those that are ON.
    ''' </summary>
    Private Function ValueAt(ByVal Tag As String, ByVal Count As Long, ByVal bOnOnly As Boolean) As clsValue
        Dim oField As clsField = m_oFieldList.FindNode(Tag)
        Dim oNode As clsNode
        Dim oValue As clsValue
        Dim lCount As Long = 0

        If oField Is Nothing OrElse oField.ValueList Is Nothing Then
            Return Nothing
        End If
        oNode = oField.ValueList.Head
        Do While Not oNode Is Nothing
            oValue = oNode.DataItem
            ' With bOnOnly False every value counts; with True only values whose Value is exactly
            ' "ON". For values A(ON), B(""), C(ON), ValueAt(tag, 2, True) gives C and ValueAt(tag,
            ' 2, False) gives B. A Count of 0 or less never matches, so the result is Nothing.
            If (Not bOnOnly) Or oValue.Value = "ON" Then
                lCount = lCount + 1
                If lCount = Count Then
                    Return oValue
                End If
            End If
            oNode = oNode.NextNode
        Loop
        Return Nothing
    End Function

    Private Sub ClearValues(ByVal oField As clsField)
        Dim oNode As clsNode

        If oField Is Nothing OrElse oField.ValueList Is Nothing Then
            Exit Sub
        End If
        oNode = oField.ValueList.Head
        Do While Not oNode Is Nothing
            ' Only Value is blanked; Code and C_ID stay, so every code stays listed and can be
            ' switched on again.
            CType(oNode.DataItem, clsValue).Value = ""
            oNode = oNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Turns every code of the field off. OriginalValue stays, so a save sees the change.
    ''' </summary>
    Public Sub ClearCodes(ByVal Tag As String)
        ClearValues(m_oFieldList.FindNode(Tag))
    End Sub

    Public Sub ClearAllCodes()
        Dim oNode As clsNode = m_oFieldList.Head

        Do While Not oNode Is Nothing
            ' Only coded fields are cleared here, so uncoded text survives; ClearAllFields below
            ' also blanks the VALXXX text of uncoded fields.
            If CType(oNode.DataItem, clsField).Coded Then
                ClearValues(oNode.DataItem)
            End If
            oNode = oNode.NextNode
        Loop
    End Sub

    Public Sub ClearAllFields()
        Dim oNode As clsNode = m_oFieldList.Head

        Do While Not oNode Is Nothing
            ClearValues(oNode.DataItem)
            oNode = oNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' An uncoded field takes Value as its text; a coded field gets Value as its only ON code.
    ''' </summary>
    Public Sub SetFieldVal(ByVal Tag As String, ByVal Value As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)
        Dim oValue As clsValue

        If oField Is Nothing Then
            Exit Sub
        End If
        ' For a coded field Value is read as a code: all codes go off, then that one goes on. If
        ' Value is not one of the field's codes, the field is left with no code ON.
        If oField.Coded Then
            ClearValues(oField)
            SetFieldCodeOn(Tag, Value)
            Exit Sub
        End If
        If oField.ValueList Is Nothing Then
            oField.ValueList = New clsValueList
        End If
        ' An uncoded field uses just its head value. The value is created on the first write, and
        ' its Code is set to VALXXX on every write.
        If oField.ValueList.Head Is Nothing Then
            oValue = New clsValue
            oField.ValueList.AddNode(oValue)
        Else
            oValue = oField.ValueList.Head.DataItem
        End If
        oValue.Code = "VALXXX"
        oValue.Value = Value
    End Sub

    ''' <summary>
    ''' The text of an uncoded field, or the first ON code of a coded one.
    ''' </summary>
    Public Sub GetFieldVal(ByVal Tag As String, ByRef Value As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        Value = ""
        If oField Is Nothing OrElse oField.ValueList Is Nothing Then
            Exit Sub
        End If
        If oField.Coded Then
            ' The first ON code in list order, or "" when none is ON.
            Value = GetCodeOn(Tag, 1)
        ElseIf Not oField.ValueList.Head Is Nothing Then
            Value = CType(oField.ValueList.Head.DataItem, clsValue).Value
        End If
    End Sub

    ''' <summary>
    ''' Turns the code ON; for a single-select field the other codes go off.
    ''' </summary>
    Public Sub SetFieldCodeOn(ByVal Tag As String, ByVal Code As String)
        Dim oValue As clsValue = FindValue(Tag, Code)

        If oValue Is Nothing Then
            Exit Sub
        End If
        ' FindValue found a value, so the field exists at this point. For a single-select field
        ' all codes go off first, so through this method it ends with just this code ON.
        If Not m_oFieldList.FindNode(Tag).MultiSelect Then
            ClearCodes(Tag)
        End If
        oValue.Value = "ON"
    End Sub

    Public Sub SetFieldCodeOff(ByVal Tag As String, ByVal Code As String)
        Dim oValue As clsValue = FindValue(Tag, Code)

        If Not oValue Is Nothing Then
            oValue.Value = ""
        End If
    End Sub

    Public Function GetFieldCodeOn(ByVal Tag As String, ByVal Code As String) As Boolean
        Dim oValue As clsValue = FindValue(Tag, Code)

        ' AndAlso keeps Value from being read when no matching code was found.
        GetFieldCodeOn = (Not oValue Is Nothing) AndAlso oValue.Value = "ON"
    End Function

    Public Function GetNumCodesOn(ByVal Tag As String) As Long
        Dim lCount As Long = 0

        ' Each pass runs ValueAt from the head again. The loop stops at the first Count that finds
        ' nothing, so the result is the number of ON codes.
        Do While Not ValueAt(Tag, lCount + 1, True) Is Nothing
            lCount = lCount + 1
        Loop
        GetNumCodesOn = lCount
    End Function

    Public Function GetNumCodes(ByVal Tag As String) As Long
        Dim lCount As Long = 0

        ' This counts all values, ON or not; an uncoded field that holds text counts 1, its VALXXX
        ' value.
        Do While Not ValueAt(Tag, lCount + 1, False) Is Nothing
            lCount = lCount + 1
        Loop
        GetNumCodes = lCount
    End Function

    Public Function GetCodeOn(ByVal Tag As String, ByVal Count As Long) As String
        Dim oValue As clsValue = ValueAt(Tag, Count, True)

        ' A Count out of range or a missing Tag gives "".
        GetCodeOn = ""
        If Not oValue Is Nothing Then
            GetCodeOn = oValue.Code
        End If
    End Function

    Public Function GetCode(ByVal Tag As String, ByVal Count As Long) As String
        Dim oValue As clsValue = ValueAt(Tag, Count, False)

        GetCode = ""
        If Not oValue Is Nothing Then
            GetCode = oValue.Code
        End If
    End Function

    Public Function IsFieldCoded(ByVal Tag As String) As Boolean
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        ' False both for a missing Tag and for an uncoded field.
        IsFieldCoded = (Not oField Is Nothing) AndAlso oField.Coded
    End Function

    Public Sub GetFieldDatabase(ByVal Tag As String, ByRef Relational_D_ID As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        Relational_D_ID = ""
        If Not oField Is Nothing Then
            Relational_D_ID = oField.Relational_D_ID
        End If
    End Sub

    Public Function GetNumFields() As Long
        Dim oNode As clsNode = m_oFieldList.Head
        Dim lCount As Long = 0

        ' The list is walked on each call and nothing is cached, so the count includes every
        ' InsertField made so far.
        Do While Not oNode Is Nothing
            lCount = lCount + 1
            oNode = oNode.NextNode
        Loop
        GetNumFields = lCount
    End Function

    Public Function GetFieldTag(ByVal Index As Long) As String
        Dim oField As clsField = FieldAt(Index)

        ' The ...Index methods below pass this Tag to their Tag-based versions. An Index out of
        ' range therefore sends them "" as the Tag.
        GetFieldTag = ""
        If Not oField Is Nothing Then
            GetFieldTag = oField.Tag
        End If
    End Function

    Public Sub GetFieldDatabaseIndex(ByVal Index As Long, ByRef Relational_D_ID As String)
        GetFieldDatabase(GetFieldTag(Index), Relational_D_ID)
    End Sub
    Public Sub SetFieldValIndex(ByVal Index As Long, ByVal Value As String)
        SetFieldVal(GetFieldTag(Index), Value)
    End Sub
    Public Sub GetFieldValIndex(ByVal Index As Long, ByRef Value As String)
        GetFieldVal(GetFieldTag(Index), Value)
    End Sub
    Public Sub SetFieldCodeOnIndex(ByVal Index As Long, ByVal Code As String)
        SetFieldCodeOn(GetFieldTag(Index), Code)
    End Sub
    Public Sub SetFieldCodeOffIndex(ByVal Index As Long, ByVal Code As String)
        SetFieldCodeOff(GetFieldTag(Index), Code)
    End Sub
    Public Function GetFieldCodeOnIndex(ByVal Index As Long, ByVal Code As String) As Boolean
        GetFieldCodeOnIndex = GetFieldCodeOn(GetFieldTag(Index), Code)
    End Function
    Public Function GetNumCodesOnIndex(ByVal Index As Long) As Long
        GetNumCodesOnIndex = GetNumCodesOn(GetFieldTag(Index))
    End Function
    Public Function GetCodeOnIndex(ByVal Index As Long, ByVal Count As Long) As String
        GetCodeOnIndex = GetCodeOn(GetFieldTag(Index), Count)
    End Function
    Public Function IsFieldCodedIndex(ByVal Index As Long) As Boolean
        IsFieldCodedIndex = IsFieldCoded(GetFieldTag(Index))
    End Function

    Public Sub GetFieldPrompt(ByVal Tag As String, ByRef Prompt As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        Prompt = ""
        If Not oField Is Nothing Then
            Prompt = oField.Prompt
        End If
    End Sub

    Public Sub GetFieldCT_ID(ByVal Tag As String, ByRef CT_ID As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        CT_ID = ""
        If Not oField Is Nothing Then
            CT_ID = oField.CT_ID
        End If
    End Sub

    ''' <summary>
    ''' Gives 0 when the Tag is missing, the same as a field whose position was never set.
    ''' </summary>
    Public Sub GetFieldInsUpd(ByVal Tag As String, ByRef InsUpd As Integer)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        InsUpd = 0
        If Not oField Is Nothing Then
            InsUpd = oField.InsUpdProcPosition
        End If
    End Sub

    Public Sub GetFieldMaxLen(ByVal Tag As String, ByRef FieldMaxLen As Long)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        FieldMaxLen = 0
        If Not oField Is Nothing Then
            FieldMaxLen = oField.MaxLen
        End If
    End Sub

    Public Sub GetFieldTypeCode(ByVal Tag As String, ByRef FieldTypeCode As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        FieldTypeCode = ""
        If Not oField Is Nothing Then
            FieldTypeCode = oField.FieldTypeCode
        End If
    End Sub

    Public Sub GetFieldId(ByVal Tag As String, ByRef F_ID As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)

        F_ID = ""
        If Not oField Is Nothing Then
            F_ID = oField.F_ID
        End If
    End Sub

    Public Sub GetCodeId(ByVal Tag As String, ByVal Code As String, ByRef C_ID As String)
        Dim oValue As clsValue = FindValue(Tag, Code)

        C_ID = ""
        If Not oValue Is Nothing Then
            C_ID = oValue.C_ID
        End If
    End Sub

    ''' <summary>
    ''' The reverse of GetCodeId. It returns the Code of the first value in list order whose C_ID
    ''' matches, or "" if none matches.
    ''' </summary>
    Public Sub GetCodeById(ByVal Tag As String, ByVal C_ID As String, ByRef Code As String)
        Dim oField As clsField = m_oFieldList.FindNode(Tag)
        Dim oNode As clsNode

        Code = ""
        If oField Is Nothing OrElse oField.ValueList Is Nothing Then
            Exit Sub
        End If
        oNode = oField.ValueList.Head
        Do While Not oNode Is Nothing
            If CType(oNode.DataItem, clsValue).C_ID = C_ID Then
                Code = CType(oNode.DataItem, clsValue).Code
                Exit Sub
            End If
            oNode = oNode.NextNode
        Loop
    End Sub

    ''' <summary>
    ''' Returns the Tag of the first field in load order with that F_ID, or "" when there is none.
    ''' </summary>
    Public Function GetFieldTagById(ByVal F_ID As String) As String
        Dim oNode As clsNode = m_oFieldList.Head

        GetFieldTagById = ""
        Do While Not oNode Is Nothing
            If CType(oNode.DataItem, clsField).F_ID = F_ID Then
                GetFieldTagById = CType(oNode.DataItem, clsField).Tag
                Exit Function
            End If
            oNode = oNode.NextNode
        Loop
    End Function

End Class
