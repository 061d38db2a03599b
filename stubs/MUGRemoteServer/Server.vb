' Stand-in for the suite's remote server (the web service behind MUGPDACommXML's MUGRemoteService proxy),
' which cannot be had. Answers TestConnection and HandleRequest as SOAP 1.1 document/literal on the
' loopback URL given on the command line (default DEFAULT_URL). Its database is SQLite in memory,
' fresh at each start: every sql/*.sql runs in name order (schema, seed); a stored procedure is
' sql/procs/<Name>.sql, run with the call's parameters bound by name (see DBService.vb).
' To extend: a new service is a new file with a Register sub that calls Server.Register(sAssembly,
' sMethod, handler) for each method, plus one line in Main calling it; new tables and rows are new
' sql/*.sql files; a new procedure is a new sql/procs/<Name>.sql.
Imports System.Net
Imports System.Xml
Imports System.Xml.Serialization

Module Server

    Public Const DEFAULT_URL As String = "http://127.0.0.1:18080/MUGRemoteServer/MUGRemoteService.asmx"
    Private Const NS As String = "http://tempuri.org/"
    Private Const SOAP_NS As String = "http://schemas.xmlsoap.org/soap/envelope/"

    ''' <summary>
    ''' One HandleRequest method: reads oArgs, replaces it with its answer, returns 0 or a non-zero
    ''' code with the reason in sLastError.
    ''' </summary>
    Public Delegate Function RequestHandler(ByRef oArgs() As Object, ByRef sLastError As String) As Integer

    Private ReadOnly m_oHandlers As New Dictionary(Of String, RequestHandler)(StringComparer.OrdinalIgnoreCase)

    Public Sub Register(ByVal sAssembly As String, ByVal sMethod As String, ByVal oHandler As RequestHandler)
        m_oHandlers(sAssembly & "." & sMethod) = oHandler
    End Sub

    ''' <summary>The folder of this program, where sql/ is.</summary>
    Public ReadOnly Property Folder() As String
        Get
            Return Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        End Get
    End Property

    Function Main(ByVal args() As String) As Integer
        Dim sUrl As String = If(args.Length > 0, args(0), DEFAULT_URL)
        Database.Open(Path.Combine(Folder, "sql"))
        DBService.Register()
        ImageService.Register()
        FIOMUService.Register()

        Dim oListener As New HttpListener
        oListener.Prefixes.Add(sUrl.Substring(0, sUrl.LastIndexOf("/"c) + 1))
        oListener.Start()
        Console.WriteLine("MUGRemoteServer listening on " & sUrl)
        Do
            Dim oContext As HttpListenerContext = oListener.GetContext()
            Try
                Answer(oContext)
            Catch ex As Exception
                Console.WriteLine("Error: " & ex.Message)
            Finally
                oContext.Response.Close()
            End Try
        Loop
    End Function

    Private Sub Answer(ByVal oContext As HttpListenerContext)
        If oContext.Request.HttpMethod <> "POST" Then
            Reply(oContext, 200, "text/plain", Text.Encoding.UTF8.GetBytes("MUGRemoteServer"))
            Return
        End If
        ' A reader, not a DOM node, so that xsi:type values keep the envelope's xsd prefix.
        Dim oReader As XmlReader = XmlReader.Create(oContext.Request.InputStream)
        Dim sOperation As String = ""
        If oReader.ReadToFollowing("Body", SOAP_NS) AndAlso oReader.Read() Then
            oReader.MoveToContent()
            If oReader.NodeType = XmlNodeType.Element Then sOperation = oReader.LocalName
        End If
        Dim oAnswer As Object
        Select Case sOperation
            Case "TestConnection"
                oAnswer = New TestConnectionResponse With {.TestConnectionResult = True}
            Case "HandleRequest"
                Dim oRequest As HandleRequest = CType(New XmlSerializer(GetType(HandleRequest), NS).Deserialize(oReader), HandleRequest)
                oAnswer = Handle(oRequest)
            Case Else
                Reply(oContext, 500, "text/xml; charset=utf-8", Envelope(Sub(w)
                                                                             w.WriteStartElement("soap", "Fault", SOAP_NS)
                                                                             w.WriteElementString("faultcode", "soap:Client")
                                                                             w.WriteElementString("faultstring", "Unknown operation")
                                                                             w.WriteEndElement()
                                                                         End Sub))
                Return
        End Select
        Reply(oContext, 200, "text/xml; charset=utf-8", Envelope(Sub(w) Call New XmlSerializer(oAnswer.GetType(), NS).Serialize(w, oAnswer)))
    End Sub

    Private Function Handle(ByVal oRequest As HandleRequest) As HandleRequestResponse
        Dim oResponse As New HandleRequestResponse With {.oArgs = oRequest.oArgs, .sLastError = ""}
        Dim oHandler As RequestHandler = Nothing
        If oResponse.oArgs Is Nothing Then oResponse.oArgs = New Object() {}
        If Not m_oHandlers.TryGetValue(oRequest.sAssembly & "." & oRequest.sMethod, oHandler) Then
            oResponse.HandleRequestResult = 1
            oResponse.sLastError = "Unknown request " & oRequest.sAssembly & "." & oRequest.sMethod
        Else
            Try
                oResponse.HandleRequestResult = oHandler(oResponse.oArgs, oResponse.sLastError)
            Catch ex As Exception
                oResponse.HandleRequestResult = 1
                oResponse.sLastError = ex.Message
            End Try
        End If
        Console.WriteLine(oRequest.sAssembly & "." & oRequest.sMethod & " -> " & oResponse.HandleRequestResult & " " & oResponse.sLastError)
        Return oResponse
    End Function

    Private Function Envelope(ByVal oWriteBody As Action(Of XmlWriter)) As Byte()
        Dim oStream As New MemoryStream
        Using w As XmlWriter = XmlWriter.Create(oStream, New XmlWriterSettings With {.Encoding = New Text.UTF8Encoding(False)})
            w.WriteStartElement("soap", "Envelope", SOAP_NS)
            w.WriteAttributeString("xmlns", "xsi", Nothing, "http://www.w3.org/2001/XMLSchema-instance")
            w.WriteAttributeString("xmlns", "xsd", Nothing, "http://www.w3.org/2001/XMLSchema")
            w.WriteStartElement("soap", "Body", SOAP_NS)
            oWriteBody(w)
            w.WriteEndElement()
            w.WriteEndElement()
        End Using
        Return oStream.ToArray()
    End Function

    Private Sub Reply(ByVal oContext As HttpListenerContext, ByVal iStatus As Integer, ByVal sType As String, ByVal bBody() As Byte)
        oContext.Response.StatusCode = iStatus
        oContext.Response.ContentType = sType
        oContext.Response.ContentLength64 = bBody.Length
        oContext.Response.OutputStream.Write(bBody, 0, bBody.Length)
    End Sub

End Module

' The SOAP messages, named and laid out as the proxy's wrapped document/literal operations.
<XmlInclude(GetType(Object()))>
Public Class HandleRequest
    Public iClientVersion As Integer
    Public sAssembly As String
    Public sMethod As String
    Public oArgs() As Object
    Public sLastError As String
End Class

<XmlInclude(GetType(Object()))>
Public Class HandleRequestResponse
    Public HandleRequestResult As Integer
    Public oArgs() As Object
    Public sLastError As String
End Class

Public Class TestConnectionResponse
    Public TestConnectionResult As Boolean
End Class
