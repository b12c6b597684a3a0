' Reads and writes rows of the MX19_Seccion table through OLE DB, with each instance's public
' fields carrying one section's Id, name, description and client. Removal is logical:
' Anular_Seccion stamps FechaEliminacion, and ExisteSeccion, ExisteCodSeccion and
' ExisteCodSeccionUp count only rows where it is null, while LeerSeccion reads a row whatever its
' state. InsertUpdate calls ExisteSeccion to choose between UPDATE and INSERT, so an Id that was
' annulled or never existed leads to a new row. The queries use positional ? markers, so
' parameters must be added in marker order; their names play no part in matching.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports System.Data.OleDb
Imports Microsoft.VisualBasic
Imports System
Public Class MxCl_Seccion

#Region "Declaraciones"
    Public Id As Double
    Public Nombre As String
    Public Descripcion As String
    Public Id_Cliente As Double
    ''' <summary>
    ''' Connection kept by the constructor; only ExisteCodSeccion and ExisteCodSeccionUp use it,
    ''' while the other methods use the connection passed to them.
    ''' </summary>
    Private cnBase As System.Data.OleDb.OleDbConnection
#End Region

#Region "Metodos"


    ''' <summary>
    ''' The row stays in the table and is only stamped, after which ExisteSeccion returns False for
    ''' it, so a second call does nothing and InsertUpdate would insert rather than update. No
    ''' return value is assigned.
    ''' </summary>
    Public Function Anular_Seccion(ByVal IdSeccion As Double, ByRef cnBAse As OleDbConnection)

        Dim sQuery As String = ""


        If ExisteSeccion(IdSeccion, cnBAse) = True Then
            sQuery = ""
            sQuery = " UPDATE  MX19_Seccion " & _
                        "  SET     FechaEliminacion = getdate(),FechaActualizacion=getDate()  " & _
                        " WHERE   MX19_id                       = ? "

            Dim cm As System.Data.OleDb.OleDbCommand

            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBAse)
            cm.Parameters.Add("@MX19_id", IdSeccion)
            cm.ExecuteNonQuery()

        End If

    End Function

    ''' <summary>
    ''' True when another live section of the same client already uses this name, leaving out the
    ''' row with the given id, so saving a section under its own unchanged name is not a clash.
    ''' Example: name "Ventas", client "3", id 10 is True only if some live row other than 10 holds
    ''' that name.
    ''' </summary>
    Public Function ExisteCodSeccionUp(ByVal nombre As String, ByVal cLIENTE As String, ByVal id As Double)

        Dim sQuery As String
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable


        ExisteCodSeccionUp = False
        sQuery = " SELECT  *" & _
                        "   FROM    MX19_Seccion " & _
                        "   WHERE   MX19_NOMBRE        = ? " & _
                        "   AND     MX19_id           <> ?       " & _
                        "   AND     MX00_IDCLIENTE     = ? " & _
                        "   AND     FechaEliminacion is null    "

        da = New OleDbDataAdapter(sQuery, cnBase)
        ' Added in the order name, id, client to match the three ? markers of the query.
        da.SelectCommand.Parameters.Add("@MX19_NOMBRE", nombre)
        da.SelectCommand.Parameters.Add("@MX11_id", id)
        da.SelectCommand.Parameters.Add("@MX00_IDCLIENTE", cLIENTE)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            ExisteCodSeccionUp = True
        Else
            ExisteCodSeccionUp = False
        End If

    End Function

    ''' <summary>
    ''' Same name check as ExisteCodSeccionUp but without leaving out any row, so the section's own
    ''' row also counts.
    ''' </summary>
    Public Function ExisteCodSeccion(ByVal nombre As String, ByVal cLIENTE As String)

        Dim sQuery As String
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable


        ExisteCodSeccion = False
        sQuery = " SELECT  *" & _
                        "   FROM    MX19_Seccion " & _
                        "   WHERE   MX19_NOMBRE        = ? " & _
                        "   AND     MX00_IDCLIENTE     = ? " & _
                        "   AND     FechaEliminacion is null"

        da = New OleDbDataAdapter(sQuery, cnBase)
        da.SelectCommand.Parameters.Add("@MX19_NOMBRE", nombre)

        da.SelectCommand.Parameters.Add("@MX00_IDCLIENTE", cLIENTE)


        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            ExisteCodSeccion = True
        Else
            ExisteCodSeccion = False
        End If

    End Function

    ''' <summary>
    ''' Annulled rows do not count, so an id that was annulled returns False even though the row is
    ''' still stored.
    ''' </summary>
    Public Function ExisteSeccion(ByVal IdSeccion As Double, ByRef cnBase As OleDbConnection) As Boolean

        Dim sQuery As String
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable


        ExisteSeccion = False
        sQuery = " SELECT  *" & _
                        "   FROM    MX19_Seccion " & _
                        "   WHERE   MX19_id       = ? " & _
                        "   AND     FechaEliminacion is null  "

        da = New OleDbDataAdapter(sQuery, cnBase)
        da.SelectCommand.Parameters.Add("@MX19_id", IdSeccion)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        If dt.Rows.Count > 0 Then
            ExisteSeccion = True
        Else
            ExisteSeccion = False
        End If

    End Function

    ''' <summary>
    ''' Id is overwritten before the query, so when no row matches, Id changes while Nombre and
    ''' Descripcion keep their earlier values. The query has no FechaEliminacion filter, so annulled
    ''' sections are read too, and Id_Cliente is not filled.
    ''' </summary>
    Public Sub LeerSeccion(ByVal IdSeccion As Double, ByRef cnBAse As OleDbConnection)
        Id = IdSeccion
        Dim sQuery As String = ""
        Dim da As OleDbDataAdapter
        Dim dt As New DataTable

        sQuery = " SELECT        dbo.MX19_Seccion.MX19_ID,ISNULL(MX19_Seccion.MX00_IDCLIENTE,0)," & _
            "dbo.MX19_Seccion.MX19_NOMBRE,dbo.MX19_Seccion.MX19_DESCRIPCION " & _
