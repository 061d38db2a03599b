''' <summary>
''' Client of the remote server: every call is one MUGRemoteService.HandleRequest at CommURL.
''' "DB"/"ExecuteProcedure" takes {name, returns rows, return value, params} and gives back
''' {return value, columns, data, row count, params}, each param as {Name, Position, IsOut, Value};
''' "Image" takes the IDs and bytes of SaveImage, EnrollFingerprint, RetrieveBlob and
''' RetrieveFullBlob. Every call returns 0 or a non-zero code with the reason in LastError.
''' </summary>
Public Class clsMUGPDACommXML

    Private Const CLIENT_VERSION As Integer = 1

    Private m_sCommURL As String = ""
    Private m_sSQLServer As String = ""
    Private m_sDSN As String = ""
    Private m_sDBUserName As String = ""
    Private m_sDBPassword As String = ""

    Private m_sLastError As String = ""
    ''' <summary>
    ''' Holds the procedure's return code as text. It is emptied at the start of each
    ''' ExecuteProcedure, so after a failed call it is blank rather than the previous call's code.
    ''' </summary>
    Private m_sReturnValue As String = ""
    ''' <summary>
    ''' N column names at 0..N-1 and an empty slot at N, so UBound is the row stride of m_sData.
    ''' </summary>
    Private m_sColumns() As String
    ''' <summary>
    ''' Cell text stored row after row. Row r, column c sits at r * UBound(m_sColumns) + c. With 3
    ''' columns UBound is 3, so row 2, column 1 is at index 7.
    ''' </summary>
    Private m_sData() As String
    ''' <summary>
    ''' The row count is taken from the server's reply, not from the length of m_sData.
    ''' </summary>
    Private m_lNumRows As Long = 0
    ''' <summary>
    ''' A new collection is built on each ExecuteProcedure and filled from the reply. GetParameter
    ''' searches only this collection.
    ''' </summary>
    Private m_cParams As Collection

    Public Property CommURL() As String
        Get
            CommURL = m_sCommURL
        End Get
        Set(ByVal Value As String)
            m_sCommURL = Value
        End Set
    End Property
    Public Property SQLServer() As String
        Get
            SQLServer = m_sSQLServer
        End Get
        Set(ByVal Value As String)
            m_sSQLServer = Value
        End Set
    End Property
    Public Property DSN() As String
        Get
            DSN = m_sDSN
        End Get
        Set(ByVal Value As String)
            m_sDSN = Value
        End Set
    End Property
    Public Property DBUserName() As String
        Get
            DBUserName = m_sDBUserName
        End Get
        Set(ByVal Value As String)
            m_sDBUserName = Value
        End Set
    End Property
    Public Property DBPassword() As String
        Get
            DBPassword = m_sDBPassword
        End Get
        Set(ByVal Value As String)
            m_sDBPassword = Value
        End Set
    End Property

    Public ReadOnly Property Columns() As String()
        Get
            Columns = m_sColumns
        End Get
    End Property
    Public ReadOnly Property Data() As String()
        Get
            Data = m_sData
        End Get
    End Property
    Public ReadOnly Property NumRows() As Long
        Get
            NumRows = m_lNumRows
        End Get
    End Property
    ''' <summary>
    ''' The procedure's return code as text; a non-zero code is a result, not a failed call.
    ''' </summary>
    Public ReadOnly Property ReturnValue() As String
        Get
            ReturnValue = m_sReturnValue
        End Get
    End Property

    Public Function LastError() As String
        LastError = m_sLastError
    End Function

    ''' <summary>
    ''' Turns cParams into plain arrays and sends them with the name and flags. It then unpacks the
    ''' reply by index into the result fields and the parameter collection.
    ''' </summary>
    Public Function ExecuteProcedure(ByVal sName As String, _
                                     ByVal bReturnsRows As Boolean, _
                                     ByVal bReturnValue As Boolean, _
                                     ByVal iNumParams As Integer, _
                                     ByVal cParams As Collection) As Integer

        Dim oArgs() As Object
        Dim oParams() As Object
        Dim oParam As clsCommDBParam
        Dim oItem() As Object
        Dim i As Integer

        On Error GoTo PROC_ERR

        ExecuteProcedure = 1
        ' Results are reset before anything is sent. After any failure Columns and Data are
        ' Nothing, NumRows is 0 and GetParameter finds nothing.
        m_sReturnValue = ""
        m_sColumns = Nothing
        m_sData = Nothing
        m_lNumRows = 0
        m_cParams = New Collection

        ' When cParams is Nothing, an empty array is sent rather than Nothing, so the request
        ' always carries a params element.
        oParams = New Object(-1) {}
        If Not cParams Is Nothing Then
            ' ReDim sizes by upper bound, so three params give indices 0 to 2.
            ReDim oParams(cParams.Count - 1)
            i = 0
            For Each oParam In cParams
                ' The element order must match the unpacking below, where oItem(2) is read as the
                ' out flag and oItem(3) as the value.
                oParams(i) = New Object() {oParam.Name, oParam.Position, oParam.IsOutParameter, oParam.Value}
                i = i + 1
            Next
        End If

        oArgs = New Object() {sName, bReturnsRows, bReturnValue, oParams}
        ' oArgs is passed ByRef and comes back replaced by the reply, so the indexes below refer
        ' to the server's answer, not to what was sent.
        ExecuteProcedure = Request("DB", "ExecuteProcedure", oArgs)
        If ExecuteProcedure <> 0 Then Exit Function

        m_sReturnValue = CStr(oArgs(0))
        ' One empty slot is added after the names, so UBound equals the column count. Four names
        ' give five slots and a UBound of 4.
        m_sColumns = ToStrings(oArgs(1), 1)
        m_sData = ToStrings(oArgs(2), 0)
        m_lNumRows = CLng(oArgs(3))
        For Each oItem In oArgs(4)
            ' Each returned param becomes a new clsCommDBParam. bIsNull is False, so the returned
            ' value is kept, the data type is not carried back, and oItem(2) becomes the bOutput
            ' flag.
            m_cParams.Add(New clsCommDBParam(oItem(0), oItem(1), False, oItem(3), vbNullString, oItem(2)))
        Next

        ' Without this exit, a successful call would fall into PROC_ERR and return 1.
        Exit Function

