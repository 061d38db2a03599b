''' <summary>
''' Holds connection settings and the last logon result, and hands them to one of two logon forms.
''' Display copies the server and database settings plus the Local flag into a new frmLogon, which
''' writes user name, password, site and success code straight back into this object's fields
''' through ByRef arguments, so UserName, Password and Site are read after Display returns. Display2
''' instead passes only NoPassword to frmLogon2 and returns that form's result to the caller's own
''' variables.
''' </summary>
Public Class clsDorvaVia

    Private m_sCommURL As String
    Private m_sSQLServer As String
    Private m_sDSN As String
    Private m_sDBUserName As String
    Private m_sDBPassword As String
    Private m_sSite As String

    Private m_sUserName As String
    Private m_sPassword As String
    Private m_bLocal As Boolean
    Private m_bNoPassword As Boolean = False

    ''' <summary>
    ''' Every string starts empty and both flags start False, so a caller that sets nothing gets a
    ''' non-Local logon with blank server settings.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        m_sCommURL = ""
        m_sSQLServer = ""
        m_sDSN = ""
        m_sDBUserName = ""
        m_sDBPassword = ""
        m_sSite = ""

        m_sUserName = ""
        m_sPassword = ""
        m_bLocal = False
        m_bNoPassword = False

    End Sub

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
    Public Property Local() As Boolean
        Get
            Local = m_bLocal
        End Get
        Set(ByVal Value As Boolean)
            m_bLocal = Value
        End Set
    End Property
    Public Property NoPassword() As Boolean
        Get
            NoPassword = m_bNoPassword
        End Get
        Set(ByVal Value As Boolean)
            m_bNoPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' The form writes into this object's fields through ByRef, overwriting any UserName, Password
    ''' or Site set earlier; iSuccess keeps the value passed in if frmLogon exits before assigning
    ''' it.
    ''' </summary>
    Public Sub Display(ByRef iSuccess As Integer)

        Dim oLogon As frmLogon

        oLogon = New frmLogon
        oLogon.CommURL = m_sCommURL
        oLogon.SQLServer = m_sSQLServer
        oLogon.DSN = m_sDSN
        oLogon.DBUserName = m_sDBUserName
        oLogon.DBPassword = m_sDBPassword
        oLogon.Local = m_bLocal
        oLogon.Display(m_sUserName, m_sPassword, m_sSite, iSuccess)

    End Sub


    ''' <summary>
    ''' Unlike Display, nothing is stored in this object: the caller's variables receive the values,
    ''' and only NoPassword is passed on to the form.
    ''' </summary>
    Public Function Display2(ByRef sUserName As String, _
                              ByRef sPassword As String) As Boolean

        Dim oLogon As frmLogon2

        oLogon = New frmLogon2
        oLogon.NoPassword = m_bNoPassword
        Display2 = oLogon.Display(sUserName, sPassword)

    End Function

End Class
