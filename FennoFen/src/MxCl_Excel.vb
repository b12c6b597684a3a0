' Exports a DataTable to an Excel workbook through COM automation and opens it for the user, and
' deletes earlier exported files. exportar_aexcel writes the column names as a header row and each
' row's values below it. It then saves the workbook as an .xls file in a Reportes folder beside
' the executable and leaves Excel visible. limpiar_excels empties that same folder. Both methods
' report success as a Boolean instead of throwing, and release_com drops the interop reference to
' the Excel application once the export is done with it.
Imports Microsoft.Office.Interop.Excel

Public Class MxCl_Excel
   
    Public Sub New()

        MyBase.New()
    End Sub


    Public Function exportar_aexcel(ByVal Tabla_Contenido As System.Data.DataTable, ByVal nombre_excel As String, ByVal nombre_hoja As String) As Boolean

        exportar_aexcel = False
        Dim objApp As Application = Nothing
        Try
            ' Each call starts its own Excel instance. On success the instance stays open for the
            ' user; on failure the Catch block quits it.
            objApp = New Application

            Dim objLibro As Workbook
            Dim objHoja As Worksheet
            Dim contador_columnas As Integer
            Dim contador_reglas As Integer
            Dim columna As DataColumn
            Dim dr As DataRow

            '' Crear hoja de calculo 
            objLibro = objApp.Workbooks.Add()
            objHoja = objLibro.ActiveSheet

            '' cambia nombre a la hoja 
            objHoja.Name = nombre_hoja

            '' pasar los nombres de las columnas 
            contador_columnas = 1
            ' Excel cells are 1-based, so the header fills row 1 starting at column 1; a table
            ' with 3 columns writes its names in A1, B1 and C1.
            For Each columna In Tabla_Contenido.Columns
                objApp.Cells(1, contador_columnas) = UCase(columna.ColumnName)
                contador_columnas = contador_columnas + 1
            Next

            ''pasar los datos del DataTable al libro de excel 
            contador_reglas = 2
            ' Data starts at row 2, under the header; a table with 4 rows puts its values in rows
            ' 2 to 5. Cells are addressed through the application object, so they go to the active
            ' sheet renamed above.
            For Each dr In Tabla_Contenido.Rows
                contador_columnas = 1
                For Each columna In Tabla_Contenido.Columns
                    objApp.Cells(contador_reglas, contador_columnas) = dr(columna)
                    contador_columnas = contador_columnas + 1
                Next
                contador_reglas = contador_reglas + 1
            Next

            '' dar ancho automático a las columnas 
            objApp.Columns.AutoFit()
            Dim nombre_archivo As String
            Dim separador As String
            separador = IO.Path.DirectorySeparatorChar
            ' For nombre_excel ventas, the file becomes StartupPath\Reportes\ventas.xls.
            nombre_archivo = System.Windows.Forms.Application.StartupPath & separador & "Reportes" & separador & nombre_excel & ".xls"
            If Not System.IO.Directory.Exists(nombre_archivo) Then
                System.IO.Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath & separador & "Reportes")
            End If
            ''grabar el libro 
            objLibro.SaveAs(nombre_archivo)

            ''abrir el libro con el usuario 
            objApp.Workbooks.Open(nombre_archivo)

            ''permitir al usuario controlar el libro 
            objApp.Visible = True
            objApp.WindowState = XlWindowState.xlMaximized
            release_com(objApp)
            exportar_aexcel = True
        Catch ex As Exception
            If objApp IsNot Nothing Then
                Try
                    ' Alerts are turned off so Quit does not stop on a save prompt for the unsaved
                    ' workbook. A failing Quit is ignored so that the reference is still released.
                    objApp.DisplayAlerts = False
                    objApp.Quit()
                Catch
                End Try
                release_com(objApp)
            End If
            exportar_aexcel = False
        End Try

    End Function

    Private Function release_com(ByVal objeto_asociado As Object) As Boolean
        release_com = False
        Try

            ' Releases the runtime callable wrapper's reference; any exception becomes a False
            ' result.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(objeto_asociado)
            release_com = True
        Catch ex As Exception
            release_com = False
        Finally
            objeto_asociado = Nothing
        End Try
    End Function
    Public Function limpiar_excels() As Boolean
        limpiar_excels = False
        Try
            Dim direc_reportes As String
            Dim nombre_archivo As String
            Dim objApp As Microsoft.Office.Interop.Excel.ApplicationClass
            Dim objLibro As Microsoft.Office.Interop.Excel.Sheets
            Dim objWorkbooks As Workbook


            direc_reportes = System.Windows.Forms.Application.StartupPath & Slash & "Reportes"
            If System.IO.Directory.Exists(direc_reportes) Then

                Dim ruta As String
                Dim arregloDirectorios() As String
                arregloDirectorios = IO.Directory.GetFiles(direc_reportes)

                For Each ruta In arregloDirectorios
                    ' Resetting the attributes to Normal clears flags such as ReadOnly that would
                    ' make File.Delete fail.
                    System.IO.File.SetAttributes(ruta, IO.FileAttributes.Normal)
                    System.IO.File.SetAttributes(ruta, IO.FileAttributes.Temporary)
                    objApp = New Microsoft.Office.Interop.Excel.ApplicationClass

                    objApp.Quit()

                    System.IO.File.Delete(ruta)

                Next

            End If
            ' Also returned when the Reportes folder does not exist. An exception on any file
            ' stops the loop and returns False, and the files not yet reached stay on disk.
            limpiar_excels = True

        Catch ex As Exception

            limpiar_excels = False
        End Try
    End Function

End Class
