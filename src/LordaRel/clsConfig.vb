''' <summary>
''' The workstation settings of MUGPDAWkst.ini: the matcher to use, its threshold and whether to
''' show the score.
''' </summary>
Public Class clsConfig
    Private m_sFPMatcher As String = ""
    Private m_sFPMatchThreshold As String = ""
    Private m_bFPDisplayScore As Boolean = False
    Private m_sLastError As String = ""

    ''' <summary>
    ''' 0, or 1 with LastError when the file cannot be read.
    ''' </summary>
    Public Function LoadConfiguration(ByVal sFile As String) As Integer
        Dim oData As New clsConfigData
        ' If the file cannot be read, the fields are not reset, so they keep whatever an earlier
        ' successful load set.
        If oData.LoadDataFromFileLl(sFile) <> 0 Then
            m_sLastError = oData.GetConfigLastError()
            Return 1
        End If
        ' Missing keys come back blank through ValueOrBlank, so an absent setting and an empty one
        ' look the same to callers.
        m_sFPMatcher = ValueOrBlank(oData, "FPMatcher")
        m_sFPMatchThreshold = ValueOrBlank(oData, "FPMatchThreshold")
        ' The comparison ignores case, so "true" or "TRUE" turn the flag on. Anything else,
        ' including blank or "1", leaves it False.
        m_bFPDisplayScore = String.Compare(ValueOrBlank(oData, "FPDisplayScore"), "True", True) = 0
        Return 0
    End Function

    ''' <summary>
    ''' Maps clsConfigData's "Key not found!" marker to "", so a key whose value is that exact text
    ''' also reads as blank. clsDevice uses it too.
    ''' </summary>
    Friend Shared Function ValueOrBlank(ByVal oData As clsConfigData, ByVal sKey As String) As String
        Dim sValue As String = oData.GetValue(sKey)
        If sValue = "Key not found!" Then Return ""
        Return sValue
    End Function

    Public ReadOnly Property FPMatcher() As String
        Get
            Return m_sFPMatcher
        End Get
    End Property

    Public ReadOnly Property FPMatchThreshold() As String
        Get
            Return m_sFPMatchThreshold
        End Get
    End Property

    Public ReadOnly Property FPDisplayScore() As Boolean
        Get
            Return m_bFPDisplayScore
        End Get
    End Property

    Public Function LastError() As String
        Return m_sLastError
    End Function

End Class   'clsConfig
