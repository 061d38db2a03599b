''' <summary>
''' One code of a code table: its ID, code and description.
''' </summary>
Public Class clsCode
    Private m_sC_ID As String = ""
    Private m_sCode As String = ""
    Private m_sDescription As String = ""

    ''' <summary>
    ''' Returns the description, so a list or combo box holding these objects shows it.
    ''' </summary>
    Public Overloads Overrides Function ToString() As String
        Return m_sDescription
    End Function

    Public Property C_ID() As String
        Get
            Return m_sC_ID
        End Get
        Set(ByVal sC_ID As String)
            m_sC_ID = sC_ID
        End Set
    End Property

    Public Property Code() As String
        Get
            Return m_sCode
        End Get
        Set(ByVal sCode As String)
            m_sCode = sCode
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

End Class   'clsCode
