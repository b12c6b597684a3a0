''' <summary>
''' Holds global settings that are set when the module is first used: some paths are fixed relative
''' to the startup folder, and others are relative to the folder that Obtener_RutaConfiguracion
''' finds for the process named by Varx_Aplicacion. Fields are initialized in the order they are
''' written, so Varx_RutaApp must come before Varx_ArchivoConfig, which must come before the
''' Extraer_* calls. An exception while reading the XML surfaces as a TypeInitializationException on
''' first access.
''' </summary>
Public Module MxVar_Entorno

#Region "DECLARACION PARA APLICACION ESPECIFICA"
    Public Varx_Aplicacion As String = "FennoFen"
    Public Varx_Separador As String = System.IO.Path.DirectorySeparatorChar
#End Region

    Public DirWork As String = Application.StartupPath
    Public FileConf As String = Application.StartupPath & "\Config\ConfXML.xml"
    Public FileBD As String = DirWork + "\BD\MxBiox_Cliente.mdb"
    Public PassBD As String = "CHANGE_ME_DB_PASSWORD"
    Public DirLog As String = DirWork & "\Log"

    Public Varx_RutaApp As String = Obtener_RutaConfiguracion(Varx_Aplicacion)
    Public Varx_ArchivoConfig As String = Varx_RutaApp + Varx_Separador + "Config" + Varx_Separador + "ConfXML.xml"
    Public Varx_CarpetaLog As String = Varx_RutaApp + Varx_Separador + "Log"
    Public Varx_HttpServers As Collection = Extraer_HostsConfiguracion(Varx_ArchivoConfig)
    ''' <summary>
    ''' A returned Nothing converts to 0, and numeric text is converted to Long.
    ''' </summary>
    Public Varx_IdCliente As Long = Extraer_DatoConfiguracion(Varx_ArchivoConfig, "IDCLIENTE")
    Public Varx_IdPunto As Long = Extraer_DatoConfiguracion(Varx_ArchivoConfig, "IDPUNTO")
    Public Const Varx_ClaveWebServices As String = "CHANGE_ME_WS_KEY"
    Public Varx_ProtocoloWS As String = "http://"
    Public Varx_WSRestaurador As String = "/Webservice/MXWs_RestauradorBaseCliente.asmx"
    Public Varx_CarpetaDescarga As String = Varx_RutaApp + Varx_Separador + "DescargaCliente"
    Public Varx_CarpetaBaseDatos As String = Varx_RutaApp + Varx_Separador + "BD"
End Module
