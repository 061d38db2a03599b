''' <summary>
''' Examples of the mugshot capture (DorleTec, through the import interface), the image
''' conversion (MUGPDAImageConvert) and the Huffman compression (MUGPDAHuffman).
''' </summary>
Module Images

    ''' <summary>
    ''' Only a Nothing URL argument falls back to this address, because If(sURL, DEFAULT_URL) tests
    ''' for Nothing alone.
    ''' </summary>
    Private Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"

    ' The capture form with device/camera.jpg as the photo. Without "server" OK returns the
    ' compressed JPEG bytes; with it OK saves the photo to John Doe's Photo field (Person R_ID 3),
    ' which is then fetched back from the server.
    Function ImportImage(ByVal sMode As String, ByVal sURL As String) As Integer
        ' Any mode other than exactly "server", Nothing included, selects the return-the-bytes
        ' path.
        Dim bServer As Boolean = sMode = "server"
        ' The capture object is used only through clsIFImportUI members, so the same property set
        ' and Display call drive it.
        Dim oImport As MUGPDAIFImportUI.clsIFImportUI = New DorleTec.clsDorleTec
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
            .F_ID = "4"
        End With
        ' On cancel the method returns before reading ImageByteArray or contacting the server.
        If Not oImport.Display() Then
            Console.WriteLine("Cancelled.")
            Return 1
        End If
        If Not bServer Then
            Console.WriteLine(oImport.ImageType.ToString() & ", compressed: " & oImport.ImageByteArray.Length & " bytes returned")
            Return 0
        End If

        ' The listing client reuses oImport.CommURL, so the lookup reaches the same server the
        ' capture used.
        Dim oComm As New MUGPDACommXML.clsMUGPDACommXML With {.CommURL = oImport.CommURL}
        Dim cParams As New Collection
        ' D_ID "2" and R_ID "3" repeat the values given to the capture, so the listing covers the
        ' record just written.
        cParams.Add(New MUGPDACommXML.clsCommDBParam("D_ID", 1, False, "2", vbNullString, False))
        cParams.Add(New MUGPDACommXML.clsCommDBParam("R_ID", 2, False, "3", vbNullString, False))
        ' OrElse short-circuits, so NumRows is read only after the procedure succeeded; an empty
        ' listing is treated as a failure, which also guards the index below.
        If oComm.ExecuteProcedure("ObjectsRetrieveRecordViewsSR", True, False, 2, cParams) <> 0 OrElse oComm.NumRows = 0 Then
            Console.WriteLine("Listing the record's images failed: " & oComm.LastError())
            Return 1
        End If
        ' The O_ID comes from the flat Data array; for example, 2 rows and Columns with UBound 2
        ' give index (2-1)*2 = 2.
        Dim sO_ID As String = oComm.Data((oComm.NumRows - 1) * UBound(oComm.Columns))
        Dim bRetrieved As Boolean
        Dim bFull() As Byte = Nothing, bReduced() As Byte = Nothing
        ' The reduced blob is fetched only if the full one succeeded, and both calls use the same
        ' O_ID.
        If oComm.RetrieveFullBlob("HQ", "officer", sO_ID, bRetrieved, bFull) <> 0 OrElse oComm.RetrieveBlob("HQ", "officer", sO_ID, bRetrieved, bReduced) <> 0 Then
            Console.WriteLine("Retrieving image " & sO_ID & " failed: " & oComm.LastError())
            Return 1
        End If
        ' Decoding both byte arrays as bitmaps confirms they are readable images; bytes that
        ' cannot be decoded make the Bitmap constructor throw.
        Using oFull As New Bitmap(New MemoryStream(bFull)), oReduced As New Bitmap(New MemoryStream(bReduced))
            Console.WriteLine("Saved as image " & sO_ID & " of Person 3: " & oFull.Width & "x" & oFull.Height & " (" & bFull.Length & " bytes), reduced " & oReduced.Width & "x" & oReduced.Height)
        End Using
        Return 0
    End Function

    ' Converts a BMP (default device/finger.bmp, copied to the temp folder) to JPEG and to WSQ.
    Function Convert(ByVal sBmp As String) As Integer
        ' sBase has no extension; each output is later found at sBase plus the type's extension.
        Dim sBase As String = Path.Combine(Path.GetTempPath(), "ExamplesConvert")
        Dim sIn As String = If(sBmp, DeviceFolder.PathOf("finger.bmp"))
        If Not File.Exists(sIn) Then
            Console.WriteLine("File not found: " & sIn)
            Return 1
        End If
        ' Overwrite is True, so a rerun replaces the previous copy instead of failing.
        File.Copy(sIn, sBase & ".bmp", True)
        Dim oConvert As New MUGPDAImageConvert.clsMUGPDAImageConvert
        ' JPEG is converted first, so a JPEG failure returns before WSQ is tried.
        For Each eType As MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType In {MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_JPEG, MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_WSQ}
            If oConvert.ConvertImage(sBase & ".bmp", MUGPDAIFImportUI.clsIFImportUI.MUGPDAImageType.MUGPDAImageType_BMP, eType, 0, 0, 0, 0, 0) <> 0 Then
                Console.WriteLine(oConvert.LastError())
                Return 1
            End If
            ' For example, the JPEG extension yields ExamplesConvert.<ext> in the temp folder;
            ' FileInfo.Length throws if that file was not written.
            Dim sOut As String = sBase & "." & oConvert.GetImageTypeFileExtension(eType)
            Console.WriteLine(sOut & ": " & New FileInfo(sOut).Length & " bytes (BMP " & New FileInfo(sBase & ".bmp").Length & ")")
        Next
        Return 0
    End Function

    ' Compresses a file (default device/finger.bmp) to FILE.cmp, then decodes it and compares.
    Function Compress(ByVal sFile As String) As Integer
        ' Unlike Convert, no existence check is made; a missing file surfaces as an EncodeFile
        ' error.
        Dim sIn As String = If(sFile, DeviceFolder.PathOf("finger.bmp"))
        ' For example, finger.bmp gives finger.bmp.cmp in the temp folder, and the decoded copy
        ' goes to finger.bmp.cmp.out.
        Dim sCmp As String = Path.Combine(Path.GetTempPath(), Path.GetFileName(sIn) & ".cmp")
        Dim oHuffman As New MUGPDAHuffman.clsMUGPDAHuffman
        ' Decoding runs only after encoding succeeded; both steps report through the same
        ' LastError.
        If oHuffman.EncodeFile(sIn, sCmp) <> 0 OrElse oHuffman.DecodeFile(sCmp, sCmp & ".out") <> 0 Then
            Console.WriteLine(oHuffman.LastError())
            Return 1
        End If
        ' SequenceEqual compares byte by byte, so any difference in length or content gives False.
        Dim bSame As Boolean = File.ReadAllBytes(sIn).SequenceEqual(File.ReadAllBytes(sCmp & ".out"))
        Console.WriteLine(sIn & ": " & New FileInfo(sIn).Length & " bytes, " & sCmp & ": " & New FileInfo(sCmp).Length & " bytes; decoded " & If(bSame, "identical", "DIFFERENT"))
        ' A lossy round trip returns 1 even though neither step reported an error.
        Return If(bSame, 0, 1)
    End Function

End Module
