''' <summary>
''' Example of the fingerprint matcher facade (MUGPDAFPMatcher), which uses the matcher that MUGPDAWkst.ini
''' names (FPMatcher).
''' </summary>
Module Matchers

    ' match [PRINT1 [PRINT2]]: enrolls PRINT1 (default: the platen image device/finger.bmp) and
    ' writes its template, loads it back and verifies PRINT2 (default: PRINT1) against it, then
    ' compares the template files of both prints.
    Function Match(ByVal sPrint1 As String, ByVal sPrint2 As String) As Integer
        If sPrint1 Is Nothing Then sPrint1 = DeviceFolder.PathOf("finger.bmp")
        If sPrint2 Is Nothing Then sPrint2 = sPrint1
        Dim sTemplate1 As String = Path.Combine(Path.GetTempPath(), "print1.tpl")
        Dim sTemplate2 As String = Path.Combine(Path.GetTempPath(), "print2.tpl")
        Dim bMatch, bTemplatesMatch As Boolean
        Dim oMatcher As New MUGPDAFPMatcher.clsMUGPDAFPMatcher
        If oMatcher.EnrollFingerFromFile(sPrint2) <> 0 OrElse oMatcher.WriteTemplateToFile(sTemplate2) <> 0 _
            OrElse oMatcher.EnrollFingerFromFile(sPrint1) <> 0 OrElse oMatcher.WriteTemplateToFile(sTemplate1) <> 0 _
            OrElse oMatcher.LoadTemplateFromFile(sTemplate1) <> 0 OrElse oMatcher.VerifyFingerFromFile(sPrint2, bMatch) <> 0 _
            OrElse oMatcher.VerifyTemplatesFromFiles(sTemplate1, sTemplate2, bTemplatesMatch) <> 0 Then
            Console.WriteLine("Error: " & oMatcher.LastError())
            Return 1
        End If
        Console.WriteLine("Enrolled " & sPrint1 & ", template written to " & sTemplate1 & " and loaded back.")
        Console.WriteLine("Verify " & sPrint2 & " against it: " & If(bMatch, "match", "no match"))
        Console.WriteLine("Template files " & sTemplate1 & " and " & sTemplate2 & ": " & If(bTemplatesMatch, "match", "no match"))
        Return 0
    End Function

End Module
