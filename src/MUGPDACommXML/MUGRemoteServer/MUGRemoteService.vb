' Client proxy that calls a remote SOAP web service over HTTP through SoapHttpClientProtocol. Each
' operation has three forms: a blocking call that uses Invoke, and a Begin/End pair that uses
' BeginInvoke and EndInvoke for the asynchronous pattern. Invoke and EndInvoke return an object
' array in which index 0 holds the return value and the later slots hold the ByRef parameters in
' signature order. The proxy writes those slots back to the caller's variables. The only state is
' the inherited connection settings, chiefly Url, which the constructor sets.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MUGRemoteServer
    
    ''' <summary>
    ''' The binding attribute ties these methods to the MUGRemoteServiceSoap binding. XmlInclude of
    ''' Object() lets the serializer write and read nested object arrays inside the untyped oArgs
    ''' elements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MUGRemoteServiceSoap", [Namespace]:="http://tempuri.org/"),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(Object()))>  _
    Public Class MUGRemoteService
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' The default endpoint is the local machine. To reach another server, callers must
            ' assign Url after construction and before the first call.
            Me.Url = "http://localhost/MUGRemoteServer/MUGRemoteService.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestConnection", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestConnection() As Boolean
            ' New Object(-1) {} is a zero-length argument array because the operation takes no
            ' parameters. Invoke uses the operation name to find this method's SOAP metadata, so
            ' the string must match the method name. A SOAP fault surfaces as a SoapException
            ' instead of a result.
            Dim results() As Object = Me.Invoke("TestConnection", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' BeginTestConnection starts the request and returns at once. The callback runs when it
        ''' completes, and EndTestConnection must be called with the same IAsyncResult to get the
        ''' value or any exception.
        ''' </summary>
        Public Function BeginTestConnection(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TestConnection", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndTestConnection(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/TestFunction", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TestFunction(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String) As String
            ' The array order must match the method's parameter order, because the serializer
            ' matches values to parameters by position.
            Dim results() As Object = Me.Invoke("TestFunction", New Object() {iClientVersion, sAssembly, sMethod})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTestFunction(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TestFunction", New Object() {iClientVersion, sAssembly, sMethod}, callback, asyncState)
        End Function
        
        Public Function EndTestFunction(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestSimple", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sLastError As String) As Integer
            ' sLastError is sent in the request and also read back, so the caller's variable is
            ' overwritten with the value in results(1), which follows the Integer return in
            ' results(0).
            Dim results() As Object = Me.Invoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError})
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        ''' <summary>
        ''' In the Begin form, the ByRef parameters become ByVal because the call has not finished
        ''' yet. Their updated values come back only through EndHandleRequestSimple.
        ''' </summary>
        Public Function BeginHandleRequestSimple(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequestSimple", New Object() {iClientVersion, sAssembly, sMethod, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestSimple(ByVal asyncResult As System.IAsyncResult, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sLastError = CType(results(1),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequest", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' The response order is return code, then oArgs, then sLastError. The caller's oArgs
            ' array is replaced by the deserialized one and is not updated element by element.
            Dim results() As Object = Me.Invoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError})
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequest(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequest", New Object() {iClientVersion, sAssembly, sMethod, oArgs, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequest(ByVal asyncResult As System.IAsyncResult, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            oArgs = CType(results(1),Object())
            sLastError = CType(results(2),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestWithState", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            ' The response slots are 0 for the Integer return, 1 for sSessionID, 2 for oArgs and 3
            ' for sLastError. So four request parameters marked ByRef-or-not produce a
            ' four-element result. The cast indexes here must follow that layout.
            Dim results() As Object = Me.Invoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError})
            ' The returned session ID overwrites the caller's variable, so reusing that variable
            ' on the next call sends the new ID back to the service.
            sSessionID = CType(results(1),String)
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        Public Function BeginHandleRequestWithState(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal sSessionID As String, ByVal oArgs() As Object, ByVal sLastError As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequestWithState", New Object() {iClientVersion, sAssembly, sMethod, sSessionID, oArgs, sLastError}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestWithState(ByVal asyncResult As System.IAsyncResult, ByRef sSessionID As String, ByRef oArgs() As Object, ByRef sLastError As String) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            sSessionID = CType(results(1),String)
            oArgs = CType(results(2),Object())
            sLastError = CType(results(3),String)
            Return CType(results(0),Integer)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/HandleRequestRetXML", RequestNamespace:="http://tempuri.org/", ResponseNamespace:="http://tempuri.org/", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function HandleRequestRetXML(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object) As String
            ' oArgs is ByVal here, so the service's changes to it are not returned. The result
            ' comes back only as the string in results(0).
            Dim results() As Object = Me.Invoke("HandleRequestRetXML", New Object() {iClientVersion, sAssembly, sMethod, oArgs})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginHandleRequestRetXML(ByVal iClientVersion As Integer, ByVal sAssembly As String, ByVal sMethod As String, ByVal oArgs() As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("HandleRequestRetXML", New Object() {iClientVersion, sAssembly, sMethod, oArgs}, callback, asyncState)
        End Function
        
        Public Function EndHandleRequestRetXML(ByVal asyncResult As System.IAsyncResult) As String
            ' A failure that happened during the asynchronous call is raised here, inside
            ' EndInvoke, rather than in BeginHandleRequestRetXML.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
