''' <summary>
''' DSVII image capture: the camera capture of DorleTec, unchanged.
''' </summary>
Public Class clsMUGPDAImageImportUIDSVII
    Inherits DorleTec.clsDorleTec
End Class
