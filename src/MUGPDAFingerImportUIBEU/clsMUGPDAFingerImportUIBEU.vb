''' <summary>
''' BEU finger capture: the USB-sensor finger capture of the DAP plug-in, unchanged.
''' </summary>
Public Class clsMUGPDAFingerImportUIBEU
    Inherits MUGPDAFingerImportUIDAP.clsMUGPDAFingerImportUIDAP
End Class
