''' <summary>
''' Shows one day's attendance marks in a read-only grid and exports the same rows to a spreadsheet.
''' Loading the form calls Cargar_Grilla, which opens a connection from strCon, picks the SQL Server
''' or Access query by the OLE DB provider, and binds the result through a table style whose column
''' styles define what is visible. The export button runs the same query again, finds that table
''' style under the empty mapping name, and uses it to rename and filter columns before handing the
''' table to MxCl_Excel. Both close paths set bMarcaActiva to False on the parent display form
''' passed to the constructor.
''' </summary>
Public Class MxFr_MarcacionesDiarias

    ''' <summary>
    ''' Parent display form given to the constructor, kept so that closing this form can set its
    ''' bMarcaActiva flag back to False.
    ''' </summary>
    Dim FrmBotonera As MxFr_Display

    ''' <summary>
    ''' The parent is stored after InitializeComponent, so the designer controls exist before
    ''' anything else runs; a non-null parent is required, since both close paths dereference it.
    ''' </summary>
    Public Sub New(ByRef FrmPadre As MxFr_Display)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        FrmBotonera = FrmPadre
    End Sub

    ''' <summary>
    ''' Filling the grid on Load means the table style exists before the export button can be
    ''' pressed, which the export's column lookup relies on.
    ''' </summary>
    Private Sub MxFr_MarcacionesDiarias_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call Cargar_Grilla()
    End Sub
    ''' <summary>
    ''' Builds the grid in two phases: fetch the data and close the connection, then describe the
    ''' visible columns with a DataGridTableStyle and bind the table. Any exception, including a
    ''' failed Open or query, ends in an exclamation message box and is not rethrown; an exception
    ''' raised before the binding step leaves the grid as it was.
    ''' </summary>
    Public Sub Cargar_Grilla()
        Dim cnConexion As OleDb.OleDbConnection = Nothing
        Try
            Dim MyExcel As MxCl_Excel
            Dim tbDataTable As DataTable
            Dim dgTableStyleResumen As New System.Windows.Forms.DataGridTableStyle

            '-------------------- Crea la tabla y columnas de la grilla ----------------------------'
            cnConexion = New OleDb.OleDbConnection()
            cnConexion.ConnectionString = strCon
            cnConexion.Open()

            tbDataTable = New DataTable()
            ' The provider name decides the query dialect: only "sqloledb", in any letter case
            ' thanks to LCase, gets the SQL Server query, and every other provider gets the Access
            ' query. Both receive the current time from FechaHoraReal.
            If LCase(cnConexion.Provider) = "sqloledb" Then
                tbDataTable = traer_datosExportarSQL(FechaHoraReal(), cnConexion, Nothing)
            Else
                tbDataTable = traer_datosExportarAccess(FechaHoraReal(), cnConexion, Nothing)
            End If
            ' The connection is released as soon as the table is filled; setting the variable to
            ' Nothing keeps the Finally block from disposing it again on the normal path.
            cnConexion.Close()
            cnConexion.Dispose()
            cnConexion = Nothing


            ' The style's MappingName is never set, so it stays the empty string; pbExportar_Click
            ' finds this same style with TableStyles("").
            With dgTableStyleResumen
                ' Each column style's MappingName must equal a column name returned by the query;
                ' table columns that no style names are not shown in the grid, and the export
                ' drops them as well.
                Dim dtgColumnsFecha As New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "Sucursal"
                    .MappingName = "SUCURSAL_MARCACION"
                    .ReadOnly = True
                    .Width = 100
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "Cod. Emp."
                    .MappingName = "CODIGO_EMPLEADO"
                    .ReadOnly = True
                    .Width = 80
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "Nombre Empleado"
                    .MappingName = "nombre_empleado"
                    .ReadOnly = True
                    .Width = 150
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "Rut"
                    .MappingName = "RUT_EMPLEADO"
                    .ReadOnly = True
                    .Width = 70
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "Turno"
                    .MappingName = "TURNO_MARCACION"
                    .ReadOnly = True
                    .Width = 120
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                ' From here come four schedule times whose MappingName contains TURNO, then the
                ' four real times with REAL in the same order, so each scheduled value sits four
                ' columns to the left of its matching real one.
                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.E. Turno"
                    .MappingName = "ENTRADA_TURNO_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.S.C. Turno"
                    .MappingName = "SALIDACOL_TURNO_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.E.C. Turno"
                    .MappingName = "ENTRADACOL_TURNO_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.S. Turno"
                    .MappingName = "SALIDA_TURNO_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                ' Only the four real-time columns set TextBox.AutoSize; apart from that they are
                ' styled like the scheduled ones.
                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.E. Real"
                    .TextBox.AutoSize = True
                    .MappingName = "ENTRADA_REAL_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.S.C. Real"
                    .TextBox.AutoSize = True
                    .MappingName = "SALIDACOL_REAL_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.E.C. Real"
                    .TextBox.AutoSize = True
                    .MappingName = "ENTRADACOL_REAL_MARCACION"
                    .ReadOnly = True
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing

                dtgColumnsFecha = New System.Windows.Forms.DataGridTextBoxColumn
                With dtgColumnsFecha
                    .Alignment = System.Windows.Forms.HorizontalAlignment.Center
                    .NullText = String.Empty
                    .HeaderText = "H.S. Real"
                    .TextBox.AutoSize = True
                    .ReadOnly = True
                    .MappingName = "SALIDA_REAL_MARCACION"
                    .Width = 65
                End With
                .GridColumnStyles.Add(dtgColumnsFecha)
                dtgColumnsFecha.Dispose()
                dtgColumnsFecha = Nothing
            End With


            ' The grid is read-only both per column and as a whole, so the user cannot edit the
            ' bound rows.
            dtgMarcaciones.TableStyles.Add(dgTableStyleResumen)
            dtgMarcaciones.DataSource = tbDataTable
            dtgMarcaciones.ColumnHeadersVisible = True
            dtgMarcaciones.ReadOnly = True
            dtgMarcaciones.Refresh()

            tbDataTable.Dispose()
            tbDataTable = Nothing
        Catch exExc As Exception
            MsgBox(exExc.Message, MsgBoxStyle.Exclamation)
        Finally
            ' Reached with a live connection only when an exception occurred between creating it
            ' and the normal close above.
            If Not cnConexion Is Nothing Then cnConexion.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Re-runs the query instead of reading the grid, so the file reflects the data at the moment
    ''' of the click, which may differ from what was loaded. The grid's table style must already
    ''' exist, because the column filter reads it; Load ensures this.
    ''' </summary>
    Private Sub pbExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExportar.Click
        Dim cnConexion As OleDb.OleDbConnection = Nothing
        Try
            Dim MyExcel As MxCl_Excel
            Dim tbDataTable As DataTable
            Dim columna As DataColumn
            Dim Columstyleshow As System.Windows.Forms.DataGridColumnStyle
            Dim arColums As ArrayList
            Dim strColumna As String
            Dim nombre_archivo As String

            '-------------------- Crea la tabla y columnas de la grilla ----------------------------'
            cnConexion = New OleDb.OleDbConnection()
            cnConexion.ConnectionString = strCon
            cnConexion.Open()

            tbDataTable = New DataTable()
            ' Same dialect choice as in Cargar_Grilla: only the "sqloledb" provider gets the SQL
            ' Server query.
            If LCase(cnConexion.Provider) = "sqloledb" Then
                tbDataTable = traer_datosExportarSQL(FechaHoraReal(), cnConexion, Nothing)
            Else
                tbDataTable = traer_datosExportarAccess(FechaHoraReal(), cnConexion, Nothing)
            End If

            cnConexion.Close()
            cnConexion.Dispose()
            cnConexion = Nothing

            ' If the query returns Nothing, no file is produced and no message is shown.
            If Not tbDataTable Is Nothing Then
                Dim dtFechaArchivo As Date = FechaHoraReal()
                ' The name is "reporte_diario_" plus the year, then month, day, hour, minute and
                ' second, each padded to two digits by prefixing "0" when its text has one
                ' character: a month of 3 becomes "03", a minute of 45 stays "45". The time is
                ' read once into dtFechaArchivo so every part comes from the same instant.
                nombre_archivo = "reporte_diario_" & CStr(DatePart(DateInterval.Year, dtFechaArchivo)) & _
                    IIf(Trim(CStr(DatePart(DateInterval.Month, dtFechaArchivo))).Length = 1, "0" & CStr(DatePart(DateInterval.Month, dtFechaArchivo)), CStr(DatePart(DateInterval.Month, dtFechaArchivo))) & _
                    IIf(Trim(CStr(DatePart(DateInterval.Day, dtFechaArchivo))).Length = 1, "0" & CStr(DatePart(DateInterval.Day, dtFechaArchivo)), CStr(DatePart(DateInterval.Day, dtFechaArchivo))) & _
                    IIf(Trim(CStr(DatePart(DateInterval.Hour, dtFechaArchivo))).Length = 1, "0" & CStr(DatePart(DateInterval.Hour, dtFechaArchivo)), CStr(DatePart(DateInterval.Hour, dtFechaArchivo))) & _
                    IIf(Trim(CStr(DatePart(DateInterval.Minute, dtFechaArchivo))).Length = 1, "0" & CStr(DatePart(DateInterval.Minute, dtFechaArchivo)), CStr(DatePart(DateInterval.Minute, dtFechaArchivo))) & _
                    IIf(Trim(CStr(DatePart(DateInterval.Second, dtFechaArchivo))).Length = 1, "0" & CStr(DatePart(DateInterval.Second, dtFechaArchivo)), CStr(DatePart(DateInterval.Second, dtFechaArchivo)))

                MyExcel = New MxCl_Excel
                arColums = New ArrayList

                ' Walks the table's columns in query order: a column that has a grid style is
                ' renamed to that style's header text, for example CODIGO_EMPLEADO becomes "Cod.
                ' Emp.", while a column with no style is only remembered. The lookup uses the name
                ' before the rename, since afterwards the column no longer carries its mapping
                ' name.
                For Each columna In tbDataTable.Columns
                    If Not dtgMarcaciones.TableStyles("").GridColumnStyles(columna.ColumnName) Is Nothing Then
                        Columstyleshow = dtgMarcaciones.TableStyles("").GridColumnStyles(columna.ColumnName)
                        tbDataTable.Columns.Item(Columstyleshow.MappingName).ColumnName = Columstyleshow.HeaderText
                    Else
                        arColums.Add(columna.ColumnName)
                    End If
                Next columna

                ' Removal runs in a second loop because deleting from tbDataTable.Columns while
                ' the For Each above enumerates it would break the enumeration; after this pass
                ' the table holds only columns that have a grid style, named by their headers.
                For Each strColumna In arColums
                    tbDataTable.Columns.Remove(strColumna)
                Next

                ' Columns reach the sheet in the query's order, not in the order of the grid
                ' styles; "Reporte Diario" is passed to MxCl_Excel alongside the file name.
                MyExcel.exportar_aexcel(tbDataTable, nombre_archivo, "Reporte Diario")
                tbDataTable.Dispose()
                tbDataTable = Nothing
                MyExcel = Nothing
            End If
        Catch exExc As Exception
            MsgBox(exExc.Message, MsgBoxStyle.Exclamation)
        Finally
            If Not cnConexion Is Nothing Then cnConexion.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Each time this form becomes active it calls Apagate through frmDisplay, not through the
    ''' FrmBotonera field.
    ''' </summary>
    Private Sub MxFr_MarcacionesDiarias_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        frmDisplay.Apagate()
    End Sub

    ''' <summary>
    ''' Close raises the Closing handler below, which also clears bMarcaActiva, so the parent flag
    ''' ends False whichever way the form is closed.
    ''' </summary>
    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbApagate.Click

        Me.Close()
        Me.Dispose(True)

        Me.FrmBotonera.bMarcaActiva = False

    End Sub

    ''' <summary>
    ''' Clearing bMarcaActiva here covers closes that do not go through ptbApagate, such as the
    ''' window's own close box; the close is never cancelled, since e.Cancel is left untouched.
    ''' </summary>
    Private Sub MxFr_MarcacionesDiarias_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Me.FrmBotonera.bMarcaActiva = False

    End Sub
End Class
