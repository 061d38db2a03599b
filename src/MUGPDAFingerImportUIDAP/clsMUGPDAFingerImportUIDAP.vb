''' <summary>
''' Implements the import interface for a USB-sensor finger capture by holding the caller's settings
''' in fields and passing them to a new frmFingerImport form each time Display runs. The caller sets
''' the properties first, then calls Display, then reads ImageByteArray, ImageType and Finger, and
''' finally calls DeInit. The form's results are copied back into the fields only when the caller
''' asked for the bytes and the capture succeeded. Otherwise those three properties keep whatever
''' they held before, so a cancelled or server-side capture leaves earlier values in place. Except
''' for KeepAlive, the properties are plain pass-throughs to their fields.
''' </summary>
Public Class clsMUGPDAFingerImportUIDAP
    Implements MUGPDAIFImportUI.clsIFImportUI
    ''' <summary>
    ''' These fields, down to m_sFI_ID, only hold the caller's settings until Display copies each
    ''' one unchanged into the capture form. Nothing else in this class reads them, so Nothing or an
    ''' empty string reaches the form as given.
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
    Private m_sF_ID As String
    Private m_sFI_ID As String
    ''' <summary>
    ''' Defaults to False, so unless the caller sets it, Display copies nothing back. The capture
    ''' then goes wherever the form sends it when it does not return bytes.
    ''' </summary>
    Private m_bReturnImageByteArrayToCaller As Boolean = False
    ''' <summary>
    ''' Stays Nothing until a successful Display with ReturnImageByteArrayToCaller set. Callers such
    ''' as the examples that read its Length must only do so after Display returned True with return
    ''' requested.
    ''' </summary>
    Private m_oImageByteArray() As Byte
    ''' <summary>
    ''' Starts as WSQ and is passed to the form as the requested format. After a successful
    ''' returning capture it is replaced by the form's ImageType, so the type read afterwards
    ''' describes the returned bytes.
    ''' </summary>
    Private m_eImageType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ
    ''' <summary>
    ''' Passed to the form as the preset finger. An empty string, as the examples pass, leaves the
    ''' choice to the form. After a successful returning capture it holds the finger the form
    ''' reports.
    ''' </summary>
    Private m_sFinger As String = ""
    ''' <summary>
    ''' Compression is on unless the caller turns it off. The flag is handed to the form as is.
    ''' </summary>
    Private m_bCompress As Boolean = True
    Private m_bLocal As Boolean = False
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers() As String
    Private m_iNumLimitedFingers As Integer = 0
    ''' <summary>
    ''' Like every property here except KeepAlive, this is a plain get and set over its field. There
    ''' are no checks or conversions, so validation of these values rests with the form.
    ''' </summary>
    Public Property CommURL() As String Implements MUGPDAIFImportUI.clsIFImportUI.CommURL
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Newvalue As String)
            m_sCommURL = Newvalue
        End Set
    End Property
    Public Property SQLServer() As String Implements MUGPDAIFImportUI.clsIFImportUI.SQLServer
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Newvalue As String)
            m_sSQLServer = Newvalue
        End Set
    End Property
    Public Property DSN() As String Implements MUGPDAIFImportUI.clsIFImportUI.DSN
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Newvalue As String)
            m_sDSN = Newvalue
        End Set
    End Property
    Public Property DBUserName() As String Implements MUGPDAIFImportUI.clsIFImportUI.DBUserName
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Newvalue As String)
            m_sDBUserName = Newvalue
        End Set
    End Property
    Public Property DBPassword() As String Implements MUGPDAIFImportUI.clsIFImportUI.DBPassword
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Newvalue As String)
            m_sDBPassword = Newvalue
        End Set
    End Property
    Public Property Site() As String Implements MUGPDAIFImportUI.clsIFImportUI.Site
        Get
            Site = m_sSite
        End Get
        Set(ByVal Newvalue As String)
            m_sSite = Newvalue
        End Set
    End Property
    Public Property SI_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.SI_ID
        Get
            SI_ID = m_sSI_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sSI_ID = Newvalue
        End Set
    End Property
    Public Property UserName() As String Implements MUGPDAIFImportUI.clsIFImportUI.UserName
        Get
            UserName = m_sUserName
        End Get
        Set(ByVal Newvalue As String)
            m_sUserName = Newvalue
        End Set
    End Property
    Public Property Password() As String Implements MUGPDAIFImportUI.clsIFImportUI.Password
        Get
            Password = m_sPassword
        End Get
        Set(ByVal Newvalue As String)
            m_sPassword = Newvalue
        End Set
    End Property
    Public Property Top_D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Top_D_ID
        Get
            Top_D_ID = m_sTop_D_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sTop_D_ID = Newvalue
        End Set
    End Property
    Public Property Parent_D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Parent_D_ID
        Get
            Parent_D_ID = m_sParent_D_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sParent_D_ID = Newvalue
        End Set
    End Property
    Public Property D_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.D_ID
        Get
            D_ID = m_sD_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sD_ID = Newvalue
        End Set
    End Property
    Public Property Top_R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Top_R_ID
        Get
            Top_R_ID = m_sTop_R_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sTop_R_ID = Newvalue
        End Set
    End Property
    Public Property Parent_R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.Parent_R_ID
        Get
            Parent_R_ID = m_sParent_R_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sParent_R_ID = Newvalue
        End Set
    End Property
    Public Property R_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.R_ID
        Get
            R_ID = m_sR_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sR_ID = Newvalue
        End Set
    End Property
    Public Property F_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.F_ID
        Get
            F_ID = m_sF_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sF_ID = Newvalue
        End Set
    End Property
    Public Property FI_ID() As String Implements MUGPDAIFImportUI.clsIFImportUI.FI_ID
        Get
            FI_ID = m_sFI_ID
        End Get
        Set(ByVal Newvalue As String)
            m_sFI_ID = Newvalue
        End Set
    End Property
    Public Property ReturnImageByteArrayToCaller() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.ReturnImageByteArrayToCaller
        Get
            ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
        End Get
        Set(ByVal Newvalue As Boolean)
            m_bReturnImageByteArrayToCaller = Newvalue
        End Set
    End Property
    Public Property ImageByteArray() As Byte() Implements MUGPDAIFImportUI.clsIFImportUI.ImageByteArray
        Get
            ImageByteArray = m_oImageByteArray
        End Get
        Set(ByVal Newvalue As Byte())
            m_oImageByteArray = Newvalue
        End Set
    End Property
    Public Property ImageType() As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType Implements MUGPDAIFImportUI.clsIFImportUI.ImageType
        Get
            ImageType = m_eImageType
        End Get
        Set(ByVal Newvalue As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType)
            m_eImageType = Newvalue
        End Set
    End Property
    Public Property Compress() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Compress
        Get
            Compress = m_bCompress
        End Get
        Set(ByVal Newvalue As Boolean)
            m_bCompress = Newvalue
        End Set
    End Property
    Public Property Local() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Local
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Newvalue As Boolean)
            m_bLocal = Newvalue
        End Set
    End Property
    ''' <summary>
    ''' Always reads False, and the setter discards its value. A caller that sets True and reads it
    ''' back gets False.
    ''' </summary>
    Public Property KeepAlive() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.KeepAlive
        Get
            KeepAlive = False
        End Get
        Set(ByVal Newvalue As Boolean)

        End Set
    End Property
    Public Property Finger() As String Implements MUGPDAIFImportUI.clsIFImportUI.Finger
        Get
            Finger = m_sFinger
        End Get
        Set(ByVal Newvalue As String)
            m_sFinger = Newvalue
        End Set
    End Property
    Public Property LimitFingers() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.LimitFingers
        Get
            LimitFingers = m_bLimitFingers
        End Get
        Set(ByVal Newvalue As Boolean)
            m_bLimitFingers = Newvalue
        End Set
    End Property
    Public Property LimitedFingers() As String() Implements MUGPDAIFImportUI.clsIFImportUI.LimitedFingers
        Get
            LimitedFingers = m_sLimitedFingers
        End Get
        Set(ByVal Newvalue As String())
            m_sLimitedFingers = Newvalue
        End Set
    End Property
    Public Property NumLimitedFingers() As Integer Implements MUGPDAIFImportUI.clsIFImportUI.NumLimitedFingers
        Get
            NumLimitedFingers = m_iNumLimitedFingers
        End Get
        Set(ByVal Newvalue As Integer)
            m_iNumLimitedFingers = Newvalue
        End Set
    End Property
    ''' <summary>
    ''' Returns exactly the form's Display result. A False result also covers a cancelled capture,
    ''' and in that case no field is changed.
    ''' </summary>
    Public Function Display() As Boolean Implements MUGPDAIFImportUI.clsIFImportUI.Display
        Dim oForm As frmFingerImport
        Dim bSuccess As Boolean
        ' A fresh form per call, so nothing from an earlier capture carries over inside the form
        ' itself. The class fields, however, persist between calls.
        oForm = New frmFingerImport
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
            ' The return flag goes to the form too, so the form decides whether to keep the
            ' capture for the caller or handle it itself.
            .ReturnImageByteArrayToCaller = m_bReturnImageByteArrayToCaller
            .ImageType = m_eImageType
            .Compress = m_bCompress
            .Local = m_bLocal
            .Finger = m_sFinger
            bSuccess = .Display()
            ' Both conditions must hold: for example, a return flag of True with a cancel
            ' (bSuccess False) leaves ImageByteArray at its previous value, which is Nothing on a
            ' first call. With the flag False the form's results are never read, even on success.
            ' And evaluates both operands, which is harmless here since both are plain Booleans.
            If m_bReturnImageByteArrayToCaller And bSuccess Then
                m_oImageByteArray = .ImageByteArray
                ' The type is read back with the bytes so the two always describe the same capture
                ' once a returning Display succeeds.
                m_eImageType = .ImageType
                m_sFinger = .Finger
            End If
        End With
        Display = bSuccess
    End Function
    ''' <summary>
    ''' Returns 0 without doing anything else. It can be called any number of times, before or after
    ''' Display, with the same result.
    ''' </summary>
    Public Function DeInit() As Integer Implements MUGPDAIFImportUI.clsIFImportUI.DeInit
        DeInit = 0
    End Function
End Class
