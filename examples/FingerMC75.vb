''' <summary>
''' Examples of the MC75 finger capture (GarleTix: clsGarleTix through the import interface,
''' and the second screen frmFingerImportNew) and the quality check (MUGPDAFPQualityCheck), with device/finger.bmp
''' on the platen.
''' </summary>
Module FingerMC75

    Private Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ' Without "server" OK returns the compressed print's bytes and the finger; with it Save enrolls
    ' the print for John Doe (Person R_ID 3) on the server stand-in, then OK closes.
    Function ImportFinger(ByVal sMode As String, ByVal sURL As String) As Integer
        Dim bServer As Boolean = sMode = "server"
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New GarleTix.clsGarleTix
        With oImport
            .ReturnImageByteArrayToCaller = Not bServer
            .CommURL = If(sURL, DEFAULT_URL)
            .Site = "HQ"
            .SI_ID = "1"
            .UserName = "officer"
            .Top_D_ID = "1"
            .Parent_D_ID = "1"
            .D_ID = "2"
            .Top_R_ID = "1"
            .Parent_R_ID = "1"
            .R_ID = "3"
        End With
        Dim bOK As Boolean = oImport.Display()
        oImport.DeInit()
        If Not bOK Then
            Console.WriteLine("Cancelled.")
            Return 1
        End If
        If bServer Then
            Console.WriteLine("Print enrolled for Person 3.")
        Else
            Console.WriteLine(oImport.ImageType.ToString() & ", compressed: " & oImport.ImageByteArray.Length & " bytes, finger " & oImport.Finger)
        End If
        Return 0
    End Function

    ' The second capture screen: it goes live once the reader reports Ready.
    Function FingerNew(ByVal sMode As String, ByVal sURL As String) As Integer
        Dim bServer As Boolean = sMode = "server"
        Dim frm As New GarleTix.frmFingerImportNew
        frm.m_bReturnImageByteArrayToCaller = Not bServer
        frm.m_sCommURL = If(sURL, DEFAULT_URL)
        frm.m_sSite = "HQ"
        frm.m_sSI_ID = "1"
        frm.m_sUserName = "officer"
        frm.m_sD_ID = "2"
        frm.m_sR_ID = "3"
        frm.m_sFinger = ""
        frm.m_eImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP
        frm.m_bCompress = True
        Dim bOK As Boolean = frm.Display()
        frm.Dispose()
        If Not bOK Then
            Console.WriteLine("Cancelled.")
            Return 1
        End If
        If bServer Then
            Console.WriteLine("Print enrolled for Person 3.")
        Else
            Console.WriteLine("Compressed BMP: " & frm.m_oImageByteArray.Length & " bytes, finger " & frm.m_sFinger)
        End If
        Return 0
    End Function

    ' Scores a print (default device/finger.bmp).
    Function Quality(ByVal sFile As String) As Integer
        Dim lScore, lMinutiae, lCores, lDeltas As Long
        Dim oCheck As New MUGPDAFPQualityCheck.clsMUGPDAFPQualityCheck
        Dim iResult As Integer = oCheck.QualityCheckFC2(Path.GetFullPath(If(sFile, DeviceFolder.PathOf("finger.bmp"))), lScore, lMinutiae, lCores, lDeltas)
        If iResult <> 0 Then
            Console.WriteLine(iResult & ": " & oCheck.LastError())
            Return 1
        End If
        Console.WriteLine("0: quality " & lScore & ", " & lMinutiae & " minutiae, " & lCores & " cores, " & lDeltas & " deltas")
        Return 0
    End Function

End Module
