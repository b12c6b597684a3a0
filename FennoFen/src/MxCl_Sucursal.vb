' Manages branch rows in MX07_Sucursal over the OLE DB connection given to the constructor, with
' public fields holding one branch's ids, code, address and contact. ExisteSucursal,
' Anular_Sucursal, LeerSucursal and InsertUpdate work on these fields; deletion stamps
' FechaEliminacion and the existence check counts only unstamped rows. Traer_Sucursales,
' Agregar_Sucursal, Traer_Sucursal_Principal and Actualizar_Sucursal take plain arguments instead;
' the first and last build their SQL from whichever arguments are non-zero or non-blank.
' Traer_Sucursales_Formato turns a table shaped like Traer_Sucursales' output into an XML list led
' by a "Seleccione Sucursal" entry. Every statement uses positional ? markers, so each parameter
' list must follow marker order.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml

Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System

Public Class MxCl_Sucursal

#Region "Declaraciones"

    ''' <summary>
    ''' Every command runs on this connection, so it must be open before any method that calls
    ''' ExecuteNonQuery.
    ''' </summary>
    Private cnBase As OleDbConnection
    Public Id As Double
    Public Id_Comuna As Double
    Public Id_Empresa As Double
    Public Codigo As String
    Public Id_Cliente As Double
    Public Id_Region As Double
    Public Id_Ciudad As Double
    Public Nombre As String
    Public Rut As String
    Public Direccion As String
    Public Contacto As String
    Public FonoContacto As String

#End Region

