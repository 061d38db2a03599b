Imports DSVII_CogentFPConverterWrapper

''' <summary>
''' Matcher plug-in over the device SDK's Cogent converter, built like the Identix plug-in: the
''' same settings, and every operation stops unless the Cogent software is licensed.
''' </summary>
Public Class clsMUGPDAFPMatcherCogent
    Implements MUGPDAIFFPMatcher.clsIFFPMatcher

    ''' <summary>
    ''' This assembly's folder with a trailing separator, so a file name can be appended directly.
    ''' The constructor reads MUGPDAWkst.ini from here.
    ''' </summary>
    Private m_sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location) & System.IO.Path.DirectorySeparatorChar
    Private m_sLastError As String
    ''' <summary>
    ''' One converter serves the object's whole life. It supplies the licence flag, the encoding and
    ''' the match score.
    ''' </summary>
    Private m_oCogentFPConverter As sdCogentFPConverter = New sdCogentFPConverter
    ''' <summary>
    ''' The enrolled template. Its contents count only while m_bFingerEnrolled is True.
    ''' </summary>
    Private m_oFPTemplate() As Byte
    Private m_bFingerEnrolled As Boolean = False
    ''' <summary>
    ''' This default stays when the configuration cannot be read or leaves FPMatchThreshold blank.
    ''' </summary>
    Private m_iMatchThreshold As Int32 = 200
    Private m_bDisplayScore As Boolean = False

    Public Function LastError() As String Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LastError
        Return m_sLastError
    End Function

    Public Sub New()
        Dim oConfig As LordaRel.clsConfig
        Dim iReturn As Int32

        oConfig = New LordaRel.clsConfig()
        ' A read failure only shows a message box, so the object is still built with the default
        ' threshold and no score display.
        iReturn = oConfig.LoadConfiguration(m_sPath & "MUGPDAWkst.ini")
        If iReturn <> 0 Then
            MsgBox("Error reading configuration.  Please check configuration." & vbCrLf & oConfig.LastError(), MsgBoxStyle.OkOnly, "FPMatcherCogent")
        Else
            If oConfig.FPMatchThreshold <> "" Then
                ' CType raises for non-numeric text, and the constructor has no handler, so the
                ' error reaches whoever creates the matcher.
                m_iMatchThreshold = CType(oConfig.FPMatchThreshold, Int32)
            End If
            m_bDisplayScore = oConfig.FPDisplayScore
        End If
    End Sub

    Public Function InitMatcher() As Int32 Implements MUGPDAIFFPMatcher.clsIFFPMatcher.InitMatcher
        ' There is nothing to prepare here. The converter is created with its field, and the
        ' licence is checked on each operation.
        Return 0
    End Function

    Public Function EnrollFingerFromFile(ByVal sFileName As String) As Int32 Implements MUGPDAIFFPMatcher.clsIFFPMatcher.EnrollFingerFromFile
        Dim iError As Int32

        ' Every early exit and the error handler leave this 1 in place; only Return 0 reports
        ' success.
        EnrollFingerFromFile = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If

        ' Cleared before encoding, so a failed enrol leaves no usable template behind, not even
        ' the previous one.
        m_bFingerEnrolled = False

        ' MakeTemplate fills the template field through its ByRef parameter. It checks the licence
        ' again and that the file exists.
        iError = MakeTemplate(sFileName, m_oFPTemplate)
        If iError <> 0 Then
            m_sLastError = "Error enrolling: " & m_sLastError
            Exit Function
        Else
            m_bFingerEnrolled = True
        End If

        Return 0

HandleErr:
        m_sLastError = "Error (clsMUGPDACogent.EnrollFingerFromFile): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Public Function LoadTemplateFromFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LoadTemplateFromFile
        Dim oFS As System.IO.FileStream

        LoadTemplateFromFile = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If

        m_bFingerEnrolled = False

        If System.IO.File.Exists(sFileName) = False Then
            m_sLastError = "Template File does not exist to load - " & sFileName & "."
            Exit Function
        End If

        oFS = System.IO.File.OpenRead(sFileName)
        ' The upper bound is Length - 1, so a 512-byte file gives 512 slots. An empty file gives
        ' an empty template that is still flagged as enrolled.
        ReDim m_oFPTemplate(oFS.Length - 1)
        oFS.Read(m_oFPTemplate, 0, oFS.Length)
        oFS.Close()

        m_bFingerEnrolled = True

        Return 0

HandleErr:
        m_sLastError = "Error (clsMUGPDACogent.LoadTemplateFromFile): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Public Function WriteTemplateToFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.WriteTemplateToFile
        Dim oFS As System.IO.FileStream

        WriteTemplateToFile = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If
        ' This check stops a cleared or never-set template from being written.
        If m_bFingerEnrolled = False Then
            m_sLastError = "Finger must be enrolled before template can be written to file."
            Exit Function
        End If

        ' Deleting first means Create starts from an empty file.
        If System.IO.File.Exists(sFileName) Then
            System.IO.File.Delete(sFileName)
        End If
        oFS = System.IO.File.Create(sFileName)
        oFS.Write(m_oFPTemplate, 0, m_oFPTemplate.Length)
        oFS.Close()

        Return 0

