''' <summary>
''' Mi3c finger capture: the USB-sensor finger capture of the DAP plug-in, unchanged.
''' </summary>
Public Class clsMUGPDAFingerImportUIMi3c
    Inherits MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
End Class
