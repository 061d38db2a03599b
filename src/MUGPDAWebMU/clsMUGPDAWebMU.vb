Imports System.IO

''' <summary>
''' Mobile updates (MU): brings the files of an application that differ from the local ones from
''' the remote service at URL into a staging folder, and prepares the installer that puts them
''' in place.
''' </summary>
Public Class clsMUGPDAWebMU

    Private Const STAGING_DIR As String = "MUStaging"
    Private Const INSTALLER As String = "MUGPDAUpdate.exe"

    Private m_sURL As String = ""
    Private m_sLastError As String = ""
    Private m_sPath As String = ""
    Private m_iNumFilesStaged As Integer = 0

    Public Property URL() As String
        Get
            URL = m_sURL
        End Get
        Set(ByVal Value As String)
            m_sURL = Value
        End Set
    End Property

    ''' <summary>
    ''' Stages the files of sAppName on the server whose size or content hash differ from those
    ''' in sPath. 0 with iNumFilesUpdated, or 1 with LastError.
    ''' </summary>
    Public Function CheckForUpdates(ByVal sPath As String, ByVal sDeviceId As String, ByVal sAppName As String, ByRef iNumFilesUpdated As Integer) As Integer
        On Error GoTo ErrorHandler

        Dim I As Integer
        Dim oArgs() As Object
        Dim sName As String
        Dim sLocal As String
        Dim sStaging As String

        CheckForUpdates = 1
        iNumFilesUpdated = 0
        m_iNumFilesStaged = 0
        m_sPath = sPath

        sStaging = Path.Combine(sPath, STAGING_DIR)
        If Directory.Exists(sStaging) Then Directory.Delete(sStaging, True)
        Directory.CreateDirectory(sStaging)

        ' The server lists name, size and hash of each file, one after the other.
        oArgs = New Object() {sAppName, sDeviceId}
        If Request("GetFiles", oArgs) <> 0 Then Exit Function

        For I = 0 To UBound(oArgs) - 2 Step 3
            sName = Path.GetFileName(CStr(oArgs(I)))
            sLocal = Path.Combine(sPath, sName)
            If Not File.Exists(sLocal) OrElse New FileInfo(sLocal).Length <> CLng(oArgs(I + 1)) OrElse HashOf(sLocal) <> CStr(oArgs(I + 2)) Then
                Dim oFile() As Object = New Object() {sAppName, sName}
                If Request("ReadFile", oFile) <> 0 Then Exit Function
                File.WriteAllBytes(Path.Combine(sStaging, sName), CType(oFile(0), Byte()))
                iNumFilesUpdated = iNumFilesUpdated + 1
            End If
        Next

        m_iNumFilesStaged = iNumFilesUpdated
        CheckForUpdates = 0
        Exit Function

ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString & ".CheckForUpdates): " & Err.Number & " - " & Err.Description
    End Function

    ''' <summary>
    ''' When files are staged: copies the installer beside them with what it needs (this process
    ''' to wait for, the folder to update, sExecutable to start again) and returns its path.
    ''' </summary>
    Public Function PrepForUpdate(ByVal sExecutable As String, ByRef bInstallMUandExit As Boolean, ByRef sInstaller As String) As Integer
        On Error GoTo ErrorHandler

        Dim sStaging As String

        PrepForUpdate = 1
        bInstallMUandExit = False

        If m_iNumFilesStaged > 0 Then
            sStaging = Path.Combine(m_sPath, STAGING_DIR)
            sInstaller = Path.Combine(sStaging, INSTALLER)
            File.Copy(Path.Combine(Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location), INSTALLER), sInstaller, True)
            File.WriteAllLines(Path.ChangeExtension(sInstaller, "txt"), New String() { _
                "Process = " & Process.GetCurrentProcess().Id, _
                "Target = " & m_sPath, _
                "Executable = " & sExecutable})
            bInstallMUandExit = True
        End If

        PrepForUpdate = 0
        Exit Function

ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString & ".PrepForUpdate): " & Err.Number & " - " & Err.Description
    End Function

    Public Function LastError() As String
        LastError = m_sLastError
    End Function

    Private Shared Function HashOf(ByVal sFile As String) As String
        Using oMD5 As Security.Cryptography.MD5 = Security.Cryptography.MD5.Create()
            HashOf = BitConverter.ToString(oMD5.ComputeHash(File.ReadAllBytes(sFile))).Replace("-", "")
        End Using
    End Function

    Private Function Request(ByVal sMethod As String, ByRef oArgs() As Object) As Integer
        On Error GoTo ErrorHandler

        Dim oService As New MUGPDACommXML.MUGRemoteServer.MUGRemoteService
        Dim sError As String = ""

        Request = 1
        oService.Url = m_sURL
        If oService.HandleRequest(1, "MUGPDAWebMU", sMethod, oArgs, sError) <> 0 Then
            m_sLastError = sError
            Exit Function
        End If

        Request = 0
        Exit Function

ErrorHandler:
        m_sLastError = "Error (" & Me.GetType.ToString & "." & sMethod & "): " & Err.Number & " - " & Err.Description
    End Function

End Class
