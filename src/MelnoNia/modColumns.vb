Friend Module modColumns
    ''' <summary>
    ''' The 1-based position of ColumnValue in Columns (first match), or 0 when absent.
    ''' </summary>
    Public Function FindIndex(ByRef Columns() As String, ByRef ColumnValue As String) As Integer
        Dim I As Integer

        FindIndex = 0
        For I = 0 To UBound(Columns)
            If Columns(I) = ColumnValue Then
                FindIndex = I + 1
                Exit For
            End If
        Next I
    End Function
End Module
