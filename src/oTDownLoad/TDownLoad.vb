' Client proxy for a SOAP web service at a fixed address, exposing four remote operations: a
' connection check, a file download that returns bytes plus a byte count, an upgrade list lookup
' by client type, and a DataSet query. Each operation has a blocking form built on Invoke and a
' Begin/End pair built on BeginInvoke and EndInvoke. An End method must receive the IAsyncResult
' returned by its matching Begin method. Every reply arrives as an object array: index 0 holds the
' return value, and later indexes hold ByRef outputs.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace oTDownLoad
    
    ''' <summary>
    ''' The binding name and namespace have to match the service's SOAP binding. DesignerCategory
    ''' "code" stops the designer from opening the class, and the debugger steps over its members.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="TDownLoadSoap", [Namespace]:="http://download.example")>  _
    Public Class TDownLoad
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is the default endpoint. Callers can assign Url before any call to reach
            ' another server.
            Me.Url = "http://download.example/WebAccess_En/TDownLoad.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://download.example/PChkConnect", RequestNamespace:="http://download.example", ResponseNamespace:="http://download.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PChkConnect() As Boolean
            ' New Object(-1) {} is an empty argument array, because the operation takes no
            ' parameters.
            Dim results() As Object = Me.Invoke("PChkConnect", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginPChkConnect(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PChkConnect", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndPChkConnect(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' The reply carries the file as base64 text, which the serializer decodes into the
        ''' returned Byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://download.example/PReadStreamFile", RequestNamespace:="http://download.example", ResponseNamespace:="http://download.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PReadStreamFile(ByVal sFileName As String, ByRef iTotalByte As Integer) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The argument order must follow the SOAP message parts. iTotalByte is sent to the
            ' server and also comes back as an output.
            Dim results() As Object = Me.Invoke("PReadStreamFile", New Object() {sFileName, iTotalByte})
            ' The server's count overwrites the caller's variable before the bytes are returned,
            ' so the caller should read it only after the call.
            iTotalByte = CType(results(1),Integer)
            Return CType(results(0),Byte())
        End Function
        
        Public Function BeginPReadStreamFile(ByVal sFileName As String, ByVal iTotalByte As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Here iTotalByte is sent by value. The count the server returns can only be read
            ' through EndPReadStreamFile.
            Return Me.BeginInvoke("PReadStreamFile", New Object() {sFileName, iTotalByte}, callback, asyncState)
        End Function
        
        Public Function EndPReadStreamFile(ByVal asyncResult As System.IAsyncResult, ByRef iTotalByte As Integer) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Index 1 holds the ByRef output, the same as in the blocking call.
            iTotalByte = CType(results(1),Integer)
            Return CType(results(0),Byte())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://download.example/PUpGradeBag", RequestNamespace:="http://download.example", ResponseNamespace:="http://download.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PUpGradeBag(ByVal iClientType As Integer) As String()
            ' iClientType is the only request value, and the reply is an array of strings.
            Dim results() As Object = Me.Invoke("PUpGradeBag", New Object() {iClientType})
            Return CType(results(0),String())
        End Function
        
        Public Function BeginPUpGradeBag(ByVal iClientType As Integer, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PUpGradeBag", New Object() {iClientType}, callback, asyncState)
        End Function
        
        Public Function EndPUpGradeBag(ByVal asyncResult As System.IAsyncResult) As String()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String())
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://download.example/PChkMacCode", RequestNamespace:="http://download.example", ResponseNamespace:="http://download.example", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PChkMacCode() As System.Data.DataSet
            ' The server returns a serialized DataSet, and the proxy rebuilds it before the cast.
            Dim results() As Object = Me.Invoke("PChkMacCode", New Object(-1) {})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginPChkMacCode(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("PChkMacCode", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndPChkMacCode(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            ' EndInvoke waits until the reply arrives if the call is still in progress.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function
    End Class
    
End Namespace
