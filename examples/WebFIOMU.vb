''' <summary>
''' Examples of the server file clients: MUGPDAWebFIO and MUGPDAWebMU, against the remote-server
''' stand-in at its default URL.
''' </summary>
Module WebFIOMU

    Private Const URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ' fio [NAME]: whether the server's FIO folder holds NAME (default the sample device's settings
    ' file), then its text.
    Function Fio(ByVal sName As String) As Integer
        Dim oFio As New MUGPDAWebFIO.clsMUGPDAWebFIO With {.URL = URL}
        Dim bExists As Boolean
        Dim baBuffer() As Byte = Nothing
        If sName Is Nothing Then sName = "MobileID.cfg.MC75SN0042"
        If oFio.FileExists(True, sName, bExists) <> 0 Then Console.WriteLine(oFio.LastError()) : Return 1
        Console.WriteLine(sName & (If(bExists, " is on the server:", " is not on the server.")))
        If Not bExists Then Return 0
        If oFio.ReadFile(True, sName, baBuffer) <> 0 Then Console.WriteLine(oFio.LastError()) : Return 1
        Console.WriteLine(Text.Encoding.UTF8.GetString(baBuffer))
        Return 0
    End Function

    ' mu [APP]: stages into a temp folder the files of the server's folder MU/APP (default MobileID)
    ' that differ from that folder's, and prepares the installer.
    Function Mu(ByVal sApp As String) As Integer
        Dim oMU As New MUGPDAWebMU.clsMUGPDAWebMU With {.URL = URL}
        Dim sPath As String = Path.Combine(Path.GetTempPath(), "MUExample") & Path.DirectorySeparatorChar
        Dim iNumFiles As Integer
        Dim bInstall As Boolean
        Dim sInstaller As String = ""
        Directory.CreateDirectory(sPath)
        If oMU.CheckForUpdates(sPath, "MC75SN0042", If(sApp, "MobileID"), iNumFiles) <> 0 Then Console.WriteLine(oMU.LastError()) : Return 1
        Console.WriteLine(iNumFiles & " file(s) staged in " & sPath & "MUStaging")
        If oMU.PrepForUpdate("/bin/true", bInstall, sInstaller) <> 0 Then Console.WriteLine(oMU.LastError()) : Return 1
        If bInstall Then Console.WriteLine("Installer ready: " & sInstaller)
        Return 0
    End Function

End Module
