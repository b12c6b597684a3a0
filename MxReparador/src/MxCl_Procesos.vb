''' <summary>
''' Restores the local application database from a server copy in three phases, each tried across
''' the hosts in MxVar_Entorno.Varx_HttpServers in order until one succeeds. First a host is asked
''' to generate the database and return its CRC32. Then the zip is downloaded into the cleared
''' download folder. After unpacking and a checksum match, the database replaces the application's
''' copy and a host is asked to confirm the repair. The progress bar, label and log are optional and
''' each use is guarded, so any of them may be Nothing, and results are reported only through them.
''' </summary>
Public Class MxCl_Procesos

    Public Sub Proceso_ReparacionBaseDatosServer(ByRef Barra_Progreso As System.Windows.Forms.ProgressBar, Optional ByVal Etique_Progreso As System.Windows.Forms.Label = Nothing, Optional ByVal Clase_Log As MxCl_Log = Nothing)
        Dim Descarga_Archivo As Boolean = False
        Dim ConfirmaOk As Boolean = False
        Dim Dir_RepConnect As String
        Dim Archivo As String
        Dim Carga_ArchivoConfCentral As Boolean = False
        Dim CRC32 As String


        If Not IsNothing(Clase_Log) Then
            Clase_Log.EscribirLog("Iniciando limpieza de Carpeta " & MxVar_Entorno.Varx_CarpetaDescarga, 1)
        End If
        If Not IsNothing(Etique_Progreso) Then
            Etique_Progreso.Text = "Iniciando descarga."
            Etique_Progreso.Parent.Refresh()
        End If
        If Not IsNothing(Barra_Progreso) Then
            Barra_Progreso.Visible = False
        End If

        Dim HostGeneraFecha_IPAddress As String
        Dim HostGeneraFecha_NombreEquipo As String
        Dim ifile As MxCl_Descarga
        ' If the download folder cannot be cleared, the whole repair is skipped.
        If MxFx_Funciones.Limpiar_Carpeta(MxVar_Entorno.Varx_CarpetaDescarga) Then
            ifile = New MxCl_Descarga()
            For Each HostGeneraFecha_NombreEquipo In MxVar_Entorno.Varx_HttpServers
                HostGeneraFecha_IPAddress = MxVar_Entorno.Varx_ProtocoloWS & HostGeneraFecha_NombreEquipo & MxVar_Entorno.Varx_WSRestaurador
                If Not IsNothing(Etique_Progreso) Then
                    Etique_Progreso.Text = "Conectandose .."
                    Etique_Progreso.Parent.Refresh()
                End If
                If Not IsNothing(Clase_Log) Then
                    Clase_Log.EscribirLog("Aplicacion Reparador Base: Host Generacion de Base Cliente " & HostGeneraFecha_IPAddress, 1)
                End If

                ' A non-blank return means this host built the database; the value is kept as the
                ' CRC32 that the unpacked file is checked against later.
                CRC32 = ifile.Genera_ArchivoBaseServer(MxVar_Entorno.Varx_IdPunto, "SERVICE_KEY_PLACEHOLDER", MxVar_Entorno.Varx_IdCliente, HostGeneraFecha_IPAddress)

                If Not IsNothing(Barra_Progreso) Then
                    Barra_Progreso.Visible = True
                End If
                If CRC32.Trim <> "" Then
                    If Not IsNothing(Clase_Log) Then
                        Clase_Log.EscribirLog("Aplicacion Reparador Base: CRC32 " & CRC32, 1)
                    End If
                    Carga_ArchivoConfCentral = True
                    ' The first host that answers ends the search; the download loop below then
                    ' starts again from the first host in the list.
                    Exit For
                End If
            Next
            If Carga_ArchivoConfCentral Then
                Dim HostGeneraFecha As String
                Archivo = MxVar_Entorno.Varx_CarpetaDescarga & MxVar_Entorno.Varx_Separador & "MxBiox_Cliente.zip"
                For Each HostGeneraFecha In MxVar_Entorno.Varx_HttpServers
                    ' The download path is protocol, host, "/DescargasClientesAU/", the point ID
                    ' and "/MxBiox_Cliente.zip" joined with no separators added, so
                    ' Varx_ProtocoloWS must carry its own scheme separator.
                    Dim Dir_Raiz As String() = {MxVar_Entorno.Varx_ProtocoloWS, HostGeneraFecha, "/DescargasClientesAU/", MxVar_Entorno.Varx_IdPunto.ToString(), "/MxBiox_Cliente.zip"}
                    Dir_RepConnect = String.Concat(Dir_Raiz)
                    If Not IsNothing(Clase_Log) Then
                        Clase_Log.EscribirLog("Aplicacion Reparador Base: Url Descarga " & Dir_RepConnect, 1)
                    End If
                    Descarga_Archivo = ifile.Descarga_ArchivoBaseServer(MxVar_Entorno.Varx_IdPunto, "SERVICE_KEY_PLACEHOLDER", MxVar_Entorno.Varx_IdCliente, Archivo, Dir_RepConnect, Barra_Progreso, Etique_Progreso)
                    If Descarga_Archivo Then
                        Exit For
                    End If
                Next
            End If


            ' Unpacking runs only when both generation and download succeeded.
            If Carga_ArchivoConfCentral And Descarga_Archivo Then
                Dim Carpeta_DescomArchivo As String = IO.Path.GetDirectoryName(Archivo)
                If Not IsNothing(Clase_Log) Then
                    Clase_Log.EscribirLog("Aplicacion Reparador Base: Descomprimiento archivos - " & Carpeta_DescomArchivo, 1)
                End If
                If MxFx_Funciones.Descomprimir_Archivo(Archivo, Carpeta_DescomArchivo, True) Then
                    ' The archive must hold an .mdb with the zip's base name, MxBiox_Cliente.mdb,
                    ' unpacked into the same download folder.
                    Dim Archivo_Reporte As String = Carpeta_DescomArchivo & MxVar_Entorno.Varx_Separador & IO.Path.GetFileNameWithoutExtension(Archivo) & ".mdb"
                    Dim Archivo_Destino As String = MxVar_Entorno.Varx_CarpetaBaseDatos
                    If Not IsNothing(Clase_Log) Then
                        Clase_Log.EscribirLog("Aplicacion Reparador Base: Archivo descompreso - " & Archivo_Reporte, 1)
                    End If
                    If MxFx_Funciones.Comparar_CRC32Archivo(CRC32, Archivo_Reporte) Then
                        ' The database is replaced before any host confirms; confirmation is tried
                        ' host by host until one returns True.
                        ifile.Reponer_BaseDatosApp(Archivo_Destino, Archivo_Reporte, MxVar_Entorno.Varx_Aplicacion)
                        Dim HostGeneraFecha As String
                        For Each HostGeneraFecha In MxVar_Entorno.Varx_HttpServers
                            ConfirmaOk = ifile.Confirmar_Reparacion(MxVar_Entorno.Varx_IdPunto, "SERVICE_KEY_PLACEHOLDER", MxVar_Entorno.Varx_IdCliente, MxVar_Entorno.Varx_ProtocoloWS & HostGeneraFecha & MxVar_Entorno.Varx_WSRestaurador)
                            If ConfirmaOk Then
                                Exit For
                            End If

                        Next
                    Else
                        If MessageBox.Show("Archivo descargado esta corrupto." & Chr(13) & Chr(10) & "Desea intentar descargarlo?", "BioSign", MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) = DialogResult.OK Then
                            ' A retry reruns the whole method from the folder cleanup, passing
                            ' only the progress bar, so the nested run has no label or log.
                            Proceso_ReparacionBaseDatosServer(Barra_Progreso)
                        Else
                            ' Cancelling ends the repair with the old database left in place.
                            Exit Sub
                        End If
                    End If
                End If
            End If
        End If
        ifile = Nothing
    End Sub
End Class
