' Computes attendance minutes for one record and writes them back to the same mx13_reg_evento row.
' calculos_Registros reads the row by id, takes its four clock marks and the matching shift times,
' and derives lateness, overtime, worked and absent minutes. Every minute difference goes through
' date_diferencia, which yields 0 when either time is missing. The entry tolerance comes from
' MxCl_Parametro for the person.
Imports System.Data.OleDb

Module MxFc_Calculos

    ''' <summary>
    ''' Does nothing when no row matches Id_Registro. The connection must already be open, because
    ''' BeginTransaction is called on it directly. Update failures are caught and rolled back, so
    ''' the caller gets no exception and the row keeps its old values.
    ''' </summary>
    Public Sub calculos_Registros(ByVal Id_Registro As Long, ByVal Id_Empresa As Long, ByVal Id_Persona As Long, _
                                  ByRef obx_Coneccion As OleDb.OleDbConnection)

        'calculos del registros

        Dim Lo_Dates_Regs As New DataTable
        Dim Lo_Data_Comando As OleDbDataAdapter

        Dim Lo_Regs_Fh1 As Object
        Dim Lo_Regs_Fh2 As Object
        Dim Lo_Regs_Fh3 As Object
        Dim Lo_Regs_Fh4 As Object
        Dim Lo_Regs_Fh1_Turno As Object
        Dim Lo_Regs_Fh2_Turno As Object
        Dim Lo_Regs_Fh3_Turno As Object
        Dim Lo_Regs_Fh4_Turno As Object

        Dim Lx_Sql As String


        Dim Lx_Turno_Asig As String
        Dim Ln_Tolerancia_entrada As Long = 0


        Dim ObjParams As New MxCl_Parametro(obx_Coneccion)


        ObjParams.VeParametros(Id_Persona)

        ' Grace minutes for the entry mark; 0 or less turns the grace off.
        Ln_Tolerancia_entrada = ObjParams.P1

        ObjParams = Nothing


        Dim Ln_Min_Atras As Long
        Dim Ln_Min_Extras As Long
        Dim Ln_Min_Diferencia As Long
        Dim Ln_Minutos_Ausente As Long

        Dim Obj_Comando As OleDbCommand

        Dim Trx As OleDbTransaction

        Lx_Sql = " SELECT * FROM mx13_reg_evento    "
        Lx_Sql &= " WHERE mx13_id=?                 "

        'Abrimos el data adapter
        Lo_Data_Comando = New OleDbDataAdapter(Lx_Sql, obx_Coneccion)
        Lo_Data_Comando.MissingSchemaAction = MissingSchemaAction.AddWithKey

        'Agregamos el parametro
        Lo_Data_Comando.SelectCommand.Parameters.Add("@mx13_id", Id_Registro)
        Lo_Data_Comando.Fill(Lo_Dates_Regs)

        Lo_Data_Comando.Dispose()
        Lo_Data_Comando = Nothing

        If Lo_Dates_Regs.Rows.Count > 0 Then

            'marcas registradas
            Lo_Regs_Fh1 = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh1")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh1"))
            Lo_Regs_Fh2 = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh2")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh2"))
            Lo_Regs_Fh3 = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh3")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh3"))
            Lo_Regs_Fh4 = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh4")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh4"))

            'horario del turno
            Lo_Regs_Fh1_Turno = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh1_Turno")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh1_Turno"))
            Lo_Regs_Fh2_Turno = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh2_Turno")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh2_Turno"))
            Lo_Regs_Fh3_Turno = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh3_Turno")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh3_Turno"))
            Lo_Regs_Fh4_Turno = IIf(IsDBNull(Lo_Dates_Regs.Rows(0).Item("mx13_fh4_Turno")) = True, Nothing, Lo_Dates_Regs.Rows(0).Item("mx13_fh4_Turno"))


            ' A non-null MX10_ASIGTURNO means a shift is assigned, so lateness, overtime and
            ' absence are measured against the shift times.
            If Not IsDBNull(Lo_Dates_Regs.Rows(0).Item("MX10_ASIGTURNO")) Then

                If (Ln_Tolerancia_entrada > 0) Then

                    ' Past the grace, the whole delay is counted, not just the part beyond it. For
                    ' example, with tolerance 10 and a shift start of 08:00, a mark at 08:07 gives
                    ' 0 and a mark at 08:15 gives 15.
                    If CDate(Lo_Regs_Fh1) <= CDate(Lo_Regs_Fh1_Turno).AddMinutes(Ln_Tolerancia_entrada) Then
                        Ln_Min_Atras = 0
                    Else
                        Ln_Min_Atras = IIf((date_diferencia(Lo_Regs_Fh1, Lo_Regs_Fh1_Turno) > 0), date_diferencia(Lo_Regs_Fh1, Lo_Regs_Fh1_Turno), 0)
                    End If
                Else
                    Ln_Min_Atras = IIf((date_diferencia(Lo_Regs_Fh1, Lo_Regs_Fh1_Turno) > 0), date_diferencia(Lo_Regs_Fh1, Lo_Regs_Fh1_Turno), 0)
                End If

                ' Leaving early gives 0 here; it is counted as absence below.
                Ln_Min_Extras = IIf((date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh4_Turno) > 0), date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh4_Turno), 0)

                ' Worked minutes run from the first mark to the last, less the break between marks
                ' 2 and 3. For example, 08:00 to 17:00 is 540, and a 13:00 to 14:00 break brings
                ' it to 480.
                Ln_Min_Diferencia = IIf((date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1) > 0), date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1) - IIf((date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh2) > 0), date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh2), 0), 0)
                ' Without shift break times, absence is only leaving before the shift end.
                If IsNothing(Lo_Regs_Fh2_Turno) And IsNothing(Lo_Regs_Fh3_Turno) Then
                    Ln_Minutos_Ausente = IIf((date_diferencia(Lo_Regs_Fh4_Turno, Lo_Regs_Fh4) > 0), date_diferencia(Lo_Regs_Fh4_Turno, Lo_Regs_Fh4), 0)
                Else
                    ' Leaving for the break early and returning late are summed before clamping at
                    ' 0, so one can offset the other. For example, with a 13:00 to 14:00 break,
                    ' going out at 12:50 and returning at 14:20 adds 30.
                    Ln_Minutos_Ausente = IIf((date_diferencia(Lo_Regs_Fh4_Turno, Lo_Regs_Fh4) > 0), date_diferencia(Lo_Regs_Fh4_Turno, Lo_Regs_Fh4), 0) + _
                                         IIf((date_diferencia(Lo_Regs_Fh2_Turno, Lo_Regs_Fh2) + date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh3_Turno) < 0), (0), _
                                             (date_diferencia(Lo_Regs_Fh2_Turno, Lo_Regs_Fh2) + date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh3_Turno)))
                End If
            Else

                ' Without an assigned shift there is no reference time, so only worked minutes are
                ' computed.
                Ln_Min_Atras = 0
                Ln_Min_Extras = 0
                Ln_Minutos_Ausente = 0

                If date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh2) > 0 Then
                    Ln_Min_Diferencia = IIf((date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1) > 0), date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1) - date_diferencia(Lo_Regs_Fh3, Lo_Regs_Fh2), 0)
                Else
                    Ln_Min_Diferencia = IIf((date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1) > 0), date_diferencia(Lo_Regs_Fh4, Lo_Regs_Fh1), 0)
                End If


            End If

            ' OleDb binds ? placeholders by position, so the Parameters.Add order below must
            ' follow the SET list and then the id.
            Lx_Sql = " UPDATE  mx13_reg_evento           "
            Lx_Sql &= " SET mx13_min_extras = ?,         "
            Lx_Sql &= " mx13_min_trabajados = ?,         "
            Lx_Sql &= " mx13_min_atraso     = ?,         "
            Lx_Sql &= " mx13_min_ausente    = ?         "

            Lx_Sql &= " WHERE mx13_id=?                  "

            Try

                Trx = obx_Coneccion.BeginTransaction()

                Obj_Comando = New OleDb.OleDbCommand(Lx_Sql, obx_Coneccion, Trx)

                Obj_Comando.Parameters.Add("@mx13_min_extras", Ln_Min_Extras)
                Obj_Comando.Parameters.Add("@mx13_min_trabajados", Ln_Min_Diferencia)
                Obj_Comando.Parameters.Add("@mx13_min_atraso", Ln_Min_Atras)
                Obj_Comando.Parameters.Add("@mx13_min_ausente", Ln_Minutos_Ausente)
                Obj_Comando.Parameters.Add("@mx13_id", Id_Registro)

                Obj_Comando.ExecuteNonQuery()
                Obj_Comando.Dispose()
                Obj_Comando = Nothing
                Trx.Commit()

            Catch ex As Exception

                ' Trx is Nothing if BeginTransaction itself failed; the exception is not rethrown.
                If Not Trx Is Nothing Then
                    Trx.Rollback()
                End If

            End Try


        End If


    End Sub

    ''' <summary>
    ''' Gives the minutes from FechaMenor to FechaMayor, positive when FechaMayor is later. If
    ''' either argument is Nothing it returns 0, which is how missing times drop out of the sums
    ''' above.
    ''' </summary>
    Public Function date_diferencia(ByVal FechaMayor As Object, ByVal FechaMenor As Object) As Long


        Dim Ln_valor As Long = 0

        If IsNothing(FechaMenor) = False And IsNothing(FechaMayor) = False Then

            Ln_valor = DateDiff(DateInterval.Minute, CDate(FechaMenor), CDate(FechaMayor))

        End If

        Return Ln_valor

    End Function


End Module
