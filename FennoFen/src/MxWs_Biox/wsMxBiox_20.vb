' Provides a typed SOAP client for a remote web service, with one synchronous method per service
' operation and a Begin/End pair for calling each one asynchronously. Every method packs its
' arguments into an object array in declaration order and passes it to the inherited Invoke or
' BeginInvoke. Those calls serialize the arguments as document-literal XML, post them to Url and
' parse the response. The synchronous wrappers then convert the first element of the returned
' array, which is the operation's single result. The only state is what SoapHttpClientProtocol
' keeps, chiefly Url, so a setting changed on an instance applies to every later call made through
' it.
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Biox

    ''' <summary>
    ''' The binding name and namespace tie this class to one SOAP binding. DebuggerStepThrough makes
    ''' the debugger step over these wrappers when stepping from calling code.
    ''' </summary>
    <System.Web.Services.WebServiceBindingAttribute(Name:="wsMxBiox_20Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_20"), _
     System.Diagnostics.DebuggerStepThroughAttribute(), _
     System.ComponentModel.DesignerCategoryAttribute("code")> _
    Public Class wsMxBiox_20
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Each new instance starts out pointed at a default endpoint on the local machine. Code
        ''' that talks to another server must assign Url after construction and before the first
        ''' call, because each request reads Url when it is sent.
        ''' </summary>
        Public Sub New()
            MyBase.New
            ' The inherited Url property is the only endpoint setting; every operation below posts
            ' to whatever value it holds at call time.
            Me.Url = "http://localhost/MxBioSign/WebService/wsMxBiox_20.asmx"
        End Sub

        ''' <summary>
        ''' This attribute sets the SOAPAction header and the shape of the body. With wrapped
        ''' literal style the body is one element named after the operation, with one child element
        ''' per parameter named after that parameter, so renaming a parameter here changes the XML
        ''' the server receives.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBioSign_Identifica", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Invoke finds its serialization rules by this operation name, so the string must
            ' match the attributed method. The array must list values in the same order as the
            ' signature, or they go out under the wrong element names. A SOAP fault returned by
            ' the server surfaces here as a SoapException.
            Dim results() As Object = Me.Invoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass})
            ' No parameter is ByRef, so the response array holds only the return value at index 0.
            ' CType throws InvalidCastException if the deserialized value is not a Boolean.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking. The callback, if one is given, runs when the
        ''' response arrives, and asyncState is handed back through the IAsyncResult. BeginInvoke
        ''' reuses the rules of the synchronous method with the same name, so both signatures must
        ''' keep the same parameters in the same order.
        ''' </summary>
        Public Function BeginMxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must be passed the IAsyncResult returned by BeginMxBioSign_Identifica. It blocks until
        ''' the call completes and rethrows any fault raised while the request was in flight.
        ''' </summary>
        Public Function EndMxBioSign_Identifica(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' The base64Binary attribute on the return type makes the response element's text decode
        ''' from Base64 into the returned byte array.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBioSign_SalidaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Accion is an enum, and XmlSerializer writes enum values as member-name text unless
            ' they are mapped otherwise, so renaming a member of Operaciones can change what the
            ' server receives.
            Dim results() As Object = Me.Invoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass})
            ' An absent result element leaves Nothing in the array, so this can return Nothing
            ' rather than an empty array. Callers should check for Nothing before reading Length.
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Takes the same eight values as MxBioSign_SalidaCliente in the same order, followed by
        ''' the usual callback and state.
        ''' </summary>
        Public Function BeginMxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Completes a call started by BeginMxBioSign_SalidaCliente and yields the same decoded
        ''' bytes, or Nothing, that the synchronous form returns.
        ''' </summary>
        Public Function EndMxBioSign_SalidaCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Sends five string identifiers and credentials and receives a Base64-decoded byte array.
        ''' The wire element names follow these parameter names exactly, including the underscores
        ''' in Id_punto and Pass_punto.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBioSign_BajaRegistro", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBioSign_BajaRegistro(ByVal Id_Usuario As String, ByVal Id_SucursalPersona As String, ByVal Id_Cliente As String, ByVal Id_punto As String, ByVal Pass_punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The array order mirrors the signature, so Id_Usuario is always the first child
            ' element of the request.
            Dim results() As Object = Me.Invoke("MxBioSign_BajaRegistro", New Object() {Id_Usuario, Id_SucursalPersona, Id_Cliente, Id_punto, Pass_punto})
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Must keep the same five leading parameters as MxBioSign_BajaRegistro, because
        ''' BeginInvoke locates the serialization rules by that operation name.
        ''' </summary>
        Public Function BeginMxBioSign_BajaRegistro(ByVal Id_Usuario As String, ByVal Id_SucursalPersona As String, ByVal Id_Cliente As String, ByVal Id_punto As String, ByVal Pass_punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_BajaRegistro", New Object() {Id_Usuario, Id_SucursalPersona, Id_Cliente, Id_punto, Pass_punto}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_BajaRegistro(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Blocks until the BajaRegistro call completes and surfaces any fault here rather than
            ' at Begin time.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' DsBytes carries base64Binary, so the whole array is written as one Base64 text element;
        ''' for example, the bytes 1, 2, 3 go on the wire as AQID. Id_Punto (Long) and Idpunto
        ''' (String) are distinct parameters and are sent as two separate elements.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBioSign_EntradaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBioSign_EntradaCliente(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Arguments are boxed in declaration order; Id_Punto is boxed as a Long and serialized
            ' as xs:long.
            Dim results() As Object = Me.Invoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' This overload has no base64Binary attribute on DsBytes, but the encoding is unchanged
        ''' because BeginInvoke applies the rules of the attributed synchronous method with the same
        ''' name.
        ''' </summary>
        Public Function BeginMxBioSign_EntradaCliente(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_EntradaCliente(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' Returns the Boolean result of the EntradaCliente call once the asynchronous request
            ' completes.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' fecha_filtro is a Date sent as xs:dateTime, and its Kind affects how the time zone is
        ''' written. UTC is typed Object, so it is written with an xsi:type taken from its runtime
        ''' value, and that value must be of a type the serializer can handle, such as a primitive.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Server_34", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' UTC is the ninth and last element, placed after Pass, matching the signature order.
            Dim results() As Object = Me.Invoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC})
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Carries the same nine values as MxBiox_Server_34, then callback and state.
        ''' </summary>
        Public Function BeginMxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Server_34(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Like the other End methods, this must receive the IAsyncResult from its own Begin
            ' call, BeginMxBiox_Server_34.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Matches MxBiox_Server_34 without the UTC argument. The two are separate operations with
        ''' distinct action strings, so choosing one selects a different server entry point.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Server", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Server(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Sends eight elements; nothing fills in a UTC value for this operation.
            Dim results() As Object = Me.Invoke("MxBiox_Server", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass})
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Mirrors the parameter order of MxBiox_Server so that BeginInvoke matches it by name.
        ''' </summary>
        Public Function BeginMxBiox_Server(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Server", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Server(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Converts the asynchronous result to a byte array in the same way as MxBiox_Server.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Takes a table or object name plus point credentials and returns a count-like Long read
        ''' from an xs:long element.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Registros", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String) As Long
            Dim results() As Object = Me.Invoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass})
            ' CType to Long throws InvalidCastException if the response carries a value of another
            ' type.
            Return CType(results(0), Long)
        End Function

        ''' <summary>
        ''' Begins the MxBiox_Registros call with the same three leading arguments.
        ''' </summary>
        Public Function BeginMxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Registros(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Yields the Long result once the MxBiox_Registros request finishes.
            Return CType(results(0), Long)
        End Function

        ''' <summary>
        ''' Takes the same arguments as MxBioSign_EntradaCliente but returns Object, so the response
        ''' element is read as xs:anyType and its runtime type depends on what the server sends.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Actualizacion", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Actualizacion(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Object
            Dim results() As Object = Me.Invoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            ' The result is returned without conversion; callers must check its runtime type
            ' before casting it.
            Return results(0)
        End Function

        ''' <summary>
        ''' Begins MxBiox_Actualizacion with the same five arguments, in order.
        ''' </summary>
        Public Function BeginMxBiox_Actualizacion(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Actualizacion(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the raw deserialized result, just as the synchronous MxBiox_Actualizacion
            ' does.
            Return results(0)
        End Function

        ''' <summary>
        ''' Takes the same inputs as MxBiox_Actualizacion but returns a typed Boolean; it is a
        ''' separate operation with its own action string.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Actualizacion_17", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Actualizacion_17(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            Dim results() As Object = Me.Invoke("MxBiox_Actualizacion_17", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            ' Throws InvalidCastException if the response value is not a Boolean.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Must keep the same five parameters as MxBiox_Actualizacion_17 so that BeginInvoke finds
        ''' that method's serialization rules.
        ''' </summary>
        Public Function BeginMxBiox_Actualizacion_17(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Actualizacion_17", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Actualizacion_17(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Completes the asynchronous MxBiox_Actualizacion_17 call with the same Boolean
            ' conversion.
            Return CType(results(0), Boolean)
        End Function

        ''' <summary>
        ''' Returns a DataSet that XmlSerializer rebuilds from the schema and data in the response
        ''' element. Id_Cliente here is a Long, unlike the String and Double client identifiers used
        ''' by other operations.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_ValidarUsuario", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String) As System.Data.DataSet
            Dim results() As Object = Me.Invoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass})
            ' The cast fails with InvalidCastException unless the deserializer produced a DataSet.
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Begins MxBiox_ValidarUsuario; Clave and the point credentials travel in the request body
        ''' like every other argument.
        ''' </summary>
        Public Function BeginMxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_ValidarUsuario(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the same DataSet the synchronous form would, once the request completes.
            Return CType(results(0), System.Data.DataSet)
        End Function

        ''' <summary>
        ''' Reads one parameter value as a String. Id_Empresa is sent as xs:long, and Id_Punto and
        ''' Key_Punto as strings.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_Parametro", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String) As String
            Dim results() As Object = Me.Invoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto})
            ' An absent result element gives Nothing, since CType of Nothing to String is Nothing.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Begins MxBiox_Parametro with its four arguments in signature order.
        ''' </summary>
        Public Function BeginMxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Parametro(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Returns the String result, or Nothing, of the MxBiox_Parametro call.
            Return CType(results(0), String)
        End Function

        ''' <summary>
        ''' Fecha_Consulta is typed Object, so, like UTC above, it is sent with an xsi:type taken
        ''' from whatever value the caller supplies. Id_Punto is a Long here, while several other
        ''' operations take it as a String.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_20/MxBiox_RegistrosCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_20", Use:=System.Web.Services.Description.SoapBindingUse.literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.wrapped)> _
        Public Function MxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Boxes the four arguments in declaration order; Fecha_Consulta is serialized by its
            ' runtime type.
            Dim results() As Object = Me.Invoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto})
            Return CType(results(0), Byte())
        End Function

        ''' <summary>
        ''' Begins MxBiox_RegistrosCliente with the same four leading arguments.
        ''' </summary>
        Public Function BeginMxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto}, callback, asyncState)
        End Function

        Public Function EndMxBiox_RegistrosCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Decodes the Base64 response into a byte array, or Nothing when the element is
            ' absent, as in the synchronous form.
            Return CType(results(0), Byte())
        End Function
    End Class

End Namespace
