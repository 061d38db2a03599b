Option Explicit On 

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Reflection

''' <summary>
''' Fingerprint matcher that builds, stores and compares templates through
''' FPMatcherCrossmatch.dll. Every public operation returns 0 on success or 1 on failure, and
''' LastError holds the reason.
''' </summary>
Public Class clsMUGPDAFPMatcherCrossmatch
    Implements MUGPDAIFFPMatcher.clsIFFPMatcher

    Private m_sPath As String

    Private m_sLastError As String
    Private m_sFPTemplate As String         ' Stores the template of a captured finger
    Private m_bFingerEnrolled As Boolean
    Private m_iMatchThreshold As Integer
    Private m_bDisplayScore As Boolean

    ''' <summary>
    ''' Size of every template buffer passed to the native calls. Both declarations expect
    ''' buffers of this size.
    ''' </summary>
    Private Const iTEMPLATESIZE As Integer = 2048

#Region " FPMatcherCrossmatch DLL Declarations "

    ' This DLL call creates a template from an image stored on the device.
    ' In:
    '   sbBmpFileName - 0-terminated string containing the BMP image path and file name.
    ' Out:
    '   sbFPTemplate - Pre-allocated (2048 bytes) buffer to receive the fingerprint template.
    ' Returns:
    '   0 - No error.
    '   Non-zero - Error.
    Private Declare Function fnEnrollPrint Lib "FPMatcherCrossmatch.dll" (ByVal sbBmpFileName As StringBuilder, ByVal sbFPTemplate As StringBuilder) As Integer

    ' This DLL call compares two fingerprints and determines whether they are
    ' the same.
    ' In:
    '   sbFPTemplate1 - Pre-allocated (2048 bytes) buffer containing fingerprint
    '                   template 1.
    '   sbFPTemplate2 - Pre-allocated (2048 bytes) buffer containing fingerprint
    '                   template 2.
    ' Out:
    '   iScore - Match score.
    ' Returns:
    '   0 - No error.
    '   Non-zero - Error.
    Private Declare Function fnMatchTemplates Lib "FPMatcherCrossmatch.dll" (ByVal sbFPTemplate1 As StringBuilder, ByVal sbFPTemplate2 As StringBuilder, ByRef iScore As Integer) As Integer

#End Region

    Public Function LastError() As String Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LastError

        LastError = m_sLastError

    End Function

    Public Sub New()

        ' Get path of executing assembly - this is also where we assume the configuration file will be located
        m_sPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & Path.DirectorySeparatorChar

        m_bFingerEnrolled = False
        ' These defaults stay in force if the configuration cannot be read, because the
        ' constructor exits early.
        m_iMatchThreshold = 70
        m_bDisplayScore = False

        Dim iError As Integer
        Dim objConfig As LordaRel.clsConfig

        objConfig = New LordaRel.clsConfig

        iError = objConfig.LoadConfiguration(m_sPath & "MUGPDAWkst.ini")
        If iError <> 0 Then
            MsgBox("Error reading configuration.  Please check configuration." & vbCrLf & objConfig.LastError, MsgBoxStyle.OkOnly, "FPMatcherCrossmatch")
            Exit Sub
        End If

        ' The threshold setting must hold a number. A blank value keeps the default of 70.
        If objConfig.FPMatchThreshold <> "" Then
            m_iMatchThreshold = CInt(objConfig.FPMatchThreshold)
        End If
        m_bDisplayScore = objConfig.FPDisplayScore

    End Sub

    Public Function InitMatcher() As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.InitMatcher

        ' Always 0. No native set-up is done here.
        InitMatcher = 0

    End Function

    Public Function EnrollFingerFromFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.EnrollFingerFromFile

        ' Enrolls (creates a template for ) a finger from a file.  "Enrolled" template is
        '   accessible through m_sFPTemplate
        On Error GoTo Error_Handler

        Dim iReturn As Integer

        ' The flag is cleared first so that a failed enroll leaves no usable template behind.
        m_bFingerEnrolled = False

        iReturn = MakeTemplate(sFileName, m_sFPTemplate)
        If iReturn <> 0 Then
            EnrollFingerFromFile = 1
            Exit Function
        End If

        m_bFingerEnrolled = True

        EnrollFingerFromFile = 0

        Exit Function

Error_Handler:

        m_sLastError = "Error (clsMUGPDACrossmatch.EnrollFingerFromFile): " & CStr(Err.Number) & " - " & Err.Description
        EnrollFingerFromFile = 1

    End Function

    Public Function LoadTemplateFromFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LoadTemplateFromFile

        ' Loads "enrolled" template from a file.  Template becomes accessible through m_sFPTemplate
        On Error GoTo Error_Handler

        ' The flag is cleared first so that a failed load leaves no usable template behind.
        m_bFingerEnrolled = False

        If Not File.Exists(sFileName) Then
            m_sLastError = "Template File does not exist to load - " & sFileName & "."
            LoadTemplateFromFile = 1
            Exit Function
        End If

        Dim oFileToRead As StreamReader

        oFileToRead = New StreamReader(sFileName)
        ' Reads the whole file unchanged, which is the counterpart of WriteTemplateToFile.
        m_sFPTemplate = oFileToRead.ReadToEnd
        oFileToRead.Close()

        m_bFingerEnrolled = True

        LoadTemplateFromFile = 0

        Exit Function

Error_Handler:

        m_sLastError = "Error (clsMUGPDACrossmatch.LoadTemplateFromFile): " & CStr(Err.Number) & " - " & Err.Description
        LoadTemplateFromFile = 1

    End Function

    Public Function WriteTemplateToFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.WriteTemplateToFile

        ' Writes the current "enrolled" template to file

        On Error GoTo Error_Handler

        Dim oFileToWrite As TextWriter

        ' The flag is set only after a successful enroll or load, so this check prevents
        ' writing an empty template.
        If Not m_bFingerEnrolled Then
            m_sLastError = "Finger must be enrolled before template can be written to file."
            WriteTemplateToFile = 1
            Exit Function
        End If

        If File.Exists(sFileName) Then
            File.Delete(sFileName)
        End If

        oFileToWrite = New StreamWriter(sFileName)
        oFileToWrite.Write(m_sFPTemplate)
        oFileToWrite.Close()

        WriteTemplateToFile = 0

        Exit Function

Error_Handler:

        m_sLastError = "Error (clsMUGPDAFPMatcherCrossmatch.WriteTemplateToFile): " & CStr(Err.Number) & " - " & Err.Description
        WriteTemplateToFile = 1

    End Function

    Public Function VerifyFingerFromFile(ByVal sFileName As String, ByRef bMatch As Boolean) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyFingerFromFile

        ' Creates a template from a file and then compares it to the current "enrolled" template.
        '   bMatch tells whether templates match
        On Error GoTo Error_Handler

        Dim sbTemplate1 As StringBuilder        ' "Enrolled" template
        Dim sbTemplate2 As StringBuilder        ' Template created from file 'sFileName'
        Dim sFPTemplate2 As String              ' Template created from file 'sFileName'
        Dim iReturn As Integer
        Dim iScore As Short                     ' Score returned from Crossmatch DLL

        If Not m_bFingerEnrolled Then
            m_sLastError = "Finger must be enrolled before verification takes place."
            VerifyFingerFromFile = 1
            Exit Function
        End If

        ' Create pre-allocated 2048-byte buffers for the templates

        sbTemplate1 = New StringBuilder(m_sFPTemplate, iTEMPLATESIZE)
        ' The constructor grows the capacity if the template is longer than 2048 characters.
        ' Shrinking it back below the length then throws, and the error handler turns that
        ' into a return of 1.
        sbTemplate1.Capacity = iTEMPLATESIZE

        ' Writes into a local variable, so the enrolled template and its flag are left
        ' untouched.
        iReturn = MakeTemplate(sFileName, sFPTemplate2)
        If iReturn <> 0 Then
            VerifyFingerFromFile = 1
            Exit Function
        End If

        sbTemplate2 = New StringBuilder(sFPTemplate2, iTEMPLATESIZE)
        sbTemplate2.Capacity = iTEMPLATESIZE

        iReturn = fnMatchTemplates(sbTemplate1, sbTemplate2, iScore)
        If iReturn <> 0 Then
            m_sLastError = "Error verifying templates (" & iReturn.ToString & ")."
            VerifyFingerFromFile = 1
            Exit Function
        End If

        ' May show a message box with the score, which blocks until the user closes it.
        bMatch = IsMatch(iScore)

        VerifyFingerFromFile = 0

        Exit Function

Error_Handler:

        m_sLastError = "Error (clsMUGPDACrossmatch.VerifyFingerFromFile): " & CStr(Err.Number) & " - " & Err.Description
        VerifyFingerFromFile = 1

    End Function

    Public Function VerifyTemplatesFromFiles(ByVal sFileName1 As String, ByVal sFileName2 As String, ByRef bMatch As Boolean) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyTemplatesFromFiles

        ' Loads two previously created templates from file and verifies them.

        On Error GoTo Error_Handler

        ' Returns 0 on success or 1 if there was an error; bMatch tells whether the templates match.

        Dim sbTemplate1 As StringBuilder        ' Template 1 (from file 'sFileName1')
        Dim sbTemplate2 As StringBuilder        ' Template 2 (from file 'sFileName2')
        Dim iReturn As Integer
        Dim iScore As Short                     ' Score returned from Crossmatch DLL
        Dim sEnrolledTemplate As String = m_sFPTemplate         ' The enrolled template and its flag,
        Dim bFingerEnrolled As Boolean = m_bFingerEnrolled      '   put back before returning

        ' Load template 1 from a file...

        iReturn = LoadTemplateFromFile(sFileName1)
        If iReturn <> 0 Then
            m_bFingerEnrolled = bFingerEnrolled
            VerifyTemplatesFromFiles = 1
            Exit Function
        End If

        ' Create pre-allocated 2048-byte buffers for the templates

        sbTemplate1 = New StringBuilder(m_sFPTemplate, iTEMPLATESIZE)
        sbTemplate1.Capacity = iTEMPLATESIZE

        ' Load template 2 from a file...

        iReturn = LoadTemplateFromFile(sFileName2)
        If iReturn <> 0 Then
            m_sFPTemplate = sEnrolledTemplate
            m_bFingerEnrolled = bFingerEnrolled
            VerifyTemplatesFromFiles = 1
            Exit Function
        End If

        sbTemplate2 = New StringBuilder(m_sFPTemplate, iTEMPLATESIZE)
        ' Same 2048-character limit as template 1. A longer template throws here and the call
        ' returns 1.
        sbTemplate2.Capacity = iTEMPLATESIZE
        m_sFPTemplate = sEnrolledTemplate
        m_bFingerEnrolled = bFingerEnrolled

        iReturn = fnMatchTemplates(sbTemplate1, sbTemplate2, iScore)
        If iReturn <> 0 Then
            m_sLastError = "Error verifying templates (" & iReturn.ToString & ")."
            VerifyTemplatesFromFiles = 1
            Exit Function
        End If

        bMatch = IsMatch(iScore)

        VerifyTemplatesFromFiles = 0

        Exit Function

Error_Handler:

        m_sFPTemplate = sEnrolledTemplate
        m_bFingerEnrolled = bFingerEnrolled
        m_sLastError = "Error (clsMUGPDACrossmatch.VerifyTemplatesFromFiles): " & CStr(Err.Number) & " - " & Err.Description
        VerifyTemplatesFromFiles = 1

    End Function

    Private Function MakeTemplate(ByVal sFileName As String, ByRef sFPTemplate As String) As Integer

        ' Pre-allocate buffers for Crossmatch calls.  The buffer can never grow in size.  If it did then
        '   the String Builder's contents would probably move and would present problems, such as lost data.
        '   2K buffers appear to satisfy the requirements.

        Dim iReturn As Integer
        Dim sbFileName As StringBuilder = New StringBuilder(sFileName)
        ' The native call writes into this buffer, so it is filled with 2048 null characters
        ' up front rather than grown later.
        Dim sbTemplate As StringBuilder = New StringBuilder(New String(ChrW(0), iTEMPLATESIZE))     ' Holds current template; 2048 null-filled buffer

        On Error GoTo Error_Handler

        ' The image file is checked before the native call so that a missing file gives a
        ' readable message instead of a DLL error code.
        If Not File.Exists(sFileName) Then
            m_sLastError = "Image File does not exist for enroll - " & sFileName & "."
            MakeTemplate = 1
            Exit Function
        End If

        iReturn = fnEnrollPrint(sbFileName, sbTemplate)
        If iReturn <> 0 Then
            m_sLastError = "Error creating template (" & iReturn.ToString & ")."
            MakeTemplate = 1
            Exit Function
        End If

        sFPTemplate = sbTemplate.ToString

        Return 0

Error_Handler:

        m_sLastError = "Error (clsMUGPDACrossmatch.MakeTemplate): " & CStr(Err.Number) & " - " & Err.Description
        MakeTemplate = 1

    End Function

#Region " Private "

    ''' <summary>
    ''' A score equal to the threshold counts as a match. With the default threshold of 70, a
    ''' score of 70 matches and 69 does not.
    ''' </summary>
    Private Function IsMatch(ByVal iScore As Integer) As Boolean

        If m_bDisplayScore Then
            MsgBox("Score: " & iScore.ToString, MsgBoxStyle.OkOnly, "Display Score")
        End If
        If iScore >= m_iMatchThreshold Then
            Return True
        End If

        Return False

    End Function

#End Region

End Class
