''' <summary>
''' Holds one field's settings along with a collection of its codes, and looks up a code or its
''' description by C_ID. Properties store and return values without checks. The codes collection
''' starts empty, so lookups return the empty string before any codes are added.
''' </summary>
Public Class clsPalmField
    Private m_sPF_ID As String = ""
    Private m_sF_ID As String = ""
    Private m_sD_ID As String = ""
    Private m_sFieldTypeCode As String = ""
    Private m_sPrompt As String = ""
    Private m_iDisabled As Integer = 0
    Private m_iDisplayOrder As Integer = 0
    Private m_sTag As String = ""
    Private m_sCT_ID As String = ""
    ''' <summary>
    ''' MaxLen is an Integer here, where clsField uses Long.
    ''' </summary>
    Private m_iMaxLen As Integer = 0
    ''' <summary>
    ''' Codes exposes this collection directly, so items added through the property land here.
    ''' Assigning Codes replaces the collection outright.
    ''' </summary>
    Private m_cCodes As New Collection

    Public Property PF_ID() As String
        Get
            Return m_sPF_ID
        End Get
        Set(ByVal sPF_ID As String)
            m_sPF_ID = sPF_ID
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

    Public Property Disabled() As Integer
        Get
            Return m_iDisabled
        End Get
        Set(ByVal iDisabled As Integer)
            m_iDisabled = iDisabled
        End Set
    End Property

    Public Property DisplayOrder() As Integer
        Get
            Return m_iDisplayOrder
        End Get
        Set(ByVal iDisplayOrder As Integer)
            m_iDisplayOrder = iDisplayOrder
        End Set
    End Property

    Public Property Tag() As String
        Get
            Return m_sTag
        End Get
        Set(ByVal sTag As String)
            m_sTag = sTag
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

    Public Property MaxLen() As Integer
        Get
            Return m_iMaxLen
        End Get
        Set(ByVal iMaxLen As Integer)
            m_iMaxLen = iMaxLen
        End Set
    End Property

    Public Property Codes() As Collection
        Get
            Return m_cCodes
        End Get
        Set(ByVal cCodes As Collection)
            m_cCodes = cCodes
        End Set
    End Property

    ''' <summary>
    ''' Walks the whole collection without stopping at a match, so with duplicate C_IDs the last
    ''' match wins: codes with C_IDs 1, 2, 1 and codes A, B, C give C for 1. Returns the empty
    ''' string when nothing matches. Each item is converted to clsCode, so an item of another type
    ''' raises an InvalidCastException.
    ''' </summary>
    Public Function GetCodeByC_ID(ByVal sC_ID As String) As String
        Dim sReturn As String = ""
        Dim oCode As clsCode
        For Each oCode In m_cCodes
            If oCode.C_ID = sC_ID Then
                sReturn = oCode.Code
            End If
        Next
        Return sReturn
    End Function

    ''' <summary>
    ''' Uses the same scan as GetCodeByC_ID but returns Description. Each lookup walks the
    ''' collection separately, so a caller needing both pays for two passes.
    ''' </summary>
    Public Function GetDescriptionByC_ID(ByVal sC_ID As String) As String
        Dim sReturn As String = ""
        Dim oCode As clsCode
        For Each oCode In m_cCodes
            If oCode.C_ID = sC_ID Then
                sReturn = oCode.Description
            End If
        Next
        Return sReturn
    End Function

End Class   'clsPalmField
