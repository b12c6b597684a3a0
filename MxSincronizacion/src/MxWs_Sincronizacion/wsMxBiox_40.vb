' Acts as a SOAP client for a remote service, turning each call into a document-literal HTTP
' request and turning the reply back into a typed value. Every remote operation appears as three
' methods: a blocking call, a Begin method that starts the same request and returns at once, and
' an End method that waits for the reply and unpacks it. All of them share the endpoint held in
' Url, which the constructor sets, and the base class's connection settings, so changing Url or
' credentials on an instance affects every later call. The Begin and End methods carry no SOAP
' attribute of their own and reach the blocking method's metadata through the operation name
' string.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Data
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Sincronizacion

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these members, DesignerCategory code keeps
    ''' design tools from treating the class as a visual component, and the binding attribute names
    ''' the SOAP binding the class implements.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="wsMxBiox_40Soap", [Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_40")>  _
    Public Class wsMxBiox_40
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol

        ''' <summary>
        ''' Every instance starts out pointing at one fixed service address; callers that need
        ''' another server must assign Url after construction and before the first call, because
        ''' Invoke and BeginInvoke read it at request time.
        ''' </summary>
        Public Sub New()
            MyBase.New
            Me.Url = "http://servicios.example/Biosign/WebService/wsMxBiox_40.asmx"
        End Sub

        ''' <summary>
        ''' The action URI goes into the SOAPAction header. Literal use with wrapped parameters puts
        ''' each argument as a child element of one element named after the operation, in the
        ''' namespaces given here. Parameter names become element names, so renaming, reordering or
        ''' retyping a parameter changes the message the server must accept.
        ''' </summary>
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBioSign_Identifica", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Invoke looks up this method by the name string, serializes the array in the order of
            ' the declared parameters, sends it and blocks until the reply arrives. A SOAP fault
            ' comes back as a SoapException and a transport failure as a WebException, so nothing
            ' is returned in either case.
            Dim results() As Object = Me.Invoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass})
            ' The return value is the first element of the results array; CType turns a missing
            ' value (Nothing) into False rather than throwing.
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' Starts the same request without blocking and returns a handle; callback runs when the
        ''' reply is in, and asyncState comes back unchanged through the handle's AsyncState. The
        ''' name string must match the synchronous method, since that is where the SOAP attribute is
        ''' declared.
        ''' </summary>
        Public Function BeginMxBioSign_Identifica(ByVal IdCliente As Double, ByVal Rut As String, ByVal Nombre As String, ByVal Valor As Integer, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_Identifica", New Object() {IdCliente, Rut, Nombre, Valor, Idpunto, Pass}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Must receive the handle from the matching Begin call, and blocks until the request
        ''' finishes if it has not yet. A fault or transport error raised during the request is
        ''' thrown here rather than in Begin.
        ''' </summary>
        Public Function EndMxBioSign_Identifica(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBioSign_SalidaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal Nombre_Archivo As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' The reply element holds base64 text, which the serializer decodes into the byte
            ' array returned here. In this operation the filter date travels as a preformatted
            ' string, whereas MxBiox_Server and MxBiox_Server_34 send it as a Date.
            Dim results() As Object = Me.Invoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, Nombre_Archivo})
            ' CType of a missing value yields Nothing, not an empty array, so callers need to
            ' check before reading the bytes.
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBioSign_SalidaCliente(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal AuxFechaHoraStr_Filtro As String, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal Nombre_Archivo As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The order of this array must match the parameter list of MxBioSign_SalidaCliente
            ' exactly, because the serializer pairs values with elements by position.
            Return Me.BeginInvoke("MxBioSign_SalidaCliente", New Object() {Accion, nombre_objeto, AuxFechaHoraStr_Filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, Nombre_Archivo}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Same unpacking as the blocking call: either the decoded bytes or Nothing.
        ''' </summary>
        Public Function EndMxBioSign_SalidaCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBioSign_VaciarCarpeta", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_VaciarCarpeta(ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Id_Cliente As Long) As Boolean
            ' The client identifier is Long here but String in MxBioSign_SalidaCliente, so callers
            ' pass the same identifier in different forms depending on the operation.
            Dim results() As Object = Me.Invoke("MxBioSign_VaciarCarpeta", New Object() {Id_Punto, Clave_Punto, Id_Cliente})
            Return CType(results(0),Boolean)
        End Function

        Public Function BeginMxBioSign_VaciarCarpeta(ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Id_Cliente As Long, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_VaciarCarpeta", New Object() {Id_Punto, Clave_Punto, Id_Cliente}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_VaciarCarpeta(ByVal asyncResult As System.IAsyncResult) As Boolean
            ' A completed call whose reply lacks the result still comes back as False here, the
            ' same as a refused operation.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBioSign_LimpiaArchivo", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_LimpiaArchivo(ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Id_Cliente As Long, ByVal Nombre_Archivo As String) As Boolean
            ' Adds a file name to the three values MxBioSign_VaciarCarpeta sends; the result is a
            ' plain Boolean, and an empty reply also gives False.
            Dim results() As Object = Me.Invoke("MxBioSign_LimpiaArchivo", New Object() {Id_Punto, Clave_Punto, Id_Cliente, Nombre_Archivo})
            Return CType(results(0),Boolean)
        End Function

        Public Function BeginMxBioSign_LimpiaArchivo(ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal Id_Cliente As Long, ByVal Nombre_Archivo As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_LimpiaArchivo", New Object() {Id_Punto, Clave_Punto, Id_Cliente, Nombre_Archivo}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_LimpiaArchivo(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBioSign_EntradaCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBioSign_EntradaCliente(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            Dim results() As Object = Me.Invoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            Return CType(results(0),Boolean)
        End Function

        ''' <summary>
        ''' The Begin form lacks the XmlElement attribute on DsBytes; the encoding still follows the
        ''' attribute on the synchronous method, which BeginInvoke finds by name.
        ''' </summary>
        Public Function BeginMxBioSign_EntradaCliente(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBioSign_EntradaCliente", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBioSign_EntradaCliente(ByVal asyncResult As System.IAsyncResult) As Boolean
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Boolean)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Server_34", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' UTC is typed Object, so the serializer writes it with an xsi:type naming its runtime
            ' type; only types it knows how to serialize, such as primitives, can be passed, and
            ' anything else makes the call fail before it is sent. The Date argument is written as
            ' xs:dateTime.
            Dim results() As Object = Me.Invoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBiox_Server_34(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String, ByVal UTC As Object, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' Passes the same nine arguments in the same order as MxBiox_Server_34; that order is
            ' what maps the values to elements.
            Return Me.BeginInvoke("MxBiox_Server_34", New Object() {Accion, nombre_objeto, fecha_filtro, Usuario, Password, Id_Cliente, Idpunto, Pass, UTC}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Server_34(ByVal asyncResult As System.IAsyncResult) As Byte()
            ' Decoding has already happened inside EndInvoke; the cast only retypes the array it
            ' built.
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Server", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Server(ByVal Accion As Operaciones, ByVal nombre_objeto As String, ByVal fecha_filtro As Date, ByVal Usuario As String, ByVal Password As String, ByVal Id_Cliente As String, ByVal Idpunto As String, ByVal Pass As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Same request as MxBiox_Server_34 without the UTC element, so the server sees the two
            ' as separate operations with their own action URIs.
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

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Registros", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String) As Long
            Dim results() As Object = Me.Invoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass})
            ' The count comes back as xs:long; an empty reply converts to 0 through CType and
            ' cannot be told apart from a real zero.
            Return CType(results(0),Long)
        End Function

        Public Function BeginMxBiox_Registros(ByVal Tabla_Objeto As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Registros", New Object() {Tabla_Objeto, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Registros(ByVal asyncResult As System.IAsyncResult) As Long
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Long)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Actualizacion", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Actualizacion(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Object
            Dim results() As Object = Me.Invoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass})
            ' No cast is applied: the reply is returned as whatever object the serializer built
            ' for it, so the caller must test its runtime type before using it.
            Return results(0)
        End Function

        Public Function BeginMxBiox_Actualizacion(ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Actualizacion", New Object() {DsBytes, Id_Punto, Password, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Actualizacion(ByVal asyncResult As System.IAsyncResult) As Object
            Dim results() As Object = Me.EndInvoke(asyncResult)
            ' Matches the blocking form by returning the first result without conversion.
            Return results(0)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Actualizacion_17", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Actualizacion_17(<System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByVal DsBytes() As Byte, ByVal Id_Punto As Long, ByVal Password As String, ByVal Idpunto As String, ByVal Pass As String) As Boolean
            ' Sends the same five arguments as MxBiox_Actualizacion, but under another action and
            ' element name, and reads the reply as a Boolean.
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

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_ValidarUsuario", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String) As System.Data.DataSet
            ' A DataSet reply carries its own XML schema followed by its rows, and the serializer
            ' rebuilds tables and columns from both; the cast yields Nothing when the reply has no
            ' value.
            Dim results() As Object = Me.Invoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass})
            Return CType(results(0),System.Data.DataSet)
        End Function

        Public Function BeginMxBiox_ValidarUsuario(ByVal Id_Cliente As Long, ByVal Usuario As String, ByVal Clave As String, ByVal Idpunto As String, ByVal Pass As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            ' The DataSet is only available through EndMxBiox_ValidarUsuario, which the callback
            ' can call with the handle it receives.
            Return Me.BeginInvoke("MxBiox_ValidarUsuario", New Object() {Id_Cliente, Usuario, Clave, Idpunto, Pass}, callback, asyncState)
        End Function

        Public Function EndMxBiox_ValidarUsuario(ByVal asyncResult As System.IAsyncResult) As System.Data.DataSet
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),System.Data.DataSet)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_Parametro", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String) As String
            Dim results() As Object = Me.Invoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto})
            ' The value comes back as text; Nothing stays Nothing through CType, so a missing
            ' value and an empty string look different to the caller.
            Return CType(results(0),String)
        End Function

        Public Function BeginMxBiox_Parametro(ByVal Id_Parametro As String, ByVal Id_Empresa As Long, ByVal Id_Punto As String, ByVal Key_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_Parametro", New Object() {Id_Parametro, Id_Empresa, Id_Punto, Key_Punto}, callback, asyncState)
        End Function

        Public Function EndMxBiox_Parametro(ByVal asyncResult As System.IAsyncResult) As String
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),String)
        End Function

        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://tempuri.org/MxBioSign/wsMxBiox_40/MxBiox_RegistrosCliente", RequestNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", ResponseNamespace:="http://tempuri.org/MxBioSign/wsMxBiox_40", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function MxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String) As <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> Byte()
            ' Fecha_Consulta is typed Object, like UTC in MxBiox_Server_34, so its runtime type
            ' decides how it is written; a Date goes out as xs:dateTime with a matching xsi:type.
            Dim results() As Object = Me.Invoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto})
            Return CType(results(0),Byte())
        End Function

        Public Function BeginMxBiox_RegistrosCliente(ByVal Id_Persona As Long, ByVal Fecha_Consulta As Object, ByVal Id_Punto As Long, ByVal Clave_Punto As String, ByVal callback As System.AsyncCallback, ByVal asyncState As Object) As System.IAsyncResult
            Return Me.BeginInvoke("MxBiox_RegistrosCliente", New Object() {Id_Persona, Fecha_Consulta, Id_Punto, Clave_Punto}, callback, asyncState)
        End Function

        ''' <summary>
        ''' Returns the decoded bytes, or Nothing when the reply holds none.
        ''' </summary>
        Public Function EndMxBiox_RegistrosCliente(ByVal asyncResult As System.IAsyncResult) As Byte()
            Dim results() As Object = Me.EndInvoke(asyncResult)
            Return CType(results(0),Byte())
        End Function
    End Class
End Namespace
