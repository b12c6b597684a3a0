Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Versionador
    
    ''' <summary>
    ''' Client proxy for the versioning web service. Each operation has a blocking wrapper plus a
    ''' Begin/End pair, and all of them pass the operation name and an argument array to
    ''' SoapHttpClientProtocol. The base class serializes a document/literal request, posts it over
    ''' HTTP to Url and deserializes the reply. DebuggerStepThrough makes the debugger step over
    ''' these members, and DesignerCategory("code") stops the designer from opening the class as a
    ''' component.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_Versionador_20Soap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_Versionador_20")>  _
    Public Class MxWs_Versionador_20
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Sets a default endpoint. MxFc_Update overwrites Url before each of its calls, so the
        ''' default only matters for callers that do not. Timeout, credentials and proxy settings
        ''' keep the base-class defaults.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://server.example/biosign/WebService/MxWs_Versionador_" &  _
                "20.asmx"
        End Sub
        
        ''' <summary>
        ''' The first argument is the SOAPAction header value, and the two namespaces qualify the
        ''' request and response wrapper elements. With Literal and Wrapped, the parameters become
        ''' child elements, named after the VB parameters, inside one element named after the
        ''' operation. These names must match the service description exactly, so renaming a
        ''' parameter changes the request. Invoke throws SoapException on a SOAP fault and
        ''' WebException on transport errors.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/TraeVersion", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraeVersion(ByVal Idpunto As String, ByVal Pass As String) As String
            ' Arguments are matched to message parts by array position, so their order must follow
            ' the signature. The array is typed Object, so the compiler checks neither order nor
            ' types, and a mismatch only shows up when the serializer runs.
            Dim results() As Object = Me.Invoke("TraeVersion", New Object() {Idpunto, Pass})
            ' results(0) holds the single return element, already deserialized as a String, so
            ' CType only narrows the reference.
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Starts the same call without blocking. callback runs when the reply arrives, and
        ''' asyncState is handed back unchanged through the IAsyncResult.
        ''' </summary>
        Public Function BeginTraeVersion(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TraeVersion", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Needs the IAsyncResult returned by BeginTraeVersion. It blocks if the call is still
        ''' running and rethrows any fault the call raised.
        ''' </summary>
        Public Function EndTraeVersion(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Sends the same two-string request as TraeVersion under its own operation name and
        ''' SOAPAction, so the service can answer it differently.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/TraeVersion19", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraeVersion19(ByVal Idpunto As String, ByVal Pass As String) As String
            ' The operation name passed to Invoke must match the method the attribute above
            ' decorates, or the request and SOAPAction will not line up.
            Dim results() As Object = Me.Invoke("TraeVersion19", New Object() {Idpunto, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTraeVersion19(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TraeVersion19", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        Public Function EndTraeVersion19(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The date comes back as plain text, so the caller has to parse it and deal with any
        ''' format issues.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/TraeFecha", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraeFecha(ByVal Idpunto As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("TraeFecha", New Object() {Idpunto, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginTraeFecha(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("TraeFecha", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        Public Function EndTraeFecha(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The reply element is deserialized as an XML dateTime directly into Date. A malformed
        ''' value therefore raises an exception inside Invoke instead of reaching the caller as
        ''' text.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/Fecha_Servidor", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Fecha_Servidor(ByVal Idpunto As String, ByVal Pass As String) As Date
            Dim results() As Object = Me.Invoke("Fecha_Servidor", New Object() {Idpunto, Pass})
            ' results(0) already holds a boxed Date, so CType only unboxes it.
            Return CType(results(0),Date)
        End Function
        
        Public Function BeginFecha_Servidor(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Fecha_Servidor", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Like the synchronous version, it returns a Date, and deserialization errors surface when
        ''' EndInvoke is called.
        ''' </summary>
        Public Function EndFecha_Servidor(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Date)
        End Function
        
        ''' <summary>
        ''' Returns raw text. TraerFechaServidor in MxFc_Update normalizes and parses it itself, and
        ''' treats "" as no date.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/Nueva_Fecha_Servidor", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Nueva_Fecha_Servidor(ByVal Idpunto As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("Nueva_Fecha_Servidor", New Object() {Idpunto, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Function BeginNueva_Fecha_Servidor(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Nueva_Fecha_Servidor", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        Public Function EndNueva_Fecha_Servidor(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Takes no arguments, so the request body is just the empty wrapper element for the
        ''' operation.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/Dif_UTC", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Dif_UTC() As Long
            ' New Object(-1) {} is a zero-length array, because its upper bound is -1. That is the
            ' form Invoke expects for an operation without parameters.
            Dim results() As Object = Me.Invoke("Dif_UTC", New Object(-1) {})
            ' The reply is deserialized as a 64-bit integer, and CType unboxes it to Long.
            Return CType(results(0),Long)
        End Function
        
        ''' <summary>
        ''' The empty argument array is needed here too, because BeginInvoke takes the same
        ''' parameter list as Invoke.
        ''' </summary>
        Public Function BeginDif_UTC(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Dif_UTC", New Object(-1) {}, callback, asyncState)
        End Function
        
        Public Function EndDif_UTC(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        ''' <summary>
        ''' The lowercase first letter is kept because the operation name, the SOAPAction and the
        ''' Begin/End names must match the service exactly.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/traeFecha_Date", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function traeFecha_Date(ByVal Idpunto As String, ByVal Pass As String) As String
            Dim results() As Object = Me.Invoke("traeFecha_Date", New Object() {Idpunto, Pass})
            Return CType(results(0),String)
        End Function
        
        Public Function BegintraeFecha_Date(ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("traeFecha_Date", New Object() {Idpunto, Pass}, callback, asyncState)
        End Function
        
        Public Function EndtraeFecha_Date(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Sends four strings in the order Idpunto, Pass, Version, Tamaño. Here Tamaño travels as
        ''' text, whereas valida_Version17 sends its size as a Double.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/Recupera_Version", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Recupera_Version(ByVal Idpunto As String, ByVal Pass As String, ByVal Version As String, ByVal Tamaño As String) As String
            Dim results() As Object = Me.Invoke("Recupera_Version", New Object() {Idpunto, Pass, Version, Tamaño})
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' Carries the same four values as the synchronous call, followed by the callback and state
        ''' that BeginInvoke requires last.
        ''' </summary>
        Public Function BeginRecupera_Version(ByVal Idpunto As String, ByVal Pass As String, ByVal Version As String, ByVal Tamaño As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("Recupera_Version", New Object() {Idpunto, Pass, Version, Tamaño}, callback, asyncState)
        End Function
        
        Public Function EndRecupera_Version(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' The four-string form of the validation request, with no size argument and idCliente in
        ''' last position.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/valida_Version", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function valida_Version(ByVal IdPunto As String, ByVal Pass As String, ByVal version As String, ByVal idCliente As String) As String
            Dim results() As Object = Me.Invoke("valida_Version", New Object() {IdPunto, Pass, version, idCliente})
            Return CType(results(0),String)
        End Function
        
        Public Function Beginvalida_Version(ByVal IdPunto As String, ByVal Pass As String, ByVal version As String, ByVal idCliente As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("valida_Version", New Object() {IdPunto, Pass, version, idCliente}, callback, asyncState)
        End Function
        
        Public Function Endvalida_Version(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
        
        ''' <summary>
        ''' TMBD is serialized as an XML double. validar_VersionServer passes the database size
        ''' there and a single space as idCliente.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_Versionador_20/valida_Version17", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_Versionador_20", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function valida_Version17(ByVal IdPunto As String, ByVal Pass As String, ByVal version As String, ByVal TMBD As Double, ByVal idCliente As String) As String
            ' Five values are sent in signature order. The Double stays boxed in the Object array,
            ' and the serializer writes it by its runtime type.
            Dim results() As Object = Me.Invoke("valida_Version17", New Object() {IdPunto, Pass, version, TMBD, idCliente})
            Return CType(results(0),String)
        End Function
        
        Public Function Beginvalida_Version17(ByVal IdPunto As String, ByVal Pass As String, ByVal version As String, ByVal TMBD As Double, ByVal idCliente As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The same five values plus the callback and state. The result must be collected with
            ' Endvalida_Version17 using the returned IAsyncResult.
            Return Me.BeginInvoke("valida_Version17", New Object() {IdPunto, Pass, version, TMBD, idCliente}, callback, asyncState)
        End Function
        
        ''' <summary>
        ''' Blocks until the call completes and rethrows any fault from it, returning the server's
        ''' validation string.
        ''' </summary>
        Public Function Endvalida_Version17(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function
    End Class
End Namespace
