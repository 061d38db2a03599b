' Wraps a native fingerprint matcher library behind the clsIFFPMatcher interface, passing
' templates as text in StringBuilder buffers. The constructor reads the match threshold and
' score-display setting from an ini file beside the assembly. InitMatcher must run before the
' other calls, because the maximum template size it fetches sizes every template buffer. Enrolling
' or loading a template stores it in m_sFPTemplate, makes it the native matcher's reference and
' sets m_bFingerEnrolled. Verification builds or reads a second template, matches it against that
' reference and compares the returned score with the threshold. The public Integer methods return
' 0 on success and 1 on failure, with the reason left for LastError.
Option Explicit On 

Imports System.IO
Imports System.Reflection
Imports LordaRel

Public Class clsMUGPDAFPMatcherDWPFP
    Implements MUGPDAIFFPMatcher.clsIFFPMatcher


#Region " FPMatcherDWPFP.DLL imports"
    ''' <summary>
    ''' Writes the largest template size into its ByRef argument; InitMatcher treats any nonzero
    ''' return as failure.
    ''' </summary>
    Declare Function fnGetMaxTemplateSize Lib "FPMatcherDWPFP.dll" Alias "fnGetMaxTemplateSize" (ByRef iMaxSize As Integer) As Integer
    ''' <summary>
    ''' The bitmap argument goes through clsAnsiTextMarshaler so its embedded NUL bytes reach native
    ''' code; the template and message buffers are preallocated by the caller, and their sizes are
    ''' passed by reference alongside them.
    ''' </summary>
    Declare Function DWPFP_ExtractTemplateFromBMP Lib "FPMatcherDWPFP.dll" Alias "DWPFP_ExtractTemplateFromBMP" (<System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.CustomMarshaler, MarshalTypeRef:=GetType(clsAnsiTextMarshaler))> ByVal sbBmp As System.Text.StringBuilder, ByRef lBmpLength As Long, ByVal sbFPTemplate As System.Text.StringBuilder, ByRef lTemplateLength As Long, ByVal sbErrorMsg As System.Text.StringBuilder, ByRef lMaxMsg As Long) As Integer
    ''' <summary>
    ''' Makes the given template the reference for later MatchNextTemplate calls; a nonzero return
    ''' is an error, with text in the message buffer.
    ''' </summary>
    Declare Function DWPFP_ResetMatcher Lib "FPMatcherDWPFP.dll" Alias "DWPFP_ResetMatcher" (ByVal sbFPTemplate As System.Text.StringBuilder, ByVal sbErrorMsg As System.Text.StringBuilder, ByRef lMaxMsg As Long) As Integer
    ''' <summary>
    ''' Matches the template against the reference set by the most recent ResetMatcher; a negative
    ''' return is an error, and anything else is the score handed to IsMatch.
    ''' </summary>
    Declare Function DWPFP_MatchNextTemplate Lib "FPMatcherDWPFP.dll" Alias "DWPFP_MatchNextTemplate" (ByVal sbFPTemplate As System.Text.StringBuilder, ByVal sbErrorMsg As System.Text.StringBuilder, ByRef lMaxMsg As Long) As Integer
#End Region

#Region " Class Level Variables "
    ''' <summary>
    ''' Ends with a separator so the ini file name can be appended directly.
    ''' </summary>
    Private m_sPath As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) & Path.DirectorySeparatorChar
    Private m_sLastError As String
    ''' <summary>
    ''' The enrolled template text, kept in step with the native reference and written out by
    ''' WriteTemplateToFile.
    ''' </summary>
    Private m_sFPTemplate As String
    ''' <summary>
    ''' Stays 0 until InitMatcher succeeds; it is the capacity of every template buffer and the
    ''' output size given to the extractor.
    ''' </summary>
    Private m_iMaxTemplateSize As Integer
    ''' <summary>
    ''' Gates WriteTemplateToFile and VerifyFingerFromFile; enroll and load clear it first, so a
    ''' failed attempt leaves no finger enrolled.
    ''' </summary>
    Private m_bFingerEnrolled As Boolean = False
    ''' <summary>
    ''' Characters in each error message buffer, also passed by reference as its length.
    ''' </summary>
    Private m_lErrorMsgLength As Long = 255

    ''' <summary>
    ''' Scores at or above this value count as a match; the config can override it.
    ''' </summary>
    Private m_iMatchThreshold As Integer = 70
    Private m_bDisplayScore As Boolean = False
