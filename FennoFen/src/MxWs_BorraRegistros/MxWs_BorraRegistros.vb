' Wraps three SOAP operations of a remote web service as client calls: a reachability check with
' no arguments, plus a read and a write that each send a point id and password as strings and get
' a string back. Every operation comes in two forms. The blocking method returns once the response
' arrives. The Begin method starts the same request and returns at once, and its End partner,
' given that Begin's IAsyncResult, waits for the response and returns the identical result. The
' only state shared between calls is the inherited Url, which the constructor sets and callers may
' reassign before calling.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_BorraRegistros
    
    <System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_BorraRegistrosSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros"),  _
     System.Diagnostics.DebuggerStepThroughAttribute()>  _
    Public Class MxWs_BorraRegistros
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets the default endpoint. Assign Url after construction to reach another server; Invoke
        ''' and BeginInvoke use whatever Url holds when they are called.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://localhost/MxBioSign/WebService/MxWs_BorraRegistros.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Existo", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Existo() As Boolean
            ' Invoke looks up this method's SOAP metadata by the name passed, so the string must
            ' stay identical to the method name. The zero-length array sends no parameters, and
            ' results(0) is the response's return value.
            Dim results() As Object = Me.Invoke("Existo", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginExisto(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existo", New Object(-1) {}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Must be given the IAsyncResult returned by BeginExisto. A SOAP fault or transport error
        ''' from the request is raised here as an exception, not in the Begin call.
        ''' </summary>
        Public Function EndExisto(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Lectura_Estado_BorraRegistros", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Lectura_Estado_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            ' Arguments are matched by position to the method's parameters, so the array order
            ' must follow the signature. In wrapped literal style each becomes a child element
            ' named after its parameter, so renaming idPunto or passPunto changes what the server
            ' receives.
            Dim results() As Object = Me.Invoke("Lectura_Estado_BorraRegistros", New Object() {idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginLectura_Estado_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Lectura_Estado_BorraRegistros", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndLectura_Estado_BorraRegistros(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_BorraRegistros/Escritura_Desactivo_BorraRegis"& _ 
            "tros", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_BorraRegistros", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Escritura_Desactivo_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String) As String
            ' Same shape as Lectura_Estado_BorraRegistros, with the same two strings in the same
            ' order; only the operation name and SOAP action differ.
            Dim results() As Object = Me.Invoke("Escritura_Desactivo_BorraRegistros", New Object() {idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginEscritura_Desactivo_BorraRegistros(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Escritura_Desactivo_BorraRegistros", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndEscritura_Desactivo_BorraRegistros(ByVal asyncResult As System.IAsyncResult) As String
            ' Completes a request started by BeginEscritura_Desactivo_BorraRegistros and returns
            ' the server's string; calling it before completion blocks until the response arrives.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
    
End Namespace
