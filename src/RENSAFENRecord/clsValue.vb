''' <summary>
''' One value of a record field: a code of a coded field (Value "ON" when selected) or, under the
''' code VALXXX, the text of an uncoded field. OriginalValue is the value as last read or saved.
''' </summary>
Public Class clsValue

    Private m_sCode As String = ""
    Private m_sC_ID As String = ""
    Private m_sValue As String = ""
    Private m_sOriginalValue As String = ""
    Private m_sFI_ID As String = ""

    Public Property Code() As String
        Get
            Code = m_sCode
        End Get
        Set(ByVal Value As String)
            m_sCode = Value
        End Set
    End Property
    Public Property C_ID() As String
        Get
            C_ID = m_sC_ID
        End Get
        Set(ByVal Value As String)
            m_sC_ID = Value
        End Set
    End Property
    Public Property Value() As String
        Get
            Value = m_sValue
        End Get
        Set(ByVal sValue As String)
            m_sValue = sValue
        End Set
    End Property
    Public Property OriginalValue() As String
        Get
            OriginalValue = m_sOriginalValue
        End Get
        Set(ByVal Value As String)
            m_sOriginalValue = Value
        End Set
    End Property
    Public Property FI_ID() As String
        Get
            FI_ID = m_sFI_ID
        End Get
        Set(ByVal Value As String)
            m_sFI_ID = Value
        End Set
    End Property

End Class
