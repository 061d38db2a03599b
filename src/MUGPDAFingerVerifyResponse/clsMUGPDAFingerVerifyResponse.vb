' Shows a finger search or verify result by creating the response form, blocking in its Display
' until the user closes it, then disposing it.
Option Strict Off
Option Explicit On

Public Class clsMUGPDAFingerVerifyResponse
    Public Enum FingerVerifyType
        FingerVerifyType_Search = 1
        FingerVerifyType_Verify = 2
    End Enum

    Public Sub Display(ByVal eFingerVerifyType As FingerVerifyType, ByVal bMatch As Boolean, ByRef oBitmap As Bitmap)

        Dim frm As frmFingerVerifyResponse
        frm = New frmFingerVerifyResponse
        frm.Display(eFingerVerifyType, bMatch, oBitmap)
        frm.Dispose()
        frm = Nothing

    End Sub

End Class
