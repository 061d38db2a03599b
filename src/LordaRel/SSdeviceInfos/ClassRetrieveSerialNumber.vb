' Reads the device's UniqueID from SmartSystem and offers it two ways: whole, and with its first
' four characters removed. Both shared properties call GetSerialNumber before returning, so each
' read issues its own SmartSystem request and refreshes both shared fields. Reading both
' properties therefore makes two requests.
Imports Intermec.DeviceManagement.SmartSystem

Namespace SSdeviceInfos
Friend Class ClassRetrieveSerialNumber

    Private Shared _SerialNumberWithDeviceType As String

    Public Shared ReadOnly Property SerialNumberWithDeviceType() As String
        Get
            GetSerialNumber()
            Return _SerialNumberWithDeviceType
        End Get
    End Property

    Private Shared _SerialNumberWithOutDeviceType As String

    Public Shared ReadOnly Property SerialNumberWithOutDeviceType() As String
        Get
            GetSerialNumber()
            Return _SerialNumberWithOutDeviceType
        End Get
    End Property


    Private Shared Sub GetSerialNumber()
        'Retrieves the Serial Number from SmartSystem

        Dim ssRtn As UInt32 = ITCSSErrors.E_SS_SUCCESS
        Dim cbReturnedData As Integer = 1024
        Dim strReturnedData As System.Text.StringBuilder
        Dim s As ITCSSApi = New ITCSSApi
        Dim strSsGet As String

        ' Get Intermec UniqueID
        strSsGet = "<Subsystem Name=""SS_Client"">" & vbCrLf
        strSsGet &= "<Group Name=""Identity"">" & vbCrLf
        strSsGet &= "<Field Name=""UniqueID"">"
        strSsGet &= "</Field>" & vbCrLf
        strSsGet &= "</Group></Subsystem>" & vbCrLf

        strReturnedData = New System.Text.StringBuilder(cbReturnedData)
        ssRtn = s.Get(strSsGet, strReturnedData, cbReturnedData, 0)
        ' On a failed call both values become the same error text, so callers see no exception.
        If ssRtn <> ITCSSErrors.E_SS_SUCCESS Then
            _SerialNumberWithDeviceType = "Error in call to ss.Get"
            _SerialNumberWithOutDeviceType = "Error in call to ss.Get"
            Exit Sub
        End If
        Dim strTemp As String = strReturnedData.ToString
        ' The value is cut out the same way as ConfigNumber: from the marker, past its '>', up to
        ' the next '<'.
        Dim iPos As Integer = strTemp.IndexOf("UniqueID"">", 0, strTemp.Length)
        strTemp = strTemp.Substring(iPos, strTemp.Length - iPos)
        iPos = strTemp.IndexOf(">", 0, strTemp.Length)
        strTemp = strTemp.Substring(iPos + 1, strTemp.Length - iPos - 1)
        iPos = strTemp.IndexOf("<", 0, strTemp.Length)
        strTemp = strTemp.Substring(0, iPos)
        _SerialNumberWithDeviceType = strTemp
        ' Removes a four-character prefix, so ABCD123456 becomes 123456. The value must be at
        ' least four characters long or Substring throws.
        _SerialNumberWithOutDeviceType = strTemp.Substring(4)
    End Sub

End Class
End Namespace
