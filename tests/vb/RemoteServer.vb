''' <summary>
''' Where the tests reach the remote-server stand-in (stubs/MUGRemoteServer), which test.sh starts
''' with a fresh database before the tests and stops after them.
''' </summary>
Public Module RemoteServer
    Public Const URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"
    ''' <summary>A loopback port where nothing listens.</summary>
    Public Const UNREACHABLE_URL As String = "http://127.0.0.1:9/MUGRemoteServer/MUGRemoteService.asmx"
End Module
