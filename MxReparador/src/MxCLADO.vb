' Restores and maintains a client's local Jet database. MxCl_Descarga asks a web service to
' generate a server-side copy, streams a file from an HTTP address to disk while driving a
' progress bar, confirms the repair to the service, and then kills the named application and puts
' the repaired file into its folder. MxCl_CambioPassword re-keys the database file FileBD under a
' new password by compacting it into a temporary copy, keeping a backup, and swapping the copy in.
' MxCl_Log appends timestamped lines to a size-capped text file.
Imports System.Data.OleDb
Imports System.IO
Imports MxStdBioSign
Imports JRO

Public Class MxCl_Descarga
    ''' <summary>
    ''' Numero_Punto and Id_Cliente are converted from strings to Long before the call, so a
    ''' non-numeric value throws InvalidCastException out of this method, which has no Try; the
    ''' returned name is whatever the service reports.
    ''' </summary>
    Public Function Genera_ArchivoBaseServer(ByVal Numero_Punto As String, ByVal Clave_AccesoWebServices As String, ByVal Id_Cliente As String, ByVal UrlHost As String) As String
        Dim nameFile As String = String.Empty
        Dim WebService As New MxWs_Restaurador.MXWs_RestauradorBaseCliente
        WebService.Url = UrlHost
        ' Timeout is in milliseconds: 10 * 60 * 1000 = 600000, that is ten minutes.
        WebService.Timeout = 10 * 60 * 1000
        nameFile = WebService.Proceso_Generacion_AU(CType(Numero_Punto, Long), Clave_AccesoWebServices, CType(Id_Cliente, Long))
        WebService.Dispose()
        WebService = Nothing
        Return nameFile
    End Function

    ''' <summary>
    ''' Downloads Http_Descarga into Archivo_DescargaBase in 1000-byte chunks and returns True only
    ''' when the stream was read to its end; any exception gives False. The target is created,
    ''' truncating an existing file, only if Validar_RutaArchivo accepts the path; otherwise nothing
    ''' is written and False is returned.
    ''' </summary>
    Public Function Descarga_ArchivoBaseServer(ByVal Numero_Punto As String, ByVal Clave_AccesoWebServices As String, ByVal Id_Cliente As String, _
                               ByVal Archivo_DescargaBase As String, ByVal Http_Descarga As String, ByRef Barra_Progreso As System.Windows.Forms.ProgressBar, _
                               Optional ByRef Etiqueta_Estado As System.Windows.Forms.Label = Nothing) As Boolean
        Dim int As Integer
        Dim bytes(999) As Byte
        Dim fs As FileStream = Nothing
        Dim responsestream As Stream = Nothing
        Dim Solicitud As System.Net.HttpWebRequest
        Dim Respuesta As System.Net.HttpWebResponse = Nothing
        Dim resultado As Boolean = False

        Try
            If Validar_RutaArchivo(Archivo_DescargaBase) Then
                fs = New FileStream(Archivo_DescargaBase, FileMode.Create)
                Solicitud = System.Net.HttpWebRequest.Create(Http_Descarga)
                Respuesta = Solicitud.GetResponse
                responsestream = Solicitud.GetResponse().GetResponseStream
                ' The bar counts bytes, so its maximum is the reported content length.
                Barra_Progreso.Maximum = CInt(Respuesta.ContentLength)
                Do
                    ' Read returns 0 only at end of stream, which ends the loop; the zero-length
                    ' Write on that last pass writes nothing. Example: 2500 bytes arriving as
                    ' 1000, 1000 and 500 move the bar to 1000, 2000 and 2500, and the label shows
                    ' 40%, 80% and 100%.
                    int = responsestream.Read(bytes, 0, 1000)
                    fs.Write(bytes, 0, int)
                    ' When more bytes arrive than the reported length, the value is clamped to
                    ' Maximum, because a ProgressBar rejects a value above its maximum.
                    If Barra_Progreso.Value + int <= Barra_Progreso.Maximum Then
                        Barra_Progreso.Value += int
                        If Not IsNothing(Etiqueta_Estado) Then
                            Etiqueta_Estado.Text = IO.Path.GetFileName(Archivo_DescargaBase) & " " & CType(Barra_Progreso.Value / Barra_Progreso.Maximum * 100, Integer).ToString & "%"
                            ' Refreshing the parent repaints the label at once instead of waiting
                            ' for the message loop.
                            Etiqueta_Estado.Parent.Refresh()
                        End If
                    Else
                        Barra_Progreso.Value = Barra_Progreso.Maximum
                        If Not IsNothing(Etiqueta_Estado) Then
                            Etiqueta_Estado.Text = IO.Path.GetFileName(Archivo_DescargaBase) & " " & CType(Barra_Progreso.Value / Barra_Progreso.Maximum * 100, Integer).ToString & "%"
                            Etiqueta_Estado.Parent.Refresh()
                        End If
                    End If
                Loop Until int = 0
                Barra_Progreso.Value = Barra_Progreso.Maximum
                responsestream.Close()
                responsestream = Nothing
                fs.Close()
                fs = Nothing
                resultado = True
            End If
        Catch ex As Exception
            resultado = False
        Finally
            ' On error, whatever is still open is closed here; on success the streams were already
            ' closed and set to Nothing.
            If Not IsNothing(responsestream) Then responsestream.Close()
            If Not IsNothing(fs) Then fs.Close()
            If Not IsNothing(Respuesta) Then Respuesta.Close()
        End Try
        Return resultado
    End Function

    ''' <summary>
    ''' Unlike generation, this call keeps the proxy's default timeout; Id_Cliente is converted to
    ''' Long in the same way, so a non-numeric value throws.
    ''' </summary>
    Public Function Confirmar_Reparacion(ByVal Numero_Punto As Long, ByVal Clave_AccesoWebServices As String, ByVal Id_Cliente As String, ByVal UrlHost As String) As Boolean
        Dim resultado As Boolean = False
        Dim WebService As New MxWs_Restaurador.MXWs_RestauradorBaseCliente
        WebService.Url = UrlHost
        resultado = WebService.Proceso_Confirmacion(Numero_Punto, Clave_AccesoWebServices, CType(Id_Cliente, Long))
        WebService.Dispose()
        WebService = Nothing
        Return resultado
    End Function

    ''' <summary>
    ''' Returns True only after the repaired file is in Carpeta_Destino; if the folder or the source
    ''' file is missing, the function ends without an assignment and returns the default False.
    ''' Exceptions from the kill, delete, move or copy are not caught.
    ''' </summary>
    Public Function Reponer_BaseDatosApp(ByVal Carpeta_Destino As String, ByVal Ruta_ArchivoBDReparada As String, ByVal Nombre_Aplicacion As String) As Boolean
        Dim Ruta_Destino As String
        Dim Nombre_ArchivoOriginal As String
        Dim AplicacionCliente As Process
        If IO.Directory.Exists(Carpeta_Destino) Then
            If IO.File.Exists(Ruta_ArchivoBDReparada) Then
                ' A running instance of the application is killed and waited on, so the file is
                ' replaced only after that process has ended.
                AplicacionCliente = Captura_Proceso(Nombre_Aplicacion)
                If Not IsNothing(AplicacionCliente) Then
                    AplicacionCliente.Kill()
                    ' This waits until the process has ended.
                    AplicacionCliente.WaitForExit()
                    AplicacionCliente.Dispose()
                End If
                AplicacionCliente = Nothing
                Nombre_ArchivoOriginal = IO.Path.GetFileName(Ruta_ArchivoBDReparada)
                Ruta_Destino = Carpeta_Destino & Varx_Separador & Nombre_ArchivoOriginal
                If IO.File.Exists(Ruta_Destino) Then
                    ' Clearing the attributes first lets Delete succeed on a read-only file, which
                    ' File.Delete otherwise refuses.
                    IO.File.SetAttributes(Ruta_Destino, IO.FileAttributes.Normal)
                    IO.File.Delete(Ruta_Destino)
                    ' With an existing target the source is moved and disappears; with no target
                    ' it is copied and stays in place.
                    IO.File.Move(Ruta_ArchivoBDReparada, Ruta_Destino)
                Else
                    IO.File.Copy(Ruta_ArchivoBDReparada, Ruta_Destino)
                End If
                Reponer_BaseDatosApp = True
            End If
        End If

    End Function

