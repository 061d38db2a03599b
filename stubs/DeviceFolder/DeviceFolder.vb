' Stand-in support: the folder the device stand-ins read their input from (camera.jpg, finger.bmp,
' magstripe.txt, identity.txt): $MUGPDA_DEVICE_DIR, else device/ beside the assemblies.
Imports System.IO

Public Module DeviceFolder

    Public Function PathOf(ByVal sName As String) As String
        Dim sDir As String = Environment.GetEnvironmentVariable("MUGPDA_DEVICE_DIR")
        If String.IsNullOrEmpty(sDir) Then
            sDir = Path.Combine(Path.GetDirectoryName(GetType(DeviceFolder).Assembly.Location), "device")
        End If
        Return Path.Combine(sDir, sName)
    End Function

End Module
