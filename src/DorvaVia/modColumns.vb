''' <summary>
''' Searches a string array for the first exact match and returns its one-based position, or 0 if
''' there is none. For example, searching {"A","B"} for "B" returns 2.
''' </summary>
Module modColumns
    Public Function FindIndex(ByRef Columns() As String, ByRef ColumnValue As String) As Integer
        Dim j As Integer
        Dim intFoundIndex As Integer
        Dim intUpper As Integer

        intFoundIndex = 0
        intUpper = UBound(Columns)
        j = 0
        Do While j <= intUpper And intFoundIndex = 0
            If Columns(j) = ColumnValue Then
                intFoundIndex = j + 1
            End If
            j = j + 1
        Loop

        FindIndex = intFoundIndex
    End Function
End Module