End Class

Public Class MxCl_CambioPassword
    ''' <summary>
    ''' Tests a password by opening FileBD with it: success gives True, and any exception, whether a
    ''' wrong password or a missing file, gives False.
    ''' </summary>
    Public Function PruebaPass(ByVal Password As String) As Boolean
        Dim conn As OleDbConnection
        Try
            conn = New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileBD & ";Jet OLEDB:Database Password=" & Password & ";")
            conn.Open()
            conn.Close()
            PruebaPass = True
            conn = Nothing
        Catch ex As Exception
            PruebaPass = False
        End Try

    End Function

    ''' <summary>
    ''' Runs three steps, each only when every earlier one succeeded: compact FileBD into FileBD.TMP
    ''' under the new password, copy FileBD to FileBD.BAK, then replace FileBD with the TMP copy and
    ''' delete the copy. The outcome is reported only in the log, not to the caller.
    ''' </summary>
    Public Sub CambioPassword(ByVal OldPass As String, ByVal NewPass As String)
        Dim FileBak As String = FileBD & ".BAK"
        Dim FileTmp As String = FileBD & ".TMP"
        Dim Log As New MxCL_ConfXML(FileConf) 'variable para el log
        Log.EscribirLog(DirLog, "-", 1)
        Log.EscribirLog(DirLog, "Se inicio el Proceso de Cambio de Password", 1)

        Dim OperCompact As Boolean
        Dim OperBackup As Boolean
        Dim OperReplace As Boolean
        Try
            ' JRO compaction needs a destination that does not exist yet, so a TMP left over from
            ' an earlier run is removed first.
            If File.Exists(FileTmp) Then File.Delete(FileTmp)
            ' CambioPass catches its own errors and returns False, so OperCompact carries the
            ' result of the compaction.
            OperCompact = CambioPass(FileBD, FileTmp, OldPass, NewPass)
            Log.EscribirLog(DirLog, "Se Cambio de Password en archivo TEMPORAL(TMP)", 1)
        Catch ex As Exception
            Log.EscribirLog(DirLog, "Error al Generar nuevo archivo con password nueva", 1)
            Log.EscribirLog(DirLog, "Error: " & ex.Message, 1)
            OperCompact = False
        End Try

        If OperCompact Then
            Try
                ' Only one backup is kept; the previous BAK is replaced on every run.
                If File.Exists(FileBak) Then
                    File.SetAttributes(FileBak, IO.FileAttributes.Normal)
                    File.Delete(FileBak)
                End If
                File.Copy(FileBD, FileBak)
                OperBackup = True
                Log.EscribirLog(DirLog, "Se Respaldo Localmente la Base de Datos con antiguo Password", 1)
            Catch ex As Exception
                Log.EscribirLog(DirLog, "Error al respaldar Base de Datos Local", 1)
                Log.EscribirLog(DirLog, "Error: " & ex.Message, 1)
                OperBackup = False
            End Try
        End If

        If OperCompact And OperBackup Then
            Try
                ' Between this delete and the copy below, the database exists only as the TMP and
                ' BAK files.
                If File.Exists(FileBD) Then
                    File.SetAttributes(FileBD, IO.FileAttributes.Normal)
                    File.Delete(FileBD)
                End If
                File.Copy(FileTmp, FileBD)
                File.SetAttributes(FileTmp, IO.FileAttributes.Normal)
                File.Delete(FileTmp)
                OperReplace = True
                Log.EscribirLog(DirLog, "Se reemplazo base de datos original por temporal", 1)
            Catch ex As Exception
                Log.EscribirLog(DirLog, "Error al reemplazar Base de Datos Local por temporal", 1)
                Log.EscribirLog(DirLog, "Error: " & ex.Message, 1)
                OperReplace = False
            End Try
        End If

        If OperCompact And OperBackup And OperReplace Then
            Log.EscribirLog(DirLog, "Se completo satisfactoriamente el proceso de cambio de password", 1)
        Else
            Log.EscribirLog(DirLog, "Se presentaron errores el proceso de cambio de password", 1)
        End If
    End Sub

    ''' <summary>
    ''' Re-keys through JRO compaction: the source is opened with OldPass and written to FileDest
    ''' with NewPass, leaving the source file itself unchanged. Any failure, including a wrong old
    ''' password, returns False.
    ''' </summary>
    Private Function CambioPass(ByVal FileOrigen As String, ByVal FileDest As String, ByVal OldPass As String, ByVal NewPass As String) As Boolean
        Dim MotorJet As JetEngine
        Try
            MotorJet = New JetEngineClass()
            MotorJet.CompactDatabase("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileOrigen & ";Jet OLEDB:Database Password=" & OldPass & ";", _
                "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileDest & ";Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password=" & NewPass & ";")
            MotorJet = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Writes to Log.txt inside the folder given at construction.
''' </summary>
Public Class MxCl_Log
    Private Ruta_Log As String

    Public Sub New(ByVal Ruta_ArchivoLog As String)
        Ruta_Log = Ruta_ArchivoLog
    End Sub

    ''' <summary>
    ''' With Id_Entorno fixed at 1 the condition is always true, so every call writes whatever Nivel
    ''' is. The empty Catch swallows every error, so logging never throws to the caller.
    ''' </summary>
    Public Sub EscribirLog(ByVal Evento As String, Optional ByVal Nivel As Integer = 1)
        Dim Id_Entorno As Long = 1
        Dim ArchivoLog
        ArchivoLog = Ruta_Log & "\Log.txt"
        Try
            If (Id_Entorno = 2 And Nivel = 2) Or Id_Entorno = 1 Then
                Dim Borrado As Boolean = False
                Dim W As StreamWriter
                If File.Exists(ArchivoLog) Then
                    ' Once the file exceeds 3,042,000 bytes it is deleted, and the new file starts
                    ' with a line noting the rotation. The size is checked before writing, so the
                    ' file can pass the limit by one entry.
                    If FileLen(ArchivoLog) > 3042000 Then '3,042,000
                        File.Delete(ArchivoLog)
                        Borrado = True
                    End If
                End If
                ' CreateDirectory creates the folder and any missing parents, and does nothing if
                ' it exists, so AppendText can create the file.
                Directory.CreateDirectory(Ruta_Log)
                W = File.AppendText(ArchivoLog)
                If Borrado Then W.WriteLine(Now.ToString & ": " & "Se ha rotado el Archivo de Log Automaticamente")
                ' A text that starts with "-" writes only a separator line.
                If Not Evento.StartsWith("-") Then
                    W.WriteLine(Now.ToString & ": " & Evento)
                Else
                    W.WriteLine(Now.ToString & ": " & "-----------------------------------------------------------------------")
                End If
                W.Close()
                W = Nothing
            End If

        Catch
        End Try
    End Sub
End Class
