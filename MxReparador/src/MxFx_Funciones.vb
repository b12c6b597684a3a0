Imports System
Imports System.IO
Imports ICSharpCode.SharpZipLib.Checksum
Imports ICSharpCode.SharpZipLib.Core
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Data.OleDb
Imports System.Environment
Imports System.Data
Imports System.Data.SqlClient
Imports MxStdBioSign

Public Module MxFx_Funciones

    ''' <summary>
    ''' Returns the folder of the running executable; Obtener_RutaConfiguracion falls back to it
    ''' whenever it cannot use the folder of a found process.
    ''' </summary>
    Public Function GetAppPath() As String

        GetAppPath = Application.StartupPath
    End Function
    ''' <summary>
    ''' Reads an INI-style file of key=value lines and returns everything after the first "=" on the
    ''' first line whose key matches Variable without regard to case. It returns "" when the file is
    ''' missing or no line matches.
    ''' </summary>
    Public Function Parametro(ByVal Variable As String, _
                           ByVal IniFile As String) As String
        Dim linea As String
        Dim lngLong As Long
        Dim lngL As Long
        Dim conts As StreamReader
        Dim tbaux() As String

        Parametro = ""
        ' Because the key matched Variable case-insensitively, its length is lngL; for example,
        ' Variable "Host" and the line "host=a=b" give Right(line, 8 - 5), which is "a=b", so
        ' later "=" signs stay in the value.
        lngL = Variable.Length
        If File.Exists(IniFile) Then
            conts = File.OpenText(IniFile)
            While conts.Peek > -1
                linea = conts.ReadLine
                If Not linea = "" Then
                    lngLong = linea.Length
                    tbaux = Split(linea, "=")
                    If LCase(tbaux(0)) = LCase(Variable) Then
                        ' The reader is closed here because the early Return skips the Close after
                        ' the loop.
                        conts.Close()
                        conts = Nothing
                        Return Right(linea, lngLong - (lngL + 1))
                    End If
                End If
            End While
            conts.Close()
            conts = Nothing
        End If
    End Function
    ''' <summary>
    ''' Scans every running process and returns the first one that MxStdBioSign.EsProceso accepts
    ''' for the given name, or Nothing when none does.
    ''' </summary>
    Public Function Captura_Proceso(ByVal Nombre_Aplicacion As String) As Diagnostics.Process
        Dim lprocExaminado As Diagnostics.Process
        Dim lproc As Diagnostics.Process = Nothing
        Dim lproEst As Diagnostics.Process

        lprocExaminado = New System.Diagnostics.Process()
        For Each lproEst In Diagnostics.Process.GetProcesses()
            ' An exception while examining one process only skips that process, so the scan goes
            ' on to the rest.
            Try
                If MxStdBioSign.EsProceso(lproEst, Nombre_Aplicacion) Then
                    lproc = lproEst
                    Exit For
                End If
            Catch ex As Exception
            End Try
        Next
        lprocExaminado.Dispose()
        lprocExaminado = Nothing
        Return lproc
    End Function
    ''' <summary>
    ''' Finds the folder of the running instance of Nombre_Aplicacion. It falls back to GetAppPath
    ''' when no process is found, when that folder has no Nombre_Aplicacion.exe, or when any step
    ''' throws, such as reading MainModule.
    ''' </summary>
    Public Function Obtener_RutaConfiguracion(ByVal Nombre_Aplicacion As String) As String
        Dim lstrRuta As String = Nothing
        Try
            Dim lproEst As Diagnostics.Process = Captura_Proceso(Nombre_Aplicacion)
            If Not IsNothing(lproEst) Then
                lstrRuta = Path.GetDirectoryName(lproEst.MainModule.FileName)
                ' Under Mono the main module is the runtime, not the program (of a process that has
                ' just ended, only "mono", with no folder): then its own folder.
                If Not Path.IsPathRooted(lstrRuta) OrElse Not File.Exists(Path.Combine(lstrRuta, Nombre_Aplicacion & ".exe")) Then lstrRuta = GetAppPath()
            Else
                lstrRuta = GetAppPath()
            End If
            lproEst = Nothing
        Catch ex As Exception
            lstrRuta = GetAppPath()
        End Try
        Return lstrRuta
    End Function
    ''' <summary>
    ''' Loads the XML into a DataSet with an inferred schema and collects, row by row, the values of
    ''' whichever of the columns Http1 to Http4 exist in the first table. For example, one row with
    ''' only Http1 and Http3 gives a two-item Collection in that order. If the file is missing,
    ''' SetAttributes throws and the exception reaches the caller.
    ''' </summary>
    Public Function Extraer_HostsConfiguracion(ByVal RutaArchivoXML As String) As Collection
        Dim dtConf As System.Data.DataTable
        Dim drRow As System.Data.DataRow
        Dim dsXML As DataSet = New DataSet
        Dim lstrBuscar As String
        Dim lintCont As Integer
        Dim lcolHost As Collection

        ' Setting only the Archive attribute clears ReadOnly, Hidden and the other flags on the
        ' file.
        System.IO.File.SetAttributes(RutaArchivoXML, System.IO.FileAttributes.Archive)
        dsXML.ReadXml(RutaArchivoXML, XmlReadMode.InferSchema)
        dtConf = dsXML.Tables(0)
        lcolHost = New Collection
        If dtConf.Rows.Count > 0 Then
            For Each drRow In dtConf.Rows
                For lintCont = 1 To 4
                    lstrBuscar = "Http" & lintCont.ToString
                    If dtConf.Columns.Contains(lstrBuscar) Then
                        ' The items are added without a key, so duplicate host values are all
                        ' kept.
                        lcolHost.Add(drRow(lstrBuscar), Nothing, Nothing, Nothing)
                    End If
                Next
            Next
        End If
        dtConf.Dispose()
        dtConf = Nothing
        dsXML.Dispose()
        dsXML = Nothing
        Return lcolHost
    End Function
    ''' <summary>
    ''' Returns the value of column Nombre_Dato from the first table of the XML. Every row
    ''' overwrites the previous one, so rows with "5" and then "7" give "7". The result is Nothing
    ''' when the column is absent or there are no rows.
    ''' </summary>
    Public Function Extraer_DatoConfiguracion(ByVal RutaArchivoXML As String, ByVal Nombre_Dato As String) As Object
        Dim dtConf As System.Data.DataTable
        Dim drRow As System.Data.DataRow
        Dim dsXML As DataSet = New DataSet
        Dim lobjDato As Object

        lobjDato = Nothing
        'ediht atributos archivo
        System.IO.File.SetAttributes(RutaArchivoXML, System.IO.FileAttributes.Archive)
        dsXML.ReadXml(RutaArchivoXML, XmlReadMode.InferSchema)
        dtConf = dsXML.Tables(0)
        For Each drRow In dtConf.Rows
            If dtConf.Columns.Contains(Nombre_Dato) Then
                ' Empty text becomes 0 so that the Long fields in MxVar_Entorno convert cleanly,
                ' since converting "" to Long throws.
                lobjDato = IIf(drRow(Nombre_Dato) = "", 0, drRow(Nombre_Dato))
            End If
        Next
        dtConf.Dispose()
        dtConf = Nothing
        dsXML.Dispose()
        dsXML = Nothing
        Return lobjDato
    End Function
    ''' <summary>
    ''' Prepares a target file path by creating its folder if needed and deleting any existing file
    ''' there. It returns False instead of throwing on any error.
    ''' </summary>
    Public Function Validar_RutaArchivo(ByVal Ruta_Archivo As String) As Boolean
        Validar_RutaArchivo = False
        Try
            Dim lstrRutaReferencia As String
            ' The folder is obtained by removing the file name text, for example "C:\a\x.zip"
            ' becomes "C:\a\".
            lstrRutaReferencia = Replace(Ruta_Archivo, Path.GetFileName(Ruta_Archivo), "")
            If Not Directory.Exists(lstrRutaReferencia) Then
                Directory.CreateDirectory(lstrRutaReferencia)
            End If
            If File.Exists(Ruta_Archivo) Then
                ' The attributes are reset first because File.Delete fails on a read-only file.
                File.SetAttributes(Ruta_Archivo, IO.FileAttributes.Normal)
                File.Delete(Ruta_Archivo)
            End If
            Validar_RutaArchivo = True
        Catch ex As Exception
            Validar_RutaArchivo = False
        End Try
    End Function
    ''' <summary>
    ''' Extracts every entry of the zip into Carpeta_Descomprimido, keeping only each entry's file
    ''' name (any folders inside the zip are dropped) and overwriting files that already exist. The
    ''' target folder must already exist, for example after Limpiar_Carpeta. It returns False when
    ''' the zip is missing or any step throws.
    ''' </summary>
    Public Function Descomprimir_Archivo(ByVal Ruta_Archivo As String, ByVal Carpeta_Descomprimido As String, Optional ByVal Eliminar_Archivo As Boolean = False) As Boolean
        Descomprimir_Archivo = False
        Dim s As ZipInputStream = Nothing
        Dim streamWriter As FileStream = Nothing
        Dim ent As ZipEntry
        Dim size As Integer
        ' data(2048) has indexes 0 to 2048, so each read copies up to 2049 bytes.
        Dim data(2048) As Byte
        Dim nombre_Archivo As String
        Try
            If File.Exists(Ruta_Archivo) Then
                s = New ZipInputStream(File.OpenRead(Ruta_Archivo))
                Do
                    ent = s.GetNextEntry
                    If Not IsNothing(ent) Then
                        nombre_Archivo = (Carpeta_Descomprimido & MxVar_Entorno.Varx_Separador & Path.GetFileName(ent.Name))
                        streamWriter = File.Create(nombre_Archivo)
                        Do
                            ' Read returns 0 at the end of the current entry; GetNextEntry then
                            ' moves on to the next one.
                            size = s.Read(data, 0, data.Length)
                            If size > 0 Then
                                streamWriter.Write(data, 0, size)
                            Else
                                Exit Do
                            End If
                        Loop
                        streamWriter.Close()
                    Else
                        Exit Do
                    End If
                Loop
                s.Close()
                ' The zip is deleted only when every entry was extracted, because any exception
                ' jumps straight to Catch.
                If Eliminar_Archivo Then
                    File.SetAttributes(Ruta_Archivo, IO.FileAttributes.Normal)
                    File.Delete(Ruta_Archivo)
                End If
                Descomprimir_Archivo = True
            End If
        Catch ex As Exception
            If Not IsNothing(streamWriter) Then streamWriter.Close()
            If Not IsNothing(s) Then s.Close()
            Descomprimir_Archivo = False
        End Try
    End Function
    ''' <summary>
    ''' Makes sure the folder exists and deletes the files directly inside it, including read-only
    ''' ones; subfolders and their contents are left alone.
    ''' </summary>
    Public Function Limpiar_Carpeta(ByVal Carpeta_Referencia As String) As Boolean
        Limpiar_Carpeta = False
        Try
            Dim lArchivos() As String
            Dim lArchivo As String
            If Not Directory.Exists(Carpeta_Referencia) Then
                Directory.CreateDirectory(Carpeta_Referencia)
            Else
                lArchivos = Directory.GetFiles(Carpeta_Referencia)
                For Each lArchivo In lArchivos
                    File.SetAttributes(lArchivo, IO.FileAttributes.Normal)
                    File.Delete(lArchivo)
                Next
            End If
            Limpiar_Carpeta = True
        Catch ex As Exception
            Limpiar_Carpeta = False
        End Try
    End Function
    ''' <summary>
    ''' Reads the whole file into memory, computes its CRC-32 with SharpZipLib, and compares the
    ''' decimal text of the value with CRC32. For example, the expected value must look like
    ''' "3632233996", not hexadecimal. It returns False when the file is missing.
    ''' </summary>
    Public Function Comparar_CRC32Archivo(ByVal CRC32 As String, ByVal Ruta_Archivo As String) As Boolean
        Dim streamReader As FileStream
        Dim crc32Result As Crc32 = New Crc32
        Dim lngBytes As Integer
        Dim data() As Byte

        Comparar_CRC32Archivo = False
        If File.Exists(Ruta_Archivo) Then
            Dim crc32Obtenido As String
            streamReader = File.OpenRead(Ruta_Archivo)
            ReDim data(streamReader.Length - 1)
            ' The checksum covers only the lngBytes bytes that this single Read actually returned.
            lngBytes = streamReader.Read(data, 0, data.Length)
            crc32Result.Reset()
            crc32Result.Update(New ArraySegment(Of Byte)(data, 0, lngBytes))
            crc32Obtenido = crc32Result.Value
            streamReader.Close()
            streamReader = Nothing
            crc32Result = Nothing
            If crc32Obtenido = CRC32 Then
                Comparar_CRC32Archivo = True
            Else
                Comparar_CRC32Archivo = False
            End If
        End If
    End Function
    ''' <summary>
    ''' Starts the executable directly, without the shell, with its own folder as the working
    ''' directory, and does not wait for it. Close and Dispose release only the local handle, so the
    ''' started program keeps running.
    ''' </summary>
    Public Sub Ejecutar_Aplicacion(ByVal Nombre_AplicacionConExtension As String, ByVal Carpeta_Aplicacion As String)
        Dim proc As Process
        Dim psi As ProcessStartInfo

        Dim loConf As New MxCL_ConfXML(MxVar_Entorno.FileConf)
        loConf.EscribirLog(MxVar_Entorno.DirLog, "Fx Ejecutar aplicacion", 1)

        psi = New ProcessStartInfo()
        With psi
            .FileName = Path.Combine(Carpeta_Aplicacion, Nombre_AplicacionConExtension)
            .WorkingDirectory = Carpeta_Aplicacion
            .UseShellExecute = False

            loConf.EscribirLog(MxVar_Entorno.DirLog, "Start", 1)

            proc = Process.Start(psi)
        End With
        If Not IsNothing(proc) Then
            proc.Close()
            proc.Dispose()
        End If

        loConf.EscribirLog(MxVar_Entorno.DirLog, "Fin ejecutar", 1)

    End Sub
    ''' <summary>
    ''' Kills the first process that Captura_Proceso matches and returns True. It returns False, the
    ''' function's default value, when no process is found.
    ''' </summary>
    Public Function Apagar_Aplicacion(ByVal Nombre_Aplicacion As String) As Boolean
        Dim lproc As Diagnostics.Process
        lproc = Captura_Proceso(Nombre_Aplicacion)
        If Not IsNothing(lproc) Then
            lproc.Kill()
            ' The wait is limited to 10 milliseconds, so the process may still be ending when this
            ' function returns.
            lproc.WaitForExit(10)
            Apagar_Aplicacion = True
            GC.Collect()
            GC.WaitForPendingFinalizers()
            lproc.Dispose()
        End If
        lproc = Nothing
    End Function
End Module
