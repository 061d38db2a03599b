' Checks an image's quality through an external native routine, which reports a score plus
' minutia, core and delta counts through the ByRef arguments. The image is first re-saved as a BMP
' beside the source file, and that BMP's path is passed to the native routine. The result is 0 on
' success and 1 on failure, and each failure stores a message that LastError returns.
Option Explicit On
Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Text

Public Class clsMUGPDAFPQualityCheck
    Private m_sLastError As String
    ''' <summary>
    ''' The native routine writes a zero-terminated error message into the byte buffer, up to the
    ''' length given.
    ''' </summary>
    Private Declare Function FC2_QualityCheck Lib "FC2_QualityCheck.dll" (ByVal sbFileName As StringBuilder, ByRef QualityScore As Long, ByRef MinutiaCount As Long, ByRef CoreCount As Long, ByRef DeltaCount As Long, ByVal ErrMsg() As Byte, ByVal ErrMsgLen As Long) As Integer

    Sub New()
        m_sLastError = ""
    End Sub

    Public Function LastError() As String
        LastError = m_sLastError
    End Function


    Public Function QualityCheckFC2(ByVal sFileName As String, ByRef iQualityScore As Long, ByRef iMinutiaCount As Long, ByRef iCoreCount As Long, ByRef iDeltaCount As Long) As Integer
        Dim bmpTemp As Bitmap
        Dim iRetValue As Integer
        Dim sBmpFile As String
        Dim sErrMsg As String
        Dim i As Integer
        Dim abyError() As Byte
        Dim fi As FileInfo
        Dim sLocalDir As String

        On Error GoTo ErrorHandler

        ' Failure is the default, and only the success path sets 0.
        QualityCheckFC2 = 1

        fi = New FileInfo(sFileName)

        sLocalDir = fi.DirectoryName
        ' Because the temporary name is fixed, a file already at that path is deleted first, then
        ' removed again after the native call.
        sBmpFile = Path.Combine(sLocalDir, "qcfc2bp.bmp")

        sErrMsg = ""
        ' ReDim gives indexes 0 to 256, and 256 is the length passed to the routine.
        ReDim abyError(256)
        iRetValue = 0
        i = 0

        If File.Exists(sBmpFile) Then
            File.Delete(sBmpFile)
        End If
        bmpTemp = New Bitmap(sFileName)
        ' Re-saving means the native routine receives a BMP whatever format the source was.
        bmpTemp.Save(sBmpFile, ImageFormat.Bmp)
        bmpTemp.Dispose()
        bmpTemp = Nothing

        For i = 1 To 256
            sErrMsg = sErrMsg & " "
        Next

        iRetValue = FC2_QualityCheck(New StringBuilder(sBmpFile), iQualityScore, iMinutiaCount, iCoreCount, iDeltaCount, abyError, 256)

        If iRetValue <> 0 Then
            sErrMsg = ""
            ' The bytes are copied one character each, up to the first zero byte that ends the
            ' message.
            For i = 0 To 255
                If abyError(i) = 0 Then Exit For
                sErrMsg = sErrMsg & ChrW(abyError(i))
            Next
            ' For example, return code 5 with message "bad" gives "FC2 Error - (5) bad".
            m_sLastError = "FC2 Error - (" & iRetValue.ToString & ") " & sErrMsg
            If File.Exists(sBmpFile) Then
                File.Delete(sBmpFile)
            End If
            QualityCheckFC2 = 1
            Exit Function
        End If

        If File.Exists(sBmpFile) Then
            File.Delete(sBmpFile)
        End If
        QualityCheckFC2 = 0
        Exit Function
' Any exception is reported with the type name, error number and description.
ErrorHandler:
        If Not bmpTemp Is Nothing Then bmpTemp.Dispose()
        m_sLastError = "Error (" & Me.GetType().ToString & ".QualityCheckFC2): " & Err.Number & " - " & Err.Description
        QualityCheckFC2 = 1
        Exit Function
    End Function
End Class
