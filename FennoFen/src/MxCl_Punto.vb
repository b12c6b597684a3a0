''' <summary>
''' Reads data for a point from MX05 and the process table through the OleDb connection passed to
''' the constructor, which every method reuses. Each method builds one SELECT, fills a fresh
''' DataTable through an OleDbDataAdapter and reduces it to one value or returns the table. Errors
''' are handled in two ways: Lee_FHR and FH_Procesos turn failures into Nothing, while
''' traer_sucursal passes them on to the caller.
''' </summary>
Public Class MxCl_Punto
    Dim conSQL As OleDb.OleDbConnection
    Sub New(ByRef coneccionSQL As OleDb.OleDbConnection)
        conSQL = coneccionSQL
    End Sub
    ''' <summary>
    ''' A missing row, a null value and any error all yield Nothing, which for Date is
    ''' Date.MinValue, so callers can't tell these cases apart.
    ''' </summary>
    Public Function Lee_FHR(ByVal Id_Punto As Long) As Date
        Dim SQL As String = ""
        Dim DaCentral As OleDb.OleDbDataAdapter
        Dim DtCentral As DataTable = New DataTable
        Try
            SQL = "Select MX05_FHREINICIO From MX05_PUNTOS  " _
                & "Where MX05_ID=? "
            DaCentral = New OleDb.OleDbDataAdapter(SQL, conSQL)
            DaCentral.SelectCommand.Parameters.Add("MX05_ID", Id_Punto)
            DaCentral.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DaCentral.Fill(DtCentral)
            If DtCentral.Rows.Count > 0 Then
                Lee_FHR = CDate(IIf(IsDBNull(DtCentral.Rows(0)("MX05_FHREINICIO")) = True, Nothing, DtCentral.Rows(0)("MX05_FHREINICIO")))
            Else
                Lee_FHR = Nothing
            End If
        Catch ex As Exception
            Lee_FHR = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the point's MX07_ID, or 0 when no row matches; errors are rethrown with their
    ''' original stack trace.
    ''' </summary>
    Public Function traer_sucursal(ByVal Id_Punto As Long) As Long
        Dim SQL As String = ""
        Dim DtPunto As New DataTable
        Dim DaPunto As OleDb.OleDbDataAdapter
        SQL = "Select * From MX05_PUNTO  " & _
              "Where MX05_ID=? "
        Try

            DaPunto = New OleDb.OleDbDataAdapter(SQL, conSQL)
            With DaPunto
                .SelectCommand.Parameters.Add("MX05_ID", Id_Punto)
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .Fill(DtPunto)
            End With
            DaPunto.Dispose()

            DaPunto = Nothing
            If DtPunto.Rows.Count > 0 Then
                traer_sucursal = CLng(IIf(IsDBNull(DtPunto.Rows(0)("MX07_ID")) = True, 0, CLng(DtPunto.Rows(0)("MX07_ID"))))
            Else
                traer_sucursal = 0
            End If
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns every MX66_PROCESOS row, or Nothing when the table is empty or the query fails, so
    ''' callers must check for Nothing before reading Rows.
    ''' </summary>
    Public Function FH_Procesos() As DataTable
        Dim SQL As String = ""
        Dim DaProcesos As OleDb.OleDbDataAdapter
        Dim DtProcesos As DataTable = New DataTable
        SQL = "Select * From MX66_PROCESOS "
        Try

            DaProcesos = New OleDb.OleDbDataAdapter(SQL, conSQL)
            DaProcesos.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DaProcesos.Fill(DtProcesos)
            DaProcesos.Dispose()
            DaProcesos = Nothing
            If DtProcesos.Rows.Count > 0 Then
                FH_Procesos = DtProcesos
            Else
                FH_Procesos = Nothing
            End If
        Catch ex As Exception
            FH_Procesos = Nothing
        End Try
    End Function
End Class
