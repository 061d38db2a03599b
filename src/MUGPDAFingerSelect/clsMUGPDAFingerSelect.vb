''' <summary>
''' The hand and finger picker for callers: hands the settings to frmFingerSelect, shows it and
''' returns the chosen finger.
''' </summary>
Public Class clsMUGPDAFingerSelect
    Private m_sFinger As String = ""
    Private m_bLimitFingers As Boolean = False
    Private m_sLimitedFingers() As String
    Private m_iNumLimitedFingers As Integer = 0

    Public Property Finger() As String
        Get
            Return m_sFinger
        End Get
        Set(ByVal Value As String)
            m_sFinger = Value
        End Set
    End Property

    Public Property LimitFingers() As Boolean
        Get
            Return m_bLimitFingers
        End Get
        Set(ByVal Value As Boolean)
            m_bLimitFingers = Value
        End Set
    End Property

    Public Property LimitedFingers() As String()
        Get
            Return m_sLimitedFingers
        End Get
        Set(ByVal Value() As String)
            m_sLimitedFingers = Value
        End Set
    End Property

    Public Property NumLimitedFingers() As Integer
        Get
            Return m_iNumLimitedFingers
        End Get
        Set(ByVal Value As Integer)
            m_iNumLimitedFingers = Value
        End Set
    End Property

    ''' <summary>
    ''' True after OK with a finger chosen, which Finger then holds.
    ''' </summary>
    Public Function Display() As Boolean
        Dim frm As New frmFingerSelect
        frm.Finger = m_sFinger
        frm.LimitFingers = m_bLimitFingers
        frm.LimitedFingers = m_sLimitedFingers
        frm.NumLimitedFingers = m_iNumLimitedFingers
        Display = frm.Display()
        m_sFinger = frm.Finger
        frm.Dispose()
    End Function

End Class
