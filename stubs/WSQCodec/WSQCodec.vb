' Stand-in for a WSQ fingerprint codec (no served package encodes WSQ). This is NOT WSQ: it writes
' the image's grey pixels uncompressed in a simple container of its own:
' "GREY", width (Int32), height (Int32), then one byte (0 black .. 255 white) per pixel, row by row.
Namespace WSQCodec

    Public Class Codec

        Public Shared Sub Encode(ByVal oBitmap As System.Drawing.Bitmap, ByVal sOutFile As String)
            Dim iWidth As Integer = oBitmap.Width
            Dim iHeight As Integer = oBitmap.Height
            Dim oRect As New System.Drawing.Rectangle(0, 0, iWidth, iHeight)
            Dim oData As System.Drawing.Imaging.BitmapData = oBitmap.LockBits(oRect, System.Drawing.Imaging.ImageLockMode.ReadOnly, System.Drawing.Imaging.PixelFormat.Format24bppRgb)
            Dim bRow(oData.Stride - 1) As Byte
            Dim bGrey(iWidth * iHeight - 1) As Byte
            For y As Integer = 0 To iHeight - 1
                System.Runtime.InteropServices.Marshal.Copy(oData.Scan0 + y * oData.Stride, bRow, 0, oData.Stride)
                For x As Integer = 0 To iWidth - 1
                    ' Rows are stored blue, green, red.
                    bGrey(y * iWidth + x) = CByte((bRow(3 * x + 2) * 299 + bRow(3 * x + 1) * 587 + bRow(3 * x) * 114) \ 1000)
                Next
            Next
            oBitmap.UnlockBits(oData)

            Using oWriter As New System.IO.BinaryWriter(System.IO.File.Create(sOutFile))
                oWriter.Write(System.Text.Encoding.ASCII.GetBytes("GREY"))
                oWriter.Write(iWidth)
                oWriter.Write(iHeight)
                oWriter.Write(bGrey)
            End Using
        End Sub

    End Class

End Namespace
