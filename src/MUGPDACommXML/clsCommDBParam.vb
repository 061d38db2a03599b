''' <summary>
''' One parameter of a stored procedure call: its name, its position (GetParameter finds output
''' parameters by it) and its value. An output parameter comes back with the procedure's value.
''' </summary>
Public Class clsCommDBParam

    Private m_sName As String
    Private m_iPosition As Integer
    Private m_oValue As Object
    Private m_sDataType As String
    Private m_bIsOutParameter As Boolean

    Public Sub New(ByVal sName As String, _
                   ByVal iPosition As Integer, _
                   ByVal bIsNull As Boolean, _
                   ByVal oValue As Object, _
                   ByVal sDataType As String, _
                   Optional ByVal bOutput As Boolean = False)

        MyBase.New()
        m_sName = sName
        m_iPosition = iPosition
        ' A null parameter is sent as NULL whatever value it holds.
        If bIsNull Then oValue = Nothing
        m_oValue = oValue
        m_sDataType = sDataType
        m_bIsOutParameter = bOutput

    End Sub

    Public ReadOnly Property Name() As String
        Get
            Name = m_sName
        End Get
    End Property
    Public ReadOnly Property Position() As Integer
        Get
            Position = m_iPosition
        End Get
    End Property
    Public Property Value() As Object
        Get
            Value = m_oValue
        End Get
        Set(ByVal Value As Object)
            m_oValue = Value
        End Set
    End Property
    Public Property IsOutParameter() As Boolean
        Get
            IsOutParameter = m_bIsOutParameter
        End Get
        Set(ByVal Value As Boolean)
            m_bIsOutParameter = Value
        End Set
    End Property

End Class