HandleErr:
        m_sLastError = "Error (clsMUGPDACogent.WriteTemplateToFile): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Public Function VerifyFingerFromFile(ByVal sFileName As String, ByRef bMatch As Boolean) As Int32 Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyFingerFromFile
        Dim iMatchScore As Int32
        Dim iError As Int32
        ' Declared as Object to take whatever the converter returns for the probe image. It is
        ' passed to the match call unchanged.
        Dim oImageTemplate As Object = Nothing

        VerifyFingerFromFile = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If
        If m_bFingerEnrolled = False Then
            m_sLastError = "Finger must be enrolled before verification takes place."
            Exit Function
        End If

        ' The probe image is encoded into this local variable, so the enrolled template is left
        ' untouched.
        iError = MakeTemplate(sFileName, oImageTemplate)
        If iError <> 0 Then
            m_sLastError = "Error enrolling: " & m_sLastError
            Exit Function
        End If

        ' Scores the enrolled template against the probe. bMatch is assigned only here, so every
        ' earlier exit leaves the caller's value as it was.
        iMatchScore = m_oCogentFPConverter.MatchCogentFpTemplates(m_oFPTemplate, oImageTemplate)
        bMatch = IsMatch(iMatchScore)

        Return 0

HandleErr:
        m_sLastError = "Error (clsMUGPDACogent.VerifyFingerFromFile): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Public Function VerifyTemplatesFromFiles(ByVal sFileName1 As String, ByVal sFileName2 As String, ByRef bMatch As Boolean) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyTemplatesFromFiles
        Dim iError As Integer
        Dim iMatchScore As Int32
        Dim oTempTemplate() As Byte
        ' Snapshot of the enrolled state. Both loads below overwrite the fields, and each exit
        ' path, including the error handler, restores them from these locals.
        Dim oEnrolledTemplate() As Byte = m_oFPTemplate
        Dim bFingerEnrolled As Boolean = m_bFingerEnrolled

        VerifyTemplatesFromFiles = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If
        iError = LoadTemplateFromFile(sFileName1)
        If iError <> 0 Then
            m_oFPTemplate = oEnrolledTemplate
            m_bFingerEnrolled = bFingerEnrolled
            Exit Function
        End If
        ' The second load's ReDim creates a new array, so this reference keeps the first file's
        ' bytes.
        oTempTemplate = m_oFPTemplate
        iError = LoadTemplateFromFile(sFileName2)
        If iError <> 0 Then
            m_oFPTemplate = oEnrolledTemplate
            m_bFingerEnrolled = bFingerEnrolled
            Exit Function
        End If

        ' File 2's template, now in the field, is compared with file 1's. The enrolled template
        ' plays no part in the score.
        iMatchScore = m_oCogentFPConverter.MatchCogentFpTemplates(m_oFPTemplate, oTempTemplate)
        bMatch = IsMatch(iMatchScore)
        m_oFPTemplate = oEnrolledTemplate
        m_bFingerEnrolled = bFingerEnrolled

        Return 0

HandleErr:
        m_oFPTemplate = oEnrolledTemplate
        m_bFingerEnrolled = bFingerEnrolled
        m_sLastError = "Error (clsMUGPDACogent.VerifyTemplatesFromFiles): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Private Function IsSoftwareLicensed() As Boolean
        ' Read on every public operation and again inside MakeTemplate. Any value other than 1
        ' stops the call and leaves the licence message in LastError.
        If m_oCogentFPConverter.SoftwareLicensed = 1 Then
            IsSoftwareLicensed = True
        Else
            m_sLastError = "Cogent fingerprint matching software is not licensed on this unit."
            IsSoftwareLicensed = False
        End If
    End Function

    ''' <summary>
    ''' Shared by enrol and verify: it checks the licence and that the file exists, then has the
    ''' converter encode the image file into oFPTemplate.
    ''' </summary>
    Private Function MakeTemplate(ByVal sFileName As String, ByRef oFPTemplate As Object) As Integer
        MakeTemplate = 1

        On Error GoTo HandleErr

        If IsSoftwareLicensed() = False Then
            Exit Function
        End If

        ' This check gives a readable message for a missing file rather than leaving it to the
        ' converter.
        If System.IO.File.Exists(sFileName) = False Then
            m_sLastError = "Image File does not exist for enroll - " & sFileName & "."
            Exit Function
        End If

        oFPTemplate = m_oCogentFPConverter.EncodeCogentFpTemplateFromFile(sFileName)

        Return 0

HandleErr:
        m_sLastError = "Error (clsMUGPDACogent.MakeTemplate): " & CStr(Err.Number) & " - " & Err.Description

    End Function

    Private Function IsMatch(ByVal iScore As Int32) As Boolean
        Dim bMatch As Boolean

        ' With score display on, a modal box appears on every comparison, including each
        ' VerifyTemplatesFromFiles call.
        If m_bDisplayScore = True Then
            MsgBox("Score: " & iScore.ToString, MsgBoxStyle.OkOnly, "Display Score")
        End If
        ' The test includes the threshold itself: with a configured threshold of 150, a score of
        ' 150 or more matches.
        If iScore >= m_iMatchThreshold Then
            bMatch = True
        Else
            bMatch = False
        End If

        Return bMatch
    End Function

End Class
