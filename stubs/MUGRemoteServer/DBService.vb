' Stand-in for the remote server's stored procedures ("DB"."ExecuteProcedure").
' Request oArgs: {sName, bReturnsRows, bReturnValue, params}, each param {Name, Position, IsOut, Value}.
' Answer oArgs: {ReturnValue, columns, data (row-major, NULL as ""), row count, params}.
' The procedure sql/procs/<sName>.sql runs with every param bound as @Name. A rowset call gives
' the last SELECT; a return-value call takes ReturnValue (default "0") and each output param from
' the columns of the same names in the first row of the last SELECT.
Imports System.Globalization

Module DBService

    Public Sub Register()
        Server.Register("DB", "ExecuteProcedure", AddressOf ExecuteProcedure)
    End Sub

    Private Function ExecuteProcedure(ByRef oArgs() As Object, ByRef sLastError As String) As Integer
        Dim sName As String = CStr(oArgs(0))
        Dim bReturnsRows As Boolean = CBool(oArgs(1))
        Dim bReturnValue As Boolean = CBool(oArgs(2))
        Dim oParams() As Object = If(CType(oArgs(3), Object()), New Object() {})

        Dim sSql As String = Database.ProcedureText(sName)
        If sSql Is Nothing Then
            sLastError = "Could not find stored procedure '" & sName & "'."
            Return 1
        End If

        Dim oValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each oParam As Object() In oParams
            oValues(CStr(oParam(0))) = oParam(3)
        Next
        Dim oResult As SqlResult = Database.Run(sSql, oValues)

        Dim oColumns As New List(Of Object)
        Dim oData As New List(Of Object)
        Dim iRows As Integer = 0
        If bReturnsRows Then
            oColumns.AddRange(oResult.Columns)
            For Each oRow As Object() In oResult.Rows
                For Each oCell As Object In oRow
                    oData.Add(If(IsDBNull(oCell), "", Convert.ToString(oCell, CultureInfo.InvariantCulture)))
                Next
            Next
            iRows = oResult.Rows.Count
        End If

        Dim oValue As Object = Nothing
        Dim sReturnValue As String = "0"
        If bReturnValue Then
            If oResult.TryFirst("ReturnValue", oValue) Then sReturnValue = Convert.ToString(oValue, CultureInfo.InvariantCulture)
            For Each oParam As Object() In oParams
                If CBool(oParam(2)) AndAlso oResult.TryFirst(CStr(oParam(0)), oValue) Then
                    oParam(3) = If(oValue Is Nothing, Nothing, Convert.ToString(oValue, CultureInfo.InvariantCulture))
                End If
            Next
        End If

        oArgs = New Object() {sReturnValue, oColumns.ToArray(), oData.ToArray(), iRows, oParams}
        Return 0
    End Function

End Module
