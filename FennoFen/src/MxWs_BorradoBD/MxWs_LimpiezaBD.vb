' Client proxy for a remote SOAP service with four operations that all send a numeric client id
' and point id and receive a Boolean. The Flag_ operations only query, while the Cambiar_
' operations also send an Estado Boolean. The two operations whose names end in Telravan
' additionally send a Clave_Punto string between the ids and Estado. Each operation has a blocking
' method and a Begin/End pair. An End call must receive the IAsyncResult from its own Begin, since
' the pair shares the operation name passed to BeginInvoke and EndInvoke. No fields are kept; the
' inherited Url, set in the constructor, is the only state shared between calls.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_BorradoBD
    
    <System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_LimpiezaBDSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class MxWs_LimpiezaBD
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets the default endpoint. Reassign Url before calling to target another server; every
        ''' later Invoke and BeginInvoke sends to whatever Url holds at that moment.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://services.example/BioSign/Webservice/MxWs_LimpiezaBD.asmx"
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Flag_BorradoBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Flag_BorradoBD(ByVal Id_Cliente As Long, ByVal Id_Punto As Long) As Boolean
            ' The Long ids are serialized as integer elements named Id_Cliente and Id_Punto. The
            ' array order must match the signature, because Invoke maps values to parameters by
            ' position.
            Dim results() As Object = Me.Invoke("Flag_BorradoBD", New Object() {Id_Cliente, Id_Punto})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFlag_BorradoBD(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Returns immediately; the request runs in the background, and the optional callback
            ' fires when it finishes, with asyncState handed back through the IAsyncResult.
            Return Me.BeginInvoke("Flag_BorradoBD", New Object() {Id_Cliente, Id_Punto}, callback, asyncState)
        End Function
        
        Public Function EndFlag_BorradoBD(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Cambiar_BorradoBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cambiar_BorradoBD(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Estado As Boolean) As Boolean
            ' Estado is appended after the two ids, following the signature order that Invoke
            ' relies on. results(0) is whatever Boolean the server answers, converted with CType.
            Dim results() As Object = Me.Invoke("Cambiar_BorradoBD", New Object() {Id_Cliente, Id_Punto, Estado})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCambiar_BorradoBD(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Estado As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Cambiar_BorradoBD", New Object() {Id_Cliente, Id_Punto, Estado}, callback, asyncState)
        End Function
        
        Public Function EndCambiar_BorradoBD(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Flag_BorradoBDTelravan", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Flag_BorradoBDTelravan(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Clave_Punto As String) As Boolean
            ' Same request as Flag_BorradoBD with a third Clave_Punto element. The server is
            ' reached under a distinct SOAP action, so the two variants are separate operations on
            ' the service, not overloads.
            Dim results() As Object = Me.Invoke("Flag_BorradoBDTelravan", New Object() {Id_Cliente, Id_Punto, Clave_Punto})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginFlag_BorradoBDTelravan(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The method name string must match Flag_BorradoBDTelravan exactly, because
            ' BeginInvoke finds the parameter layout and SOAP action from that synchronous method.
            Return Me.BeginInvoke("Flag_BorradoBDTelravan", New Object() {Id_Cliente, Id_Punto, Clave_Punto}, callback, asyncState)
        End Function
        
        Public Function EndFlag_BorradoBDTelravan(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_LimpiezaBD/Cambiar_FlagBorradoTelravan", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_LimpiezaBD", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Cambiar_FlagBorradoTelravan(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Estado As Boolean) As Boolean
            ' Four arguments in signature order: both ids, then Clave_Punto, then Estado. Moving
            ' Estado ahead of Clave_Punto in the array would misassign values to elements.
            Dim results() As Object = Me.Invoke("Cambiar_FlagBorradoTelravan", New Object() {Id_Cliente, Id_Punto, Clave_Punto, Estado})
            Return CType(results(0),Boolean)
        End Function
        
        Public Function BeginCambiar_FlagBorradoTelravan(ByVal Id_Cliente As Long, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Estado As Boolean, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Cambiar_FlagBorradoTelravan", New Object() {Id_Cliente, Id_Punto, Clave_Punto, Estado}, callback, asyncState)
        End Function
        
        Public Function EndCambiar_FlagBorradoTelravan(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Returns the Boolean from the completed request. Errors from the server or transport
            ' surface here, so this must be called even if the result is unused.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
    End Class
End Namespace
