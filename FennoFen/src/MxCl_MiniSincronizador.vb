' Uploads local event records to a central server in the background, one queued id at a time.
' Callers enqueue record ids with Agregar_RegaCola, which starts a one-shot 100 ms timer. The
' timer's Elapsed handler opens a local OleDb connection and drains the queue, passing each id to
' Sincronizar. Sincronizar loads the record, reserves it centrally, writes the server id back into
' the local MX13_REG_EVENTO row, then uploads it. The queue's SyncRoot guards both the queue and
' the shared FlagMiniSincronizando, and the handler does nothing while FlagSincronizando is set.
Imports System.Data.OleDb
Imports System.Security.Cryptography
Imports MxStdBioSign
Imports MxSincronizacion
Imports System.Timers
Public Class MxCl_MiniSincronizador

    Public Cola As New Queue
    Private WithEvents TimerMiniSinc As New System.Timers.Timer(100)

    Sub New()
        ' With AutoReset False, each Start raises a single Elapsed on a thread-pool thread;
        ' restarting is left to Agregar_RegaCola and to the end of the handler.
        TimerMiniSinc.AutoReset = False
    End Sub

    Public Sub Agregar_RegaCola(ByVal IdRegEvento As Long)
        SyncLock Me.Cola.SyncRoot
            ' Duplicates are dropped, so an id that is already waiting is not sent twice.
            If Not Me.Cola.Contains(IdRegEvento) Then
                Cola.Enqueue(IdRegEvento)
            End If
            ' The timer is not started while a drain is running; that drain restarts the timer
            ' itself if ids remain.
            If Me.Cola.Count > 0 And Not TimerMiniSinc.Enabled And Not FlagMiniSincronizando Then
                TimerMiniSinc.Start()
            End If
        End SyncLock
    End Sub


    Private Sub TimerMiniSinc_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles TimerMiniSinc.Elapsed
        ' While FlagSincronizando is set, the handler returns without restarting the timer, so
        ' queued ids wait for the next Agregar_RegaCola call.
        If Not FlagSincronizando Then
            FlagMiniSincronizando = True
            Dim ConexioLocal As New OleDb.OleDbConnection(strCon)
            If Me.Cola.Count > 0 Then
                Try
                    'Abrir Conexion
                    ConexioLocal.Open()
                    ' Count is read outside the lock and only Dequeue is locked. An exception from
                    ' Sincronizar ends the drain, and the id already dequeued is not requeued. Any
                    ' remaining ids are picked up by the restart below.
                    While Me.Cola.Count > 0
                        'Sincronizar el evento 
                        Dim IdSiguiente As Object
                        SyncLock Me.Cola.SyncRoot
                            IdSiguiente = Cola.Dequeue
                        End SyncLock
                        Me.Sincronizar(IdSiguiente, ConexioLocal)

                    End While

                    'Cerrar Conexion 
                    ConexioLocal.Close()
                Catch
                    If ConexioLocal.State = ConnectionState.Open Then ConexioLocal.Close()
                End Try

            End If
            SyncLock Me.Cola.SyncRoot
                FlagMiniSincronizando = False
                ' The flag is cleared and the queue checked under the same lock Agregar_RegaCola
                ' takes. So for an id added during the drain, either that call or this check
                ' starts the timer.
                If Me.Cola.Count > 0 And Not TimerMiniSinc.Enabled Then  'en caso de que ya no tenga vida la coneccion
                    TimerMiniSinc.Start()
                End If
            End SyncLock
        End If
    End Sub


    Private Function Encapsular_Registro(ByVal Id_RegGenerado As Long, ByRef cnBase As OleDbConnection) As DataRow
        'Variable de consulta:  
        Dim strSQL As String = ""

        'Variable que determina los datos que son regresados por medio de la consulta y permite actualizar los cambios
        Dim daSQL As OleDbDataAdapter
        Dim dtGeneral As DataTable

        'Determina la tabla que es regresado el resultado de son los datos establecidos dentro da la consulta
        strSQL = "Select * From MX13_REG_EVENTO  Where MX13_ID=?"

        'Crear Tabla
        dtGeneral = New DataTable("MX13_REG_EVENTO")

        daSQL = New OleDbDataAdapter(strSQL, cnBase)
        'Agregar Parametros

        daSQL.SelectCommand.Parameters.Add("MX13_ID", Id_RegGenerado.ToString)

        ' AddWithKey also loads the primary key into the table's schema.
        daSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
        daSQL.Fill(dtGeneral)

        If dtGeneral.Rows.Count > 0 Then
            Encapsular_Registro = dtGeneral.Rows(0)
        Else
            Encapsular_Registro = Nothing
        End If

        ' The returned row keeps its Table reference, which Sincronizar uses for AcceptChanges.
        dtGeneral.Dispose()
        dtGeneral = Nothing


    End Function

    Private Function Sincronizar(ByVal idRegEvento As Long, ByRef cnBase As OleDbConnection) As Boolean


        Dim FlagEnvioRegistroCentral As Boolean = False
        Dim FlagEnviaRegistroLocal As Boolean = False
        Dim FlagActualizaRegPadre As Boolean = False

        ' An id of 0 returns False without touching the database.
        If Not idRegEvento = 0 Then

            Dim Log As MxStdBioSign.MxCL_ConfXML

            'Extraer la infomacion en un DataRow de la tabla de Registro de eventos
            Dim drDatos As DataRow = Encapsular_Registro(idRegEvento, cnBase)

            Log = New MxStdBioSign.MxCL_ConfXML(FileConf)

            Dim Sinc As MxCl_SincSubidaUnica
            Sinc = New MxCl_SincSubidaUnica(NumPunto, PassCliente)

            FlagEnvioRegistroCentral = Sinc.Generar_Reserva(drDatos, Log)
            drDatos.AcceptChanges()
            drDatos.Table.AcceptChanges()

            ' The steps are chained. The server id is written locally only after the central
            ' reservation succeeds, and the upload runs only after that write, so True means all
            ' three steps succeeded.
            If FlagEnvioRegistroCentral = True Then
                ' ID_SERVIDOR is read from the row after Generar_Reserva has processed it.
                FlagActualizaRegPadre = AsignaIdServidor(idRegEvento, drDatos("ID_SERVIDOR"), cnBase, Log)
                If FlagActualizaRegPadre = True Then
                    FlagEnviaRegistroLocal = Sinc.Subir_Registro(drDatos, Log)
                End If
            End If
            Sinc = Nothing
            Log = Nothing
        End If

        Return FlagEnviaRegistroLocal
    End Function

    Private Function AsignaIdServidor(ByVal IdRegistro As Long, ByVal IdServidor As Long, ByRef cnBase As OleDbConnection, Optional ByRef Objeto_Log As MxCL_ConfXML = Nothing) As Boolean

        Dim cm As OleDbCommand
        Dim strSQL As String

        AsignaIdServidor = False

        'Realizar la actualizacion del Registro e Evento en la base local
        strSQL = "Update MX13_REG_EVENTO   " & _
                    " "
        strSQL = strSQL & " Set ID_SERVIDOR=?      " & _
                    " "
        strSQL = strSQL & " Where MX13_ID=?        " & _
                    " "
        Try

            cm = New OleDbCommand(strSQL, cnBase)
            ' OleDb binds ? markers by position, not by name, so these must be added in the order
            ' the SQL uses them: ID_SERVIDOR first, then MX13_ID.
            cm.Parameters.Add("ID_SERVIDOR", IdServidor)
            cm.Parameters.Add("MX13_ID", IdRegistro)
            cm.ExecuteNonQuery()
            cm.Dispose()
            cm = Nothing
            AsignaIdServidor = True


        Catch ex As Exception
            'Escribir en el archivo Log en caso de ocurrir un problema
            If Not IsNothing(Objeto_Log) Then
                Call Objeto_Log.EscribirLogs("-", 1)
                Call Objeto_Log.EscribirLogs(" Error localizado en la sincronizacion de subida metodo AsignaIdServidor.", 1)
                Call Objeto_Log.EscribirLogs(" No puede actualizarse el registro de eventos local. ", 1)
                Call Objeto_Log.EscribirLogs(" Detalle del Registro: ", 1)
                Call Objeto_Log.EscribirLogs("Tabla :MX13_REG_EVENTO.", 1)
                Call Objeto_Log.EscribirLogs(String.Format("ID de Servidor :{0}.", IdServidor), 1)
                Call Objeto_Log.EscribirLogs(String.Format("ID de Registro :{0}.", IdRegistro), 1)
                Call Objeto_Log.EscribirLogs(String.Format("Detalle de Error :{0}.", ex.Message), 1)
                Call Objeto_Log.EscribirLogs("-", 1)
            End If
            AsignaIdServidor = False

        End Try


    End Function


End Class
