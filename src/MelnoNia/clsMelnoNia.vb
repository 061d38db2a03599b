' Holds connection settings, credentials, a set of identifier strings, a record-database object
' and two collections, and passes all of them to a new frmImage when Display is called. Callers
' set the properties first and then call Display. The strings are copied onto the form at that
' moment. RecordDB, ImageFields and Images are reference types, so the form gets the caller's own
' instances rather than copies. The class keeps no other state and does no work of its own.
Option Strict Off
Option Explicit On

Imports DranoBex
Imports LordaRel

Public Class clsMelnoNia

    ''' <summary>
    ''' Every string field is set to an empty string in New, so Display passes an empty string,
    ''' never Nothing, for any value the caller did not set.
    ''' </summary>
    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String
    Private m_sSI_ID As String
    Private m_sUserName As String
    Private m_sPassword As String
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String
    Private m_sTop_R_ID As String
    Private m_sParent_R_ID As String
    Private m_sR_ID As String

    ''' <summary>
    ''' Stays Nothing until a caller assigns RecordDB; Display forwards whatever is here, including
    ''' Nothing.
    ''' </summary>
    Private m_oRecordDB As DranoBex.clsDranoBex

    ''' <summary>
    ''' Both collections start as Nothing and nothing in this class creates or fills them; they are
    ''' whatever the caller assigned through ImageFields and Images.
    ''' </summary>
    Private m_cImageFields As Collection = Nothing
    Private m_cImages As Collection = Nothing
    ''' <summary>
    ''' False unless the caller sets TopLevelInsert; Display forwards it unchanged to the form.
    ''' </summary>
    Private m_bTopLevelInsert As Boolean

    ''' <summary>
    ''' Resets the scalar fields and RecordDB. The two collections are not touched here because
    ''' their declarations already start them as Nothing.
    ''' </summary>
    Public Sub New()
        m_sCommURL = ""
        m_sSQLServer = ""
        m_sDSN = ""
        m_sDBUserName = ""
        m_sDBPassword = ""
        m_sSite = ""
        m_sSI_ID = ""
        m_sUserName = ""
        m_sPassword = ""
        m_sTop_D_ID = ""
        m_sParent_D_ID = ""
        m_sD_ID = ""
        m_sTop_R_ID = ""
        m_sParent_R_ID = ""
        m_sR_ID = ""
        m_bTopLevelInsert = False
        m_oRecordDB = Nothing

    End Sub

#Region " Public Properties "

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

    Public Property TopLevelInsert() As Boolean
        Get
            TopLevelInsert = m_bTopLevelInsert
        End Get
        Set(ByVal Value As Boolean)
            m_bTopLevelInsert = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored reference itself, so changes made through it are seen by this
    ''' object and by any form it was passed to.
    ''' </summary>
    Public Property RecordDB() As DranoBex.clsDranoBex
        Get
            RecordDB = m_oRecordDB
        End Get
        Set(ByVal Value As DranoBex.clsDranoBex)
            m_oRecordDB = Value
        End Set
    End Property

    ''' <summary>
    ''' Assigning a Collection stores the reference only, so later Add or Remove calls on the
    ''' caller's collection change what the next Display hands over.
    ''' </summary>
    Public Property ImageFields() As Collection
        Get
            ImageFields = m_cImageFields
        End Get
        Set(ByVal Value As Collection)
            m_cImageFields = Value
        End Set
    End Property

    Public Property Images() As Collection
        Get
            Images = m_cImages
        End Get
        Set(ByVal Value As Collection)
            m_cImages = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Each call creates a new frmImage, so calling Display twice produces two separate forms, each
    ''' with the values current at its own call.
    ''' </summary>
    Public Sub Display()
        Dim frm As New frmImage
        With frm
            .CommURL = m_sCommURL
            .SQLServer = m_sSQLServer
            .DSN = m_sDSN
            .DBUserName = m_sDBUserName
            .DBPassword = m_sDBPassword
            .UserName = m_sUserName
            .Password = m_sPassword
            .Site = m_sSite

            ' The identifiers below are forwarded exactly as stored, with no checks or conversion;
            ' an unset one arrives as an empty string.
            .SI_ID = m_sSI_ID

            .Top_D_ID = m_sTop_D_ID
            .Parent_D_ID = m_sParent_D_ID
            .D_ID = m_sD_ID
            .Top_R_ID = m_sTop_R_ID
            .Parent_R_ID = m_sParent_R_ID
            .R_ID = m_sR_ID
            .TopLevelInsert = m_bTopLevelInsert

            ' These three are references, so the form works directly on the caller's database
            ' object and collections.
            .RecordDB = m_oRecordDB
            .ImageFields = m_cImageFields
            .Images = m_cImages
            ' Display is called only after every property has been copied, so the form has all its
            ' inputs before it runs.
            .Display()
        End With

    End Sub


End Class
