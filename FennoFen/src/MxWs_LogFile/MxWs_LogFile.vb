' Client proxy for a remote SOAP service with four operations: a reachability check, a status read
' and a deactivation write, and a file upload. The read and write send a point id and password and
' return a string. The upload sends the same credentials plus a byte array and returns nothing.
' Each operation offers a blocking call and a Begin/End pair. The End call takes the IAsyncResult
' produced by the matching Begin and either returns the result or raises the request's error.
' Calls share only the inherited Url set in the constructor.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_LogFile
    
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_LogFileSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_LogFile"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MxWs_LogFile
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets the default endpoint; assign Url to point at another server before the first call.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://localhost/MxBioSign/WebService/MxWs_LogFile.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Existo", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Existo() As Boolean
            ' The empty array means the request element carries no children. results(0) holds the
            ' Boolean return value.
            Dim results() As Object = Me.Invoke("Existo", New Object(-1) {})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginExisto(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Existo", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndExisto(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Lectura_EstadoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Lectura_EstadoLog(ByVal idPunto As String, ByVal passPunto As String) As String
            ' idPunto and passPunto are sent as string elements named after the parameters, in
            ' array order, which must follow the signature.
            Dim results() As Object = Me.Invoke("Lectura_EstadoLog", New Object() {idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginLectura_EstadoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Lectura_EstadoLog", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndLectura_EstadoLog(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Escritura_DesactivoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Escritura_DesactivoLog(ByVal idPunto As String, ByVal passPunto As String) As String
            ' Identical request layout to Lectura_EstadoLog under a different operation name; the
            ' string reply is returned unchanged apart from the CType cast.
            Dim results() As Object = Me.Invoke("Escritura_DesactivoLog", New Object() {idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginEscritura_DesactivoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Escritura_DesactivoLog", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        Public Function EndEscritura_DesactivoLog(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Declared as a Sub, so the response carries no return value. arrFile is encoded as base64
        ''' text, which costs four characters per three bytes: for example, a 3,000-byte file
        ''' travels as 4,000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LogFile/Grabacion_ArchivoLog", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LogFile", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub Grabacion_ArchivoLog(ByVal idPunto As String, ByVal passPunto As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal arrFile() As Byte)
            ' The Object array Invoke returns is discarded, but a SOAP fault still raises an
            ' exception here.
            Me.Invoke("Grabacion_ArchivoLog", New Object() {idPunto, passPunto, arrFile})
        End Sub
        
        Public Function BeginGrabacion_ArchivoLog(ByVal idPunto As String, ByVal passPunto As String, ByVal arrFile() As Byte, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' This signature lacks the base64Binary attribute. The upload is still encoded the
            ' same way, because BeginInvoke takes its parameter metadata from
            ' Grabacion_ArchivoLog, found by the name passed.
            Return Me.BeginInvoke("Grabacion_ArchivoLog", New Object() {idPunto, passPunto, arrFile}, callback, asyncState)
        End Function
        
        Public Sub EndGrabacion_ArchivoLog(ByVal asyncResult As System.IAsyncResult)
            ' Nothing comes back, but this call completes the upload and rethrows any error from
            ' it. Skipping it leaves failures unobserved.
            Me.EndInvoke(asyncResult)
        End Sub
    End Class
    
End Namespace
