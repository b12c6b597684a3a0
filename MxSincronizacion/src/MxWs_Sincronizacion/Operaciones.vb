Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Sincronizacion

    ''' <summary>
    ''' Operation codes for the wsMxBiox_40 service. They are serialized by member name under this
    ''' XML namespace, so the names must match the service exactly.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_40")> _
    Public Enum Operaciones

        Inicio

        Fragmentacion

        Consulta
    End Enum
End Namespace
