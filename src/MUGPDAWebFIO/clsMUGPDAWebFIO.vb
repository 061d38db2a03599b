''' <summary>
''' Reads files kept on the server (FIO) through the remote service at URL.
''' </summary>
Public Class clsMUGPDAWebFIO

    ''' <summary>
    ''' Passed to the service proxy on every Request; empty until URL is set.
    ''' </summary>
    Private m_sURL As String = ""
    Private m_sLastError As String = ""

    Public Property URL() As String
        Get
            URL = m_sURL
        End Get
        Set(ByVal Value As String)
            m_sURL = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 with bExists set, or 1 with LastError.
    ''' </summary>
    Public Function FileExists(ByVal bServer As Boolean, ByVal sName As String, ByRef bExists As Boolean) As Integer
        Dim oArgs() As Object = New Object() {bServer, sName}

        ' The answer is read from oArgs(0) after the call; on failure bExists keeps its incoming
        ' value.
        FileExists = Request("FileExists", oArgs)
        If FileExists = 0 Then bExists = CBool(oArgs(0))
    End Function

    ''' <summary>
    ''' 0 with the file's bytes in baBuffer, or 1 with LastError.
    ''' </summary>
    Public Function ReadFile(ByVal bServer As Boolean, ByVal sName As String, ByRef baBuffer() As Byte) As Integer
        Dim oArgs() As Object = New Object() {bServer, sName}

        ReadFile = Request("ReadFile", oArgs)
        ' As in FileExists, baBuffer is set only on success, from oArgs(0) cast to a byte array.
        If ReadFile = 0 Then baBuffer = CType(oArgs(0), Byte())
    End Function

    Public Function LastError() As String
        LastError = m_sLastError
    End Function

    Private Function Request(ByVal sMethod As String, ByRef oArgs() As Object) As Integer
        On Error GoTo ErrorHandler

        Dim oService As New MUGPDACommXML.MUGRemoteServer.MUGRemoteService
        Dim sError As String = ""

        ' Starts as failure, so both a nonzero HandleRequest result and a raised error return 1;
        ' only reaching the success path's end returns 0.
        Request = 1
        oService.Url = m_sURL
        ' On a nonzero result the service's own error text becomes LastError.
        If oService.HandleRequest(1, "MUGPDAWebFIO", sMethod, oArgs, sError) <> 0 Then
            m_sLastError = sError
            Exit Function
        End If

        Request = 0
        Exit Function

ErrorHandler:
        ' Request is still 1 here, so the caller sees failure, with the class and method named in
        ' the message.
        m_sLastError = "Error (" & Me.GetType.ToString & "." & sMethod & "): " & Err.Number & " - " & Err.Description
    End Function

End Class