#End Region

    Public Function LastError() As String Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LastError
        Return m_sLastError
    End Function


    ''' <summary>
    ''' If the config fails to load, a message box is shown and the defaults stay in force:
    ''' threshold 70 and no score display.
    ''' </summary>
    Public Sub New()
        Dim lReturn As Integer
        Dim oConfig As New clsConfig

        lReturn = oConfig.LoadConfiguration(m_sPath & "MUGPDAWkst.ini")
        If lReturn <> 0 Then
            MsgBox("Error reading configuration.  Please check configuration." & vbNewLine & oConfig.LastError(), , "FPMatcherDWPFP")
            Exit Sub
        End If

        ' An empty setting keeps the default; there is no error handler here, so text that CType
        ' cannot convert throws out of the constructor.
        If oConfig.FPMatchThreshold <> "" Then
            m_iMatchThreshold = CType(oConfig.FPMatchThreshold, Integer)
        End If

        m_bDisplayScore = oConfig.FPDisplayScore
    End Sub


    ''' <summary>
    ''' Returns 1 with LastError set if the native size query fails or raises an error.
    ''' </summary>
    Public Function InitMatcher() As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.InitMatcher
        Dim lReturn As Integer = 1
        Dim iReturn As Integer

        On Error GoTo ErrHand

        '******** make sure this DLL is in the MDW directory.
        MsgBox("get max template size")
        iReturn = fnGetMaxTemplateSize(m_iMaxTemplateSize)
        MsgBox("m_iMaxTemplateSize = " & m_iMaxTemplateSize.ToString())
        If iReturn <> 0 Then
            m_sLastError = "Error on GetMaxTemplateSize (" & iReturn.ToString() & ")."
            Return lReturn
        End If

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.InitMatcher): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function


    ''' <summary>
    ''' Extracts a template from a bitmap file, then makes it the native reference; it succeeds only
    ''' if both steps succeed.
    ''' </summary>
    Public Function EnrollFingerFromFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.EnrollFingerFromFile
        Dim iReturn As Integer
        Dim lErrorMsgLength As Long = m_lErrorMsgLength
        Dim sbErrorMsg As New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer)))
        Dim sbFPTemplate As System.Text.StringBuilder
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        m_bFingerEnrolled = False

        ' MakeTemplate writes straight into m_sFPTemplate, so a failure after extraction still
        ' replaces the old template text, although the flag stays False.
        iReturn = MakeTemplate(sFileName, m_sFPTemplate)
        If iReturn <> 0 Then
            Return lReturn
        End If

        '********* reset the matcher thing
        sbFPTemplate = New System.Text.StringBuilder(m_sFPTemplate, m_iMaxTemplateSize)
        sbFPTemplate.Capacity = m_iMaxTemplateSize
        ' The template is copied into a builder sized to the maximum template size before the
        ' native matcher is re-primed with it.
        iReturn = DWPFP_ResetMatcher(sbFPTemplate, sbErrorMsg, lErrorMsgLength)
        If iReturn <> 0 Then
            ' error
            m_sLastError = "Error on ResetMatcher: " & sbErrorMsg.ToString()
            Return lReturn
        End If

        m_bFingerEnrolled = True

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.EnrollFingerFromFile): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function

    ''' <summary>
    ''' Reads the whole file as text into sBuffer; it returns 1 with LastError set if the file is
    ''' missing or reading fails.
    ''' </summary>
    Private Function LoadFileToBuffer(ByVal sFileName As String, ByRef sBuffer As String) As Integer
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        If Not File.Exists(sFileName) Then
            m_sLastError = "File does not exist to load - " & sFileName & "."
            Return lReturn
        End If


        Dim oTextReader As StreamReader = New StreamReader(sFileName)

        sBuffer = oTextReader.ReadToEnd()

        oTextReader.Close()

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.LoadFileToBuffer): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function


    ''' <summary>
    ''' Same flow as EnrollFingerFromFile, but the template comes from a text file that
    ''' WriteTemplateToFile wrote, not from a bitmap.
    ''' </summary>
    Public Function LoadTemplateFromFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.LoadTemplateFromFile
        Dim iReturn As Integer
        Dim lErrorMsgLength As Long = m_lErrorMsgLength
        Dim sbErrorMsg As New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer)))
        Dim sbFPTemplate As System.Text.StringBuilder
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        m_bFingerEnrolled = False

        If Not File.Exists(sFileName) Then
            m_sLastError = "Template File does not exist to load - " & sFileName & "."
            Return lReturn
        End If

        ' Reads the file directly into m_sFPTemplate, replacing the previous template before the
        ' native reset is attempted.
        iReturn = LoadFileToBuffer(sFileName, m_sFPTemplate)
        If iReturn <> 0 Then
            Return lReturn
        End If

        '********* reset the matcher thing
        sbFPTemplate = New System.Text.StringBuilder(m_sFPTemplate, m_iMaxTemplateSize)
        sbFPTemplate.Capacity = m_iMaxTemplateSize
        iReturn = DWPFP_ResetMatcher(sbFPTemplate, sbErrorMsg, lErrorMsgLength)
        If iReturn <> 0 Then
            ' error
            m_sLastError = "Error on ResetMatcher: " & sbErrorMsg.ToString()
            Return lReturn
        End If

        m_bFingerEnrolled = True

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.LoadTemplateFromFile): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function


    ''' <summary>
    ''' Saves the current template as text; it is refused unless a finger is enrolled.
    ''' </summary>
    Public Function WriteTemplateToFile(ByVal sFileName As String) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.WriteTemplateToFile
        Dim oTextWriter As TextWriter
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        If Not m_bFingerEnrolled Then
            m_sLastError = "Finger must be enrolled before template can be written to file."
            Return lReturn
        End If

        ' Any existing file is deleted first, so the output holds only the current template.
        If File.Exists(sFileName) Then
            File.Delete(sFileName)
        End If

        oTextWriter = New StreamWriter(sFileName)
        oTextWriter.Write(m_sFPTemplate)
        oTextWriter.Close()

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAIdentix.WriteTemplateToFile): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function

    ''' <summary>
    ''' Extracts a template from the bitmap and scores it against the enrolled reference; bMatch is
    ''' set only when the method returns 0.
    ''' </summary>
    Public Function VerifyFingerFromFile(ByVal sFileName As String, ByRef bMatch As Boolean) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyFingerFromFile
        Dim iReturn As Integer
        Dim sPassData As String
        Dim lErrorMsgLength As Long = m_lErrorMsgLength
        Dim sbErrorMsg As New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer)))
        Dim sbFPTemplate As System.Text.StringBuilder
        Dim iScore As Short
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        If Not m_bFingerEnrolled Then
            m_sLastError = "Finger must be enrolled before verification takes place."
            Return lReturn
        End If

        ' The new template goes into a local, so the enrolled template and native reference are
        ' left unchanged.
        iReturn = MakeTemplate(sFileName, sPassData)
        If iReturn <> 0 Then
            Return lReturn
        End If

        sbFPTemplate = New System.Text.StringBuilder(sPassData, m_iMaxTemplateSize)
        sbFPTemplate.Capacity = m_iMaxTemplateSize

        iReturn = DWPFP_MatchNextTemplate(sbFPTemplate, sbErrorMsg, lErrorMsgLength)
        ' Only negative returns are errors; 0 is a valid score and, with threshold 70, gives
        ' bMatch = False.
        If iReturn < 0 Then
            m_sLastError = "Error verifying templates: " & sbErrorMsg.ToString()
            Return lReturn
        End If
        iScore = CType(iReturn, Short)

        bMatch = IsMatch(iScore)

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.VerifyFingerFromFile): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function

    ''' <summary>
    ''' Compares two saved template files: the first is temporarily made the native reference, and
    ''' the second is matched against it.
    ''' </summary>
    Public Function VerifyTemplatesFromFiles(ByVal sFileName1 As String, ByVal sFileName2 As String, ByRef bMatch As Boolean) As Integer Implements MUGPDAIFFPMatcher.clsIFFPMatcher.VerifyTemplatesFromFiles
        Dim iReturn As Integer
        Dim sPassData As String
        Dim lErrorMsgLength As Long = m_lErrorMsgLength
        Dim sbErrorMsg As New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer)))
        Dim sbFPTemplate As System.Text.StringBuilder
        Dim iScore As Short
        Dim lReturn As Integer = 1
        ' Snapshot of the enrollment, restored on every exit path, including ErrHand.
        Dim sEnrolledTemplate As String = m_sFPTemplate
        Dim bFingerEnrolled As Boolean = m_bFingerEnrolled

        On Error GoTo ErrHand

        ' Loading the first file replaces the enrolled template and the native matcher state; both
        ' are put back before returning, so later verifications still use the earlier enrollment.
        iReturn = LoadTemplateFromFile(sFileName1)
        If iReturn <> 0 Then
            RestoreEnrollment(sEnrolledTemplate, bFingerEnrolled)
            Return lReturn
        End If

        ' The second file is read raw as template text; no bitmap extraction happens here.
        iReturn = LoadFileToBuffer(sFileName2, sPassData)
        If iReturn <> 0 Then
            RestoreEnrollment(sEnrolledTemplate, bFingerEnrolled)
            Return lReturn
        End If

        sbFPTemplate = New System.Text.StringBuilder(sPassData, m_iMaxTemplateSize)
        sbFPTemplate.Capacity = m_iMaxTemplateSize

        iReturn = DWPFP_MatchNextTemplate(sbFPTemplate, sbErrorMsg, lErrorMsgLength)
        ' Restored before the result is checked, so the error path also leaves the earlier
        ' enrollment in place.
        RestoreEnrollment(sEnrolledTemplate, bFingerEnrolled)
        If iReturn < 0 Then
            m_sLastError = "Error verifying templates: " & sbErrorMsg.ToString()
            Return lReturn
        End If
        iScore = CType(iReturn, Short)

        bMatch = IsMatch(iScore)

        Return 0
