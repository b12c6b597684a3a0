''' <summary>
''' Reads, checks and writes rows of MX09_TIPOEMPLEADO through one OleDb connection handed to the
''' constructor. FechaEliminacion marks a row as soft-deleted, and every query here skips such rows.
''' ExisteTipoEmpleado decides whether Anular_TipoEmpleado does anything and whether InsertUpdate
''' updates or inserts. LeerTipoEmpleado fills Nombre on this instance. InsertUpdate takes its
''' values from another instance but stores the new id on this one. The connection must be open
''' before the ExecuteNonQuery paths run, because only the adapter's Fill opens a closed connection
''' on its own.
''' </summary>
Public Class MxCl_TipoEmpleado

    Public Id As Double
    Public Nombre As String
    Public Id_Cliente As Double

    ''' <summary>
    ''' This is the caller's connection, stored as given. No method here opens, closes or disposes
    ''' it.
    ''' </summary>
    Dim cnBase As OleDb.OleDbConnection

    ''' <summary>
    ''' Only an active row is soft-deleted, so an existing FechaEliminacion is not overwritten.
    ''' </summary>
    Public Function Anular_TipoEmpleado(ByVal IdTipoEmpleado As Double)


        ' The separate SELECT returns False for a missing id or a row that is already deleted. In
        ' either case no UPDATE runs and no error is raised.
        If ExisteTipoEmpleado(IdTipoEmpleado) Then
            Dim cmdInsert As OleDb.OleDbCommand
            Dim sql As String
            sql = ""
            sql = " UPDATE  MX09_TIPOEMPLEADO  " & _
                  " SET     FechaEliminacion = getdate(),FechaActualizacion=getDate()  " & _
                  " WHERE   MX09_id                       = ? "
            cmdInsert = New OleDb.OleDbCommand(sql, cnBase)
            ' OLE DB binds by position, so the name is ignored and IdTipoEmpleado fills the single
            ' "?".
            cmdInsert.Parameters.Add("@MX09_id", IdTipoEmpleado)
            cmdInsert.ExecuteNonQuery()
        End If

    End Function

    ''' <summary>
    ''' Names are compared across every client's rows that are not soft-deleted.
    ''' </summary>
    Public Function ExisteNombreTEmple(ByVal nombre As String)
        Dim Existe As Boolean = False
        Dim dt As New DataTable

        Dim sql As String = " SELECT  *    " & _
                            " FROM    MX09_TIPOEMPLEADO    " & _
                            " WHERE   MX09_NOMBRE        = ?    " & _
                            " AND     FechaEliminacion is null"
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX09_NOMBRE", nombre)
        ' AddWithKey only adds key schema to dt. The method reads nothing but the row count.
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            Existe = True
        Else
            Existe = False
        End If
        Return (Existe)
    End Function
    ''' <summary>
    ''' Leaves out the row's own id so keeping the current name on edit is not a duplicate.
    ''' </summary>
    Public Function ExisteNombreTEmpleUp(ByVal nombre As String, ByVal id As Double)
        Dim Existe As Boolean = False
        Dim dt As New DataTable

        Dim sql As String = " SELECT  *   " & _
                            " FROM    MX09_TIPOEMPLEADO    " & _
                            " WHERE   MX09_NOMBRE        = ?   " & _
                            " AND     MX09_id           <> ?   " & _
                            " AND     FechaEliminacion is null    "
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX09_NOMBRE", nombre)
        ' These Adds follow the markers in order: name first, then the id to leave out.
        da.SelectCommand.Parameters.Add("@MX09_id", id)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            Existe = True
        Else
            Existe = False
        End If
        Return (Existe)
    End Function
    ''' <summary>
    ''' Returns True only when a row with this id exists and its FechaEliminacion is null. For
    ''' example, a deleted id 7 gives False, just like an id that never existed.
    ''' </summary>
    Public Function ExisteTipoEmpleado(ByVal IdTipoEmpleado As Double) As Boolean

        Dim Existe As Boolean = False
        Dim dt As New DataTable
        Dim sql As String = " SELECT  *      " & _
                             " FROM    MX09_TipoEmpleado     " & _
                             " WHERE   MX09_id       = ?" & _
                             " AND     FechaEliminacion is null  "
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX09_id", IdTipoEmpleado)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            Existe = True
        Else
            Existe = False
        End If
        Return (Existe)
    End Function


    ''' <summary>
    ''' Only Nombre is loaded. Id_Cliente is left unchanged, and if no active row matches, Nombre
    ''' keeps its previous value too.
    ''' </summary>
    Public Sub LeerTipoEmpleado(ByVal IdTipoEmpleado As Double)
        Id = IdTipoEmpleado
        Dim sql As String = ""
        Dim dt As New DataTable

        sql = " SELECT       " & _
        "MX09_TipoEmpleado.MX09_ID,    " & _
        "ISNULL(MX09_TipoEmpleado.MX00_IDCLIENTE,0),   " & _
        " dbo.MX09_TipoEmpleado.MX09_NOMBRE     " & _
              "FROM        MX09_TipoEmpleado     " & _
              "WHERE       MX09_TipoEmpleado.MX09_ID = ?    " & _
            "and Fechaeliminacion is null         "

        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@mx09_id", Id)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            ' DataTable column lookup ignores case, so "mx09_nombre" finds MX09_NOMBRE. A null
            ' name in the row cannot convert to String, so it raises an error instead of clearing
            ' Nombre.
            Nombre = dt.Rows(0)("mx09_nombre")
        End If


    End Sub


    ''' <summary>
    ''' Updates when objTEmpleado.Id names an active row; otherwise it inserts. A zero or
    ''' soft-deleted Id therefore creates a new row. An update changes only the name, not the
    ''' client.
    ''' </summary>
    Public Sub InsertUpdate(ByVal objTEmpleado As MxCl_TipoEmpleado)
        Dim cmdInsert As OleDb.OleDbCommand
        Dim cmdupdate As OleDb.OleDbCommand
        Dim daGruposUp As OleDb.OleDbDataAdapter


        Dim dt As New DataTable
        Dim strInsert As String
        Dim sql As String


        ' For example, Id 0 with no active row 0 goes to the INSERT branch, while Id 15 on an
        ' active row updates row 15.
        If ExisteTipoEmpleado(objTEmpleado.Id) Then
            sql = ""
            sql = " UPDATE    mx09_TipoEmpleado  " & _
             " SET     " & _
             " mx09_nombre         = ?  , " & _
             " FechaActualizacion  = getdate()   " & _
             "WHERE     mx09_id	            = ?        "
            cmdupdate = New OleDb.OleDbCommand(sql, cnBase)
            ' Nombre is added before Id because the SET marker comes before the WHERE marker.
            cmdupdate.Parameters.Add("@Nombre", objTEmpleado.Nombre)
            cmdupdate.Parameters.Add("@Id", objTEmpleado.Id)
            cmdupdate.ExecuteNonQuery()
        Else

            strInsert = ""
            strInsert = " Insert  INTO mx09_TipoEmpleado    " & _
                                 "       (                     " & _
                                 "       mx00_IdCliente,       " & _
                                 "       mx09_Nombre,          " & _
                                 "       FechaActualizacion " & _
                                 "       )                      " & _
                                 " Values (?,?,getdate())      "
            cmdInsert = New OleDb.OleDbCommand(strInsert, cnBase)
            ' These two Adds must keep the order of mx00_IdCliente and mx09_Nombre in the column
            ' list. FechaActualizacion is filled by getdate() and takes no parameter.
            cmdInsert.Parameters.Add("@mx00_IdCliente", objTEmpleado.Id_Cliente)
            cmdInsert.Parameters.Add("@mx09_Nombre", objTEmpleado.Nombre)
            cmdInsert.ExecuteNonQuery()
            ' The new id goes on this instance, not on objTEmpleado.
            Id = Identity(cnBase, Nothing)
        End If
    End Sub


    Public Sub New(ByRef conexionSQL As System.Data.OleDb.OleDbConnection)
        cnBase = conexionSQL
    End Sub

End Class
