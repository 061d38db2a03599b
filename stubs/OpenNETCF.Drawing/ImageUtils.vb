' Stand-in for the OpenNETCF imaging helpers (OpenNETCF.Drawing.Imaging.ImageUtils.Rotate): a real
' rotation of a bitmap by a quarter turn, done with System.Drawing.
Namespace OpenNETCF.Drawing.Imaging

    Public Enum RotationAngle
        Zero = 0
        Clockwise90 = 90
    End Enum

    Public Class ImageUtils
        ''' <summary>A new bitmap holding oBitmap turned clockwise by eAngle.</summary>
        Public Shared Function Rotate(ByVal oBitmap As System.Drawing.Bitmap, ByVal eAngle As RotationAngle) As System.Drawing.Bitmap
            Dim oRotated As New System.Drawing.Bitmap(oBitmap)
            If eAngle = RotationAngle.Clockwise90 Then oRotated.RotateFlip(System.Drawing.RotateFlipType.Rotate90FlipNone)
            Return oRotated
        End Function
    End Class

End Namespace
