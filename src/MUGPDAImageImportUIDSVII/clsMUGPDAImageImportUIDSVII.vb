''' <summary>
''' DSVII image capture. The suite holds no capture of its own for this device, so this plug-in is
''' the camera capture of DorleTec, unchanged.
''' </summary>
Public Class clsMUGPDAImageImportUIDSVII
    Inherits DorleTec.clsDorleTec
End Class
