' Looks up a person's shift assignments in MX10_ASIGNACIONTURNO and links event rows in
' MX13_REG_EVENTO to them. Busca_Asiganacion_Turnos finds an assignment id by two successive range
' searches, and Cargar_AsignacionTurno_Encontrado then copies that assignment's turn id and four
' times into the first row of the event table. Busca_AsigTurno_Pasado does a similar copy,
' matching by calendar date instead, and LeeAsignacionTurnos loads one assignment into the public
' fields. Every query runs on the connection given to the constructor, with positional ?
' placeholders. The public fields are shared state that LeeAsignacionTurnos and
' Busca_AsigTurno_Pasado overwrite.
Imports System.Data.OleDb
Imports System.Data
Imports System.text
Public Class MxCl_AsignacionTurnos


    ''' <summary>
    ''' The public fields from here to FECHAACTUALIZACION hold the last assignment read by
    ''' LeeAsignacionTurnos or Busca_AsigTurno_Pasado. Callers read them after one of those calls;
    ''' any other method leaves them unchanged.
    ''' </summary>
    Public mx10_ID As Double
    Public MX00_IDCLIENTE As Double
    Public MX01_Id As Double
    Public MX04_ID As Double
    Public mx10_FECHA As String

    ''' <summary>
    ''' Declared with no type, so it holds an Object, either a date or Nothing, while FH2 to FH4 are
    ''' Strings and keep their times as text.
    ''' </summary>
    Public mx10_FH1
    Public mx10_FH2 As String
    Public mx10_FH3 As String
    Public mx10_FH4 As String
    Public FECHAACTUALIZACION As String
    ''' <summary>
    ''' Shared connection that this class never opens or closes. Fill opens and closes a closed
    ''' connection itself, but ExecuteNonQuery in the update methods needs it already open.
    ''' </summary>
    Dim cnBase As OleDbConnection

    Public Sub New(ByRef conexionSQL As OleDbConnection)
        cnBase = conexionSQL

    End Sub


    ''' <summary>
    ''' Returns 1 when at least one event row points to an undeleted assignment of this person dated
    ''' on the mark's calendar day, and 0 otherwise. Only the row count of the result is used.
    ''' </summary>
    Public Function Busca_AsigTurno_Existe(ByVal idPersona As Double, Fecha_Marca As DateTime, Reg_Evento As DataTable) As Integer

        Dim CnvRes_TurnpsREG As New DataTable
        Dim DtareaderReg_Turnos As OleDbDataAdapter
        Dim stSql_TurnosREG As String = ""

        stSql_TurnosREG = " SELECT     * FROM         MX13_REG_EVENTO WHERE   mx10_asigturno in  (SELECT     mx10_ID FROM       MX10_ASIGNACIONTURNO WHERE     (mx10_FECHA = ?) AND            (MX01_ID = ?) AND           (FECHAELIMINACION IS NULL) ) "

        'Busca si hay un turno asignado en el regitro de evento

        DtareaderReg_Turnos = New OleDbDataAdapter(stSql_TurnosREG, cnBase)

        If FechaHoraServer Then
            ' Only the date part is sent, so a mark at 14:35 matches assignments dated that day.
            ' OleDb binds ? by position, so this parameter must stay before the person id.
            DtareaderReg_Turnos.SelectCommand.Parameters.Add("@MX01_FECHA", Fecha_Marca.Date).OleDbType = OleDbType.Date
        Else
            DtareaderReg_Turnos.SelectCommand.Parameters.Add("@MX01_FECHA", Fecha_Marca.Date).DbType = DbType.DateTime
        End If


        DtareaderReg_Turnos.SelectCommand.Parameters.Add("@MX01_ID", idPersona)
        DtareaderReg_Turnos.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DtareaderReg_Turnos.Fill(CnvRes_TurnpsREG)
        DtareaderReg_Turnos = Nothing

        If CnvRes_TurnpsREG.Rows.Count > 0 Then
            Return 1
        Else

            Return 0
        End If
    End Function


    ''' <summary>
    ''' Tries the assignment whose range contains the mark first. Only when that returns 0 does it
    ''' try an assignment lying wholly between the event's real start and the mark. The result is 0
    ''' when neither search finds one.
    ''' </summary>
    Public Function Busca_Asiganacion_Turnos(IdPersona As Double, Fecha_Marca As DateTime, Reg_Evento As DataTable) As Long
        Dim IdAsigTurno As Long = 0
        IdAsigTurno = Busca_Asignacion_Rangos(IdPersona, Fecha_Marca, Reg_Evento)
        If IdAsigTurno = 0 Then
            IdAsigTurno = Busca_Asignacion_RangosDentro(IdPersona, Fecha_Marca, Reg_Evento)
        End If

        Return IdAsigTurno

    End Function

    ''' <summary>
    ''' Finds an undeleted assignment with MX10_FH1 &lt;= mark &lt;= MX10_FH4, for example
    ''' 08:00–17:00 for a mark at 09:10. There is no ORDER BY, so when several rows match, the
    ''' database decides which one is first. Any exception gives 0, which sends
    ''' Busca_Asiganacion_Turnos on to its second search.
    ''' </summary>
    Public Function Busca_Asignacion_Rangos(ByVal Id_Persona As Long, ByVal Fecha_Marca As DateTime, ByRef Reg_Evento As DataTable) As Long
        Dim stSQL As String
        Dim CnvRes_TurnpsASIG As New DataTable
        Dim DtareaderASIG As OleDbDataAdapter
        Dim Id_Turno As Long = 0
        Try

            stSQL = " SELECT MX10_ID FROM MX10_ASIGNACIONTURNO                        "
            stSQL += " WHERE FECHAELIMINACION IS NULL                                 "
            stSQL += " AND MX01_ID=?                                                  "
            stSQL += " AND MX10_FH1<=?        "
            stSQL += " AND MX10_FH4>=?        "


            DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
            ' The placeholder order is person, then FH1 bound, then FH4 bound. The parameters must
            ' be added in that same order because OleDb ignores their names.
            DtareaderASIG.SelectCommand.Parameters.Add("@MX01_ID", Id_Persona)
            If FechaHoraServer Then
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH1", Fecha_Marca).OleDbType = OleDbType.Date
            Else
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH1", Fecha_Marca).DbType = DbType.DateTime
            End If
            If FechaHoraServer Then
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH4", Fecha_Marca).OleDbType = OleDbType.Date
            Else
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH4", Fecha_Marca).DbType = DbType.DateTime
            End If
            DtareaderASIG.Fill(CnvRes_TurnpsASIG)
            DtareaderASIG.Dispose()
            DtareaderASIG = Nothing

            If CnvRes_TurnpsASIG.Rows.Count > 0 Then
                Id_Turno = CnvRes_TurnpsASIG.Rows(0).Item("MX10_ID")
            End If

            CnvRes_TurnpsASIG.Dispose()
            CnvRes_TurnpsASIG = Nothing
        Catch ex As Exception
            Id_Turno = 0
        End Try
        Return Id_Turno
    End Function


    ''' <summary>
    ''' Needs at least one row in Reg_Evento, because Rows(0) is read before any check and outside a
    ''' Try. If MX13_FH1_REAL is null, it returns 0 without querying.
    ''' </summary>
    Public Function Busca_Asignacion_RangosDentro(ByVal Id_Persona As Long, ByVal Fecha_Marca As DateTime, ByRef Reg_Evento As DataTable) As Long
        Dim stSQL As String
        Dim CnvRes_TurnpsASIG As New DataTable
        Dim DtareaderASIG As OleDbDataAdapter
        Dim Id_Turno As Long = 0
        Dim CampoAuxFechaInicio As Object = Reg_Evento.Rows(0).Item("MX13_FH1_REAL")
        If IsDBNull(CampoAuxFechaInicio) = False Then

            stSQL = "SELECT MX10_ID FROM MX10_ASIGNACIONTURNO "
            stSQL += " WHERE FECHAELIMINACION IS NULL         "
            stSQL += " AND MX01_ID=?          "
            ' Reversed comparisons: the assignment must start at or after the event's real start
            ' and end at or before the mark. For example, a real start at 07:50 and a mark at
            ' 17:20 match an 08:00–17:00 assignment even though the mark lies outside it.
            stSQL += " AND MX10_FH1>=?        "
            stSQL += " AND MX10_FH4<=?        "


            DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
            DtareaderASIG.SelectCommand.Parameters.Add("@MX01_ID", Id_Persona)
            If FechaHoraServer Then
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH1", CampoAuxFechaInicio).OleDbType = OleDbType.Date
            Else
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH1", CampoAuxFechaInicio).DbType = DbType.DateTime
            End If
            If FechaHoraServer Then
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH4", Fecha_Marca).OleDbType = OleDbType.Date
            Else
                DtareaderASIG.SelectCommand.Parameters.Add("@MX10_FH4", Fecha_Marca).DbType = DbType.DateTime
            End If

            DtareaderASIG.Fill(CnvRes_TurnpsASIG)

            DtareaderASIG.Dispose()
            DtareaderASIG = Nothing
            If CnvRes_TurnpsASIG.Rows.Count > 0 Then
                Id_Turno = CnvRes_TurnpsASIG.Rows(0).Item("MX10_ID")

            End If
        End If
        Return Id_Turno
    End Function


    ''' <summary>
    ''' Reloads the assignment by id and person, checks whether an open event (MX13_REGCERRADO = 0)
    ''' already points to it, and writes the assignment's values into the event identified by
    ''' Reg_Evento's first MX13_ID.
    ''' </summary>
    Public Sub Cargar_AsignacionTurno_Encontrado(ByVal Id_Persona As Long, Id_TurnoAsignado As Long, ByRef Reg_Evento As DataTable)
        Dim stSQL As String
        Dim CnvRes_TurnpsASIG As New DataTable
        Dim DtareaderASIG As OleDbDataAdapter


        stSQL = " SELECT * FROM MX10_ASIGNACIONTURNO  "
        stSQL += " WHERE MX10_ID=?                    "
        stSQL += " AND   MX01_ID=?                    "
        stSQL += " AND   FECHAELIMINACION IS NULL     "

        DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
        DtareaderASIG.SelectCommand.Parameters.Add("@MX10_ID", Id_TurnoAsignado)
        DtareaderASIG.SelectCommand.Parameters.Add("@MX01_ID", Id_Persona)
        DtareaderASIG.Fill(CnvRes_TurnpsASIG)
        DtareaderASIG.Dispose()
        DtareaderASIG = Nothing

        Dim Turno_Liberado As Boolean = False

        If CnvRes_TurnpsASIG.Rows.Count > 0 Then

            DtareaderASIG = Nothing

            stSQL = " SELECT     * "
            stSQL += " FROM       MX13_REG_EVENTO "
            ' An open event already pointing to the assignment leaves Turno_Liberado False. A
            ' missing assignment also leaves it False, because this query is skipped.
            stSQL += " WHERE      MX10_ASIGTURNO = ? AND   MX01_ID = ?  AND MX13_REGCERRADO = 0 "

            Dim CnvRes_TurnpsREG As New DataTable
            DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
            DtareaderASIG.SelectCommand.Parameters.Add("@MX10_ID", Id_TurnoAsignado)
            DtareaderASIG.SelectCommand.Parameters.Add("@MX01_ID", Id_Persona)
            DtareaderASIG.Fill(CnvRes_TurnpsREG)
            DtareaderASIG.Dispose()
            DtareaderASIG = Nothing
            If CnvRes_TurnpsREG.Rows.Count > 0 Then
                Turno_Liberado = False

            Else

                Turno_Liberado = True
            End If


        End If
        ' The update runs only when the assignment was found and no open event references it yet
        ' (Turno_Liberado is True). If an open event already references it, nothing is written. The
        ' row written is Reg_Evento's first row, not necessarily the open event that was found.
        If CnvRes_TurnpsASIG.Rows.Count > 0 And Turno_Liberado = True Then

            stSQL = "UPDATE MX13_REG_EVENTO   "
            stSQL += " SET MX04_IDTURNO=? ,   "
            stSQL += "   MX10_ASIGTURNO=? ,   "
            stSQL += "   MX13_FH1_TURNO=? ,   "
            stSQL += "   MX13_FH2_TURNO=? ,   "
            stSQL += "   MX13_FH3_TURNO=? ,   "
            stSQL += "   MX13_FH4_TURNO=?     "
            stSQL += " WHERE MX13_ID=?        "


            Dim cms As New OleDbCommand(stSQL, cnBase)

            ' Each column is copied as is, and a null becomes DBNull, so an assignment with no FH2
            ' clears MX13_FH2_TURNO on the event.
            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX04_ID")) Then
                cms.Parameters.Add("@MX04_IDTURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX04_IDTURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX04_ID"))
            End If
            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX10_ID")) Then
                cms.Parameters.Add("@MX10_ASIGTURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX10_ASIGTURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX10_ID"))
            End If
            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH1")) Then
                cms.Parameters.Add("@MX13_FH1_TURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX13_FH1_TURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH1"))
            End If
            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH2")) Then
                cms.Parameters.Add("@MX13_FH2_TURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX13_FH2_TURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH2"))
            End If
            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH3")) Then
                cms.Parameters.Add("@MX13_FH3_TURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX13_FH3_TURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH3"))
            End If


            If IsDBNull(CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH4")) Then
                cms.Parameters.Add("@MX13_FH4_TURNO", DBNull.Value)
            Else
                cms.Parameters.Add("@MX13_FH4_TURNO", CnvRes_TurnpsASIG.Rows(0).Item("MX10_FH4"))
            End If

            ' MX13_ID must be added last to match the final ? in the WHERE clause.
            cms.Parameters.Add("@MX13_ID", Reg_Evento.Rows(0).Item("MX13_ID"))
            cms.ExecuteNonQuery()

        End If
        CnvRes_TurnpsASIG.Dispose()
        CnvRes_TurnpsASIG = Nothing
    End Sub


    ''' <summary>
    ''' Takes the first undeleted assignment dated on the mark's day and stores it in the public
    ''' fields. It then updates the event only when that assignment's end lies between the event's
    ''' MX13_FH1 and the mark.
    ''' </summary>
    Public Sub Busca_AsigTurno_Pasado(ByVal idPersona As Double, Fecha_Marca As DateTime, Reg_Evento As DataTable)
        Dim stSQL As String
        Dim CnvRes_Turnps As New DataTable
        Dim DtareaderASIG As OleDbDataAdapter

        ' select asignado persona y fecha
        stSQL = ""
        stSQL = " SELECT     *" & _
                "                                      FROM       MX10_ASIGNACIONTURNO" & _
                "                   WHERE      mx10_FECHA     = ?" & _
                "                     And        MX01_ID        = ?" & _
                "                     AND        FECHAELIMINACION IS NULL              "




        DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
        If FechaHoraServer Then
            DtareaderASIG.SelectCommand.Parameters.Add("@MX01_FECHA", Fecha_Marca.Date).OleDbType = OleDbType.Date
        Else
            DtareaderASIG.SelectCommand.Parameters.Add("@MX01_FECHA", Fecha_Marca.Date).DbType = DbType.DateTime

        End If

        DtareaderASIG.SelectCommand.Parameters.Add("@MX01_ID", idPersona)
        DtareaderASIG.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DtareaderASIG.Fill(CnvRes_Turnps)
        DtareaderASIG = Nothing
        If CnvRes_Turnps.Rows.Count > 0 Then
            Dim cms As OleDbCommand
            Dim REG As New MxCl_RegEventos(cnBase)
            'Actualiza el tnro de persona con su asignado
            mx10_ID = CnvRes_Turnps.Rows(0).Item("MX10_ID")
            ' A null turn id is stored as 0. Below, 0 makes the update keep the event's current
            ' mx04_idturno.
            MX04_ID = IIf(IsDBNull(CnvRes_Turnps.Rows(0).Item("MX04_ID")), 0, CnvRes_Turnps.Rows(0).Item("MX04_ID"))
            ' Nulls become Nothing. Below, Nothing marks a time that should fall back to the value
            ' already on the event.
            mx10_FH1 = IIf(IsDBNull(CnvRes_Turnps.Rows(0).Item("mx10_FH1")), Nothing, CnvRes_Turnps.Rows(0).Item("mx10_FH1"))
            mx10_FH2 = IIf(IsDBNull(CnvRes_Turnps.Rows(0).Item("mx10_FH2")), Nothing, CnvRes_Turnps.Rows(0).Item("mx10_FH2"))
            mx10_FH3 = IIf(IsDBNull(CnvRes_Turnps.Rows(0).Item("mx10_FH3")), Nothing, CnvRes_Turnps.Rows(0).Item("mx10_FH3"))
            mx10_FH4 = IIf(IsDBNull(CnvRes_Turnps.Rows(0).Item("mx10_FH4")), Nothing, CnvRes_Turnps.Rows(0).Item("mx10_FH4"))
            Try
                ' For example, with the event starting at 06:00 and the assignment ending at
                ' 14:00, a mark at 15:00 updates the event but a mark at 13:00 does not. A failed
                ' CDate conversion or a failed update is caught below, and the event is left
                ' unchanged.
                If CDate(mx10_FH4) >= CDate(Reg_Evento.Rows(0).Item("MX13_FH1")) And CDate(mx10_FH4) <= Fecha_Marca Then
                    'actualizar mx13
                    stSQL = ""
                    stSQL = " Update mx13_Reg_Evento    " & _
                            "set mx04_idturno=?,           " & _
                            "mx10_asigturno=?,         " & _
                            "mx13_fh1_turno=?,         " & _
                            "mx13_fh2_turno=?,         " & _
                            "mx13_fh3_turno=?,         " & _
                            "mx13_fh4_turno=?          " & _
                            "Where mx13_id=?          "


                    cms = New OleDbCommand(stSQL, cnBase)
                    If MX04_ID = 0 Then

                        cms.Parameters.Add("mx04_idturno", IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx04_idturno")), DBNull.Value, Reg_Evento.Rows(0).Item("mx04_idturno")))
                    Else
                        cms.Parameters.Add("mx04_idturno", MX04_ID)
                    End If
                    If mx10_ID = 0 Then
                        cms.Parameters.Add("mx10_asigturno", IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx10_asigturno")), DBNull.Value, Reg_Evento.Rows(0).Item("mx10_asigturno")))
                    Else
                        cms.Parameters.Add("mx10_asigturno", mx10_ID)
                    End If
                    ' When the assignment lacks FH1, the event's existing mx13_fh1_turno is
                    ' reused, so the update does not blank it. Only when both are null is DBNull
                    ' written. The fallback also overwrites the public field.
                    mx10_FH1 = IIf((mx10_FH1 Is Nothing), IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx13_fh1_turno")), Nothing, Reg_Evento.Rows(0).Item("mx13_fh1_turno")), mx10_FH1)
                    If mx10_FH1 Is Nothing Then
                        cms.Parameters.Add("mx13_fh1_turno", DBNull.Value)
                    Else
                        ' The value is sent as OleDbType.Date. For FH2 to FH4 this means the
                        ' String fields are converted back to dates.
                        cms.Parameters.Add("mx13_fh1_turno", mx10_FH1).OleDbType = OleDbType.Date
                    End If
                    mx10_FH2 = IIf(mx10_FH2 Is Nothing, IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx13_fh2_turno")), Nothing, Reg_Evento.Rows(0).Item("mx13_fh2_turno")), mx10_FH2)
                    If mx10_FH2 Is Nothing Then
                        cms.Parameters.Add("mx13_fh2_turno", DBNull.Value)
                    Else
                        cms.Parameters.Add("mx13_fh2_turno", mx10_FH2).OleDbType = OleDbType.Date
                    End If
                    mx10_FH3 = IIf(mx10_FH3 Is Nothing, IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx13_fh3_turno")), Nothing, Reg_Evento.Rows(0).Item("mx13_fh3_turno")), mx10_FH3)
                    If mx10_FH3 Is Nothing Then
                        cms.Parameters.Add("mx13_fh3_turno", DBNull.Value)
                    Else
                        cms.Parameters.Add("mx13_fh3_turno", mx10_FH3).OleDbType = OleDbType.Date
                    End If
                    mx10_FH4 = IIf(mx10_FH4 Is Nothing, IIf(IsDBNull(Reg_Evento.Rows(0).Item("mx13_fh4_turno")), Nothing, Reg_Evento.Rows(0).Item("mx13_fh4_turno")), mx10_FH4)
                    If mx10_FH4 Is Nothing Then
                        cms.Parameters.Add("mx13_fh4_turno", DBNull.Value)
                    Else
                        cms.Parameters.Add("mx13_fh4_turno", mx10_FH4).OleDbType = OleDbType.Date
                    End If
                    cms.Parameters.Add("mx13_id", Reg_Evento.Rows(0).Item("MX13_ID"))
                    cms.ExecuteNonQuery()
                End If
            Catch ex As Exception

            End Try
        End If

    End Sub
    ''' <summary>
    ''' True when at least one undeleted event linked to the assignment is closed, meaning
    ''' MX13_REGCERRADO is nonzero or MX13_FH4 has a value. False when there is none.
    ''' </summary>
    Public Function Busca_AsigTurno_RegEvento_Cerrado(ByVal idAsigTurno As Double) As Boolean
        Dim stSQL As String
        Dim CnvRes_Turnps As New DataTable
        Dim DtareaderASIG As OleDbDataAdapter

        stSQL = ""
        stSQL = " SELECT     MX13_ID" & _
                "                            FROM       MX13_REG_EVENTO" & _
                "                    WHERE      (MX13_REGCERRADO <> 0 OR NOT MX13_FH4 IS NULL) And" & _
                "        MX10_ASIGTURNO = ?                 AND" & _
                "        FECHAELIMINACION IS NULL          "


        DtareaderASIG = New OleDbDataAdapter(stSQL, cnBase)
        DtareaderASIG.SelectCommand.Parameters.Add("@MX10_ASIGTURNO", idAsigTurno)

        DtareaderASIG.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DtareaderASIG.Fill(CnvRes_Turnps)
        DtareaderASIG = Nothing
        If CnvRes_Turnps.Rows.Count = 0 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary>
    ''' Loads into the public fields an assignment overlapping a window of UMB_NOTI minutes on each
    ''' side of FechaHora. Target 0 picks the row with the earliest FECHAACTUALIZACION; any other
    ''' value picks the latest.
    ''' </summary>
    Public Sub LeeAsignacionTurnos(ByVal UMB_NOTI As String, ByVal IDPersona As Double, FechaHora As DateTime, ByVal Target As Integer)
        Dim cls_tnr As OleDbDataAdapter
        Dim rs_Tnr As New DataTable
        Dim FechaInicio, FechaFin As DateTime

        ' UMB_NOTI must be numeric text. A conversion failure here happens before the Try and
        ' reaches the caller.
        FechaInicio = FechaHora.AddMinutes(-CDbl(UMB_NOTI))
        FechaFin = FechaHora.AddMinutes(CDbl(UMB_NOTI))
        Dim stSQL As String = ""
        Try

            stSQL = " SELECT    mx10_ID,MX00_IDCLIENTE, MX01_Id,MX04_ID,mx10_FECHA,mx10_FH1,mx10_FH2,mx10_FH3,mx10_FH4,FECHAACTUALIZACION  " & _
                   "FROM      MX10_ASIGNACIONTURNO                   " & _
                   "WHERE     MX10_ASIGNACIONTURNO.MX01_id = ?                             " & _
                   "AND       MX10_ASIGNACIONTURNO.mx10_FH1 <= ?                    " & _
                   "AND       MX10_ASIGNACIONTURNO.mx10_FH4  >= ?                   " & _
                   "AND       FECHAELIMINACION  IS NULL                             " & _
                   "ORDER BY FECHAACTUALIZACION "

            cls_tnr = New OleDbDataAdapter(stSQL, cnBase)
            cls_tnr.SelectCommand.Parameters.Add("@MX01_ID", IDPersona)

            If FechaHoraServer Then
                ' Overlap test: the later bound goes to FH1 and the earlier to FH4. With UMB_NOTI
                ' "30" and FechaHora 08:00 the window is 07:30–08:30, so an 08:20–16:00 assignment
                ' qualifies because 08:20 <= 08:30 and 16:00 >= 07:30.
                cls_tnr.SelectCommand.Parameters.Add("@mx10_FH1", FechaFin).OleDbType = OleDbType.Date
                cls_tnr.SelectCommand.Parameters.Add("@mx10_FH4 ", FechaInicio).OleDbType = OleDbType.Date
            Else
                cls_tnr.SelectCommand.Parameters.Add("@mx10_FH1", FechaFin).DbType = DbType.DateTime
                cls_tnr.SelectCommand.Parameters.Add("@mx10_FH4 ", FechaInicio).DbType = DbType.DateTime
            End If

            cls_tnr.MissingSchemaAction = MissingSchemaAction.AddWithKey
            cls_tnr.Fill(rs_Tnr)
            cls_tnr = Nothing
            If rs_Tnr.Rows.Count = 0 Then
                ' Only the id, turn id and times are reset. MX00_IDCLIENTE, MX01_Id, mx10_FECHA
                ' and FECHAACTUALIZACION keep their values from an earlier call.
                mx10_ID = 0
                MX04_ID = 0
                mx10_FH1 = Nothing
                mx10_FH2 = Nothing
                mx10_FH3 = Nothing
                mx10_FH4 = Nothing
            Else
                If Target = 0 Then 'obtiene el primer turnos del rango
                    mx10_ID = rs_Tnr.Rows(0).Item("MX10_ID")
                    MX00_IDCLIENTE = rs_Tnr.Rows(0).Item("MX00_IDCLIENTE")
                    MX01_Id = rs_Tnr.Rows(0).Item("MX01_Id")
                    ' Assigned without a null check, so a null MX04_ID raises a conversion error
                    ' that the Catch turns into the reset below.
                    MX04_ID = rs_Tnr.Rows(0).Item("MX04_ID")
                    mx10_FECHA = rs_Tnr.Rows(0).Item("mx10_FECHA")
                    mx10_FH1 = IIf(IsDBNull(rs_Tnr.Rows(0).Item("mx10_FH1")), Nothing, rs_Tnr.Rows(0).Item("mx10_FH1"))
                    mx10_FH2 = IIf(IsDBNull(rs_Tnr.Rows(0).Item("mx10_FH2")), Nothing, rs_Tnr.Rows(0).Item("mx10_FH2"))
                    mx10_FH3 = IIf(IsDBNull(rs_Tnr.Rows(0).Item("mx10_FH3")), Nothing, rs_Tnr.Rows(0).Item("mx10_FH3"))
                    mx10_FH4 = IIf(IsDBNull(rs_Tnr.Rows(0).Item("mx10_FH4")), Nothing, rs_Tnr.Rows(0).Item("mx10_FH4"))
                    FECHAACTUALIZACION = rs_Tnr.Rows(0).Item("FECHAACTUALIZACION")
                Else
                    mx10_ID = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("MX10_ID")
                    MX00_IDCLIENTE = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("MX00_IDCLIENTE")
                    MX01_Id = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("MX01_Id")
                    MX04_ID = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("MX04_ID")
                    mx10_FECHA = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FECHA")
                    mx10_FH1 = IIf(IsDBNull(rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH1")), Nothing, rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH1"))
                    mx10_FH2 = IIf(IsDBNull(rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH2")), Nothing, rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH2"))
                    mx10_FH3 = IIf(IsDBNull(rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH3")), Nothing, rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH3"))
                    mx10_FH4 = IIf(IsDBNull(rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH4")), Nothing, rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("mx10_FH4"))
                    FECHAACTUALIZACION = rs_Tnr.Rows(rs_Tnr.Rows.Count - 1).Item("FECHAACTUALIZACION")

                End If

            End If

        Catch ex As Exception
            mx10_ID = 0
            MX04_ID = 0
            mx10_FH1 = Nothing
            mx10_FH2 = Nothing
            mx10_FH3 = Nothing
            mx10_FH4 = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every assignment dated before the date part of Fecha minus DiasAsignaturno days,
    ''' whether or not FECHAELIMINACION is set. With DiasAsignaturno 30, that means rows dated more
    ''' than 30 days before Fecha's day.
    ''' </summary>
    Public Sub Elimina_AsigTurno_Antiguos(ByVal Fecha As DateTime)
        Dim DtareaderTurnos As OleDbDataAdapter
        Dim CnvResTurnos As New DataTable
        Dim stSQL_Turnos As String
        Dim Fecha_Proceso As DateTime
        Fecha_Proceso = DateAdd(DateInterval.Day, DiasAsignaturno * -1, Fecha)

        stSQL_Turnos = ""
        stSQL_Turnos = "  DELETE                                     " & _
                       " FROM     MX10_ASIGNACIONTURNO              " & _
                       " WHERE    MX10_FECHA < ?                    "


        DtareaderTurnos = New OleDbDataAdapter(stSQL_Turnos, cnBase)
        DtareaderTurnos.SelectCommand.Parameters.Add("@MX10_FECHA", Fecha_Proceso.Date)

        DtareaderTurnos.MissingSchemaAction = MissingSchemaAction.AddWithKey
        ' Fill runs the DELETE as the adapter's select command. No result set comes back, so
        ' CnvResTurnos stays empty and nothing is returned to the caller.
        DtareaderTurnos.Fill(CnvResTurnos)
        DtareaderTurnos = Nothing

    End Sub

End Class
