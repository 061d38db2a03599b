''' <summary>
''' Mi3c finger capture. The suite holds no capture of its own for this device, so this plug-in is the
''' USB-sensor finger capture of the DAP plug-in, unchanged.
''' </summary>
Public Class clsMUGPDAFingerImportUIMi3c
    Inherits MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
End Class
