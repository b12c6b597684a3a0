' Changes the password of the Jet database at Mx_Def_Generales.FileBD by compacting it into a new
' copy protected by the new password, then swapping that copy in. CambioPassword runs three
' dependent steps in order: compact to .TMP, back up the original to .BAK, then replace the
' original with .TMP. Each step runs only if the earlier ones set their flags, and each is logged
' through EscribirLog. PruebaPass checks a password just by trying to open a connection with it.
Imports ADODB
Imports JRO
Public Class MxCl_CambioPassword
    ''' <summary>
    ''' Returns True only if an OLE DB connection opens with this password. Any failure, such as a
    ''' wrong password or a missing or locked file, yields False.
    ''' </summary>
    Public Function PruebaPass(ByVal Password As String) As Boolean
        Try
            Dim c As New System.Data.OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & _
            Mx_Def_Generales.FileBD & ";Jet OLEDB:Database Password=" & _
            Password & ";")
            c.Open()
            c.Close()
            Return True
            c = Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Exceptions inside the three steps are caught and logged, never rethrown, so only the final
    ''' log line tells whether the password changed. If the replace step fails after the original
    ''' was deleted, .BAK still holds the database under the old password.
    ''' </summary>
    Public Sub CambioPassword(ByVal OldPass As String, ByVal NewPass As String)
        Dim BakFile As String = Mx_Def_Generales.FileBD & ".BAK"
        Dim TmpFile As String = Mx_Def_Generales.FileBD & ".TMP"
        Dim Paso1 As Boolean ' Cambia password
        Dim Paso2 As Boolean ' Backup
        Dim Flag As Boolean ' Reemplaza
        Dim Doc As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Doc.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
        Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se inicio el Proceso de Cambio de Password", 1)
        Try
            ' CompactDatabase will not write over an existing destination, so a leftover .TMP from
            ' an earlier run is removed first.
            If System.IO.File.Exists(TmpFile) Then System.IO.File.Delete(TmpFile)
            If Not CambioPass(Mx_Def_Generales.FileBD, TmpFile, OldPass, NewPass) Then
                Throw New Exception("No se pudo generar el archivo con la password nueva")
            End If
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se Cambio de Password en archivo TEMPORAL(TMP)", 1)
            Paso1 = True
        Catch ex As Exception
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al Generar nuevo archivo con password nueva", 1)
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
            Paso1 = False
        End Try
        If Paso1 = True Then
            Try
                ' Attributes are reset to Normal so a read-only backup can still be deleted.
                If System.IO.File.Exists(BakFile) Then
                    System.IO.File.SetAttributes(BakFile, IO.FileAttributes.Normal)
                    System.IO.File.Delete(BakFile)
                End If
                ' The backup is taken only after the new copy exists, so a failed compaction
                ' leaves the original and any older .BAK untouched.
                System.IO.File.Copy(Mx_Def_Generales.FileBD, BakFile)
                Paso2 = True
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se Respaldo Localmente la Base de Datos con antiguo Password", 1)
            Catch ex As Exception
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al respaldar Base de Datos Local", 1)
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                Paso2 = False
            End Try
        End If
        If Paso1 And Paso2 = True Then
            Try
                If System.IO.File.Exists(Mx_Def_Generales.FileBD) Then
                    System.IO.File.SetAttributes(Mx_Def_Generales.FileBD, IO.FileAttributes.Normal)
                    System.IO.File.Delete(Mx_Def_Generales.FileBD)
                End If
                System.IO.File.Copy(TmpFile, Mx_Def_Generales.FileBD)
                System.IO.File.SetAttributes(TmpFile, IO.FileAttributes.Normal)
                System.IO.File.Delete(TmpFile)
                Flag = True
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se reemplazo base de datos original por temporal", 1)
            Catch ex As Exception
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al reemplazar Base de Datos Local por temporal", 1)
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                Flag = False
            End Try
        End If
        If Paso1 And Paso2 And Flag = True Then
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se completo satisfactoriamente el proceso de cambio de password", 1)
        Else
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se presentaron errores el proceso de cambio de password", 1)
        End If
    End Sub

    ''' <summary>
    ''' Compacts FileOrigen, opened with OldPass, into FileDest in Jet 4.0 format (Engine Type=5)
    ''' protected by NewPass. Jet has to rewrite the whole file to change its password. Returns
    ''' False on any exception instead of throwing.
    ''' </summary>
    Private Function CambioPass(ByVal FileOrigen As String, ByVal FileDest As String, ByVal OldPass As String, ByVal NewPass As String) As Boolean
        Dim Conexion As JRO.JetEngine
        Try
            Conexion = New JRO.JetEngine
            Conexion.CompactDatabase( _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileOrigen & _
            ";Jet OLEDB:Database Password=" & OldPass & ";", _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileDest & _
            ";Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password=" & NewPass & ";")
            Conexion = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class
