''' <summary>
''' Holds the settings of one field as properties that store and return private values without
''' checks, so any value, Nothing included, is kept as given. Strings start empty and numbers start
''' at zero, except Tag, which starts as Nothing. ToString returns the prompt, so a list or combo
''' box bound to these objects shows each field's prompt text.
''' </summary>
Public Class clsField
    'Key Fields
    Private m_sTag As String
    Private m_sRelational_D_ID As String = ""
    Private m_sCT_ID As String = ""
    Private m_sF_ID As String = ""
    Private m_sD_ID As String = ""
    Private m_sFieldTypeCode As String = ""
    ''' <summary>
    ''' Starts at zero. Nothing in this class checks that positions are unique or in range.
    ''' </summary>
    Private m_iInsUpdProcPosition As Integer = 0

    Private m_lMaxLen As Long = 0
    Private m_sPrompt As String = ""
    ''' <summary>
    ''' Required and MaxLen are Long and Disabled is Integer, so flags are numbers rather than
    ''' Booleans. Whatever number a caller stores is returned unchanged.
    ''' </summary>
    Private m_lRequired As Long = 0
    Private m_sColumnName As String = ""
    Private m_iDisabled As Integer = 0
    Private m_sObjectCategoryCode As String = ""
    Private m_sObjectCategory_F_ID As String = ""

    ''' <summary>
    ''' Overrides Object.ToString. It returns the empty string until Prompt is set, and Nothing if
    ''' Prompt was set to Nothing.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return m_sPrompt
    End Function

    Public Property Tag() As String
        Get
            Return m_sTag
        End Get
        Set(ByVal sTag As String)
            m_sTag = sTag
        End Set
    End Property
    Public Property Relational_D_ID() As String
        Get
            Return m_sRelational_D_ID
        End Get
        Set(ByVal sRelational_D_ID As String)
            m_sRelational_D_ID = sRelational_D_ID
        End Set
    End Property


    Public Property CT_ID() As String
        Get
            Return m_sCT_ID
        End Get
        Set(ByVal sCT_ID As String)
            m_sCT_ID = sCT_ID
        End Set
    End Property
    
    Public Property InsUpdProcPosition() As Integer
        Get
            Return m_iInsUpdProcPosition
        End Get
        Set(ByVal iInsUpdProcPosition As Integer)
            m_iInsUpdProcPosition = iInsUpdProcPosition
        End Set
    End Property 
   
    Public Property F_ID() As String
        Get
            Return m_sF_ID
        End Get
        Set(ByVal sF_ID As String)
            m_sF_ID = sF_ID
        End Set
    End Property

    Public Property D_ID() As String
        Get
            Return m_sD_ID
        End Get
        Set(ByVal sD_ID As String)
            m_sD_ID = sD_ID
        End Set
    End Property

    Public Property FieldTypeCode() As String
        Get
            Return m_sFieldTypeCode
        End Get
        Set(ByVal sFieldTypeCode As String)
            m_sFieldTypeCode = sFieldTypeCode
        End Set
    End Property

    Public Property Prompt() As String
        Get
            Return m_sPrompt
        End Get
        Set(ByVal sPrompt As String)
            m_sPrompt = sPrompt
        End Set
    End Property

    ''' <summary>
    ''' MaxLen is a Long here, while clsPalmField keeps its MaxLen as an Integer. Copying from this
    ''' class to that one narrows the value and overflows above Integer.MaxValue.
    ''' </summary>
    Public Property MaxLen() As Long
        Get
            Return m_lMaxLen
        End Get
        Set(ByVal lMaxLen As Long)
            m_lMaxLen = lMaxLen
        End Set
    End Property

    Public Property Required() As Long
        Get
            Return m_lRequired
        End Get
        Set(ByVal lRequired As Long)
            m_lRequired = lRequired
        End Set
    End Property

    Public Property ColumnName() As String
        Get
            Return m_sColumnName
        End Get
        Set(ByVal sColumnName As String)
            m_sColumnName = sColumnName
        End Set
    End Property

    Public Property Disabled() As Integer
        Get
            Return m_iDisabled
        End Get
        Set(ByVal iDisabled As Integer)
            m_iDisabled = iDisabled
        End Set
    End Property

    ''' <summary>
    ''' ObjectCategoryCode and ObjectCategory_F_ID carry the same names as properties of clsObject.
    ''' </summary>
    Public Property ObjectCategoryCode() As String
        Get
            Return m_sObjectCategoryCode
        End Get
        Set(ByVal sObjectCategoryCode As String)
            m_sObjectCategoryCode = sObjectCategoryCode
        End Set
    End Property

    Public Property ObjectCategory_F_ID() As String
        Get
            Return m_sObjectCategory_F_ID
        End Get
        Set(ByVal sObjectCategory_F_ID As String)
            m_sObjectCategory_F_ID = sObjectCategory_F_ID
        End Set
    End Property

End Class   'clsField