"  FROM          dbo.MX19_Seccion " & _
"WHERE(MX19_Seccion.MX19_ID = ?)"

        da = New OleDbDataAdapter(sQuery, cnBAse)
        da.SelectCommand.Parameters.Add("@MX19_id", Id)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        ' A NULL MX19_DESCRIPCION or MX19_NOMBRE is read as an empty string.
        If (dt.Rows.Count > 0) Then
            Nombre = dt.Rows(0).Item("MX19_nombre").ToString()
            Descripcion = dt.Rows(0).Item("MX19_descripcion").ToString()
        End If

    End Sub
    ''' <summary>
    ''' Values come from objTEmpleado, but after an INSERT the new id is stored in this instance's
    ''' Id, not in objTEmpleado's unless both are the same object. The UPDATE branch leaves the
    ''' client column untouched; only the INSERT writes Id_Cliente.
    ''' </summary>
    Public Sub InsertUpdate(ByVal objTEmpleado As MxCl_Seccion, ByRef cnBase As OleDbConnection)

        'Declaraciones
        Dim cm As System.Data.OleDb.OleDbCommand
        Dim da As System.Data.OleDb.OleDbDataAdapter
        Dim dt As New System.Data.DataTable

        Dim sQuery As String

        If ExisteSeccion(objTEmpleado.Id, cnBase) = True Then
            sQuery = ""

            sQuery = " UPDATE    MX19_Seccion " & _
                     "                    SET " & _
                     "                                                  MX19_nombre         = ?, " & _
                     "                  MX19_descripcion    = ?, " & _
                     "                  FechaActualizacion  = Getdate() " & _
                      " WHERE     MX19_id	            = ?         "


            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBase)
            cm.Parameters.Add("@Nombre", objTEmpleado.Nombre)
            cm.Parameters.Add("@Descripcion", objTEmpleado.Descripcion)
            cm.Parameters.Add("@Id", objTEmpleado.Id)
            cm.ExecuteNonQuery()
        Else

            sQuery = ""

            sQuery = " Insert INTO MX19_Seccion " & _
                     "      ( mx00_IdCliente," & _
                                "                MX19_Nombre, " & _
                                 "                  MX19_descripcion, " & _
                      "             FechaActualizacion) " & _
                     "          Values (?,?,?,Getdate())              "

            cm = New System.Data.OleDb.OleDbCommand(sQuery, cnBase)
            cm.Parameters.Add("@mx00_IdCliente", objTEmpleado.Id_Cliente)
            cm.Parameters.Add("@MX19_Nombre", objTEmpleado.Nombre)
            cm.Parameters.Add("@MX19_Descripcion", objTEmpleado.Descripcion)
            cm.ExecuteNonQuery()
            Id = Identity(cnBase, Nothing)

        End If
    End Sub

    ''' <summary>
    ''' Stores the connection without opening it; OleDbDataAdapter.Fill opens and closes a closed
    ''' connection on its own, but ExecuteNonQuery needs the connection already open.
    ''' </summary>
    Public Sub New(ByRef conexionSQL As OleDbConnection)

        cnBase = conexionSQL

    End Sub
#End Region

End Class
