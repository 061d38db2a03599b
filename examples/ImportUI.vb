''' <summary>
''' Example of the capture dispatcher (MUGPDAImportUI's clsImportUI): the capture plug-in of the Hardware in
''' MUGPDAWkst.ini, for an image or a finger.
''' </summary>
Module ImportUI

    Private Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ' import [image|finger] [server]: without "server" OK returns the bytes (a finger as WSQ, an
    ' image as JPEG, both compressed); with it the capture is saved to the remote server for
    ' John Doe (Person R_ID 3).
    Function Import(ByVal sType As String, ByVal sMode As String) As Integer
        Dim oImportUI As New MUGPDAImportUI.clsImportUI
        With oImportUI
            If sType = "image" Then
                .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportType_Image
                .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG
            Else
                .DisplayType = MUGPDAImportUI.clsImportUI.MUGPDAImportType.MUGPDAImportType_Finger
                .ImageType = MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ
            End If
            .ReturnImageByteArrayToCaller = sMode <> "server"
            .CommURL = DEFAULT_URL
            .Site = "HQ"
            .SI_ID = "1"
            .UserName = "officer"
            .Top_D_ID = "1"
            .Parent_D_ID = "1"
            .D_ID = "2"
            .Top_R_ID = "1"
            .Parent_R_ID = "1"
            .R_ID = "3"
            .F_ID = "4"
        End With
        Console.WriteLine("Hardware: " & New LordaRel.clsDevice().GetHardware())
        If Not oImportUI.Display() Then
            Console.WriteLine("Display returned False (cancelled, refused or nothing saved).")
            Return 1
        End If
        If oImportUI.ReturnImageByteArrayToCaller Then
            Console.WriteLine(oImportUI.ImageByteArray.Length & " bytes returned, " & oImportUI.ImageType.ToString() & " (." & oImportUI.GetImageTypeFileExtension() & ", compressed), finger '" & oImportUI.Finger & "'")
        Else
            Console.WriteLine("Saved to the server.")
        End If
        Return 0
    End Function

End Module
