' Reads the device's HardwareVersion value from SmartSystem and hands it out as ConfigNumber. Each
' read of the shared property first runs GetConfigNumber, which sends an XML Get for the SS_Client
' Identity group, cuts the field's text from the reply and stores it in the shared field that the
' property then returns.
Imports Intermec.DeviceManagement.SmartSystem

Namespace SSdeviceInfos
Public Class ClassRetrieveConfigNumber

    Private Shared _ConfigNumber As String

    Public Shared ReadOnly Property ConfigNumber() As String
        Get
            GetConfigNumber()
            Return _ConfigNumber
        End Get
    End Property


    Private Shared Sub GetConfigNumber()
        'Retrieves the Config Number from SmartSystem

        Dim ssRtn As UInt32 = ITCSSErrors.E_SS_SUCCESS
        Dim cbReturnedData As Integer = 1024
        Dim strReturnedData As System.Text.StringBuilder
        Dim s As ITCSSApi = New ITCSSApi
        Dim strSsGet As String

        ' Get Intermec HardwareVersion
        strSsGet = "<Subsystem Name=""SS_Client"">" & vbCrLf
        strSsGet &= "<Group Name=""Identity"">" & vbCrLf
        strSsGet &= "<Field Name=""HardwareVersion"">"
        strSsGet &= "</Field>" & vbCrLf
        strSsGet &= "</Group></Subsystem>" & vbCrLf

        strReturnedData = New System.Text.StringBuilder(cbReturnedData)
        ' The reply is written into a 1024-character buffer. Any result other than success leaves
        ' an error text as the value instead of raising an exception.
        ssRtn = s.Get(strSsGet, strReturnedData, cbReturnedData, 0)
        If ssRtn <> ITCSSErrors.E_SS_SUCCESS Then
            _ConfigNumber = "Error in call to ss.Get"
            Exit Sub
        End If
        Dim strTemp As String = strReturnedData.ToString
        Dim iPos As Integer = strTemp.IndexOf("HardwareVersion"">", 0, strTemp.Length)
        ' A reply without that field gives no value.
        If iPos < 0 Then
            _ConfigNumber = ""
            Exit Sub
        End If
        ' Keeps the text from the marker on, skips past its '>', then takes everything before the
        ' next '<'. A reply holding HardwareVersion">V1.2</Field> yields V1.2.
        strTemp = strTemp.Substring(iPos, strTemp.Length - iPos)
        iPos = strTemp.IndexOf(">", 0, strTemp.Length)
        strTemp = strTemp.Substring(iPos + 1, strTemp.Length - iPos - 1)
        iPos = strTemp.IndexOf("<", 0, strTemp.Length)
        _ConfigNumber = strTemp.Substring(0, iPos)
    End Sub
End Class
End Namespace