PROC_ERR:
        ' Reached on any runtime error in this method, for example a reply with fewer than five
        ' elements or a value CLng cannot convert.
        m_sLastError = "clsMUGPDACommXML.ExecuteProcedure: " & Err.Number & " - " & Err.Description
        ExecuteProcedure = 1

    End Function

    ''' <summary>
    ''' Gives the last call's parameter at iPosition, with the value the procedure returned.
    ''' </summary>
    Public Function GetParameter(ByVal iPosition As Integer, ByRef oParam As clsCommDBParam) As Integer

        Dim oItem As clsCommDBParam

        ' Stays 1 when no call has run, the last call failed or no parameter has that position. If
        ' positions repeat, the first one in the collection wins.
        GetParameter = 1
        If Not m_cParams Is Nothing Then
            For Each oItem In m_cParams
                If oItem.Position = iPosition Then
                    oParam = oItem
                    GetParameter = 0
                    Exit Function
                End If
            Next
        End If
        m_sLastError = "No parameter at position " & iPosition

    End Function

    Public Function SaveImage(ByVal sSite As String, ByVal sSI_ID As String, ByVal sUserName As String, _
                              ByVal sTop_D_ID As String, ByVal sParent_D_ID As String, ByVal sD_ID As String, _
                              ByVal sTop_R_ID As String, ByVal sParent_R_ID As String, ByVal sR_ID As String, _
                              ByVal sF_ID As String, ByVal sFI_ID As String, ByVal sImageType As String, _
                              ByVal bCompress As Boolean, ByVal bImage() As Byte) As Integer

        On Error GoTo PROC_ERR

        ' The fourteen values go in this declaration order. No part of the reply is read back;
        ' only the status code is returned.
        SaveImage = Request("Image", "SaveImage", New Object() {sSite, sSI_ID, sUserName, sTop_D_ID, sParent_D_ID, sD_ID, _
                            sTop_R_ID, sParent_R_ID, sR_ID, sF_ID, sFI_ID, sImageType, bCompress, bImage})
        Exit Function

PROC_ERR:
        m_sLastError = "clsMUGPDACommXML.SaveImage: " & Err.Number & " - " & Err.Description
        SaveImage = 1

    End Function

    Public Function EnrollFingerprint(ByVal sSite As String, ByVal sSI_ID As String, ByVal sUserName As String, _
                                      ByVal sTop_D_ID As String, ByVal sParent_D_ID As String, ByVal sD_ID As String, _
                                      ByVal sTop_R_ID As String, ByVal sParent_R_ID As String, ByVal sR_ID As String, _
                                      ByVal sF_ID As String, ByVal sFI_ID As String, ByVal sFinger As String, _
                                      ByVal sImageExtension As String, ByVal bImage() As Byte) As Integer

        On Error GoTo PROC_ERR

        ' This call has the same shape as SaveImage, but the finger and image extension take the
        ' place of the image type and compress flag.
        EnrollFingerprint = Request("Image", "EnrollFingerprint", New Object() {sSite, sSI_ID, sUserName, sTop_D_ID, sParent_D_ID, sD_ID, _
                                    sTop_R_ID, sParent_R_ID, sR_ID, sF_ID, sFI_ID, sFinger, sImageExtension, bImage})
        Exit Function

PROC_ERR:
        m_sLastError = "clsMUGPDACommXML.EnrollFingerprint: " & Err.Number & " - " & Err.Description
        EnrollFingerprint = 1

    End Function

    ''' <summary>
    ''' The stored image reduced for display; bRetrieved turns True with the bytes.
    ''' </summary>
    Public Function RetrieveBlob(ByVal sSite As String, ByVal sUserName As String, ByVal sO_ID As String, _
                                 ByRef bRetrieved As Boolean, ByRef bBlob() As Byte) As Integer

        ' Both retrieve methods share Retrieve; only the server method name differs.
        RetrieveBlob = Retrieve("RetrieveBlob", sSite, sUserName, sO_ID, bRetrieved, bBlob)

    End Function

    ''' <summary>
    ''' The stored image as it was saved; bRetrieved turns True with the bytes.
    ''' </summary>
    Public Function RetrieveFullBlob(ByVal sSite As String, ByVal sUserName As String, ByVal sO_ID As String, _
                                     ByRef bRetrieved As Boolean, ByRef bBlob() As Byte) As Integer

        RetrieveFullBlob = Retrieve("RetrieveFullBlob", sSite, sUserName, sO_ID, bRetrieved, bBlob)

    End Function

    Private Function Retrieve(ByVal sMethod As String, ByVal sSite As String, ByVal sUserName As String, ByVal sO_ID As String, _
                              ByRef bRetrieved As Boolean, ByRef bBlob() As Byte) As Integer

        Dim oArgs() As Object

        On Error GoTo PROC_ERR

        oArgs = New Object() {sSite, sUserName, sO_ID}
        Retrieve = Request("Image", sMethod, oArgs)
        ' On a non-zero status, bBlob and bRetrieved are left as the caller passed them.
        If Retrieve <> 0 Then Exit Function

        ' The reply's first element is converted to Byte() at run time. A value of another type
        ' jumps to PROC_ERR before bRetrieved is set.
        bBlob = oArgs(0)
        bRetrieved = True
        Exit Function

PROC_ERR:
        m_sLastError = "clsMUGPDACommXML." & sMethod & ": " & Err.Number & " - " & Err.Description
        Retrieve = 1

    End Function

    ''' <summary>
    ''' One round trip; oArgs comes back replaced by the server's answer.
    ''' </summary>
    Private Function Request(ByVal sAssembly As String, ByVal sMethod As String, ByRef oArgs() As Object) As Integer

        ' A new proxy is created for each call and pointed at the current CommURL, so a change to
        ' CommURL takes effect on the next call.
        Dim oService As New MUGRemoteServer.MUGRemoteService

        ' Cleared so no reason from an earlier call survives. It is handed to HandleRequest to
        ' carry this call's reason.
        m_sLastError = ""
        oService.Url = m_sCommURL
        Request = oService.HandleRequest(CLIENT_VERSION, sAssembly, sMethod, oArgs, m_sLastError)

    End Function

    ''' <summary>
    ''' The server's values as text, with iExtra empty slots after them.
    ''' </summary>
    Private Function ToStrings(ByVal oValues() As Object, ByVal iExtra As Integer) As String()

        ' The upper bound is Length + iExtra - 1. Three values with iExtra 1 give slots 0 to 3. No
        ' values with iExtra 0 give an upper bound of -1, an empty array.
        Dim sValues(oValues.Length + iExtra - 1) As String
        Dim i As Integer

        ' Every slot starts as "", so the extra trailing slots hold empty text rather than
        ' Nothing.
        For i = 0 To UBound(sValues)
            sValues(i) = ""
        Next
        For i = 0 To oValues.Length - 1
            sValues(i) = CStr(oValues(i))
        Next
        ToStrings = sValues

    End Function

End Class
