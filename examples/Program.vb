''' <summary>
''' One short command for each library job: Examples.exe COMMAND [arguments].
''' </summary>
Module Program

    ''' <summary>
    ''' The returned Integer is the process exit code: 0 on success, 1 when a command fails, 2 for
    ''' an unknown command.
    ''' </summary>
    Function Main(ByVal args() As String) As Integer
        Dim sCommand As String = ""
        ' With no arguments the command stays empty and falls through to the usage line.
        If args.Length > 0 Then sCommand = args(0)
        Select Case sCommand
            Case "status" : Return Foundation.Status()
            ' If(cond, a, b) evaluates only the chosen branch, so args(1) is never read when it is
            ' absent.
            Case "verify-response" : Return Foundation.VerifyResponse(If(args.Length > 1, args(1), "match"))
            Case "finger-select" : Return Foundation.FingerSelect(If(args.Length > 1, args(1), ""))
            ' A missing optional argument is passed as Nothing, which lets the callee choose its
            ' own default file or URL.
            Case "settings" : Return Foundation.Settings(If(args.Length > 1, args(1), Nothing))
            Case "dimensions" : Return Foundation.Dimensions()
            Case "import-image" : Return Images.ImportImage(If(args.Length > 1, args(1), Nothing), If(args.Length > 2, args(2), Nothing))
            Case "convert" : Return Images.Convert(If(args.Length > 1, args(1), Nothing))
            Case "compress" : Return Images.Compress(If(args.Length > 1, args(1), Nothing))
            Case "fio" : Return WebFIOMU.Fio(If(args.Length > 1, args(1), Nothing))
            Case "mu" : Return WebFIOMU.Mu(If(args.Length > 1, args(1), Nothing))
            Case "record" : Return Records.Record(If(args.Length > 1, args(1), Nothing))
            Case "images" : Return Records.Images(If(args.Length > 1, args(1), Nothing))
            Case "match" : Return Matchers.Match(If(args.Length > 1, args(1), Nothing), If(args.Length > 2, args(2), Nothing))
            ' Missing logon credentials default to officer/badge123, and to clerk/records1 for
            ' logon2 below.
            Case "logon" : Return Logon.Display(If(args.Length > 1, args(1), "officer"), If(args.Length > 2, args(2), "badge123"))
            Case "logon2" : Return Logon.Display2(If(args.Length > 1, args(1), "clerk"), If(args.Length > 2, args(2), "records1"))
            Case "import" : Return ImportUI.Import(If(args.Length > 1, args(1), "finger"), If(args.Length > 2, args(2), Nothing))
            Case "import-finger-mc75" : Return FingerMC75.ImportFinger(If(args.Length > 1, args(1), Nothing), If(args.Length > 2, args(2), Nothing))
            Case "finger-new" : Return FingerMC75.FingerNew(If(args.Length > 1, args(1), Nothing), If(args.Length > 2, args(2), Nothing))
            Case "quality" : Return FingerMC75.Quality(If(args.Length > 1, args(1), Nothing))
            ' An unrecognised command returns 2, which keeps usage errors apart from the failures
            ' the commands return as 1.
            Case Else
                Console.WriteLine("Examples.exe COMMAND: status")
                Return 2
        End Select
    End Function

End Module
