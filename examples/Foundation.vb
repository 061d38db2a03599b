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

End Module
