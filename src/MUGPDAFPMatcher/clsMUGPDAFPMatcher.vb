' Forwards fingerprint matcher calls to one of several vendor implementations, chosen by the
' FPMatcher setting in a configuration file beside the assembly. The constructor reads that file,
' builds the chosen implementation and keeps it in a field. Setup problems show up as message
' boxes or error text, not exceptions. Each public operation first runs InitMatcher, which
' initializes the wrapped matcher once, then forwards its arguments. A result of 0 means success;
' on a nonzero result, the wrapped matcher's error text is copied for LastError.
Imports LordaRel
Imports MUGPDAIFFPMatcher

Imports DSVII_DD

Public Class clsMUGPDAFPMatcher
    Implements clsIFFPMatcher

    ''' <summary>
    ''' The configuration file is looked up beside this assembly. The trailing separator lets a file
    ''' name be appended directly.
    ''' </summary>
    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
    ''' <summary>
    ''' The matcher every operation delegates to; it stays Nothing if the constructor exits early
    ''' for any reason.
    ''' </summary>
    Private m_oIFFPMatcher As clsIFFPMatcher
    ''' <summary>
    ''' Set only after the wrapped InitMatcher returns 0, so a failed initialization is retried on
    ''' the next call.
    ''' </summary>
    Private m_bInited As Boolean = False
    ''' <summary>
    ''' Never cleared on success, so it is meaningful only after a nonzero result.
    ''' </summary>
    Private m_sLastError As String
    Public Function LastError() As String Implements clsIFFPMatcher.LastError
        LastError = m_sLastError
    End Function

    Public Sub New()
        On Error GoTo ErrorHandler

        Dim iResult As Integer

        Dim oConfig As New clsConfig
        ' A nonzero result keeps the loader's error text and chooses no matcher, without showing
        ' any message.
        iResult = oConfig.LoadConfiguration(m_sPath & "MUGPDAWkst.ini")
        If iResult <> 0 Then
            m_sLastError = oConfig.LastError
            Exit Sub
        End If

        Dim sFPMatcher As String
        sFPMatcher = oConfig.FPMatcher
        ' A blank or whitespace-only setting is reported only in a message box, and LastError is
        ' left as it was.
        If Trim(sFPMatcher) = "" Then
            MsgBox("No FPMatcher in configuration file.", MsgBoxStyle.OkOnly, "FPMatcher")
            Exit Sub
        ElseIf String.Compare(sFPMatcher, "Cogent", True) = 0 Or String.Compare(sFPMatcher, "Identix", True) = 0 Then
            Dim l As New DSVII_DD.License
            l.SetCFLicense("YOUR-LICENSE-KEY")
            Dim f As New DSVII_DD.DsFPCapture
            f.Dispose()
        End If

        ' An unrecognized name such as "Other" falls to the final branch and leaves no matcher.
        If String.Compare(sFPMatcher, "Cogent", True) = 0 Then
            m_oIFFPMatcher = New MUGPDAFPMatcherCogent.clsMUGPDAFPMatcherCogent
        ElseIf String.Compare(sFPMatcher, "Identix", True) = 0 Then
            m_oIFFPMatcher = New MUGPDAFPMatcherIdentix.clsMUGPDAFPMatcherIdentix
        ElseIf String.Compare(sFPMatcher, "Crossmatch", True) = 0 Then
            m_oIFFPMatcher = New MUGPDAFPMatcherCrossmatch.clsMUGPDAFPMatcherCrossmatch
        ElseIf String.Compare(sFPMatcher, "DWPFP", True) = 0 Then
            m_oIFFPMatcher = New MUGPDAFPMatcherDWPFP.clsMUGPDAFPMatcherDWPFP
        Else
            MsgBox("FPMatcher not supported for print handling: '" & sFPMatcher & "'", MsgBoxStyle.OkOnly, "FPMatcher")
            Exit Sub
        End If

        Exit Sub

ErrorHandler:
        MsgBox("clsFPMatcher.New(): " & Err.Number & " - " & Err.Description, _
                MsgBoxStyle.OkOnly, "ImportUI")
    End Sub

    Public Overloads Function InitMatcher() As Integer Implements clsIFFPMatcher.InitMatcher
        On Error GoTo ErrorHandler

        ' Starts as failure, so any early exit or trapped error returns 1.
        InitMatcher = 1

        Dim iResult As Integer

        ' With no matcher from the constructor, this call raises an error that the handler turns
        ' into LastError text, and 1 is returned.
        If Not m_bInited Then
            iResult = m_oIFFPMatcher.InitMatcher()
            If iResult <> 0 Then
                m_sLastError = m_oIFFPMatcher.LastError
                Exit Function
            End If
        End If

        m_bInited = True

        InitMatcher = 0

        Exit Function

ErrorHandler:
        m_sLastError = "Error (clsMUGPDAFPMatcher.InitMatcher): " & CStr(Err.Number) & " - " & Err.Description
    End Function

    Public Overloads Function EnrollFingerFromFile(ByVal sFileName As String) As Integer Implements clsIFFPMatcher.EnrollFingerFromFile
        EnrollFingerFromFile = 1
        Dim iResult As Integer

        ' Each forwarding method follows this pattern: when initialization fails, InitMatcher has
        ' already set LastError and 1 is returned without calling the wrapped matcher.
        iResult = Me.InitMatcher()
        If iResult <> 0 Then
            Exit Function
        End If

        ' The wrapped result is returned as is, so callers see the vendor's own nonzero codes
        ' rather than only 1.
        EnrollFingerFromFile = m_oIFFPMatcher.EnrollFingerFromFile(sFileName)
        If EnrollFingerFromFile <> 0 Then
            m_sLastError = m_oIFFPMatcher.LastError
            Exit Function
        End If
    End Function

    Public Overloads Function LoadTemplateFromFile(ByVal sFileName As String) As Integer Implements clsIFFPMatcher.LoadTemplateFromFile
        LoadTemplateFromFile = 1
        Dim iResult As Integer

        iResult = Me.InitMatcher()
        If iResult <> 0 Then
            Exit Function
        End If

        LoadTemplateFromFile = m_oIFFPMatcher.LoadTemplateFromFile(sFileName)
        If LoadTemplateFromFile <> 0 Then
            m_sLastError = m_oIFFPMatcher.LastError
            Exit Function
        End If
    End Function

    Public Overloads Function WriteTemplateToFile(ByVal sFileName As String) As Integer Implements clsIFFPMatcher.WriteTemplateToFile
        WriteTemplateToFile = 1
        Dim iResult As Integer

        iResult = Me.InitMatcher()
        If iResult <> 0 Then
            Exit Function
        End If

        WriteTemplateToFile = m_oIFFPMatcher.WriteTemplateToFile(sFileName)
        If WriteTemplateToFile <> 0 Then
            m_sLastError = m_oIFFPMatcher.LastError
            Exit Function
        End If
    End Function

    ''' <summary>
    ''' bMatch is filled by the wrapped matcher through the reference and is meaningful only when 0
    ''' is returned.
    ''' </summary>
    Public Overloads Function VerifyFingerFromFile(ByVal sFileName As String, ByRef bMatch As Boolean) As Integer Implements clsIFFPMatcher.VerifyFingerFromFile
        VerifyFingerFromFile = 1
        Dim iResult As Integer

        iResult = Me.InitMatcher()
        If iResult <> 0 Then
            Exit Function
        End If

        VerifyFingerFromFile = m_oIFFPMatcher.VerifyFingerFromFile(sFileName, bMatch)
        If VerifyFingerFromFile <> 0 Then
            m_sLastError = m_oIFFPMatcher.LastError
            Exit Function
        End If
    End Function

    Public Overloads Function VerifyTemplatesFromFiles(ByVal sFileName1 As String, _
                                                       ByVal sFileName2 As String, _
                                                       ByRef bMatch As Boolean) As Integer Implements clsIFFPMatcher.VerifyTemplatesFromFiles
        VerifyTemplatesFromFiles = 1
        Dim iResult As Integer

        iResult = Me.InitMatcher()
        If iResult <> 0 Then
            Exit Function
        End If

        VerifyTemplatesFromFiles = m_oIFFPMatcher.VerifyTemplatesFromFiles(sFileName1, sFileName2, bMatch)
        If VerifyTemplatesFromFiles <> 0 Then
            m_sLastError = m_oIFFPMatcher.LastError
            Exit Function
        End If
    End Function

End Class
