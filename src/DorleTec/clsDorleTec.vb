' Collects connection, login, site and record identifiers plus image options through properties,
' then hands them all to an image-import form when Display is called. Each setting is held in a
' private field and is only read inside Display, which copies every field to a new frmImageImport
' and returns the form's own result. The order of use matters: set the properties first, call
' Display, then read ImageByteArray and ImageType. These two fields are written back only when the
' caller asked for the image and the form reported success.
Option Explicit On 

Imports OpenNETCF.Drawing
Imports MUGPDAImageConvert

Imports LordaRel
Imports MUGPDADisplayForm
Imports JalmeLio

Imports MUGPDAIFImportUI
Public Class clsDorleTec
    Implements clsIFImportUI

    ''' <summary>
    ''' These connection and database settings are stored without any checks and are only passed on
    ''' to the form in Display; this class opens no connection itself.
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

    ''' <summary>
    ''' The top, parent and own identifiers are forwarded as given; nothing here checks that they
    ''' agree with each other or that any of them is set.
    ''' </summary>
    Private m_sTop_D_ID As String
    Private m_sParent_D_ID As String
    Private m_sD_ID As String

    Private m_sTop_R_ID As String
    Private m_sParent_R_ID As String
    Private m_sR_ID As String

    Private m_sF_ID As String
    Private m_sFI_ID As String


    ''' <summary>
    ''' These defaults reach the form on every Display unless the caller changes them: no image
    ''' returned, JPEG format, compression on.
    ''' </summary>
    Private m_bReturnImageByteArrayToCaller As Boolean = False
    ''' <summary>
    ''' Stays Nothing until a Display call returns True with ReturnImageByteArrayToCaller on. A
    ''' later call that fails or has the flag off leaves the earlier bytes in place, so check
    ''' Display's result before trusting this value.
    ''' </summary>
    Private m_oImageByteArray As Byte()
    ''' <summary>
    ''' Used for both input and output: a successful Display that returns the image overwrites it
    ''' with the form's type. A following Display then sends that returned type rather than the JPEG
    ''' default.
    ''' </summary>
    Private m_eImageType As clsIFImportUI.MUGPDAImageType = clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG
    Private m_bCompress As Boolean = True

    ''' <summary>
    ''' Kept only so Display can copy it to the form's Local setting; nothing in this class acts on
    ''' it.
    ''' </summary>
    Private m_bLocal As Boolean = False

    Public Property CommURL() As String Implements clsIFImportUI.CommURL
        Get
            CommURL = m_sCommURL
        End Get

        Set(ByVal NewValue As String)
            m_sCommURL = NewValue
        End Set
    End Property

    Public Property SQLServer() As String Implements clsIFImportUI.SQLServer
        Get
            SQLServer = m_sSQLServer
        End Get

        Set(ByVal NewValue As String)
            m_sSQLServer = NewValue
        End Set
    End Property


    Public Property DSN() As String Implements clsIFImportUI.DSN
        Get
            DSN = m_sDSN
        End Get

        Set(ByVal NewValue As String)
            m_sDSN = NewValue
        End Set
    End Property


    Public Property DBUserName() As String Implements clsIFImportUI.DBUserName
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal NewValue As String)
            m_sDBUserName = NewValue
        End Set
    End Property


    Public Property DBPassword() As String Implements clsIFImportUI.DBPassword
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal NewValue As String)
            m_sDBPassword = NewValue
        End Set
    End Property


    Public Property Site() As String Implements clsIFImportUI.Site
        Get
            Site = m_sSite
        End Get
        Set(ByVal NewValue As String)
            m_sSite = NewValue
        End Set
    End Property

    Public Property SI_ID() As String Implements clsIFImportUI.SI_ID
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal NewValue As String)
            m_sSI_ID = NewValue
        End Set
    End Property

    Public Property UserName() As String Implements clsIFImportUI.UserName
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal NewValue As String)
            m_sUserName = NewValue
        End Set
    End Property

    Public Property Password() As String Implements clsIFImportUI.Password
        Get
            Password = m_sPassword
        End Get
        Set(ByVal NewValue As String)
            m_sPassword = NewValue
        End Set
    End Property

    Public Property Top_D_ID() As String Implements clsIFImportUI.Top_D_ID
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal NewValue As String)
            m_sTop_D_ID = NewValue
        End Set
    End Property

    Public Property Parent_D_ID() As String Implements clsIFImportUI.Parent_D_ID
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal NewValue As String)
            m_sParent_D_ID = NewValue
        End Set
    End Property

    Public Property D_ID() As String Implements clsIFImportUI.D_ID
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal NewValue As String)
            m_sD_ID = NewValue
        End Set
    End Property


    Public Property Top_R_ID() As String Implements clsIFImportUI.Top_R_ID
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal NewValue As String)
            m_sTop_R_ID = NewValue
        End Set
    End Property

    Public Property Parent_R_ID() As String Implements clsIFImportUI.Parent_R_ID
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal NewValue As String)
            m_sParent_R_ID = NewValue
        End Set
    End Property

    Public Property R_ID() As String Implements clsIFImportUI.R_ID
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal NewValue As String)
            m_sR_ID = NewValue
        End Set
    End Property

    Public Property F_ID() As String Implements clsIFImportUI.F_ID
        Get
            F_ID = m_sF_ID
        End Get
        Set(ByVal NewValue As String)
            m_sF_ID = NewValue
        End Set
    End Property

    Public Property FI_ID() As String Implements clsIFImportUI.FI_ID
        Get
            FI_ID = m_sFI_ID
        End Get
        Set(ByVal NewValue As String)
            m_sFI_ID = NewValue
        End Set
    End Property


    ''' <summary>
    ''' Must be set before Display, because the check that copies the image back reads this field
    ''' after the form returns.
    ''' </summary>
    Public Property ReturnImageByteArrayToCaller() As Boolean Implements clsIFImportUI.ReturnImageByteArrayToCaller
        Get
            ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Value As Boolean)
            m_bReturnImageByteArrayToCaller = Value
        End Set
    End Property


    ''' <summary>
    ''' Display never sends this array to the form; it only replaces it with the form's array. A
    ''' value the caller sets here is therefore just what the property reads back until a successful
    ''' returning Display.
    ''' </summary>
    Public Property ImageByteArray() As Byte() Implements clsIFImportUI.ImageByteArray
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Value As Byte())
            m_oImageByteArray = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by Display as the format requested from the form, and replaced by the form's reported
    ''' type after a successful call that returns the image.
    ''' </summary>
    Public Property ImageType() As clsIFImportUI.MUGPDAImageType Implements clsIFImportUI.ImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Value As clsIFImportUI.MUGPDAImageType)
            m_eImageType = Value
        End Set
    End Property


    Public Property Compress() As Boolean Implements clsIFImportUI.Compress
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Value As Boolean)
            m_bCompress = Value
        End Set
    End Property

    Public Property Local() As Boolean Implements clsIFImportUI.Local
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property


    Public Property KeepAlive() As Boolean Implements clsIFImportUI.KeepAlive
        Get

        End Get
        Set(ByVal NewValue As Boolean)

        End Set
    End Property

    Public Property Finger() As String Implements clsIFImportUI.Finger
        Get
            Return ""
        End Get
        Set(ByVal NewValue As String)

        End Set
    End Property

    Public Property LimitFingers() As Boolean Implements clsIFImportUI.LimitFingers
        Get

        End Get
        Set(ByVal NewValue As Boolean)

        End Set
    End Property

    Public Property LimitedFingers() As String() Implements clsIFImportUI.LimitedFingers
        Get

        End Get
        Set(ByVal NewValue() As String)

        End Set
    End Property

    Public Property NumLimitedFingers() As Integer Implements clsIFImportUI.NumLimitedFingers
        Get

        End Get
        Set(ByVal NewValue As Integer)

        End Set
    End Property

    ''' <summary>
    ''' Builds a fresh form for each call, copies every stored setting into it, shows it, and passes
    ''' its Boolean result back. The image is copied back only when both the return flag and that
    ''' result are True. With the flag True and the form returning True, ImageByteArray and
    ''' ImageType take the form's values. In every other case both fields keep their previous
    ''' contents, and the method still returns the form's result.
    ''' </summary>
    Public Function Display() As Boolean Implements clsIFImportUI.Display
        ' A new form per call means no form state carries over between calls; only the fields of
        ' this class persist.
        Dim oForm As frmImageImport = New frmImageImport
        Dim bReturn As Boolean = False


        With oForm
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
            .Parent_D_ID = m_sParent_D_ID
            .D_ID = m_sD_ID

            .Top_R_ID = m_sTop_R_ID
            .Parent_R_ID = m_sParent_R_ID
            .R_ID = m_sR_ID
            .F_ID = m_sF_ID
            .FI_ID = m_sFI_ID

            ' The form receives the return flag so it knows whether the caller expects image bytes
            ' back.
            .ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
            .ImageType = m_eImageType
            .Compress = m_bCompress
            .Local = m_bLocal

            ' The form's result is kept in bReturn and becomes this method's return value
            ' unchanged.
            bReturn = .Display()

            ' VB's And evaluates both operands, but both are plain Booleans here, so the result
            ' matches AndAlso. For example, flag False with the form returning True skips the
            ' copy-back.
            If m_bReturnImageByteArrayToCaller And bReturn Then
                ' After this assignment the field refers to the array the form exposed, so it can
                ' still be read after the form reference is dropped below.
                m_oImageByteArray = .ImageByteArray
                m_eImageType = .ImageType
            End If

        End With
        ' Drops this method's reference to the form once the needed values have been read into
        ' fields.
        oForm = Nothing

        Return bReturn
    End Function

    ''' <summary>
    ''' Does no work and returns 0 on every call, whatever state the object is in.
    ''' </summary>
    Public Function DeInit() As Integer Implements clsIFImportUI.DeInit
        Return 0
    End Function
End Class
