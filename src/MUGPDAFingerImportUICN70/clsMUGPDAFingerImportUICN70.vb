''' <summary>
''' CN70 finger capture. The suite holds no capture of its own for this device, so this plug-in is the
''' USB-sensor finger capture of the DAP plug-in, unchanged.
''' </summary>
Public Class clsMUGPDAFingerImportUICN70
    Inherits MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
End Class
