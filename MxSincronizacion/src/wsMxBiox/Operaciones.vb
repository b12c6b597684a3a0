Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace wsMxBiox

    ''' <summary>
    ''' Operation codes sent to MxBioSign_SalidaCliente. Inicio lists the tables and Consulta
    ''' downloads one table. They are serialized by name.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_30")> _
    Public Enum Operaciones

        Inicio

        Transaccion

        Consulta
    End Enum
End Namespace
