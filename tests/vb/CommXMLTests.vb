''' <summary>
''' Tests the procedure-call client against the test server: a rowset call, a call that returns a
''' code and output parameters, and a failing call. Each test builds its own client through Client,
''' so results never carry over from another test, and reads whatever the latest ExecuteProcedure
''' left in the client's properties.
''' </summary>
Public Class CommXMLTests

    Private Shared Function Client() As MUGPDACommXML.clsMUGPDACommXML
        Return New MUGPDACommXML.clsMUGPDACommXML With {.CommURL = RemoteServer.URL}
    End Function

    ''' <summary>
    ''' Puts the parameters into a Collection in the order given, the form ExecuteProcedure takes
    ''' them in.
    ''' </summary>
    Private Shared Function Params(ParamArray oParams() As MUGPDACommXML.clsCommDBParam) As Collection
        Dim cParams As New Collection
        For Each oParam In oParams
            cParams.Add(oParam)
        Next
        Return cParams
    End Function

    <Fact>
    Public Sub RowsetCallGivesColumnsWithAnEmptySlotAndRowMajorData()
        Dim oComm = Client()
        Assert.Equal(0, oComm.ExecuteProcedure("SiteRetrieveAll", True, False, 0, Nothing))
        ' Six real column names come back plus a trailing empty entry, so Columns has seven slots
        ' while each row holds six values.
        Assert.Equal({"SI_ID", "Code", "Description", "LocalGroup", "GlobalGroup", "LDAP", ""}, oComm.Columns)
        Assert.Equal(3L, oComm.NumRows)
        Assert.Equal(18, oComm.Data.Length)
        ' Data is flat and row-major: 3 rows × 6 columns = 18 values, so index 2 * 6 + 1 = 13 is
        ' the third row's Code and 14 is its Description.
        Assert.Equal("MOBILE", oComm.Data(2 * 6 + 1))
        Assert.Equal("", oComm.Data(2 * 6 + 2))
    End Sub

    <Fact>
    Public Sub ReturnValueCallGivesTheCodeAndOutputParametersByPosition()
        Dim oComm = Client()
        Dim oParam As MUGPDACommXML.clsCommDBParam = Nothing
        Assert.Equal(0, oComm.ExecuteProcedure("UserPasswordVerify", False, True, 4, Params(
            New MUGPDACommXML.clsCommDBParam("LocationCode", 1, False, "EAST", Nothing),
            New MUGPDACommXML.clsCommDBParam("UserName", 2, False, "officer", Nothing),
            New MUGPDACommXML.clsCommDBParam("Password", 3, False, "badge123", Nothing),
            New MUGPDACommXML.clsCommDBParam("ReturnValue", 4, False, "", Nothing, True))))
        Assert.Equal("0", oComm.ReturnValue)
        ' Position 4 is the parameter built with the extra True argument, and it holds the same
        ' code as ReturnValue.
        Assert.Equal(0, oComm.GetParameter(4, oParam))
        Assert.Equal("0", oParam.Value)

        ' A refused password is a result (return code 1), not a failed call.
        Assert.Equal(0, oComm.ExecuteProcedure("UserPasswordVerify", False, True, 3, Params(
            New MUGPDACommXML.clsCommDBParam("LocationCode", 1, False, "EAST", Nothing),
            New MUGPDACommXML.clsCommDBParam("UserName", 2, False, "clerk", Nothing),
            New MUGPDACommXML.clsCommDBParam("Password", 3, False, "records1", Nothing))))
        Assert.Equal("1", oComm.ReturnValue)
        ' This call sent only three parameters, so there is no position 4 to read and GetParameter
        ' gives 1, while ReturnValue still carries the code.
        Assert.Equal(1, oComm.GetParameter(4, oParam))
    End Sub

    <Fact>
    Public Sub UnknownProcedureFailsWithLastErrorAndClearsTheLastResults()
        Dim oComm = Client()
        Assert.Equal(0, oComm.ExecuteProcedure("SiteRetrieveAll", True, False, 0, Nothing))
        Assert.NotEqual(0, oComm.ExecuteProcedure("NoSuchProcedure", True, False, 0, Nothing))
        Assert.Equal("Could not find stored procedure 'NoSuchProcedure'.", oComm.LastError())
        ' The failed call empties Columns and NumRows instead of leaving the earlier
        ' SiteRetrieveAll rowset in place.
        Assert.Null(oComm.Columns)
        Assert.Equal(0L, oComm.NumRows)
    End Sub

End Class
