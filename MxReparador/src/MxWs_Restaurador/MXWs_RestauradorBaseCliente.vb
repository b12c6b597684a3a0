Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Restaurador
    
    ''' <summary>
    ''' SOAP client for the restore web service, built on SoapHttpClientProtocol. Each operation has
    ''' a blocking method plus a Begin/End pair that runs the same call asynchronously. All calls go
    ''' to Url, which the constructor sets and which the caller can replace before calling to reach
    ''' another server.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MXWs_RestauradorBaseClienteSoap", [Namespace]:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente")>  _
    Public Class MXWs_RestauradorBaseCliente
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        Public Sub New()
            MyBase.New
            ' This is the default endpoint; a caller must assign Url to reach any other host.
            Me.Url = "http://localhost/MxBioSign/WebService/MXWs_RestauradorBaseCliente.asmx"
        End Sub
        
        ''' <summary>
        ''' Blocks until the service answers and returns the single string result; a fault reported
        ''' by the service surfaces as a SoapException.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente/Proceso_Generacion", RequestNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", ResponseNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Proceso_Generacion(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long) As String
            ' Invoke finds this method's SOAP metadata by the name string, so the string must
            ' match the method name, and the argument array must follow the parameter order.
            Dim results() As Object = Me.Invoke("Proceso_Generacion", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Returns at once; the callback runs when the reply arrives, and EndProceso_Generacion
        ''' must be given the returned IAsyncResult to obtain the result or the error.
        ''' </summary>
        Public Function BeginProceso_Generacion(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Proceso_Generacion", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente}, callback, asyncState)
        End Function
        
        Public Function EndProceso_Generacion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Takes the same arguments as Proceso_Generacion but is sent with its own SOAPAction, so
        ''' the service handles it as a separate operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente/Proceso_Generacion_AU", RequestNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", ResponseNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Proceso_Generacion_AU(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long) As String
            Dim results() As Object = Me.Invoke("Proceso_Generacion_AU", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of Proceso_Generacion_AU, and EndProceso_Generacion_AU
        ''' must be called to collect its result.
        ''' </summary>
        Public Function BeginProceso_Generacion_AU(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Proceso_Generacion_AU", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente}, callback, asyncState)
        End Function
        
        Public Function EndProceso_Generacion_AU(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The reply element is converted to Boolean, so the service must return a value that can
        ''' be read as true or false.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente/Proceso_Confirmacion", RequestNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", ResponseNamespace:="http://tempuri.org/MxBioSign/MXWs_RestauradorBaseCliente", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Proceso_Confirmacion(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long) As Boolean
            Dim results() As Object = Me.Invoke("Proceso_Confirmacion", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente})
            Return CType(results(0),Boolean)
        End Function
        
        ''' <summary>
        ''' This is the asynchronous form of Proceso_Confirmacion; EndProceso_Confirmacion returns
        ''' the Boolean or rethrows any failure of the call.
        ''' </summary>
        Public Function BeginProceso_Confirmacion(ByVal Numero_Punto As Long, ByVal Clave_Proceso As String, ByVal Id_Cliente As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Proceso_Confirmacion", New Object() {Numero_Punto, Clave_Proceso, Id_Cliente}, callback, asyncState)
        End Function
        
        Public Function EndProceso_Confirmacion(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
    End Class
End Namespace
