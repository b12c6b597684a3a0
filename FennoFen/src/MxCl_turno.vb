''' <summary>
''' Reads and soft-deletes work shifts (MX04_Turno) and their per-person, per-date assignments
''' (MX10_ASIGNACIONTURNO) over the OleDb connection given to the constructor. No method here
''' removes rows: every UPDATE stamps FechaEliminacion and FechaActualizacion with the server time,
''' and most lookups skip rows whose FechaEliminacion is set. The SQL uses positional ?
''' placeholders, so each method must add its parameters in placeholder order, whatever names it
''' passes to Parameters.Add. Anular_Turno_Asigna opens a transaction on a caller's connection and
''' hands it back, and ValidaAsignacionTurno can read inside such a transaction to report
''' overlapping assignments.
''' </summary>
Public Class MxCl_Turno
    Public Id As Double
    Public Id_Cliente As Double
    Public Nombre As String
    ''' <summary>
    ''' None of the day, hour and total fields, nor Id_Cliente, is read or written by the methods
    ''' here; LeerTurno sets only Id, Nombre and Descripcion.
    ''' </summary>
    Public LunHr1 As String
    Public LunHr2 As String
    Public LunHr3 As String
    Public LunHr4 As String
    Public TotalLun As String
    Public MarHr1 As String
    Public MarHr2 As String
    Public MarHr3 As String
    Public MarHr4 As String
    Public TotalMar As String
    Public MieHr1 As String
    Public MieHr2 As String
    Public MieHr3 As String
    Public MieHr4 As String
    Public TotalMie As String
    Public JueHr1 As String
    Public JueHr2 As String
    Public JueHr3 As String
    Public JueHr4 As String
    Public TotalJue As String
    Public VieHr1 As String
    Public VieHr2 As String
    Public VieHr3 As String
    Public VieHr4 As String
    Public TotalVie As String
    Public SabHr1 As String
    Public SabHr2 As String
    Public SabHr3 As String
    Public SabHr4 As String
    Public TotalSab As String
    Public DomHr1 As String
    Public DomHr2 As String
    Public DomHr3 As String
    Public DomHr4 As String
    Public TotalDom As String
    Public TotalSem As String
    Public Descripcion As String
    ''' <summary>
    ''' Set once by the constructor and used by every query except the two Anular_Turno updates,
    ''' which run on the connection passed to them.
    ''' </summary>
    Dim cnBase As System.Data.OleDb.OleDbConnection

    ''' <summary>
    ''' Soft-deletes the shift's assignments for one client and weekday, but only those dated more
    ''' than a day ahead, since GETDATE() + 1 adds one day in SQL Server; nearer and past dates
    ''' stay.
    ''' </summary>
    Public Function EliminaDiaDeTurno(ByVal DiaBorrar As String, ByVal IdTurno As Double, ByVal IdCliente As Double)

        Dim Existe As Boolean = False
        Dim dt As New DataTable
        Dim sql As String


        sql = "  update MX10_ASIGNACIONTURNO   " & _
                "Set    " & _
                "Fechaeliminacion=getdate(), " & _
                "FechaActualizacion=GetDate()   " & _
        "WHERE  " & _
        "Fechaeliminacion is null and " & _
        "MX04_ID = ? AND MX00_IDCLIENTE=? AND MX10_DIADELASEMANA=? AND (mx10_FECHA > GETDATE() + 1)"


        ' The UPDATE runs as the adapter's select command, so Fill executes it; Fill opens a
        ' closed connection and closes it again afterwards. No value is returned.
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)

        ' Order matches the placeholders: shift id, client id, weekday.
        da.SelectCommand.Parameters.Add("@MX04_ID", IdTurno)
        da.SelectCommand.Parameters.Add("MX00_IDCLIENTE", IdCliente)
        da.SelectCommand.Parameters.Add("@MX10_DIADELASEMANA", DiaBorrar)


        da.MissingSchemaAction = MissingSchemaAction.AddWithKey


        da.Fill(dt)


    End Function

    ''' <summary>
    ''' Duplicate-name check for an edit: the MX04_id &lt;&gt; ? clause leaves out the shift being
    ''' edited, so keeping its own name is not reported as a clash.
    ''' </summary>
    Public Function ExisteNombreTurnoUp(ByVal nombre As String, ByVal cLIENTE As String, ByVal id As Double)
        Dim Existe As Boolean = False
        Dim dt As New DataTable

        Dim sql As String = " SELECT  *   " & _
                            " FROM    MX04_Turno    " & _
                            " WHERE   MX04_NOMBRE        = ?   " & _
                            " AND     MX04_id           <> ?   " & _
                            " AND     MX00_IDCLIENTE     = ?   " & _
                            " AND     FechaEliminacion is null    "
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        ' Bound by position: name, excluded id, client.
        da.SelectCommand.Parameters.Add("@MX04_NOMBRE", nombre)
        da.SelectCommand.Parameters.Add("@MX04_id", id)
        da.SelectCommand.Parameters.Add("MX00_IDCLIENTE", cLIENTE)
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
    ''' Returns True if the client already has an active shift with exactly this name; deleted
    ''' shifts do not count, so a deleted name can be reused.
    ''' </summary>
    Public Function ExisteNombreTurno(ByVal nombre As String, ByVal cLIENTE As String)
        Dim Existe As Boolean = False
        Dim dt As New DataTable

        Dim sql As String = " SELECT  *    " & _
                            " FROM    MX04_Turno    " & _
                            " WHERE   MX04_NOMBRE        = ?    " & _
                            " AND     MX00_IDCLIENTE     = ?    " & _
                            " AND     FechaEliminacion is null"
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX04_NOMBRE", nombre)
        da.SelectCommand.Parameters.Add("MX00_IDCLIENTE", cLIENTE)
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
    ''' The existence check runs on the constructor's connection, while the UPDATE runs on the
    ''' cnBAse argument, which shadows the field inside this method; ExecuteNonQuery needs that
    ''' connection already open. An unknown or already deleted id changes nothing.
    ''' </summary>
    Public Function Anular_Turno(ByVal IdTurno As Double, ByRef cnBAse As System.Data.OleDb.OleDbConnection)


        If ExisteTurno(IdTurno) Then
            Dim cmdInsert As OleDb.OleDbCommand
            Dim sql As String
            sql = ""
            sql = " UPDATE  MX04_Turno   " & _
                  "        SET     FechaEliminacion = getdate(),FechaActualizacion=getDate()   " & _
                  "        WHERE   MX04_id                       = ?     "
            cmdInsert = New OleDb.OleDbCommand(sql, cnBAse)
            cmdInsert.Parameters.Add("@MX04_id", IdTurno)
            cmdInsert.ExecuteNonQuery()
        End If

    End Function
    ''' <summary>
    ''' Soft-deletes the shift and then that client's assignments of it dated from now on, both in
    ''' one transaction begun here on the passed connection and returned through cntransaction.
    ''' Returns True after commit and False on any exception.
    ''' </summary>
    Public Function Anular_Turno_Asigna(ByVal idCliente As Double, ByVal IdTurno As Double, ByRef cnBAse As System.Data.OleDb.OleDbConnection, ByRef cntransaction As System.Data.OleDb.OleDbTransaction)
        Try
            cntransaction = cnBAse.BeginTransaction
            Dim cmdInsert As OleDb.OleDbCommand
            Dim sql As String

            sql = ""
            sql = " UPDATE  MX04_Turno   " & _
                  "        SET     FechaEliminacion = getdate(),FechaActualizacion=getDate()   " & _
                  "        WHERE   MX04_id                       = ?     "
            cmdInsert = New OleDb.OleDbCommand(sql, cnBAse)
            cmdInsert.Parameters.Add("@MX04_id", IdTurno)
            cmdInsert.Transaction = cntransaction
            cmdInsert.ExecuteNonQuery()

            sql = ""
            ' Only assignments with MX10_FECHA at or after the current time are stamped, so past
            ' history keeps its rows active.
            sql = " update MX10_ASIGNACIONTURNO   " & _
                  "       set FechaEliminacion = getdate(),FechaActualizacion=getDate()   " & _
                  "WHERE    MX04_ID = ? and MX00_idcliente = ? and MX10_FECHA>=GETDATE() "
            cmdInsert = New OleDb.OleDbCommand(sql, cnBAse)
            cmdInsert.Parameters.Add("@MX04_id", IdTurno)
            cmdInsert.Parameters.Add("@MX00_idCliente", idCliente)
            cmdInsert.Transaction = cntransaction
            cmdInsert.ExecuteNonQuery()
            cntransaction.Commit()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when the id exists and is not soft-deleted.
    ''' </summary>
    Public Function ExisteTurno(ByVal IdTurno As Double) As Boolean

        Dim Existe As Boolean = False
        Dim dt As New DataTable
        Dim sql As String = " SELECT  *       " & _
                            " FROM    MX04_Turno      " & _
                            " WHERE   MX04_id       = ? " & _
                            " AND     FechaEliminacion is null  "
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX04_id", IdTurno)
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
    ''' Id is set even when no active row matches; in that case Nombre and Descripcion keep whatever
    ''' they held before.
    ''' </summary>
    Public Sub LeerTurno(ByVal IdTurno As Double)
        Id = IdTurno
        Dim sql As String = ""
        Dim dt As New DataTable

        sql = " SELECT *   " & _
              "FROM MX04_TURNO    " & _
              "WHERE MX04_TURNO.MX04_ID=?        " & _
              "AND FECHAELIMINACION IS NULL        "

        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX04_id", Id)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        If dt.Rows.Count > 0 Then
            ' Both columns are assigned without a DBNull check, so a null name or description in
            ' the row cannot be converted to String.
            Nombre = dt.Rows(0)("MX04_nombre")
            Descripcion = dt.Rows(0)("MX04_descripcion")

        End If


    End Sub

    ''' <summary>
    ''' The connection is kept by reference and shared by all methods.
    ''' </summary>
    Public Sub New(ByRef conexionSQL As System.Data.OleDb.OleDbConnection)
        cnBase = conexionSQL
    End Sub



    ''' <summary>
    ''' Despite its name, idAsignacion binds to the first placeholder, MX04_TURNO.MX04_ID, so it
    ''' must be a shift id. The GROUP BY collapses a person's many future dates into one row per
    ''' full name and shift name.
    ''' </summary>
    Public Function TraePersonasConAsignacion(ByVal idAsignacion As Double, ByVal idCliente As Double) As DataTable
        Dim sql As String = ""
        Dim dt As New DataTable

        ' Full name is built as first name, paternal and maternal surnames separated by spaces.
        sql = " SELECT   (MX01_PERSONAL.MX01_NOMBRE + ' ' + MX01_PERSONAL.MX01_APEPAT + ' ' + MX01_PERSONAL.MX01_APEMAT) AS Nombre,   " & _
            "        MX04_TURNO.MX04_NOMBRE     " & _
            "FROM      MX04_TURNO INNER JOIN    " & _
            "               MX10_ASIGNACIONTURNO ON dbo.MX04_TURNO.MX04_ID = dbo.MX10_ASIGNACIONTURNO.MX04_ID      " & _
            "       INNER JOIN    " & _
            "                MX01_PERSONAL ON dbo.MX10_ASIGNACIONTURNO.MX01_ID = dbo.MX01_PERSONAL.MX01_ID           " & _
            "WHERE     MX04_TURNO.MX04_ID=? and MX04_TURNO.MX00_idcliente=? And MX10_ASIGNACIONTURNO.MX10_FECHA >=   " & _
            "        GETDATE() And   " & _
            "        MX10_ASIGNACIONTURNO.fechaeliminacion Is null      " & _
            "group by  (MX01_PERSONAL.MX01_NOMBRE + ' ' + MX01_PERSONAL.MX01_APEPAT + ' ' + MX01_PERSONAL.MX01_APEMAT), MX04_TURNO.MX04_NOMBRE  "
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX10_ID", idAsignacion)
        da.SelectCommand.Parameters.Add("@MX00_idCliente", idCliente)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Returns person name, assignment id and shift name for one assignment, with no
    ''' FechaEliminacion filter, so deleted assignments are returned too.
    ''' </summary>
    Public Function TraePersonasConError(ByVal idAsignacion As Double) As DataTable
        Dim sql As String = ""
        Dim dt As New DataTable

        sql = " SELECT         (MX01_PERSONAL.MX01_NOMBRE + ' ' + MX01_PERSONAL.MX01_APEPAT + ' ' + MX01_PERSONAL.MX01_APEMAT)  " & _
            "AS Nombre, " & _
            "               MX10_ASIGNACIONTURNO.MX10_ID, MX04_TURNO.MX04_NOMBRE  " & _
            "FROM           MX04_TURNO INNER JOIN      " & _
            "                MX10_ASIGNACIONTURNO ON dbo.MX04_TURNO.MX04_ID = dbo.MX10_ASIGNACIONTURNO.MX04_ID INNER JOIN  " & _
            "             MX01_PERSONAL ON dbo.MX10_ASIGNACIONTURNO.MX01_ID = dbo.MX01_PERSONAL.MX01_ID  " & _
            "WHERE          MX10_ASIGNACIONTURNO.MX10_ID = ?    " & _
            ""
        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        da.SelectCommand.Parameters.Add("@MX10_ID", idAsignacion)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)
        Return dt
    End Function

    ''' <summary>
    ''' Returns a Hashtable whose keys and values are the MX10_ID of every active assignment of the
    ''' client that starts more than one hour from now and overlaps another assignment of the same
    ''' person; an empty table means no overlap.
    ''' </summary>
    Public Function ValidaAsignacionTurno(ByVal idCliente As Long, ByRef cntransaction As System.Data.OleDb.OleDbTransaction) As System.Collections.Hashtable
        Dim dt As New DataTable
        Dim fila As DataRow
        Dim FechaFin As Date
        Dim Id As Double
        Dim i As Integer
        Dim Dt1 As Date
        Dim idPersona As Double
        Dim idPersona2 As Double
        Dim htAsignacion As System.Collections.Hashtable = New System.Collections.Hashtable
        i = 0
        Dim sql As String = " SELECT  " & _
                               "MX10_ID,MX01_ID,MX04_ID,mx10_FH1,mx10_FH4" & _
                               "   FROM    " & _
                               "MX10_ASIGNACIONTURNO    " & _
                               "WHERE   " & _
                               "MX00_IDCLIENTE = ?   " & _
                               "AND       " & _
                               "FECHAELIMINACION Is NULL    " & _
                               "AND       " & _
                               "mx10_FH1 > DateAdd(hh, 1, getdate())  " & _
                               "ORDER BY  " & _
                               "MX01_ID ASC, MX10_FH1 ASC  " & _
                               "   "

        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)
        ' This single positional value is the client id, whatever name it is given.
        da.SelectCommand.Parameters.Add("@MX04_id", idCliente)
        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        ' Joins the caller's transaction so the read sees that transaction's uncommitted changes;
        ' Fill requires this when a transaction is open on the connection.
        da.SelectCommand.Transaction = cntransaction
        da.Fill(dt)


            ' Rows are sorted by person and then by start time, so each person's rows are adjacent.
            ' Each row is compared with the latest-ending earlier row of the same person, so
            ' interleaved and nested assignments are flagged too.
            For Each fila In dt.Rows

                ' The first row only seeds the running end time, id and person; i is never reset,
                ' so later person changes are handled in the Else branch.
                If i = 0 Then
                    FechaFin = fila("mx10_FH4")
                Id = CDbl(fila("MX10_ID"))
                    i = 1
                    idPersona = fila("MX01_ID")

                Else
                    idPersona2 = fila("MX01_ID")
                Dt1 = fila("mx10_FH1")
                    ' Example for one person: A 08-16, B 10-12, C 14-18. B starts at 10 before 16,
                    ' so A and B are added; B ends at 12, not after 16, so A stays the reference.
                    ' C starts at 14 before 16, so A and C are added, and C then becomes the
                    ' reference with end 18.
                    If (FechaFin > Dt1) And (idPersona2 = idPersona) Then
                        'Se Trata de un turno traslapado ya que la fecha de inicio del el actual turno es menor a la fecha fin del turno anterior.
                        'Se le asigna el mismo folio de renglon
                        htAsignacion(Id) = Id
                        ' Setting a key twice just overwrites it, so an id overlapping several
                        ' rows appears once.
                        htAsignacion(fila("MX10_ID")) = fila("MX10_ID")
                    End If
                    ' Carry forward the latest end and its id for this person, and restart them
                    ' when the person changes.
                    If (idPersona2 <> idPersona) Or (CDate(fila("mx10_FH4")) > FechaFin) Then
                        FechaFin = fila("mx10_FH4")
                        Id = CDbl(fila("MX10_ID"))
                    End If
                    ' Remembered for the next row's same-person test; a new person never triggers
                    ' the overlap test on its first row.
                    idPersona = fila("MX01_ID")

                End If

            Next

        Return (htAsignacion)
    End Function


    'Funcion para traer todos los turnos existentes.

    Public Function Traer_Turnos(Optional ByVal Id_Turno As Long = 0, Optional ByVal Id_Cliente As Long = 0, Optional ByVal Nombre_Turno As String = "") As DataTable
        Dim sql As String = ""
        Dim dt As New DataTable

        sql = "Select * From mx04_Turno "


        If Id_Turno <> 0 Then
            sql = sql + " Where mx04_id=? "
        Else
            ' mx04_id=mx04_Id is true for any non-null id and only gives the later " and ..."
            ' clauses a WHERE to attach to.
            sql = sql + " Where mx04_id=mx04_Id "
        End If

        If Id_Cliente <> 0 Then
            sql = sql + " and mx00_IdCliente=? "
        End If

        If Nombre_Turno.Trim.Length <> 0 Then
            sql = sql + " and mx04_Nombre=? "
        End If
        ' For example Traer_Turnos(0, 5, "Noche") yields two placeholders, client then name, with
        ' values 5 and "Noche".
        sql = sql + "and FECHAELIMINACION is null"

        Dim da As New OleDb.OleDbDataAdapter(sql, cnBase)

        ' Parameters are added under the same conditions and order as their placeholders, which
        ' positional binding requires.
        If Id_Turno <> 0 Then
            da.SelectCommand.Parameters.Add("@mx04_id", Id_Turno)
        End If

        If Id_Cliente <> 0 Then
            da.SelectCommand.Parameters.Add("@mx00_IdCliente", Id_Cliente)
        End If

        If Nombre_Turno.Trim.Length <> 0 Then
            da.SelectCommand.Parameters.Add("@mx04_Nombre", Nombre_Turno)
        End If

        da.MissingSchemaAction = MissingSchemaAction.AddWithKey
        da.Fill(dt)

        Return dt
    End Function
End Class