ErrHand:
        RestoreEnrollment(sEnrolledTemplate, bFingerEnrolled)
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.VerifyTemplatesFromFiles): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function


    ''' <summary>
    ''' Puts back the enrolled template and its flag after VerifyTemplatesFromFiles loaded others,
    ''' and makes that template the native matcher's reference again. Its own message buffer keeps
    ''' the caller's error text.
    ''' </summary>
    Private Sub RestoreEnrollment(ByVal sEnrolledTemplate As String, ByVal bFingerEnrolled As Boolean)
        Dim lErrorMsgLength As Long = m_lErrorMsgLength

        m_sFPTemplate = sEnrolledTemplate
        m_bFingerEnrolled = bFingerEnrolled
        ' The native matcher is re-primed only when a finger was enrolled before; otherwise the
        ' flag stays False, and verification and writing are refused until a new enrollment.
        If m_bFingerEnrolled Then DWPFP_ResetMatcher(New System.Text.StringBuilder(m_sFPTemplate, m_iMaxTemplateSize), New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer))), lErrorMsgLength)
    End Sub

    ''' <summary>
    ''' Reads a bitmap file and asks the native extractor for its template; returns 0 and fills
    ''' sFPTemplate only when extraction reports 0.
    ''' </summary>
    Private Function MakeTemplate(ByVal sFileName As String, ByRef sFPTemplate As String) As Integer
        Dim iReturn As Integer
        Dim sBmp As String
        Dim sbBmp As New System.Text.StringBuilder(sFileName)
        ' The output buffer is prefilled with m_iMaxTemplateSize NUL characters so the native side
        ' has room to write the template.
        Dim sbFPTemplate As New System.Text.StringBuilder(New String(ChrW(0), m_iMaxTemplateSize))
        Dim lErrorMsgLength As Long = m_lErrorMsgLength
        Dim sbErrorMsg As New System.Text.StringBuilder(New String(ChrW(0), CType(lErrorMsgLength, Integer)))
        Dim lReturn As Integer = 1

        On Error GoTo ErrHand

        If Not File.Exists(sFileName) Then
            m_sLastError = "Image File does not exist for enroll - " & sFileName & "."
            Return lReturn
        End If

        ' The bitmap's bytes, one character each, unchanged.
        sBmp = System.Text.Encoding.GetEncoding(28591).GetString(File.ReadAllBytes(sFileName))

        sbBmp = New System.Text.StringBuilder(sBmp)

        ' sbBmp.Length equals the file's byte count because each byte became one character; for a
        ' 1000-byte bitmap it passes 1000.
        iReturn = DWPFP_ExtractTemplateFromBMP(sbBmp, sbBmp.Length, sbFPTemplate, m_iMaxTemplateSize, sbErrorMsg, lErrorMsgLength)
        If iReturn <> 0 Then
            m_sLastError = "Error creating template (" & iReturn.ToString() & ")."
            Return lReturn
        End If

        sFPTemplate = sbFPTemplate.ToString()

        Return 0
ErrHand:
        m_sLastError = "Error (clsMUGPDAFPMatcherDWPFP.MakeTemplate): " & Err.Number & " - " & Err.Description
        Return lReturn
    End Function

    ''' <summary>
    ''' Scores equal to the threshold match: with threshold 70, a score of 70 gives True and 69
    ''' gives False.
    ''' </summary>
    Private Function IsMatch(ByVal iScore As Integer) As Boolean
        Dim bReturn As Boolean

        If m_bDisplayScore Then
            MsgBox("Score: " & iScore.ToString, , "Display Score")
        End If

        If iScore >= m_iMatchThreshold Then
            bReturn = True
        Else
            bReturn = False
        End If
        Return bReturn
    End Function
End Class

''' <summary>
''' Passes the BMP text as char*, one byte a character, with its embedded NUL characters; Mono's
''' own ANSI marshalling stops at the first NUL.
''' </summary>
Friend Class clsAnsiTextMarshaler
    Implements System.Runtime.InteropServices.ICustomMarshaler

    ''' <summary>
    ''' The factory required by the marshaling runtime; the cookie is ignored and a new instance is
    ''' returned on every call.
    ''' </summary>
    Public Shared Function GetInstance(ByVal sCookie As String) As System.Runtime.InteropServices.ICustomMarshaler
        Return New clsAnsiTextMarshaler
    End Function

    Public Function MarshalManagedToNative(ByVal oManaged As Object) As IntPtr Implements System.Runtime.InteropServices.ICustomMarshaler.MarshalManagedToNative
        ' Encodes each character back to one byte and appends a terminating NUL, so a
        ' 1000-character string becomes 1001 bytes in unmanaged memory.
        Dim abText() As Byte = System.Text.Encoding.GetEncoding(28591).GetBytes(oManaged.ToString() & ChrW(0))
        Dim pNative As IntPtr = System.Runtime.InteropServices.Marshal.AllocHGlobal(abText.Length)
        System.Runtime.InteropServices.Marshal.Copy(abText, 0, pNative, abText.Length)
        Return pNative
    End Function

    ''' <summary>
    ''' Frees the block allocated in MarshalManagedToNative once the native call returns.
    ''' </summary>
    Public Sub CleanUpNativeData(ByVal pNative As IntPtr) Implements System.Runtime.InteropServices.ICustomMarshaler.CleanUpNativeData
        System.Runtime.InteropServices.Marshal.FreeHGlobal(pNative)
    End Sub

    ''' <summary>
    ''' Nothing is copied back, so changes made by native code never reach the managed
    ''' StringBuilder.
    ''' </summary>
    Public Function MarshalNativeToManaged(ByVal pNative As IntPtr) As Object Implements System.Runtime.InteropServices.ICustomMarshaler.MarshalNativeToManaged
        Return Nothing
    End Function

    Public Sub CleanUpManagedData(ByVal oManaged As Object) Implements System.Runtime.InteropServices.ICustomMarshaler.CleanUpManagedData
    End Sub

    ''' <summary>
    ''' Returning -1 tells the runtime this marshaler does not handle a fixed-size value type.
    ''' </summary>
    Public Function GetNativeDataSize() As Integer Implements System.Runtime.InteropServices.ICustomMarshaler.GetNativeDataSize
        Return -1
    End Function
End Class
