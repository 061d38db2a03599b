''' <summary>
''' Examples of the foundation parts: LordaRel, JalmeLio, FingerVerifyResponse, FingerSelect and
''' DisplayForm.
''' </summary>
Module Foundation

    ' The "please wait" popup: shown, its text changed, then hidden.
    Function Status() As Integer
        Dim oStatus As New JalmeLio.clsJalmeLio
        oStatus.DisplayStatus("Examples", "Connecting")
        Threading.Thread.Sleep(1500)
        oStatus.DisplayStatus("Examples", "Loading")
        Threading.Thread.Sleep(1500)
        oStatus.HideStatus()
        Console.WriteLine("Status shown and hidden.")
        Return 0
    End Function

    ' The match / no-match screen: "match" (Verify with the device's print), "nomatch" or "search".
    Function VerifyResponse(ByVal sKind As String) As Integer
        Dim oResponse As New MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse
        Dim oBitmap As Bitmap = Nothing
        If File.Exists(DeviceFolder.PathOf("finger.bmp")) Then oBitmap = New Bitmap(DeviceFolder.PathOf("finger.bmp"))
        If sKind = "search" Then
            oResponse.Display(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Search, False, oBitmap)
        Else
            oResponse.Display(MUGPDAFingerVerifyResponse.clsMUGPDAFingerVerifyResponse.FingerVerifyType.FingerVerifyType_Verify, sKind = "match", oBitmap)
        End If
        Console.WriteLine("Response closed.")
        Return 0
    End Function

    ' The finger picker: a preset finger such as LI, or a comma-separated list to limit the choice
    ' to (e.g. RI,RM).
    Function FingerSelect(ByVal sFingers As String) As Integer
        Dim oSelect As New MUGPDAFingerSelect.clsMUGPDAFingerSelect
        If sFingers.Contains(",") Then
            oSelect.LimitFingers = True
            oSelect.LimitedFingers = sFingers.Split(","c)
            oSelect.NumLimitedFingers = oSelect.LimitedFingers.Length
        Else
            oSelect.Finger = sFingers
        End If
        If oSelect.Display() Then
            Console.WriteLine("Finger: " & oSelect.Finger & " (" & New LordaRel.clsFingers().GetPrintNumber(oSelect.Finger).ToString() & ")")
        Else
            Console.WriteLine("No finger chosen.")
        End If
        Return 0
    End Function

    ' The workstation and device settings: MUGPDAWkst.ini (or the file named), the hardware and
    ' the device identity from the device folder.
    Function Settings(ByVal sFile As String) As Integer
        If sFile Is Nothing Then sFile = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "MUGPDAWkst.ini")
        Dim oConfig As New LordaRel.clsConfig
        If oConfig.LoadConfiguration(sFile) <> 0 Then
            Console.WriteLine("Error: " & oConfig.LastError())
            Return 1
        End If
        Console.WriteLine("FPMatcher=" & oConfig.FPMatcher & " FPMatchThreshold=" & oConfig.FPMatchThreshold & " FPDisplayScore=" & oConfig.FPDisplayScore)
        Dim oDevice As New LordaRel.clsDevice
        Console.WriteLine("Hardware=" & oDevice.GetHardware() & " DeviceId=" & oDevice.GetDeviceId())
        Console.WriteLine("ConfigNumber=" & LordaRel.SSdeviceInfos.ClassRetrieveConfigNumber.ConfigNumber)
        Return 0
    End Function

    ' The working area of a 240x268 form, with the input panel off and on.
    Function Dimensions() As Integer
        Dim frm As New Form With {.ClientSize = New Size(240, 268)}
        Dim oPanel As New Microsoft.WindowsCE.Forms.InputPanel
        Dim lTop, lLeft, lHeight, lWidth As Long
        For Each bEnabled As Boolean In {False, True}
            oPanel.Enabled = bEnabled
            Call New MUGPDADisplayForm.clsMUGPDADisplayForm().GetWorkingDimensions(frm, lTop, lLeft, lHeight, lWidth, oPanel)
            Console.WriteLine("Input panel " & If(bEnabled, "on", "off") & ": top " & lTop & ", left " & lLeft & ", height " & lHeight & ", width " & lWidth)
        Next
        Return 0
    End Function

End Module
