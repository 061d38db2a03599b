''' <summary>
''' Holds one stored object's record: its identifiers, type, status, import, compression and format
''' codes, descriptive texts, rotation and coordinates, category data and two byte arrays. Every
''' property simply reads or writes its private field, with no checks or side effects. Strings start
''' empty, the arrays start as Nothing and both retrieval flags start False, so a new instance
''' describes an object whose data has not been loaded.
''' </summary>
Public Class clsObject
    Private m_sO_ID As String = ""
    ''' <summary>
    ''' The two retrieval flags are separate from the arrays. Assigning Blob or FullBlob does not
    ''' set them, so whoever loads the data must set the matching flag itself to keep the two in
    ''' step.
    ''' </summary>
    Private m_bIsBlobRetrieved As Boolean = False
    Private m_bIsFullBlobRetrieved As Boolean = False
    ''' <summary>
    ''' Nothing, not an empty array, marks data that has not been assigned. Code reading Blob or
    ''' FullBlob should expect Nothing before a load.
    ''' </summary>
    Private m_oBlob() As Byte = Nothing
    Private m_oFullBlob() As Byte = Nothing
    Private m_sId As String = ""
    Private m_sIdentifier As String = ""
    Private m_sDescription As String = ""
    ''' <summary>
    ''' Narrative and Description are both free text, and nothing limits their length here.
    ''' </summary>
    Private m_sNarrative As String = ""
    Private m_sObjectTypeCode As String = ""
    Private m_sObjectStatusCode As String = ""
    Private m_sImportTypeCode As String = ""
    Private m_sImportMethodCode As String = ""
    Private m_sCompressionCode As String = ""
    Private m_sObjectFormatCode As String = ""
    Private m_sDisplayRotation As String = ""
    ''' <summary>
    ''' Latittude and Longitude are kept as text with no parsing or range check, so any string,
    ''' including an empty one, is accepted.
    ''' </summary>
    Private m_sLatittude As String = ""
    Private m_sLongitude As String = ""
    ''' <summary>
    ''' D_ID and F_ID use the same names as in clsField and clsPalmField, but this class holds no
    ''' reference to instances of those.
    ''' </summary>
    Private m_sD_ID As String = ""
    Private m_sF_ID As String = ""
    Private m_sObjectCategory_F_ID As String = ""
    Private m_sObjectCategoryCode As String = ""
    ''' <summary>
    ''' ObjectCategoryCode_ID is a separate field from ObjectCategoryCode, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Private m_sObjectCategoryCode_ID As String = ""
    Private m_sObjectCategoryDesc As String = ""
    Private m_sPrompt As String = ""
    Private m_sR_ID As String = ""

    Public Property O_ID() As String
        Get
            Return m_sO_ID
        End Get
        Set(ByVal sO_ID As String)
            m_sO_ID = sO_ID
        End Set
    End Property

    Public Property IsBlobRetrieved() As Boolean
        Get
            Return m_bIsBlobRetrieved
        End Get
        Set(ByVal bIsBlobRetrieved As Boolean)
            m_bIsBlobRetrieved = bIsBlobRetrieved
        End Set
    End Property

    ''' <summary>
    ''' IsFullBlobRetrieved tracks FullBlob only, so it can be True while IsBlobRetrieved is False.
    ''' </summary>
    Public Property IsFullBlobRetrieved() As Boolean
        Get
            Return m_bIsFullBlobRetrieved
        End Get
        Set(ByVal bIsFullBlobRetrieved As Boolean)
            m_bIsFullBlobRetrieved = bIsFullBlobRetrieved
        End Set
    End Property

    ''' <summary>
    ''' Arrays are reference types, so the getter hands back the stored array itself and the setter
    ''' keeps the caller's array. Changing an element through either reference changes the object's
    ''' blob too.
    ''' </summary>
    Public Property Blob() As Byte()
        Get
            Return m_oBlob
        End Get
        Set(ByVal oBlob As Byte())
            m_oBlob = oBlob
        End Set
    End Property

    ''' <summary>
    ''' Follows the same sharing rule as Blob. FullBlob and Blob are independent, so holding one
    ''' says nothing about the other.
    ''' </summary>
    Public Property FullBlob() As Byte()
        Get
            Return m_oFullBlob
        End Get
        Set(ByVal oFullBlob As Byte())
            m_oFullBlob = oFullBlob
        End Set
    End Property

    ''' <summary>
    ''' Id, Identifier and O_ID are three distinct values, and none is derived from another.
    ''' </summary>
    Public Property Id() As String
        Get
            Return m_sId
        End Get
        Set(ByVal sId As String)
            m_sId = sId
        End Set
    End Property

    Public Property Identifier() As String
        Get
            Return m_sIdentifier
        End Get
        Set(ByVal sIdentifier As String)
            m_sIdentifier = sIdentifier
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_sDescription
        End Get
        Set(ByVal sDescription As String)
            m_sDescription = sDescription
        End Set
    End Property

    Public Property Narrative() As String
        Get
            Return m_sNarrative
        End Get
        Set(ByVal sNarrative As String)
            m_sNarrative = sNarrative
        End Set
    End Property

    Public Property ObjectTypeCode() As String
        Get
            Return m_sObjectTypeCode
        End Get
        Set(ByVal sObjectTypeCode As String)
            m_sObjectTypeCode = sObjectTypeCode
        End Set
    End Property

    Public Property ObjectStatusCode() As String
        Get
            Return m_sObjectStatusCode
        End Get
        Set(ByVal sObjectStatusCode As String)
            m_sObjectStatusCode = sObjectStatusCode
        End Set
    End Property

    Public Property ImportTypeCode() As String
        Get
            Return m_sImportTypeCode
        End Get
        Set(ByVal sImportTypeCode As String)
            m_sImportTypeCode = sImportTypeCode
        End Set
    End Property

    Public Property ImportMethodCode() As String
        Get
            Return m_sImportMethodCode
        End Get
        Set(ByVal sImportMethodCode As String)
            m_sImportMethodCode = sImportMethodCode
        End Set
    End Property

    Public Property CompressionCode() As String
        Get
            Return m_sCompressionCode
        End Get
        Set(ByVal sCompressionCode As String)
            m_sCompressionCode = sCompressionCode
        End Set
    End Property

    Public Property ObjectFormatCode() As String
        Get
            Return m_sObjectFormatCode
        End Get
        Set(ByVal sObjectFormatCode As String)
            m_sObjectFormatCode = sObjectFormatCode
        End Set
    End Property

    ''' <summary>
    ''' DisplayRotation is text, so the caller must parse any numeric rotation.
    ''' </summary>
    Public Property DisplayRotation() As String
        Get
            Return m_sDisplayRotation
        End Get
        Set(ByVal sDisplayRotation As String)
            m_sDisplayRotation = sDisplayRotation
        End Set
    End Property

    Public Property Latittude() As String
        Get
            Return m_sLatittude
        End Get
        Set(ByVal sLatittude As String)
            m_sLatittude = sLatittude
        End Set
    End Property

    Public Property Longitude() As String
        Get
            Return m_sLongitude
        End Get
        Set(ByVal sLongitude As String)
            m_sLongitude = sLongitude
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

    Public Property F_ID() As String
        Get
            Return m_sF_ID
        End Get
        Set(ByVal sF_ID As String)
            m_sF_ID = sF_ID
        End Set
    End Property

    Public Property ObjectCategoryCode() As String
        Get
            Return m_sObjectCategoryCode
        End Get
        Set(ByVal sObjectCategoryCode As String)
            m_sObjectCategoryCode = sObjectCategoryCode
        End Set
    End Property

    Public Property ObjectCategoryCode_ID() As String
        Get
            Return m_sObjectCategoryCode_ID
        End Get
        Set(ByVal sObjectCategoryCode_ID As String)
            m_sObjectCategoryCode_ID = sObjectCategoryCode_ID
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

    Public Property ObjectCategoryDesc() As String
        Get
            Return m_sObjectCategoryDesc
        End Get
        Set(ByVal sObjectCategoryDesc As String)
            m_sObjectCategoryDesc = sObjectCategoryDesc
        End Set
    End Property

    ''' <summary>
    ''' Unlike clsField, this class does not override ToString, so a list showing these objects
    ''' shows the type name rather than Prompt.
    ''' </summary>
    Public Property Prompt() As String
        Get
            Return m_sPrompt
        End Get
        Set(ByVal sPrompt As String)
            m_sPrompt = sPrompt
        End Set
    End Property

    ''' <summary>
    ''' R_ID, like the other ID properties, starts as the empty string rather than Nothing.
    ''' </summary>
    Public Property R_ID() As String
        Get
            Return m_sR_ID
        End Get
        Set(ByVal sR_ID As String)
            m_sR_ID = sR_ID
        End Set
    End Property

End Class   'clsObject
