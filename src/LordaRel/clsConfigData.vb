''' <summary>
''' Settings read from a file of "Key = Value" lines; keys may hold spaces.
''' </summary>
Public Class clsConfigData
    Private m_cValues As New Dictionary(Of String, String)
    Private m_sLastError As String = ""

    ''' <summary>
    ''' Reads the file, replacing what an earlier call read. 0, or 1 with GetConfigLastError.
    ''' </summary>
    Public Function LoadDataFromFileLl(ByVal sFile As String) As Integer
        Try
            m_cValues.Clear()
            For Each sLine As String In System.IO.File.ReadAllLines(sFile)
                Dim iPos As Integer = sLine.IndexOf("="c)
                If iPos > 0 Then m_cValues(sLine.Substring(0, iPos).Trim()) = sLine.Substring(iPos + 1).Trim()
            Next
            Return 0
        Catch ex As Exception
            m_sLastError = "clsConfigData.LoadDataFromFileLl: " & ex.Message
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' The key's trimmed value, "" when empty, "Key not found!" when the file has no such key.
    ''' </summary>
    Public Function GetValue(ByVal sKey As String) As String
        If m_cValues.ContainsKey(sKey.Trim()) Then Return m_cValues(sKey.Trim())
        Return "Key not found!"
    End Function

    Public Function GetConfigLastError() As String
        Return m_sLastError
    End Function

End Class   'clsConfigData
