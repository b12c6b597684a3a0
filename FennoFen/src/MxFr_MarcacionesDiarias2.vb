' Shows one day's employee attendance records in a read-only grid and exports the same records to
' a spreadsheet. Both the load path and the export button open an OLE DB connection from strCon,
' pick the SQL Server or Access query by provider, and pass FechaHoraReal as the reference time.
' The table style that Cargar_Grilla builds is shared state: the export handler looks it up to
' rename and filter columns, so the grid must be loaded before an export can succeed. Closing the
' form clears bMarcaActiva on the parent passed to the constructor.
Imports System.Data.OleDb

Partial Public Class MxFr_MarcacionesDiarias2

    ''' <summary>
    ''' Parent form received in the constructor, kept so that both close paths can reset its
    ''' bMarcaActiva flag.
    ''' </summary>
    Private FrmBotonera As MxFr_Display2

    ''' <summary>
    ''' The constructor never reassigns the caller's variable, so ByRef changes nothing here. The
    ''' parent must not be Nothing, or clearing bMarcaActiva when the form closes throws.
    ''' </summary>
    Public Sub New(ByRef FrmPadre As MxFr_Display2)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        FrmBotonera = FrmPadre
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Builds the grid's column layout and fills it with the current day's records. The export
    ''' handler reads this layout back, so the columns listed here decide which fields reach the
    ''' spreadsheet and under which headers. Any failure, including opening the connection or
    ''' running the query, ends in the Catch, which shows the error and leaves the grid blank.
    ''' </summary>
    Public Sub Cargar_Grilla()
        ' Collects the column styles. Its MappingName is never set, and that empty name is how the
        ' export handler later finds this style with TableStyles("").
        Dim miestilo As New DataGridTableStyle
        Dim miestilocol As DataGridTextBoxColumn
        ' Declared before the Try so that the Finally can reach it.
        Dim ConeccionAccess As New OleDbConnection
        Try

            ConeccionAccess.ConnectionString = strCon
            ConeccionAccess.Open()

            Dim Marcas_Dia As DataTable

            ' This empty table is replaced by the helper's result in either branch below.
            Marcas_Dia = New DataTable
            ' The query is chosen by provider, the same way the export handler chooses it.
            Select Case LCase(ConeccionAccess.Provider)
                ' The provider string is lowercased before the comparison, so "SQLOLEDB" and
                ' "sqloledb" both select the SQL query. Any other provider string falls through to
                ' the Access query.
                Case "sqloledb"
                    Marcas_Dia = traer_datosExportarSQL(FechaHoraReal, ConeccionAccess, Nothing)
                Case Else
                    Marcas_Dia = traer_datosExportarAccess(FechaHoraReal, ConeccionAccess, Nothing)
            End Select


            ' The connection is released as soon as the table is filled, because the grid binds to
            ' the in-memory DataTable and needs no open connection.
            ConeccionAccess.Close()
            ConeccionAccess.Dispose()
            ConeccionAccess = Nothing

            ' Each block below follows one pattern: centered, read-only, blank for DBNull, and
            ' bound by MappingName to a column the query returns. The export matches result
            ' columns against MappingName and uses HeaderText as the exported column name, so both
            ' values matter beyond display.
            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "Sucursal"
            miestilocol.MappingName = "SUCURSAL_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 90
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "Cod. Emp."
            miestilocol.MappingName = "CODIGO_EMPLEADO"
            miestilocol.ReadOnly = True
            miestilocol.Width = 60
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "Nombre Empleado"
            miestilocol.MappingName = "nombre_empleado"
            miestilocol.ReadOnly = True
            miestilocol.Width = 120
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "Rut"
            miestilocol.MappingName = "RUT_EMPLEADO"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing


            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "Turno"
            miestilocol.MappingName = "TURNO_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 100
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.E. Turno"
            miestilocol.MappingName = "ENTRADA_TURNO_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.S.C. Turno"
            miestilocol.MappingName = "SALIDACOL_TURNO_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.E.C. Turno"
            miestilocol.MappingName = "ENTRADACOL_TURNO_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.S. Turno"
            miestilocol.MappingName = "SALIDA_TURNO_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            ' Unlike the shift columns above, the four real-time columns also set AutoSize on
            ' their editing TextBox. The Width is still set explicitly.
            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.E. Real"
            miestilocol.TextBox.AutoSize = True
            miestilocol.MappingName = "ENTRADA_REAL_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.S.C. Real"
            miestilocol.TextBox.AutoSize = True
            miestilocol.MappingName = "SALIDACOL_REAL_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.E.C. Real"
            miestilocol.TextBox.AutoSize = True
            miestilocol.MappingName = "ENTRADACOL_REAL_MARCACION"
            miestilocol.ReadOnly = True
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing

            miestilocol = New DataGridTextBoxColumn
            miestilocol.Alignment = HorizontalAlignment.Center
            miestilocol.NullText = String.Empty
            miestilocol.HeaderText = "H.S. Real"
            miestilocol.TextBox.AutoSize = True
            miestilocol.ReadOnly = True
            miestilocol.MappingName = "SALIDA_REAL_MARCACION"
            miestilocol.Width = 55
            miestilo.GridColumnStyles.Add(miestilocol)
            miestilocol.Dispose()
            miestilocol = Nothing


            ' Adding a second style with the same unset MappingName throws. If Cargar_Grilla runs
            ' twice, that error is reported by the Catch.
            Me.dtgMarcaciones.TableStyles.Add(miestilo)
            Me.dtgMarcaciones.DataSource = Marcas_Dia
            Me.dtgMarcaciones.ColumnHeadersVisible = True
            ' Together with the per-column ReadOnly flags, this keeps every cell uneditable.
            Me.dtgMarcaciones.ReadOnly = True

            Me.dtgMarcaciones.Refresh()

            Marcas_Dia.Dispose()
            Marcas_Dia = Nothing
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        Finally
            ConeccionAccess.Dispose()
        End Try
    End Sub
    Private Sub MxFr_MarcacionesDiarias2_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Loading here builds the table style before the user can press the export button, which
        ' depends on it.
        Cargar_Grilla()
    End Sub
    ''' <summary>
    ''' Runs the same steps as pbExportar_Click_1, except that any exception ends in the empty Catch
    ''' below and no message is shown.
    ''' </summary>
    Private Sub pbExportar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim ConeccionAccess As New OleDbConnection
            ConeccionAccess.ConnectionString = strCon
            ConeccionAccess.Open()
            Dim Display_Marcaciones_Dia As DataTable


            Display_Marcaciones_Dia = New DataTable
            Select Case LCase(ConeccionAccess.Provider)
                Case "sqloledb"
                    Display_Marcaciones_Dia = traer_datosExportarSQL(FechaHoraReal, ConeccionAccess, Nothing)
                Case Else
                    Display_Marcaciones_Dia = traer_datosExportarAccess(FechaHoraReal, ConeccionAccess, Nothing)
            End Select

            ConeccionAccess.Close()
            ConeccionAccess.Dispose()
            ConeccionAccess = Nothing


            '''obtener nombres de columnas disponibles en el datagrid
            If Not Display_Marcaciones_Dia Is Nothing Then


                ' Same name construction as in pbExportar_Click_1: the year is followed by
                ' zero-padded month, day, hour, minute and second, with no separators.
                Dim strNombreArchivo As String = "reporte_diario_" & DatePart(DateInterval.Year, FechaHoraReal) & IIf(Trim(DatePart(DateInterval.Month, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Month, FechaHoraReal), DatePart(DateInterval.Month, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Day, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Day, FechaHoraReal), DatePart(DateInterval.Day, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Hour, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Hour, FechaHoraReal), DatePart(DateInterval.Hour, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Minute, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Minute, FechaHoraReal), DatePart(DateInterval.Minute, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Second, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Second, FechaHoraReal), DatePart(DateInterval.Second, FechaHoraReal))

                Dim miexcel As New MxCl_Excel
                Dim micolumna As DataColumn
                Dim miColumnaEstilo As DataGridColumnStyle
                Dim alElimminar As New ArrayList
                Dim strColumnasEliminar As String

                For Each micolumna In Display_Marcaciones_Dia.Columns
                    ' If the grid was never loaded, TableStyles("") returns Nothing, the chained
                    ' lookup throws, and this handler's Catch ends the export.
                    If Me.dtgMarcaciones.TableStyles("").GridColumnStyles(micolumna.ColumnName) IsNot Nothing Then
                        '''buscar el nombre de la columna de la configuracion de grilla
                        miColumnaEstilo = Me.dtgMarcaciones.TableStyles("").GridColumnStyles(micolumna.ColumnName)


                        '''asignar el nombre estetico de la columna
                        Display_Marcaciones_Dia.Columns(miColumnaEstilo.MappingName).ColumnName = miColumnaEstilo.HeaderText

                    Else
                        ''agragar a la lista de columnas a eliminar para no exportarlas
                        alElimminar.Add(micolumna.ColumnName)
                    End If

                Next


                ' Removal is deferred to this second loop because removing from Columns while the
                ' loop above enumerates it would throw.
                For Each strColumnasEliminar In alElimminar

                    Display_Marcaciones_Dia.Columns.Remove(strColumnasEliminar)

                Next

                miexcel.exportar_aexcel(Display_Marcaciones_Dia, strNombreArchivo, "Reporte Diario")

                Display_Marcaciones_Dia.Dispose()
                Display_Marcaciones_Dia = Nothing
                miexcel = Nothing


            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub MxFr_MarcacionesDiarias2_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Runs on every activation, not only the first. The call goes to frmDisplay2 rather than
        ' to the FrmBotonera field set in the constructor.
        frmDisplay2.Apagate()
    End Sub

    Private Sub pbExportar_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbExportar.Click
        ' Declared outside the Try so that the Finally can reach it.
        Dim ConeccionAccess As New OleDbConnection
        Try
            ConeccionAccess.ConnectionString = strCon
            ConeccionAccess.Open()
            Dim Display_Marcaciones_Dia As DataTable


            Display_Marcaciones_Dia = New DataTable
            ' Uses the same provider rule as Cargar_Grilla, so the export holds the same rows and
            ' columns the grid was loaded with.
            Select Case LCase(ConeccionAccess.Provider)
                Case "sqloledb"
                    Display_Marcaciones_Dia = traer_datosExportarSQL(FechaHoraReal, ConeccionAccess, Nothing)
                Case Else
                    Display_Marcaciones_Dia = traer_datosExportarAccess(FechaHoraReal, ConeccionAccess, Nothing)
            End Select

            ' Closed before the spreadsheet work, so the connection is not held open while the
            ' export runs.
            ConeccionAccess.Close()
            ConeccionAccess.Dispose()
            ConeccionAccess = Nothing


            '''obtener nombres de columnas disponibles en el datagrid
            If Not Display_Marcaciones_Dia Is Nothing Then


                ' Builds "reporte_diario_" plus year, month, day, hour, minute and second with no
                ' separators. Each part after the year is turned into text and gets a leading 0
                ' when it is one digit. For example, month 3, day 14, hour 9, minute 5 and second
                ' 30 append "0314090530" after the year, which keeps names the same length and
                ' sorted by time.
                Dim strNombreArchivo As String = "reporte_diario_" & DatePart(DateInterval.Year, FechaHoraReal) & IIf(Trim(DatePart(DateInterval.Month, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Month, FechaHoraReal), DatePart(DateInterval.Month, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Day, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Day, FechaHoraReal), DatePart(DateInterval.Day, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Hour, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Hour, FechaHoraReal), DatePart(DateInterval.Hour, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Minute, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Minute, FechaHoraReal), DatePart(DateInterval.Minute, FechaHoraReal)) & IIf(Trim(DatePart(DateInterval.Second, FechaHoraReal)).Length = 1, "0" & DatePart(DateInterval.Second, FechaHoraReal), DatePart(DateInterval.Second, FechaHoraReal))

                Dim miexcel As New MxCl_Excel
                Dim micolumna As DataColumn
                Dim miColumnaEstilo As DataGridColumnStyle
                Dim alElimminar As New ArrayList
                Dim strColumnasEliminar As String

                ' Each query column is either renamed to its grid header or queued for removal.
                ' The exported table therefore holds only columns that have a grid style, in the
                ' order the query returned them.
                For Each micolumna In Display_Marcaciones_Dia.Columns
                    ' TableStyles("") finds the style from Cargar_Grilla because its MappingName
                    ' was left empty. A column name with no matching grid column yields Nothing
                    ' and goes to the removal list. If the grid was never loaded, TableStyles("")
                    ' itself is Nothing and the lookup throws.
                    If Me.dtgMarcaciones.TableStyles("").GridColumnStyles(micolumna.ColumnName) IsNot Nothing Then
                        '''buscar el nombre de la columna de la configuracion de grilla
                        miColumnaEstilo = Me.dtgMarcaciones.TableStyles("").GridColumnStyles(micolumna.ColumnName)


                        '''asignar el nombre estetico de la columna
                        Display_Marcaciones_Dia.Columns(miColumnaEstilo.MappingName).ColumnName = miColumnaEstilo.HeaderText

                    Else
                        ''agragar a la lista de columnas a eliminar para no exportarlas
                        alElimminar.Add(micolumna.ColumnName)
                    End If

                Next


                ' Removal happens here rather than in the loop above, because changing Columns
                ' during that For Each would throw.
                For Each strColumnasEliminar In alElimminar

                    Display_Marcaciones_Dia.Columns.Remove(strColumnasEliminar)

                Next

                ' By this point, for example, SUCURSAL_MARCACION has become "Sucursal" and any
                ' query column without a grid style has been dropped. The sheet title passed here
                ' is fixed.
                miexcel.exportar_aexcel(Display_Marcaciones_Dia, strNombreArchivo, "Reporte Diario")

                Display_Marcaciones_Dia.Dispose()
                Display_Marcaciones_Dia = Nothing
                miexcel = Nothing


            End If
        Catch ex As Exception
            ' Any failure is reported by its message and abandons the export. This includes a grid
            ' that was never loaded, a failed connection, or an error raised by the spreadsheet
            ' class.
            MessageBox.Show(ex.Message)
        Finally
            ConeccionAccess.Dispose()
        End Try
    End Sub

    Private Sub ptbApagate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ptbApagate.Click
        ' The Closing handler below also clears the flag, so closes that do not come through this
        ' button are covered too.
        Me.Close()
        FrmBotonera.bMarcaActiva = False
    End Sub


    ''' <summary>
    ''' Nothing in this form cancels the close, so this handler clears the parent's flag on every
    ''' path that closes the form, including the window's close box.
    ''' </summary>
    Private Sub MxFr_MarcacionesDiarias2_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        FrmBotonera.bMarcaActiva = False
    End Sub
End Class
