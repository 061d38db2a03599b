''' <summary>
''' One field of a record: its definition and its values. A coded field's ValueList holds its codes
''' (MultiSelect: more than one may be ON); an uncoded field keeps its text in the head value.
''' </summary>
Public Class clsField

    ''' <summary>
    ''' F_ID is what clsRENSAFENRecord.GetFieldTagById matches to find this field's Tag.
    ''' </summary>
    Private m_sF_ID As String = ""
    ''' <summary>
    ''' Tag is the key that clsFieldList.FindNode and every Tag-based record method use; if two
    ''' fields share a Tag, only the first in load order is ever found.
    ''' </summary>
    Private m_sTag As String = ""
    Private m_sColumnName As String = ""
    ''' <summary>
    ''' Handed out by GetFieldDatabase, which gives "" when the Tag is missing.
    ''' </summary>
    Private m_sRelational_D_ID As String = ""
    Private m_sCT_ID As String = ""
    Private m_sFieldTypeCode As String = ""
    Private m_sPrompt As String = ""
    Private m_lMaxLen As Long = 0
    ''' <summary>
    ''' Decides how the record treats the values. When True, SetFieldVal and GetFieldVal work
    ''' through ON codes; when False, the head value holds the text under code VALXXX.
    ''' </summary>
    Private m_bCoded As Boolean = False
    ''' <summary>
    ''' Read only when a code is turned on: False makes SetFieldCodeOn clear the field's other codes
    ''' first.
    ''' </summary>
    Private m_bMultiSelect As Boolean = False
    ''' <summary>
    ''' Handed out by GetFieldInsUpd; stays 0 until set.
    ''' </summary>
    Private m_iInsUpdProcPosition As Integer = 0
    Private m_lRequired As Long = 0
    ''' <summary>
    ''' Starts as Nothing. Record getters treat a missing list as having no values, and SetFieldVal
    ''' creates a list only for an uncoded field.
    ''' </summary>
    Private m_oValueList As clsValueList = Nothing

    Public Property F_ID() As String
        Get
            F_ID = m_sF_ID
        End Get
        Set(ByVal Value As String)
            m_sF_ID = Value
        End Set
    End Property
    Public Property Tag() As String
        Get
            Tag = m_sTag
        End Get
        Set(ByVal Value As String)
            m_sTag = Value
        End Set
    End Property
    Public Property ColumnName() As String
        Get
            ColumnName = m_sColumnName
        End Get
        Set(ByVal Value As String)
            m_sColumnName = Value
        End Set
    End Property
    Public Property Relational_D_ID() As String
        Get
            Relational_D_ID = m_sRelational_D_ID
        End Get
        Set(ByVal Value As String)
            m_sRelational_D_ID = Value
        End Set
    End Property
    Public Property CT_ID() As String
        Get
            CT_ID = m_sCT_ID
        End Get
        Set(ByVal Value As String)
            m_sCT_ID = Value
        End Set
    End Property
    Public Property FieldTypeCode() As String
        Get
            FieldTypeCode = m_sFieldTypeCode
        End Get
        Set(ByVal Value As String)
            m_sFieldTypeCode = Value
        End Set
    End Property
    Public Property Prompt() As String
        Get
            Prompt = m_sPrompt
        End Get
        Set(ByVal Value As String)
            m_sPrompt = Value
        End Set
    End Property
    Public Property MaxLen() As Long
        Get
            MaxLen = m_lMaxLen
        End Get
        Set(ByVal Value As Long)
            m_lMaxLen = Value
        End Set
    End Property
    Public Property Coded() As Boolean
        Get
            Coded = m_bCoded
        End Get
        Set(ByVal Value As Boolean)
            m_bCoded = Value
        End Set
    End Property
    Public Property MultiSelect() As Boolean
        Get
            MultiSelect = m_bMultiSelect
        End Get
        Set(ByVal Value As Boolean)
            m_bMultiSelect = Value
        End Set
    End Property
    Public Property InsUpdProcPosition() As Integer
        Get
            InsUpdProcPosition = m_iInsUpdProcPosition
        End Get
        Set(ByVal Value As Integer)
            m_iInsUpdProcPosition = Value
        End Set
    End Property
    Public Property Required() As Long
        Get
            Required = m_lRequired
        End Get
        Set(ByVal Value As Long)
            m_lRequired = Value
        End Set
    End Property
    Public Property ValueList() As clsValueList
        Get
            ValueList = m_oValueList
        End Get
        Set(ByVal Value As clsValueList)
            m_oValueList = Value
        End Set
    End Property

End Class