#Region "Enums"
    ''' <summary>
    ''' Output formats for Traer_Sucursales_Formato; only XML produces a result.
    ''' </summary>
    Public Enum Tipo_Formatos

        XML = 1
        TXT = 2

    End Enum

#End Region

#Region "Metodos"


    ''' <summary>
    ''' Expects dtDatos to hold the columns mx07_Id, mx08_IdComuna, mx00_idcliente and mx07_Nombre,
    ''' as Traer_Sucursales returns them with NULLs replaced. The XML result starts with one
    ''' placeholder SUCURSAL whose ids are empty, followed by one element per row, so two rows give
    ''' three elements. For TXT no value is assigned and the function returns Nothing. dtDatos is
    ''' read but not modified.
    ''' </summary>
    Public Function Traer_Sucursales_Formato(ByRef dtDatos As DataTable, ByVal Formato As Tipo_Formatos) As String

        'Declaraciones
        Dim i As Long = 0

        Select Case Formato
            Case Tipo_Formatos.XML
                'Creando la cabecera del documento XML
                Dim xmlOut As XmlDocument = New XmlDocument
                Dim Elemento As XmlElement = xmlOut.CreateElement("SUCURSALES")
                Dim Hijo As XmlElement = xmlOut.CreateElement("SUCURSAL")

                'Rellenando a la tabla TipoFormato
                With Hijo


                    'se crea primera opcion
                    .SetAttribute("ID_SUCURSAL", "")
                    .SetAttribute("ID_COMUNA", "")
                    .SetAttribute("ID_CLIENTE", "")
                    .SetAttribute("NOMBRE_SUCURSAL", "Seleccione Sucursal")

                End With

                Elemento.AppendChild(Hijo)

                ' An empty table leaves only the placeholder, since the loop then runs from 0 to
                ' -1 and does not execute.
                For i = 0 To dtDatos.Rows.Count - 1
                    'Crear nuevos elementos hijo
                    Hijo = xmlOut.CreateElement("SUCURSAL")

                    'Rellenando a la tabla TipoFormato
                    With Hijo
                        .SetAttribute("ID_SUCURSAL", dtDatos.Rows.Item(i).Item("mx07_Id"))
                        .SetAttribute("ID_COMUNA", dtDatos.Rows.Item(i).Item("mx08_IdComuna"))
                        .SetAttribute("ID_CLIENTE", dtDatos.Rows.Item(i).Item("mx00_idcliente"))
                        .SetAttribute("NOMBRE_SUCURSAL", dtDatos.Rows.Item(i).Item("mx07_Nombre"))
                    End With

                    Elemento.AppendChild(Hijo)
                Next


                'declaracion
                xmlOut.AppendChild(Elemento)
                ' OuterXml carries no declaration because none was appended to xmlOut, so one is
                ' prepended by hand, separated by CR LF.
                Traer_Sucursales_Formato = "<?xml version=""1.0"" encoding=""UTF-8"" ?>" & vbCrLf & xmlOut.OuterXml


            Case Tipo_Formatos.TXT

        End Select

    End Function


    ''' <summary>
    ''' The row stays in the table and is only stamped; afterwards ExisteSucursal returns False for
    ''' it, so a second call does nothing and InsertUpdate would insert a new row for that Id. No
    ''' return value is assigned.
    ''' </summary>
    Public Function Anular_Sucursal(ByVal IdSucursal As Double)

        Dim sQuery As String = ""


        If ExisteSucursal(IdSucursal) = True Then
            sQuery = ""
            sQuery = " UPDATE  MX07_Sucursal " & _
                        "       SET     FechaEliminacion = getdate(),FechaActualizacion=getDate() " & _
                        " WHERE   MX07_id                       = ? "

            Dim cm As System.Data.OleDb.OleDbCommand

            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBase)
            cm.Parameters.Add("@MX07_id", IdSucursal)
            cm.ExecuteNonQuery()

        End If

    End Function

    ''' <summary>
    ''' Only rows whose FechaEliminacion is null count; the single parameter fills the one ?
    ''' whatever its name.
    ''' </summary>
    Public Function ExisteSucursal(ByVal IdSucursal As Double) As Boolean

        Dim sQuery As String
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable


        ExisteSucursal = False
        sQuery = " SELECT  *" & _
                        "   FROM    MX07_Sucursal " & _
                        "   WHERE   MX07_id       = ? " & _
                        "   AND     FechaEliminacion is null  "

        da = New OleDbDataAdapter(sQuery, cnBase)
        da.SelectCommand.Parameters.Add("@MX01_id", IdSucursal)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            ExisteSucursal = True
        Else
            ExisteSucursal = False
        End If

    End Function

    ''' <summary>
    ''' Id is set before querying, so on no match Id changes while the other fields keep their
    ''' earlier values. The inner joins mean a branch whose comuna cannot be followed through city
    ''' to region is treated as not found. Annulled branches are read as well, and Id_Cliente is not
    ''' filled.
    ''' </summary>
    Public Sub LeerSucursal(ByVal IdSucursal As Double)
        Id = IdSucursal
        Dim sQuery As String = ""
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable

        sQuery = " SELECT  MX07_SUCURSAL.MX00_IDCLIENTE, MX07_SUCURSAL.MX07_ID, MX07_SUCURSAL.MX07_CODSUCURSAL, " & _
     " MX07_SUCURSAL.MX07_NOMBRE, MX07_SUCURSAL.MX07_DIRECCION, MX16_REGION.MX16_ID, " & _
     " MX15_CIUDAD.MX15_ID, MX08_COMUNA.MX08_ID, MX07_SUCURSAL.MX06_IDEMPRESA,MX07_SUCURSAL.MX07_ENCARGADO, " & _
     " MX07_SUCURSAL.MX07_RUTENCARGADO,MX07_SUCURSAL.MX07_FONO " & _
" FROM MX08_COMUNA INNER JOIN " & _
     "MX15_CIUDAD ON MX08_COMUNA.MX15_ID = MX15_CIUDAD.MX15_ID INNER JOIN " & _
     "MX16_REGION ON MX15_CIUDAD.MX16_ID = MX16_REGION.MX16_ID INNER JOIN " & _
     "MX07_SUCURSAL ON MX08_COMUNA.MX08_ID = MX07_SUCURSAL.MX08_IDCOMUNA " & _
"WHERE MX07_SUCURSAL.MX07_ID=?"

        da = New OleDbDataAdapter(sQuery, cnBase)
        da.SelectCommand.Parameters.Add("@mx07_id", Id)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        If (dt.Rows.Count > 0) Then
            ' Each column is assigned directly, so a NULL in any of them fails the conversion from
            ' DBNull and throws an InvalidCastException. The region and city ids come from the
            ' joined tables, not from the branch row.
            Id_Region = dt.Rows(0).Item("mx16_Id")
            Id_Ciudad = dt.Rows(0).Item("mx15_Id")
            Id_Comuna = dt.Rows(0).Item("mx08_Id")
            Nombre = dt.Rows(0).Item("MX07_NOMBRE")
            Rut = dt.Rows(0).Item("MX07_RUTENCARGADO")
            Direccion = dt.Rows(0).Item("MX07_DIRECCION")
            Contacto = dt.Rows(0).Item("MX07_ENCARGADO")
            FonoContacto = dt.Rows(0).Item("MX07_FONO")
            Codigo = dt.Rows(0).Item("MX07_CODSUCURSAL")
            Id_Empresa = dt.Rows(0).Item("MX06_IDEMPRESA")
        End If

    End Sub
    ''' <summary>
    ''' Chooses UPDATE or INSERT by ExisteSucursal, so an unknown or annulled Id becomes a new row.
    ''' Values are taken from objSucursal, but after an INSERT the new id goes into this instance's
    ''' Id. The UPDATE leaves the client column as it was; only the INSERT writes Id_Cliente.
    ''' </summary>
    Public Sub InsertUpdate(ByVal objSucursal As MxCl_Sucursal)

        'Declaraciones
        Dim cm As System.Data.OleDb.OleDbCommand
        Dim da As System.Data.OleDb.OleDbDataAdapter
        Dim dt As New System.Data.DataTable

        Dim sQuery As String

        If ExisteSucursal(objSucursal.Id) = True Then
            sQuery = ""

            sQuery = " UPDATE    mx07_Sucursal " & _
                     "                    SET " & _
                     "                                                  mx06_IdEmpresa      = ?  , " & _
                     "                 mx08_IdComuna       = ?  , " & _
                     "                 mx07_Nombre         = ?  , " & _
                     "                 mx07_CodSucursal    = ?  , " & _
                     "                 mx07_Direccion      = ?  , " & _
                     "                 mx07_Encargado      = ?  , " & _
                     "                 mx07_RutEncargado   = ?  , " & _
                     "                 mx07_Fono           = ?  , " & _
                     "                 FechaActualizacion  = getdate()  " & _
                     " WHERE     mx07_id	        = ?   "


            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBase)
            ' The eight values follow the SET order and the id comes last for the WHERE marker;
            ' reordering them would write values into the wrong columns.
            cm.Parameters.Add("@Id_Empresa", objSucursal.Id_Empresa)
            cm.Parameters.Add("@Id_Comuna", objSucursal.Id_Comuna)
            cm.Parameters.Add("@Nombre", objSucursal.Nombre)
            cm.Parameters.Add("@Codigo", objSucursal.Codigo)
            cm.Parameters.Add("@Direccion", objSucursal.Direccion)
            cm.Parameters.Add("@Encargado", objSucursal.Contacto)
            cm.Parameters.Add("@RutEncargado", objSucursal.Rut)
            cm.Parameters.Add("@Fono", objSucursal.FonoContacto)
            cm.Parameters.Add("@Id", objSucursal.Id)

            cm.ExecuteNonQuery()
        Else

            sQuery = ""

            sQuery = " Insert INTO mx07_Sucursal " & _
                     "                     ( mx08_idcomuna," & _
                     " mx00_IdCliente," & _
                     "                 mx06_IdEmpresa, " & _
                     "                               mx07_nombre, " & _
                     "                                  mx07_CodSucursal, " & _
                     "                             mx07_Direccion, " & _
                     "                               mx07_Encargado, " & _
                     "                               mx07_RutEncargado, " & _
                     "                           mx07_Fono, " & _
                     "                                   FechaActualizacion) " & _
                     "                        Values (?,?,?,?,?,?,?,?,?,getdate())         "

            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBase)

            ' Order follows the INSERT's column list: comuna, client, company, name, code,
            ' address, contact, rut, phone.
            cm.Parameters.Add("@mx08_idcomuna", objSucursal.Id_Comuna)
            cm.Parameters.Add("@mx00_IdCliente", objSucursal.Id_Cliente)
            cm.Parameters.Add("@mx06_IdEmpresa", objSucursal.Id_Empresa)
            cm.Parameters.Add("@mx07_nombre", objSucursal.Nombre)
            cm.Parameters.Add("@mx07_CodSucursal", objSucursal.Codigo)
            cm.Parameters.Add("@mx07_Direccion", objSucursal.Direccion)
            cm.Parameters.Add("@mx07_Encargado", objSucursal.Contacto)
            cm.Parameters.Add("@mx07_RutEncargado", objSucursal.Rut)
            cm.Parameters.Add("@mx07_Fono", objSucursal.FonoContacto)

            cm.ExecuteNonQuery()
            Id = Identity(cnBase, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Stores the connection without opening it; Fill opens and closes a closed connection on its
    ''' own, but ExecuteNonQuery needs it already open.
    ''' </summary>
    Public Sub New(ByRef conexionSQL As OleDbConnection)

        cnBase = conexionSQL

    End Sub

    ''' <summary>
    ''' An argument left at 0, or a string that is blank or only whitespace, means no filter on that
    ''' column, so filtering on id 0 or on an empty string is not possible. Annulled branches are
    ''' always excluded, and NULL columns come back as 0 or ''.
    ''' </summary>
    Public Function Traer_Sucursales(Optional ByVal Id_Sucursal As Long = 0, Optional ByVal Id_Cliente As Long = 0, Optional ByVal Id_Empresa As Long = 0, Optional ByVal Id_Comuna As Long = 0, Optional ByVal Nombre As String = "", Optional ByVal CodSucursal As String = "", Optional ByVal Direccion As String = "", Optional ByVal Encargado As String = "", Optional ByVal RutEncargado As String = "", Optional ByVal Fono As String = "") As DataTable
        Dim dt As New DataTable
        Dim da As OleDbDataAdapter
        Dim strSQL As String = "Select mx07_Id, " & _
                                        " IsNull(mx00_IdCliente,0) as mx00_IdCliente, " & _
                                        " IsNull(mx06_IdEmpresa,0) as mx06_IdEmpresa, " & _
                                        " IsNull(mx08_IdComuna,0) as mx08_IdComuna, " & _
                                        " IsNull(mx07_Nombre,'') as mx07_Nombre, " & _
                                        " IsNull(mx07_CodSucursal,'') as mx07_CodSucursal, " & _
                                        " IsNull(mx07_Direccion,'') as mx07_Direccion, " & _
                                        " IsNull(mx07_Encargado,'') as mx07_Encargado, " & _
                                        " IsNull(mx07_RutEncargado,'') as mx07_RutEncargado, " & _
                                        " IsNull(mx07_Fono,'') as mx07_Fono " & _
                                " From mx07_Sucursal (nolock) "

        'Where
        If Id_Sucursal <> 0 Then
            strSQL += " Where mx07_id=? "
        Else
            ' A condition true for every row with a non-null id, so each later clause can start
            ' with and.
            strSQL += " Where mx07_id=mx07_id "
        End If

        If Id_Cliente <> 0 Then
            strSQL += " and mx00_idcliente=? "
        End If

        If Id_Empresa <> 0 Then
            strSQL += " and mx06_IdEmpresa=? "
        End If

        If Id_Comuna <> 0 Then
            strSQL += " and mx08_IdComuna=? "
        End If

        If Nombre.Trim.Length <> 0 Then
            strSQL += " and mx07_nombre=?"
        End If

        If CodSucursal.Trim.Length <> 0 Then
            strSQL += " and mx07_CodSucursal=? "
        End If

        If Direccion.Trim.Length <> 0 Then
            strSQL += " and mx07_Direccion=? "
        End If

        If Encargado.Trim.Length <> 0 Then
            strSQL += "  and mx07_Encargado=? "
        End If

        If RutEncargado.Trim.Length <> 0 Then
            strSQL += " and mx07_RutEncargado=? "
        End If

        If Fono.Trim.Length <> 0 Then
            strSQL += " and mx07_Fono=? "
        End If
        ' Example: Id_Cliente 5 and Nombre "Centro" give Where mx07_id=mx07_id and
        ' mx00_idcliente=? and mx07_nombre=? and fechaeliminacion is null, with parameters 5 then
        ' "Centro".
        strSQL += " and fechaeliminacion is null "
        'Ejecutando la consulta
        da = New OleDbDataAdapter(strSQL, cnBase)
        'Parámetro Id_Sucursal
        If Id_Sucursal <> 0 Then
            ' Parameters are added under the same conditions and in the same order as the clauses
            ' above, so both lists must change together.
            da.SelectCommand.Parameters.Add("@mx07_id", Id_Sucursal)
        End If

        'Parámetro Id cliente
        If Id_Cliente <> 0 Then
            da.SelectCommand.Parameters.Add("@mx00_idcliente", Id_Cliente)
        End If

        'Parámetro Id Empresa
        If Id_Empresa <> 0 Then
            da.SelectCommand.Parameters.Add("@mx06_IdEmpresa", Id_Empresa)
        End If

        'Parámetro Id Comuna
        If Id_Comuna <> 0 Then
            da.SelectCommand.Parameters.Add("@mx08_IdComuna", Id_Comuna)
        End If

        'Parámetro Nombre
        If Nombre.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_nombre", Nombre)
        End If

        'Parámetro CodSucursal 
        If CodSucursal.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_CodSucursal", CodSucursal)
        End If

        'Parámetro Dirección
        If Direccion.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_Direccion", Direccion)
        End If

        'Parámetro Encargado
        If Encargado.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_Encargado", Encargado)
        End If

        'Parámetro Rut del Encargado
        If RutEncargado.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_RutEncargado", RutEncargado)
        End If

        'Parámetro Fono
        If Fono.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx07_Fono", Fono)
        End If

        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        Traer_Sucursales = dt
    End Function

    ''' <summary>
    ''' Unlike InsertUpdate, takes its values as arguments, writes the client to mx00_Id and the
    ''' number to mx07_NumSucursal, sets no company, and returns the id from Identity instead of
    ''' storing it in Id. Omitted strings are stored as empty strings and omitted ids as 0.
    ''' </summary>
    Public Function Agregar_Sucursal(Optional ByVal Id_Cliente As Long = 0, _
                                     Optional ByVal Id_Comuna As Long = 0, _
                                     Optional ByVal Nombre As String = "", _
                                     Optional ByVal NumSucursal As String = "", _
                                     Optional ByVal Direccion As String = "", _
                                     Optional ByVal Encargado As String = "", _
                                     Optional ByVal RutEncargado As String = "", _
                                     Optional ByVal Fono As String = "") As Long
        Dim cm As OleDbCommand
        Dim Id_Sucursal As Long = 0
        Dim strSQL As String = "INSERT INTO mx07_Sucursal " & _
                               "(mx00_Id,mx08_IdComuna,mx07_Nombre,mx07_NumSucursal," & _
                               " mx07_Direccion,mx07_Encargado,mx07_RutEncargado," & _
                               " mx07_Fono, fechaActualizacion)" & _
                               " VALUES " & _
                               " (?,?,?,?,  " & _
                               " ?,?,?,  " & _
                               " ?,getdate())"

        cm = New OleDbCommand(strSQL, cnBase)

        cm.Parameters.Add("@mx00_Id", Id_Cliente)
        cm.Parameters.Add("@mx08_IdComuna", Id_Comuna)
        cm.Parameters.Add("@mx07_Nombre", Nombre)
        cm.Parameters.Add("@mx07_NumSucursal", NumSucursal)
        cm.Parameters.Add("@mx07_Direccion", Direccion)
        cm.Parameters.Add("@mx07_Encargado", Encargado)
        cm.Parameters.Add("@mx07_RutEncargado", RutEncargado)
        cm.Parameters.Add("@mx07_Fono", Fono)

        cm.ExecuteNonQuery()
        Id_Sucursal = Identity(cnBase, Nothing)
        cm = Nothing
        Agregar_Sucursal = Id_Sucursal

    End Function

    ''' <summary>
    ''' Returns branches named "casa Matriz": for one client when Id_Cliente is non-zero, otherwise
    ''' for all clients. Annulled rows are not excluded, and the DataTable is returned as Object.
    ''' </summary>
    Public Function Traer_Sucursal_Principal(Optional ByVal Id_Cliente As Long = 0)
        Dim dt As New DataTable
        Dim da As OleDbDataAdapter
        Dim Sucursal_Principal As String = "casa Matriz"
        Dim strSQL As String = "SELECT mx07_Id,mx00_Id,mx08_IdComuna,mx07_Nombre,"
        strSQL += " mx07_NumSucursal,mx07_Direccion,mx07_Encargado,"
        strSQL += " mx07_RutEncargado,mx07_Fono,FechaEliminacion,"
        strSQL += " FechaActualizacion FROM mx07_Sucursal "

        If Id_Cliente <> 0 Then
            strSQL += " WHERE mx00_Id=? "
        Else
            ' Keeps the WHERE valid so the name clause can follow with and.
            strSQL += " WHERE mx00_Id=mx00_Id "
        End If
        strSQL += " and mx07_Nombre=? "
        da = New OleDbDataAdapter(strSQL, cnBase)

        If Id_Cliente <> 0 Then
            da.SelectCommand.Parameters.Add("@mx00_Id", Id_Cliente)
        End If

        ' Added after the optional client parameter because its ? comes last.
        da.SelectCommand.Parameters.Add("mx07_Nombre", Sucursal_Principal)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        da = Nothing
        Traer_Sucursal_Principal = dt
    End Function

    ''' <summary>
    ''' Updates only the columns whose arguments are non-zero or non-blank, so a field cannot be
    ''' cleared to an empty string here, while FechaActualizacion is always stamped. Example:
    ''' Id_Sucursal 7 with Fono "555" gives SET
    ''' mx00_Id=mx00_Id,mx07_Fono=?,FechaActualizacion=getdate() WHERE mx07_Id=? with parameters
    ''' "555" then 7. Annulled rows are updated too.
    ''' </summary>
    Public Function Actualizar_Sucursal(ByVal Id_Sucursal As Long, Optional ByVal Id_Cliente As Long = 0, Optional ByVal Id_Comuna As Long = 0, Optional ByVal Nombre As String = "", Optional ByVal Numero As String = "", Optional ByVal Direccion As String = "", Optional ByVal Encargado As String = "", Optional ByVal Rut_Encargado As String = "", Optional ByVal Fono As String = "")
        Dim cm As OleDbCommand
        Dim strSQL As String = "UPDATE mx07_Sucursal "
        If Id_Cliente = 0 Then
            ' The self-assignment keeps the SET list non-empty, so every later clause can begin
            ' with a comma.
            strSQL += "SET mx00_Id=mx00_Id "
        Else
            ' Client and comuna ids go into the SQL text as numbers rather than as parameters, so
            ' they take no place in the parameter list below.
            strSQL += "SET mx00_Id=" & Id_Cliente
        End If
        If Id_Comuna <> 0 Then
            strSQL += ",mx08_IdComuna= " & Id_Comuna
        End If

        If Nombre.Trim.Length <> 0 Then
            strSQL += ",mx07_Nombre=?"
        End If

        If Numero.Trim.Length <> 0 Then
            strSQL += ",mx07_NumSucursal=?"
        End If

        If Direccion.Trim.Length <> 0 Then
            strSQL += ",mx07_Direccion=?"
        End If

        If Encargado.Trim.Length <> 0 Then
            strSQL += ",mx07_Encargado=?"
        End If

        If Rut_Encargado.Trim.Length <> 0 Then
            strSQL += ",mx07_RutEncargado=?"
        End If

        If Fono.Trim.Length <> 0 Then
            strSQL += ",mx07_Fono=?"
        End If

        strSQL += ",FechaActualizacion=getdate()"
        strSQL += " WHERE mx07_Id=?"

        cm = New OleDbCommand(strSQL, cnBase)

        If Nombre.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_Nombre", Nombre)
        End If

        If Numero.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_NumSucursal", Numero)
        End If

        If Direccion.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_Direccion", Direccion)
        End If

        If Encargado.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_Encargado", Encargado)
        End If

        If Rut_Encargado.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_RutEncargado", Rut_Encargado)
        End If

        If Fono.Trim.Length <> 0 Then
            cm.Parameters.Add("@mx07_Fono", Fono)
        End If

        ' Added last because the WHERE marker is the final ? in the statement.
        cm.Parameters.Add("@mx07_Id", Id_Sucursal)
        cm.ExecuteNonQuery()
        cm = Nothing
    End Function

#End Region

End Class
