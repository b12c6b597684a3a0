Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace MxWs_Biox

    ''' <summary>
    ''' The XML namespace under which these values are serialized; each value is written by its
    ''' member name.
    ''' </summary>
    <System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/MxBioSign/wsMxBiox_20")> _
    Public Enum Operaciones

        Inicio

        Transaccion

        Consulta
    End Enum
End Namespace
