' Data-only result classes that XmlSerializer fills from the service's SOAP responses. Each public
' field binds to a child element of the same name, and that element must be in the XML namespace
' given on its class. Every class has a Success flag and an ErrorStr field, and the other fields
' depend on the call. Elements missing from a response leave their fields at the defaults: False,
' Nothing or 0.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace FPS
    
    ''' <summary>
    ''' The debugger steps over this class, and designers open it as code rather than in a visual
    ''' surface. The XmlType namespace must match the response element's namespace, or the
    ''' serializer skips the fields and they stay at their defaults.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchRet
        
        ''' <summary>
        ''' Success defaults to False, so a response with no Success element reads as a failure.
        ''' </summary>
        Public Success As Boolean
        
        Public ErrorStr As String
        
        ''' <summary>
        ''' ReferenceId is passed back as text and is never parsed here.
        ''' </summary>
        Public ReferenceId As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class UserLogonRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        Public Warning As Boolean
        
        Public WarningMsg As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class DeviceRegistrationRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        Public RegistrationPending As Boolean
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class Ret
        
        Public Success As Boolean
        
        Public ErrorStr As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchHistoryAllRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        ''' <summary>
        ''' The serializer fills ReferenceIds and ReferenceIdsCount separately from their own
        ''' elements. Nothing here keeps the count equal to ReferenceIds.Length, so code that loops
        ''' by the count should also check the array bounds.
        ''' </summary>
        Public ReferenceIds() As String
        
        Public ReferenceIdsCount As Integer
        
        ''' <summary>
        ''' SearchPending, NumberOfHits, SearchFailure, SearchFailureMsg and SearchDT are separate
        ''' arrays. An empty or missing element leaves its array as Nothing, not as a zero-length
        ''' array.
        ''' </summary>
        Public SearchPending() As Boolean
        
        Public NumberOfHits() As Integer
        
        Public SearchFailure() As Boolean
        
        Public SearchFailureMsg() As String
        
        ''' <summary>
        ''' SearchDT holds date text as strings, so no date parsing happens during deserialization.
        ''' </summary>
        Public SearchDT() As String
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchHistoryRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        Public ReferenceIds() As String
        
        Public ReferenceIdsCount As Integer
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchResultReturnTRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        ''' <summary>
        ''' Here Image is a String, so the element's text is kept as it arrives and is not decoded
        ''' into bytes.
        ''' </summary>
        Public Image As String
        
        ''' <summary>
        ''' DataPrompts, DataVals and NumDataItems are deserialized independently of one another, so
        ''' their lengths are not forced to agree.
        ''' </summary>
        Public DataPrompts() As String
        
        Public DataVals() As String
        
        Public NumDataItems As Integer
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchResultReturnRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        ''' <summary>
        ''' DataType base64Binary makes the serializer decode the element's base64 text into this
        ''' byte array. If the element is missing, Image stays Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public Image() As Byte
        
        Public DataPrompts() As String
        
        Public DataVals() As String
        
        Public NumDataItems As Integer
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://dataworksplus.com/FPS/FPSService")>  _
    Public Class SearchResultsRet
        
        Public Success As Boolean
        
        Public ErrorStr As String
        
        ''' <summary>
        ''' SearchPending and NumberOfHits are single values here, unlike the array fields in
        ''' SearchHistoryAllRet.
        ''' </summary>
        Public SearchPending As Boolean
        
        Public NumberOfHits As Integer
    End Class
    
End Namespace
