''' <summary>
''' What device this is: the Hardware of MUGPDAWkst.ini beside this assembly, read once, and the
''' device's unique id.
''' </summary>
Public Class clsDevice
    Private m_sHardware As String = Nothing

    Public Function GetHardware() As String
        If m_sHardware Is Nothing Then
            Dim oData As New clsConfigData
            Dim sPath As String = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
            oData.LoadDataFromFileLl(System.IO.Path.Combine(sPath, "MUGPDAWkst.ini"))
            m_sHardware = clsConfig.ValueOrBlank(oData, "Hardware")
        End If
        Return m_sHardware
    End Function

    Public Function GetDeviceId() As String
        Return SSdeviceInfos.ClassRetrieveSerialNumber.SerialNumberWithDeviceType
    End Function

End Class   'clsDevice
