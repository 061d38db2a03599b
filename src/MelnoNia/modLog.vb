Imports MUGPDACommXML

Friend Module modLog
    ''' <summary>
    ''' Records that the user took sActionCode (e.g. ObjectView) on object sO_ID, through the
    ''' ActionLogInsert procedure. Returns 0, or 1 with the reason in sError.
    ''' </summary>
    Public Function LogActionWithObject(ByVal sCommURL As String, _
                                        ByVal sSQLServer As String, _
                                        ByVal sDSN As String, _
                                        ByVal sDBUserName As String, _
                                        ByVal sDBPassword As String, _
                                        ByVal sSite As String, _
                                        ByVal sUserName As String, _
                                        ByVal sActionCode As String, _
                                        ByVal sO_ID As String, _
                                        ByRef sError As String) As Integer

        ' Any runtime error, including one raised inside oCommXML, jumps to ErrorHandler, which
        ' sets sError from Err and returns 1.
        On Error GoTo ErrorHandler

        Dim cParams As New Collection
        Dim oCommXML As New clsMUGPDACommXML

        ' Set to 1 before any work, so the Exit Function after a failed procedure returns failure;
        ' only the line after the call sets 0.
        LogActionWithObject = 1

        ' The second argument numbers the parameters 1 to 4 in the order they are added.
        cParams.Add(New clsCommDBParam("LocationCode", 1, False, sSite, Nothing, False))
        cParams.Add(New clsCommDBParam("UserName", 2, False, sUserName, Nothing, False))
        cParams.Add(New clsCommDBParam("ActionCode", 3, False, sActionCode, Nothing, False))
        cParams.Add(New clsCommDBParam("O_ID", 4, False, sO_ID, Nothing, False))

        With oCommXML
            .CommURL = sCommURL
            .SQLServer = sSQLServer
            .DSN = sDSN
            .DBUserName = sDBUserName
            .DBPassword = sDBPassword
            ' A non-zero result is a failure. sError then takes the object's LastError text as it
            ' stands, without the module prefix that ErrorHandler adds.
            If .ExecuteProcedure("ActionLogInsert", False, True, 4, cParams) <> 0 Then
                sError = .LastError
                Exit Function
            End If
        End With

        LogActionWithObject = 0
        Exit Function

ErrorHandler:
        sError = "modLog.LogActionWithObject: " & CStr(Err.Number) & " - " & Err.Description
        LogActionWithObject = 1
    End Function
End Module
