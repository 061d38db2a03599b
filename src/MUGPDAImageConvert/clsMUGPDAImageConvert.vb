Option Explicit On

''' <summary>
''' Converts a captured image file between the import types (BMP, JPEG, WSQ). Each function returns
''' 0 on success and FAILURE (1) on failure, with the message in LastError.
''' </summary>
Public Class clsMUGPDAImageConvert

    Private m_sLastError As String = ""

    Public Function LastError() As String
        Return m_sLastError
    End Function

    ''' <summary>
    ''' "bmp", "jpg" or "wsq"; "" with LastError for any other value (an unset type is 0).
    ''' </summary>
    Public Function GetImageTypeFileExtension(ByVal eType As clsIFImportUI.MUGPDAImageType) As String
        Select Case eType
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP
                Return "bmp"
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG
                Return "jpg"
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ
                Return "wsq"
        End Select
        m_sLastError = "clsMUGPDAImageConvert.GetImageTypeFileExtension: unknown image type " & CInt(eType)
        Return ""
    End Function

    ''' <summary>
    ''' Reads sFile (the base name, with or without the extension of eFrom) and writes
    ''' base.&lt;extension of eTo&gt; beside it. The four Integers and dValue are passed by every
    ''' caller as 0 and are not used.
    ''' </summary>
    Public Function ConvertImage(ByVal sFile As String, ByVal eFrom As clsIFImportUI.MUGPDAImageType, _
        ByVal eTo As clsIFImportUI.MUGPDAImageType, ByVal iParam1 As Integer, ByVal iParam2 As Integer, _
        ByVal iParam3 As Integer, ByVal iParam4 As Integer, ByRef dValue As Double) As Integer
        On Error GoTo ErrorHandler
        Const FAILURE As Integer = 1
        Dim oBitmap As System.Drawing.Bitmap

        Dim sFromExt As String = GetImageTypeFileExtension(eFrom)
        If sFromExt = "" Then Return FAILURE
        Dim sToExt As String = GetImageTypeFileExtension(eTo)
        If sToExt = "" Then Return FAILURE

        Dim sBase As String = sFile
        If sBase.EndsWith("." & sFromExt, StringComparison.OrdinalIgnoreCase) Then
            sBase = sBase.Substring(0, sBase.Length - sFromExt.Length - 1)
        End If
        Dim sSource As String = sBase & "." & sFromExt
        Dim sTarget As String = sBase & "." & sToExt

        If System.IO.File.Exists(sSource) = False Then
            m_sLastError = "clsMUGPDAImageConvert.ConvertImage: source file not found: " & sSource
            Return FAILURE
        End If

        'same type: the source is the result
        If eFrom = eTo Then Return 0

        oBitmap = New System.Drawing.Bitmap(sSource)
        Select Case eTo
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP
                oBitmap.Save(sTarget, System.Drawing.Imaging.ImageFormat.Bmp)
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG
                oBitmap.Save(sTarget, System.Drawing.Imaging.ImageFormat.Jpeg)
            Case clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ
                WSQCodec.Codec.Encode(oBitmap, sTarget)
        End Select
        oBitmap.Dispose()

        Return 0

ErrorHandler:
        If oBitmap Is Nothing = False Then oBitmap.Dispose()
        m_sLastError = "clsMUGPDAImageConvert.ConvertImage: " & Err.Number & " - " & Err.Description
        Return FAILURE
    End Function

End Class
