' Calls a SOAP web service over HTTP, offering each remote operation as a blocking method and as a
' Begin/End pair for asynchronous use. A blocking method packs its arguments, in parameter order,
' into an object array and passes them with the operation name to the inherited Invoke. Invoke
' serializes a document/literal wrapped request, posts it to Url and returns the deserialized
' response values; element 0 is then cast to the declared return type. A Begin method starts the
' same request and returns an IAsyncResult, which the matching End method must receive to wait for
' and unpack the reply. The Operaciones enum at the end is an argument to three operations and
' travels as its member name.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsMxBiox

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members rather than into them.
    ''' DesignerCategory "code" makes the IDE open the class in the code editor instead of the
    ''' component designer. The binding name and namespace here must agree with the service
    ''' description, since the request and response namespaces on every operation below repeat this
    ''' namespace.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsMxBiox_30Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_30")>  _
    Public Class wsMxBiox_30
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Sets only the endpoint address. Timeout, credentials and proxy keep the defaults of
        ''' SoapHttpClientProtocol unless the caller changes them on the instance before calling.
        ''' Those settings are shared by every call made through the same instance.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' Callers pointing at another server can overwrite Url after construction. Each later
            ' Invoke and BeginInvoke reads the current value, so change it before starting a call
            ' rather than while an asynchronous call is pending.
            Me.Url = "http://localhost/MxBioSign/WebService/wsmxbiox_30.asmx"
        End Sub

        ''' <summary>
        ''' The first string is sent as the SOAPAction header. Literal use with Wrapped style puts
        ''' the parameters as child elements of one element named after the operation, in the
        ''' request namespace. The reply is read from the response namespace. All twelve operations
        ''' in this class carry the same pattern with their own action name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBioSign_Identifica", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Invoke maps the array to the parameters of the method whose name is given, by
            ' position. Reordering either the array or the parameter list without the other would
            ' send values under the wrong element names. A SOAP fault from the server surfaces
            ' here as a SoapException rather than as a False result.
            Dim results() As Object = Me.Invoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass})
            ' results(0) is the deserialized return element. With Option Strict Off the cast goes
            ' through the runtime conversion routines, so a missing value becomes False rather
            ' than raising.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Returns at once; the request runs in the background and callback, if given, is invoked
        ''' when it completes. The name passed to BeginInvoke must equal the name of the attributed
        ''' synchronous method, because the SOAP settings are read from that method.
        ''' </summary>
        Public Function BeginMxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must receive the IAsyncResult returned by the matching Begin call on this instance.
        ''' EndInvoke blocks until the reply arrives and rethrows any transport or SOAP error raised
        ''' while the call was in flight.
        ''' </summary>
        Public Function EndMxBioSign_Identifica(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' The base64Binary element type means the returned Byte() arrives as base64 text in the
        ''' XML and is decoded back to bytes by the serializer. Accion travels as the name of an
        ''' Operaciones member, not its number.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBioSign_SalidaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass})
            ' If the response carries no return element, results(0) is Nothing and so is the
            ' returned array. Callers should check for Nothing before reading its length.
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_SalidaCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Five string arguments, all sent as XML text, with a byte array back in base64 as in the
        ''' other Byte() operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBioSign_BajaRegistro", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_BajaRegistro(ByVal Id_Usuario As String, ByVal Id_SucursalPersona As String, ByVal Id_Cliente As String, ByVal Id_punto As String, ByVal Pass_punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBioSign_BajaRegistro", New Object() {Id_Usuario, Id_SucursalPersona, Id_Cliente, Id_punto, Pass_punto})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBioSign_BajaRegistro(ByVal Id_Usuario As String, ByVal Id_SucursalPersona As String, ByVal Id_Cliente As String, ByVal Id_punto As String, ByVal Pass_punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_BajaRegistro", New Object() {Id_Usuario, Id_SucursalPersona, Id_Cliente, Id_punto, Pass_punto}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_BajaRegistro(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' DsBytes is marked base64Binary on the parameter itself, so the whole array is
        ''' base64-encoded inside the request body. A large array grows the message by about a
        ''' third; for example, 3,000 bytes become 4,000 characters.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBioSign_EntradaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_EntradaCliente(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Id_Punto is a Long and Idpunto a String; both are sent, as separate elements, in the
            ' order listed.
            Dim results() As Object = Me.Invoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            Return CType(results(0),Boolean)
        End Function

        Public Function BeginMxBioSign_EntradaCliente(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_EntradaCliente(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' fecha_filtro is a Date and is written as an XML dateTime. UTC is typed Object, so the
        ''' serializer tags its value with the XML type of its runtime type. A value whose type the
        ''' serializer does not know for this call makes Invoke fail before anything is sent.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Server_34", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same argument order as MxBiox_Server plus UTC appended last; the server operation
            ' name differs, so the two cannot be swapped by changing only the array.
            Dim results() As Object = Me.Invoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Server_34(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Shares its parameter list with MxBiox_Server_34 except for the trailing UTC argument,
        ''' and likewise returns base64-decoded bytes.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Server", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Server(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            Dim results() As Object = Me.Invoke("MxBiox_Server", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBiox_Server(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Server", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Server(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        ''' <summary>
        ''' Takes three strings and returns a Long read from the response's single return element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Registros", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String) As Long
            Dim results() As Object = Me.Invoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass})
            ' The serializer yields a boxed Long here. CType unboxes it, and a missing value
            ' converts to 0 under Option Strict Off.
            Return CType(results(0),Long)
        End Function

        Public Function BeginMxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Registros(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function

        ''' <summary>
        ''' Unlike the other operations, the return is declared Object, so whatever the serializer
        ''' produced for the return element reaches the caller unconverted. Callers must test its
        ''' runtime type themselves.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Actualizacion", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Actualizacion(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Object
            Dim results() As Object = Me.Invoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            ' No cast: the value may be Nothing or any type the serializer recognised from the
            ' reply's xsi:type.
            Return results(0)
        End Function

        Public Function BeginMxBiox_Actualizacion(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Actualizacion(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return results(0)
        End Function

        ''' <summary>
        ''' Same arguments as MxBiox_Actualizacion but with a Boolean result, so the two operations
        ''' differ on the wire only by name and return handling.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Actualizacion_17", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Actualizacion_17(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            Dim results() As Object = Me.Invoke("MxBiox_Actualizacion_17", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            Return CType(results(0),Boolean)
        End Function

        Public Function BeginMxBiox_Actualizacion_17(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Actualizacion_17", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Actualizacion_17(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' The returned DataSet is deserialized from the schema and data the service writes into
        ''' the response. Its tables and columns depend entirely on that reply.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_ValidarUsuario", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass})
            ' The cast fails with InvalidCastException only if the response holds something other
            ' than a DataSet. An absent element gives Nothing.
            Return CType(results(0),System.Data.DataSet)
        End Function

        Public Function BeginMxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_ValidarUsuario(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Returns a single String. Id_Empresa is a Long while Id_Punto and Key_Punto are strings,
        ''' each serialized under its own parameter name.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_Parametro", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String) As String
            Dim results() As Object = Me.Invoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto})
            Return CType(results(0),String)
        End Function

        Public Function BeginMxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Parametro(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        ''' <summary>
        ''' Fecha_Consulta is typed Object, so, as with UTC above, it is sent with an xsi:type for
        ''' its runtime type. Passing a Date gives an XML dateTime, and passing Nothing sends the
        ''' element as nil or omits it.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_30/MxBiox_RegistrosCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_30", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Argument order Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto must match the
            ' parameter list for the positional mapping described at the first Invoke.
            Dim results() As Object = Me.Invoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto}, callback, asyncState)
        End Function

        Public Function EndMxBiox_RegistrosCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
    End Class

    ''' <summary>
    ''' The XmlType namespace places the enum's XML type in the service namespace so request
    ''' elements of this type validate against the same schema as the operations.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_30")>  _
    Public Enum Operaciones As Integer

        ''' <summary>
        ''' The serializer writes member names, not numbers, so Inicio travels as the text Inicio.
        ''' Renaming a member changes what the server receives even though its value 0 stays the
        ''' same.
        ''' </summary>
        Inicio = 0

        Transaccion = 1

        ''' <summary>
        ''' Consulta is the last of three members. A value outside 0 to 2 cast to Operaciones has no
        ''' name and makes serialization throw before the request is sent.
        ''' </summary>
        Consulta = 2
    End Enum
End Namespace
