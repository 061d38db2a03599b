' Stand-in for the remote server's file services: "MUGPDAWebFIO" (FileExists, ReadFile: files of
' the folder FIO/ beside this program) and "MUGPDAWebMU" (mobile updates: GetFiles, ReadFile of an
' application's folder MU/<AppName>/; none when it is absent).
' FIO oArgs {bServer, sName}: answer {bExists} / {bytes}.
' MU GetFiles oArgs {sAppName, sDeviceId}: answer {name, size, MD5 hex, name, size, ...};
' MU ReadFile oArgs {sAppName, sName}: answer {bytes}.
Module FIOMUService

    Public Sub Register()
        Server.Register("MUGPDAWebFIO", "FileExists", AddressOf FIOFileExists)
        Server.Register("MUGPDAWebFIO", "ReadFile", AddressOf FIOReadFile)
        Server.Register("MUGPDAWebMU", "GetFiles", AddressOf MUGetFiles)
        Server.Register("MUGPDAWebMU", "ReadFile", AddressOf MUReadFile)
    End Sub

    ' Only the file name is taken, so a request cannot leave its folder.
    Private Function FileOf(ByVal sFolder As String, ByVal sName As String) As String
        Return Path.Combine(Server.Folder, sFolder, Path.GetFileName(sName))
    End Function

    Private Function FIOFileExists(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        oArgs = New Object() {File.Exists(FileOf("FIO", CStr(oArgs(1))))}
        Return 0
    End Function

    Private Function FIOReadFile(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        oArgs = New Object() {File.ReadAllBytes(FileOf("FIO", CStr(oArgs(1))))}
        Return 0
    End Function

    Private Function MUGetFiles(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Dim sFolder As String = Path.Combine(Server.Folder, "MU", Path.GetFileName(CStr(oArgs(0))))
        Dim oFiles As New List(Of Object)
        If Directory.Exists(sFolder) Then
            For Each sFile As String In Directory.GetFiles(sFolder)
                Using oMD5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
                    oFiles.AddRange(New Object() {Path.GetFileName(sFile), New FileInfo(sFile).Length, BitConverter.ToString(oMD5.ComputeHash(File.ReadAllBytes(sFile))).Replace("-", "")})
                End Using
            Next
        End If
        oArgs = oFiles.ToArray()
        Return 0
    End Function

    Private Function MUReadFile(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        oArgs = New Object() {File.ReadAllBytes(FileOf(Path.Combine("MU", Path.GetFileName(CStr(oArgs(0)))), CStr(oArgs(1))))}
        Return 0
    End Function

End Module
