Option Explicit On

Module modDisplay

    ''' <summary>
    ''' Fills a list with a blank code first, then each clsCode of cCodes. Returns 0, or 1 with the
    ''' reason in sError.
    ''' </summary>
    Public Function FillCodeList(ByVal oComboBox As System.Windows.Forms.ComboBox, ByVal cCodes As Collection, ByRef sError As String) As Integer
        On Error GoTo FillCodeList_Error

        Dim oCode As LordaRel.clsCode

        oComboBox.Items.Clear()

        oCode = New LordaRel.clsCode
        oCode.C_ID = ""
        oCode.Code = ""
        oCode.Description = ""
        oComboBox.Items.Add(oCode)

        For Each oCode In cCodes
            oComboBox.Items.Add(oCode)
        Next

        sError = ""
        Return 0

FillCodeList_Error:
        sError = "modDisplay.FillCodeList: " & Err.Number & " - " & Err.Description
        Return 1

    End Function

End Module
