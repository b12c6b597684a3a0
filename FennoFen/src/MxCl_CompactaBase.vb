Imports ADODB
Imports JRO


Public Class MxCl_CompactaBase
    ''' <summary>
    ''' The password stays the same here, since the call below passes Mx_Def_Generales.PassBD for
    ''' both files. The outcome is only logged, and exceptions caught in the steps are not rethrown.
    ''' </summary>
    Public Sub CompactarBase()
        Dim BakFile As String = Mx_Def_Generales.FileBD & ".BAK"
        Dim TmpFile As String = Mx_Def_Generales.FileBD & ".TMP"
        Dim E1 As Boolean ' Compacta
        Dim E2 As Boolean ' Backup
        Dim Flag As Boolean ' Reemplaza
        Dim Doc As New MxStdBioSign.MxCL_ConfXML(Mx_Def_Generales.FileConf)
        Doc.EscribirLog(Mx_Def_Generales.DirLog, "-", 1)
        Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se inicio el Proceso de Respaldo y Compactación de Base de Datos", 1)
        Try
            ' A leftover .TMP must be deleted first because CompactDatabase refuses an existing
            ' destination.
            If System.IO.File.Exists(TmpFile) Then System.IO.File.Delete(TmpFile)
            If Not Compacta(Mx_Def_Generales.FileBD, TmpFile, Mx_Def_Generales.PassBD) Then
                Throw New Exception("No se pudo compactar la Base de Datos")
            End If
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se Compacto la Base de Datos en archivo TEMPORAL(TMP)", 1)
            E1 = True
        Catch ex As Exception
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al Compactar Base de Datos - Interno", 1)
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
            E1 = False
        End Try

        If E1 = True Then
            Try
                ' This step is reached only after compaction succeeded, so a failed compaction
                ' leaves both the original and any older .BAK in place.
                If System.IO.File.Exists(BakFile) Then System.IO.File.Delete(BakFile)
                System.IO.File.Copy(Mx_Def_Generales.FileBD, BakFile)
                E2 = True
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se Respaldo Localmente la Base de Datos", 1)
            Catch ex As Exception
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al respaldar Base de Datos Local - Interno", 1)
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                E2 = False
            End Try
        End If
        If E1 And E2 = True Then
            Try
                ' If the copy below fails after this delete, FileBD is gone and .BAK is the only
                ' full copy.
                If System.IO.File.Exists(Mx_Def_Generales.FileBD) Then System.IO.File.Delete(Mx_Def_Generales.FileBD)
                System.IO.File.Copy(TmpFile, Mx_Def_Generales.FileBD)
                System.IO.File.Delete(TmpFile)
                Flag = True
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se reemplazo base de datos original por temporal", 1)
            Catch ex As Exception
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error al reemplazar Base de Datos Local por temporal", 1)
                Doc.EscribirLog(Mx_Def_Generales.DirLog, "Error: " & ex.Message, 1)
                Flag = False
            End Try
        End If
        If E1 And E2 And Flag = True Then
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se completo satisfactoriamente el proceso de respaldo y compactación", 1)
        Else
            Doc.EscribirLog(Mx_Def_Generales.DirLog, "Se presentaron errores el proceso de respaldo y compactación", 1)
        End If
    End Sub
    ''' <summary>
    ''' The source is always opened with Mx_Def_Generales.PassBD, whatever is passed. The Password
    ''' argument only sets the password of the compacted copy.
    ''' </summary>
    Private Function Compacta(ByVal FileOrigen As String, ByVal FileDest As String, ByVal Password As String) As Boolean
        Dim Conexion As JRO.JetEngine
        Try
            Conexion = New JRO.JetEngine
            Conexion.CompactDatabase( _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileOrigen & _
            ";Jet OLEDB:Database Password=" & Mx_Def_Generales.PassBD & ";", _
            "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & FileDest & _
            ";Jet OLEDB:Engine Type=5;Jet OLEDB:Database Password=" & Password & ";")
            Conexion = Nothing
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Open sits outside the Try, so a failed open propagates to the caller. Once the connection is
    ''' open, Finally closes it even if a deletion throws. Assignment records are purged before
    ''' event records, both with the same Fecha from FechaHoraReal.
    ''' </summary>
    Sub BorradoRegistros()
        Dim CnBase As New OleDb.OleDbConnection
        Dim Fecha As Date
        CnBase.ConnectionString = Mx_Def_Generales.strCon   'Conexion
        CnBase.Open()
        Try
        Fecha = FechaHoraReal()

        Dim Reg_evento As New MxCl_RegEventos(CnBase)
        Dim AsigTurno As New MxCl_AsignacionTurnos(CnBase)
        AsigTurno.Elimina_AsigTurno_Antiguos(Fecha)
        Reg_evento.Elimina_RegEventos_Antiguos(Fecha)
        AsigTurno = Nothing
        Reg_evento = Nothing
        Finally
        CnBase.Close()
        End Try
        CnBase = Nothing
    End Sub
End Class
