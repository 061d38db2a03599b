Option Explicit On

Imports System.Drawing
Imports System.Drawing.Imaging

''' <summary>
''' Paint helper of the DAP capture: turns one sensor frame (one grey byte a pixel, row by row)
''' into an 8-bit grey bitmap shown in a picture box.
''' </summary>
Public Class clsMUGPDAFingerImportUIDAPLl

    Private m_sLastError As String = ""

    Public Function GetLastError() As String
        GetLastError = m_sLastError
    End Function

    ''' <summary>
    ''' Returns 0 with the frame in pbImage.Image (the earlier image is disposed), or 1 with the
    ''' reason in GetLastError.
    ''' </summary>
    Public Function PaintOneImage(ByRef oImage As Byte(), ByVal iHeight As Integer, ByVal iWidth As Integer, ByVal pbImage As System.Windows.Forms.PictureBox) As Integer

        On Error GoTo ErrorHandler

        Dim oBitmap As Bitmap
        Dim oPalette As ColorPalette
        Dim oData As BitmapData
        Dim oOld As Image
        Dim I As Integer

        PaintOneImage = 1
        m_sLastError = ""

        If oImage Is Nothing OrElse oImage.Length < iHeight * iWidth Then
            m_sLastError = "clsMUGPDAFingerImportUIDAPLl.PaintOneImage: the frame holds fewer than " & iHeight & " x " & iWidth & " pixels."
            Exit Function
        End If

        oBitmap = New Bitmap(iWidth, iHeight, PixelFormat.Format8bppIndexed)
        oPalette = oBitmap.Palette
        For I = 0 To 255
            oPalette.Entries(I) = Color.FromArgb(I, I, I)
        Next
        oBitmap.Palette = oPalette

        ' Bitmap rows are padded to the stride, so the frame is copied a row at a time.
        oData = oBitmap.LockBits(New Rectangle(0, 0, iWidth, iHeight), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed)
        For I = 0 To iHeight - 1
            System.Runtime.InteropServices.Marshal.Copy(oImage, I * iWidth, New IntPtr(oData.Scan0.ToInt64 + CLng(I) * oData.Stride), iWidth)
        Next
        oBitmap.UnlockBits(oData)

        oOld = pbImage.Image
        pbImage.Image = oBitmap
        If Not oOld Is Nothing Then oOld.Dispose()
        pbImage.Refresh()

        Return 0

ErrorHandler:
        m_sLastError = "clsMUGPDAFingerImportUIDAPLl.PaintOneImage: " & Err.Number & " - " & Err.Description

    End Function

End Class
