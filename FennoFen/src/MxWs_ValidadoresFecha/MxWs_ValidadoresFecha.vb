' Wraps a remote SOAP service in a client class. Each service operation is exposed as a blocking
' method plus a Begin/End pair for the asynchronous pattern, and all of them go through the base
' protocol's Invoke, BeginInvoke and EndInvoke. Arguments travel as a positional Object array
' whose order must match the method's own parameter list. The reply comes back as an Object array
' whose first element is cast to the declared return type. The only state this class sets is the
' endpoint Url in the constructor, which every call on the instance shares, and a Begin call is
' completed by the matching End call on the same instance.
Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_ValidadoresFecha
    
    ''' <summary>
    ''' The binding attribute ties the class to the service's SOAP binding name and XML namespace,
    ''' which every method attribute below repeats. DebuggerStepThrough makes the debugger step over
    ''' these wrappers, and the designer category keeps the class opening in code view.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="MxWs_ValidadoresFechaSoap", [Namespace]:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha")>  _
    Public Class MxWs_ValidadoresFecha
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        '''<remarks/>
        Public Sub New()
            ' Base initialization runs first, so the Url assigned next replaces whatever default
            ' the protocol set.
            MyBase.New
            ' Every call on this instance is sent to this Url, which the line continuation joins
            ' into one string. To reach another server, assign Url after construction and before
            ' the first call.
            Me.Url = "http://desarrollo.example/biosign/webservice/mxws_ValidadoresFec"& _ 
                "ha.asmx"
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/TraerFecha", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraerFecha() As String
            ' New Object(-1) {} has upper bound -1, so it is an empty array: the operation takes
            ' no arguments and the request holds only the wrapper element named after the method.
            ' Invoke looks up this method's SOAP metadata by the name string, so it must match the
            ' method name exactly.
            Dim results() As Object = Me.Invoke("TraerFecha", New Object(-1) {})
            ' With the wrapped literal style the reply element carries one return value, so
            ' results(0) is the whole result. A transport error, or an error reply from the
            ' service raised as a SoapException, is thrown by Invoke before this cast runs.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginTraerFecha(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Sends the same empty-argument request without blocking. The callback runs when the
            ' reply arrives, and asyncState comes back through the returned IAsyncResult, which
            ' must later be handed to EndTraerFecha.
            Return Me.BeginInvoke("TraerFecha", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndTraerFecha(ByVal asyncResult As System.IAsyncResult) As String
            ' EndInvoke blocks until the call started by BeginTraerFecha completes and rethrows
            ' any error from it, so asynchronous failures surface here.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' The reply array has the same shape as in the blocking form, so the first element is
            ' again the String result.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/TraerInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function TraerInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String) As Long
            ' Invoke matches array items to the method's parameters by position, not by name, so
            ' idPunto must stay first and passPunto second.
            Dim results() As Object = Me.Invoke("TraerInstanciaPunto", New Object() {idPunto, passPunto})
            ' The reply text is read as a 64-bit integer during deserialization inside Invoke, and
            ' CType then unboxes it to Long.
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Function BeginTraerInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The asynchronous request carries the same two-item array. The callback and
            ' asyncState stay on the client and are not part of the SOAP message.
            Return Me.BeginInvoke("TraerInstanciaPunto", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndTraerInstanciaPunto(ByVal asyncResult As System.IAsyncResult) As Long
            ' Pass the IAsyncResult returned by BeginTraerInstanciaPunto; EndInvoke waits for that
            ' call to finish.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GrabarInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GrabarInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String, ByVal idInstancia As Long) As Boolean
            ' idInstancia is boxed as a Long in the third slot and serializes as an integer
            ' element after the two identifying strings. A value from TraerInstanciaPunto has the
            ' same Long type and can be passed straight in.
            Dim results() As Object = Me.Invoke("GrabarInstanciaPunto", New Object() {idPunto, passPunto, idInstancia})
            ' The unboxed Boolean is whatever the service replied. This client attaches no meaning
            ' of its own to True or False.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginGrabarInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String, ByVal idInstancia As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Builds the same three-item array as the blocking call, in the same order.
            Return Me.BeginInvoke("GrabarInstanciaPunto", New Object() {idPunto, passPunto, idInstancia}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGrabarInstanciaPunto(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unboxes the Boolean from the completed asynchronous reply.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/NotificaCierreInstanciaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function NotificaCierreInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String, ByVal idInstancia As Long) As Boolean
            ' Same three-argument layout as GrabarInstanciaPunto. Invoke takes the SOAP action
            ' from this method's attribute, so the name string and the attribute must both refer
            ' to this operation.
            Dim results() As Object = Me.Invoke("NotificaCierreInstanciaPunto", New Object() {idPunto, passPunto, idInstancia})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginNotificaCierreInstanciaPunto(ByVal idPunto As String, ByVal passPunto As String, ByVal idInstancia As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the closing notification without blocking. The instance value is captured in
            ' the array now, so later changes to the caller's variable do not affect the request.
            Return Me.BeginInvoke("NotificaCierreInstanciaPunto", New Object() {idPunto, passPunto, idInstancia}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndNotificaCierreInstanciaPunto(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the service's Boolean answer once EndInvoke has the reply.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/PuntoSucursalMultiple", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function PuntoSucursalMultiple(ByVal idPunto As String, ByVal passPunto As String) As Boolean
            ' Two strings again, positioned as the service's parameters expect.
            Dim results() As Object = Me.Invoke("PuntoSucursalMultiple", New Object() {idPunto, passPunto})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginPuntoSucursalMultiple(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous counterpart taking the same two identifiers.
            Return Me.BeginInvoke("PuntoSucursalMultiple", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndPuntoSucursalMultiple(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/DameFechaHoraReinicio", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DameFechaHoraReinicio(ByVal idPunto As String, ByVal passPunto As String) As String
            ' The result is a String, so callers should allow for Nothing: CType passes a Nothing
            ' result through unchanged instead of throwing.
            Dim results() As Object = Me.Invoke("DameFechaHoraReinicio", New Object() {idPunto, passPunto})
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        Public Function BeginDameFechaHoraReinicio(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the request. The value is retrieved only through EndDameFechaHoraReinicio.
            Return Me.BeginInvoke("DameFechaHoraReinicio", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndDameFechaHoraReinicio(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Same String cast as the blocking form.
            Return CType(results(0),String)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/ActualizaFechaHorasTablaPunto", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub ActualizaFechaHorasTablaPunto(ByVal Opcion As Double, ByVal AuxFechaHoraPunto As String, ByVal idPunto As String, ByVal passPunto As String)
            ' A Sub: the reply carries no value and Invoke's result is discarded, but the call
            ' still blocks until the response or an error arrives. Opcion is boxed as a Double, so
            ' a whole value such as 1 is written as 1 in the XML.
            Me.Invoke("ActualizaFechaHorasTablaPunto", New Object() {Opcion, AuxFechaHoraPunto, idPunto, passPunto})
        End Sub
        
        '''<remarks/>
        Public Function BeginActualizaFechaHorasTablaPunto(ByVal Opcion As Double, ByVal AuxFechaHoraPunto As String, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Four arguments in the blocking method's order: Opcion, AuxFechaHoraPunto, idPunto,
            ' passPunto.
            Return Me.BeginInvoke("ActualizaFechaHorasTablaPunto", New Object() {Opcion, AuxFechaHoraPunto, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndActualizaFechaHorasTablaPunto(ByVal asyncResult As System.IAsyncResult)
            ' The empty result is ignored. Calling EndInvoke still matters because it waits for
            ' completion and rethrows any error from the call.
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetFHReinicio", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFHReinicio(ByVal idPunto As String, ByVal passPunto As String) As Date
            ' DameFechaHoraReinicio returns a String, but this reply is deserialized straight into
            ' a Date. A value that does not parse as a date and time therefore fails inside
            ' Invoke, not in the caller.
            Dim results() As Object = Me.Invoke("GetFHReinicio", New Object() {idPunto, passPunto})
            Return CType(results(0),Date)
        End Function
        
        '''<remarks/>
        Public Function BeginGetFHReinicio(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begins the Date-returning request with the same two identifiers.
            Return Me.BeginInvoke("GetFHReinicio", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetFHReinicio(ByVal asyncResult As System.IAsyncResult) As Date
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unboxes the Date from the asynchronous reply.
            Return CType(results(0),Date)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/Dif_UTC", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Dif_UTC() As Long
            ' Like TraerFecha, sends an empty array. The Long result has the same type as the
            ' difutc argument of EnvioFechaPunto2 and EnvioFechaInicioSist2.
            Dim results() As Object = Me.Invoke("Dif_UTC", New Object(-1) {})
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        Public Function BeginDif_UTC(ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' No arguments here either; only the callback and state are supplied.
            Return Me.BeginInvoke("Dif_UTC", New Object(-1) {}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndDif_UTC(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unboxes the Long offset value from the completed call.
            Return CType(results(0),Long)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetValidaFHReinicio", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetValidaFHReinicio(ByVal idPunto As String, ByVal passPunto As String) As Boolean
            ' Sends the identifiers and returns the service's Boolean answer unchanged.
            Dim results() As Object = Me.Invoke("GetValidaFHReinicio", New Object() {idPunto, passPunto})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginGetValidaFHReinicio(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Asynchronous start of the same check.
            Return Me.BeginInvoke("GetValidaFHReinicio", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetValidaFHReinicio(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Boolean cast matching the blocking form.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/EnvioFechaPunto2", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub EnvioFechaPunto2(ByVal difutc As Long, ByVal FechaHoraPunto As Date, ByVal idPunto As String, ByVal passPunto As String)
            ' difutc goes first and FechaHoraPunto second. FechaHoraPunto is a Date and is written
            ' as an XML date-time value, so callers pass a Date, not formatted text.
            Me.Invoke("EnvioFechaPunto2", New Object() {difutc, FechaHoraPunto, idPunto, passPunto})
        End Sub
        
        '''<remarks/>
        Public Function BeginEnvioFechaPunto2(ByVal difutc As Long, ByVal FechaHoraPunto As Date, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Four items in the same order as the blocking call.
            Return Me.BeginInvoke("EnvioFechaPunto2", New Object() {difutc, FechaHoraPunto, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndEnvioFechaPunto2(ByVal asyncResult As System.IAsyncResult)
            ' Nothing is returned, but EndInvoke is where an error from the send is raised.
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/EnvioFechaInicioSist2", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub EnvioFechaInicioSist2(ByVal difutc As Long, ByVal FechaHoraPunto As Date, ByVal idPunto As String, ByVal passPunto As String)
            ' Same argument list and types as EnvioFechaPunto2. Only the method name and SOAP
            ' action select a different remote operation.
            Me.Invoke("EnvioFechaInicioSist2", New Object() {difutc, FechaHoraPunto, idPunto, passPunto})
        End Sub
        
        '''<remarks/>
        Public Function BeginEnvioFechaInicioSist2(ByVal difutc As Long, ByVal FechaHoraPunto As Date, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Mirrors the blocking call's argument order.
            Return Me.BeginInvoke("EnvioFechaInicioSist2", New Object() {difutc, FechaHoraPunto, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndEnvioFechaInicioSist2(ByVal asyncResult As System.IAsyncResult)
            ' Completes the call and surfaces any error from it.
            Me.EndInvoke(asyncResult)
        End Sub
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetForzarRepararBD", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForzarRepararBD(ByVal idPunto As String, ByVal passPunto As String) As Boolean
            ' Two identifiers in, one Boolean out, the same shape as GetValidaFHReinicio but with
            ' its own SOAP action.
            Dim results() As Object = Me.Invoke("GetForzarRepararBD", New Object() {idPunto, passPunto})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginGetForzarRepararBD(ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Starts the same request asynchronously.
            Return Me.BeginInvoke("GetForzarRepararBD", New Object() {idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetForzarRepararBD(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unboxes the Boolean once the asynchronous call completes.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetFozarActualizar", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetFozarActualizar(ByVal VersionSW As String, ByVal VersionSWNEW As String, ByVal idPunto As String, ByVal passPunto As String) As Boolean
            ' The two version strings come before the identifiers. Both are plain strings sent by
            ' position, so swapping VersionSW and VersionSWNEW would not be detected here.
            Dim results() As Object = Me.Invoke("GetFozarActualizar", New Object() {VersionSW, VersionSWNEW, idPunto, passPunto})
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        Public Function BeginGetFozarActualizar(ByVal VersionSW As String, ByVal VersionSWNEW As String, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Same four items and order as the blocking call.
            Return Me.BeginInvoke("GetFozarActualizar", New Object() {VersionSW, VersionSWNEW, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetFozarActualizar(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Boolean result of the completed call.
            Return CType(results(0),Boolean)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/GetForzarUP", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function GetForzarUP(ByVal VersionSW As String, ByVal VersionSWNEW As String, ByVal idPunto As String, ByVal passPunto As String) As Integer
            ' Takes the same four arguments as GetFozarActualizar, but the reply is read as a
            ' 32-bit Integer, so a value beyond Integer's range fails during deserialization.
            Dim results() As Object = Me.Invoke("GetForzarUP", New Object() {VersionSW, VersionSWNEW, idPunto, passPunto})
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        Public Function BeginGetForzarUP(ByVal VersionSW As String, ByVal VersionSWNEW As String, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Begins the Integer-returning request.
            Return Me.BeginInvoke("GetForzarUP", New Object() {VersionSW, VersionSWNEW, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Function EndGetForzarUP(ByVal asyncResult As System.IAsyncResult) As Integer
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Unboxes the Integer. The same 32-bit range applies as in the blocking form.
            Return CType(results(0),Integer)
        End Function
        
        '''<remarks/>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha/SetFHSubidaBajada", RequestNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", ResponseNamespace:="http://tempuri.org/MxBioSign/MxWs_ValidadoresFecha", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Sub SetFHSubidaBajada(ByVal FHINIBajada As String, ByVal FHFINBajada As String, ByVal FHINISubida As String, ByVal FHFINSubida As String, ByVal idPunto As String, ByVal passPunto As String)
            ' Six strings sent by position: the four time values in the order FHINIBajada,
            ' FHFINBajada, FHINISubida, FHFINSubida, then the identifiers. These times travel as
            ' text, not Date, so their format is exactly what the caller supplies.
            Me.Invoke("SetFHSubidaBajada", New Object() {FHINIBajada, FHFINBajada, FHINISubida, FHFINSubida, idPunto, passPunto})
        End Sub
        
        '''<remarks/>
        Public Function BeginSetFHSubidaBajada(ByVal FHINIBajada As String, ByVal FHFINBajada As String, ByVal FHINISubida As String, ByVal FHFINSubida As String, ByVal idPunto As String, ByVal passPunto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The asynchronous form must keep the same six-item order.
            Return Me.BeginInvoke("SetFHSubidaBajada", New Object() {FHINIBajada, FHFINBajada, FHINISubida, FHFINSubida, idPunto, passPunto}, callback, asyncState)
        End Function
        
        '''<remarks/>
        Public Sub EndSetFHSubidaBajada(ByVal asyncResult As System.IAsyncResult)
            ' Ends the call, and any error from the service or transport is thrown here.
            Me.EndInvoke(asyncResult)
        End Sub
    End Class
    
End Namespace
