Imports RENSAFENRecord

Friend Module modColumns
    ''' <summary>
    ''' Columns and ColumnValue are passed ByRef but only read; the scan compares whole strings.
    ''' </summary>
    Public Function FindIndex(ByRef Columns() As String, ByRef ColumnValue As String) As Integer
        Dim FoundIndex As Integer
        Dim I As Integer

        FoundIndex = 0

        ' For an empty array UBound is -1, so the loop does not run and 0 is returned.
        For I = 0 To UBound(Columns)
            If Columns(I) = ColumnValue Then
                ' 1-based so 0 means not found: index 2 gives 3.
                FoundIndex = I + 1
                ' First duplicate wins.
                Exit For
            End If
        Next I

        FindIndex = FoundIndex
    End Function
End Module
