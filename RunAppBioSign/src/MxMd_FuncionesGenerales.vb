' Stops every running copy of a named application that can be inspected, then starts its
' executable again. ForzarCierre gets the matches from ProcesosPorNombre, kills each, waits for it
' to exit, and then relaunches the path through EjecutaBioSign.
Imports System
Imports System.Windows.Forms

Module MxMd_FuncionesGenerales
    ''' <summary>
    ''' Folder of the running executable; the restart form joins it with the executable name to form
    ''' the relaunch path.
    ''' </summary>
    Public DirWork As String = Application.StartupPath

    ''' <summary>
    ''' Verifica si la aplicación indicada se encuentra en ejecución
    ''' </summary>
    Public Function VerificarCierre(ByVal Aplicacion As String) As Boolean

        Dim NombreProceso As String
        Dim Proceso As Process
        Dim Retorno As Boolean = False
        Dim p() As Process
        p = MxStdBioSign.ProcesosPorNombre(Aplicacion)
        For Each Proceso In p
            Try
                ' Reading MainModule throws for a process that cannot be inspected, so such a
                ' process leaves Retorno unchanged.
                NombreProceso = Proceso.MainModule.FileName
                Retorno = True
            Catch ex As Exception
            End Try
        Next
        Return Retorno
    End Function


    Public Sub ForzarCierre(ByVal Aplicacion As String, ByRef Direccion As String)
        Dim NombreProceso As String
        Dim Proceso As Process
        Dim Retorno As Boolean = False
        Dim ProcesosAplicacion() As Process = MxStdBioSign.ProcesosPorNombre(Aplicacion)
        Try
            For Each Proceso In ProcesosAplicacion
                Try
                    ' Throws for a process that cannot be inspected; that process is skipped
                    ' and the remaining kills and the relaunch go on.
                    NombreProceso = Proceso.MainModule.FileName
                    Proceso.Kill()
                    ' Waiting here keeps the relaunch from starting while an old copy is still
                    ' exiting.
                    Proceso.WaitForExit()
                Catch ex As Exception
                End Try
            Next
            EjecutaBioSign(Direccion)
        Catch ex As Exception
            MsgBox("Error al tratar de reiniciar la Aplicación BioSign:" & vbCr & ex.Message)
        End Try
    End Sub

    Public Sub EjecutaBioSign(ByVal pathSoftInstall As String)
        ' Quotes keep a path containing spaces together as one command.
        Shell("""" & pathSoftInstall & """")
    End Sub
End Module
