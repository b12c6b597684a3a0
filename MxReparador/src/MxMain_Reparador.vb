Imports System.Windows.Forms
Imports MxStdBioSign
Module MxMain_Reparador
    ''' <summary>
    ''' GetCommandLineArgs puts the program path at index 0, so a length of 1 means no arguments and
    ''' 2 means exactly one; with more, no window opens and only the start is logged.
    ''' </summary>
    Sub main()
        Dim loConf As New MxCL_ConfXML(MxVar_Entorno.FileConf)

        loConf.EscribirLog(MxVar_Entorno.DirLog, "MxReparador Iniciado ", 1)

        Dim argumento() As String
        Dim lfrmStatus As MxFr_StatusDownload

        argumento = System.Environment.GetCommandLineArgs
        If argumento.Length = 1 Then
            lfrmStatus = New MxFr_StatusDownload()
            lfrmStatus.ShowDialog()
        ElseIf argumento.Length = 2 Then
            lfrmStatus = New MxFr_StatusDownload()
            Select Case argumento(1).Trim.ToUpper
                Case "SILENCIO"
                    lfrmStatus.Silecioso = True
            End Select
            ' Any single argument runs the status window in sequence mode; only SILENCIO also
            ' makes it silent.
            lfrmStatus.Secuencia_Aplicacion = True
            lfrmStatus.ShowDialog()

            'considerar la restauracion de base de datos
            Dim lobjPassword As New MxCl_CambioPassword
            Dim lstrPass_BD As Object = "CHANGE_ME_OLD_DB_PASSWORD"

            ' The database password is changed to MxVar_Entorno.PassBD only if the old one is
            ' still accepted.
            If lobjPassword.PruebaPass(lstrPass_BD) Then
                lobjPassword.CambioPassword(lstrPass_BD, MxVar_Entorno.PassBD)
            End If

            lobjPassword = Nothing

            ' Only SECUENCIA or SILENCIO relaunches the application afterwards.
            Select Case argumento(1).Trim.ToUpper
                Case "SECUENCIA"

                    Ejecutar_Aplicacion(MxVar_Entorno.Varx_Aplicacion + ".exe", MxVar_Entorno.Varx_RutaApp)
                Case "SILENCIO"
                    Ejecutar_Aplicacion(MxVar_Entorno.Varx_Aplicacion + ".exe", MxVar_Entorno.Varx_RutaApp)
            End Select

        End If
        If lfrmStatus IsNot Nothing Then lfrmStatus.Dispose()
        lfrmStatus = Nothing
    End Sub
End Module
