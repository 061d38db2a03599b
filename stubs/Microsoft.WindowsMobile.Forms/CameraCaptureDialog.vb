' Stand-in for the Windows Mobile camera dialog (Microsoft.WindowsMobile.Forms.CameraCaptureDialog):
' no camera is shown; "what the camera sees" is camera.jpg of the device folder. ShowDialog copies it
' to InitialDirectory + DefaultFileName and returns OK, or returns Cancel when there is none.
Namespace Microsoft.WindowsMobile.Forms

    Public Enum CameraCaptureMode
        Still = 0
    End Enum

    Public Enum CameraCaptureStillQuality
        [Default] = 0
        Low = 1
    End Enum

    Public Class CameraCaptureDialog
        Inherits System.ComponentModel.Component
        Public Property Title As String = ""
        Public Property Mode As CameraCaptureMode
        Public Property InitialDirectory As String = ""
        Public Property DefaultFileName As String = ""
        Public Property Resolution As System.Drawing.Size
        Public Property StillQuality As CameraCaptureStillQuality

        Public Function ShowDialog() As System.Windows.Forms.DialogResult
            Dim sPhoto As String = Global.DeviceFolder.PathOf("camera.jpg")
            If Not System.IO.File.Exists(sPhoto) Then Return System.Windows.Forms.DialogResult.Cancel
            System.IO.File.Copy(sPhoto, System.IO.Path.Combine(InitialDirectory, DefaultFileName), True)
            Return System.Windows.Forms.DialogResult.OK
        End Function
    End Class

End Namespace
