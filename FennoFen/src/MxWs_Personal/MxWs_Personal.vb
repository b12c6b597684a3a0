' Client proxy for a remote SOAP service offering four lookups that each authenticate with a point
' id and a password or key. One sends a Rut string and numeric client id and returns a string. One
' sends a numeric person id and returns a DataSet. The other two send only the point credentials
' and return a Long. Each operation has a blocking method and a Begin/End pair, with End taking
' the IAsyncResult from its own Begin. The point id is a String in three operations but a Long in
' MxSucursalPunto, so callers convert between the two forms themselves. Calls share only the
' inherited Url set in the constructor.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Personal
    
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_PersonalSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_Personal"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MxWs_Personal
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets the default endpoint; reassign Url before calling to use another server.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://localhost/MxBioSign/webservice/MxWs_Personal.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/Existe_Persona", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Existe_Persona(ByVal Rut As String, ByVal idcliente As Double, ByVal idPunto As String, ByVal passPunto As String) As String
            ' idcliente is a Double and is sent as a floating-point element, while Rut, idPunto
            ' and passPunto go as strings. The four values must stay in signature order in the
            ' array.
            Dim results() As Object = Me.Invoke("Existe_Persona", New Object() {Rut, idcliente, idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginExiste_Persona(ByVal Rut As String, ByVal idcliente As Double, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existe_Persona", New Object() {Rut, idcliente, idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndExiste_Persona(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the string reply of a request begun by BeginExiste_Persona, and raises its
            ' error if it failed.
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/BuscaDatos_Persona", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function BuscaDatos_Persona(ByVal idPersona As Double, ByVal idPunto As String, ByVal passPunto As String) As System.Data.DataSet
            ' The response is deserialized into a DataSet from the schema and rows the server
            ' sends. CType only casts that deserialized object, so a response that does not
            ' deserialize as a DataSet fails here with an exception.
            Dim results() As Object = Me.Invoke("BuscaDatos_Persona", New Object() {idPersona, idPunto, passPunto})
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        Public Function BeginBuscaDatos_Persona(ByVal idPersona As Double, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("BuscaDatos_Persona", New Object() {idPersona, idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndBuscaDatos_Persona(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Must receive the IAsyncResult from BeginBuscaDatos_Persona; the DataSet is built
            ' from the response the same way as in the blocking call.
            Return CType(results(0),System.Data.DataSet)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/Existe_Punto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Existe_Punto(ByVal idPunto As String, ByVal passPunto As String) As Long
            ' The server's reply is deserialized as a Long before being returned.
            Dim results() As Object = Me.Invoke("Existe_Punto", New Object() {idPunto, passPunto})
            Return CType(results(0),Long)
        End Function
        
        Public Function BeginExiste_Punto(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existe_Punto", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndExiste_Punto(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Personal/MxSucursalPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Personal", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxSucursalPunto(ByVal Id_Punto As Long, ByVal Clave_Punto As String) As Long
            ' Id_Punto is a Long here, so the point id that other operations pass as a string must
            ' be converted before this call. For example, a string id of "15" is sent as 15.
            Dim results() As Object = Me.Invoke("MxSucursalPunto", New Object() {Id_Punto, Clave_Punto})
            Return CType(results(0),Long)
        End Function
        
        Public Function BeginMxSucursalPunto(ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same arguments as MxSucursalPunto. The name string lets BeginInvoke reuse that
            ' method's SOAP action and parameter layout.
            Return Me.BeginInvoke("MxSucursalPunto", New Object() {Id_Punto, Clave_Punto}, callback, asyncState)
        End Function
        
        Public Function EndMxSucursalPunto(ByVal asyncResult As System.IAsyncResult) As Long
            ' Returns the Long from the completed request; a SOAP fault from the server is
            ' rethrown here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
    End Class
    
End Namespace
