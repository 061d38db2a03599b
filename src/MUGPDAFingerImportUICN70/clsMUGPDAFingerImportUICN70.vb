''' <summary>
''' CN70 finger capture: the USB-sensor finger capture of the DAP plug-in, unchanged.
''' </summary>
Public Class clsMUGPDAFingerImportUICN70
    Inherits MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
End Class
