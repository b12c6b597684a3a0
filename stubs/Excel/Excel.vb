' STAND-IN for the Excel program, reached through Microsoft.Office.Interop.Excel, which cannot
' be had here. The names BioSign calls: an application with its workbooks and the active sheet's
' cells; SaveAs writes the cells given to the file as a SpreadsheetML workbook (which Excel opens
' as .xls). There is no window: Visible, WindowState, DisplayAlerts and Quit change nothing on
' screen.
Imports System.IO
Imports System.Security

Namespace Global.Microsoft.Office.Interop.Excel

    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum

    Public Class Application
        Public ReadOnly Property Workbooks As Workbooks
        Public Property Visible As Boolean
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal
        Public Property DisplayAlerts As Boolean = True

        Public Sub New()
            Workbooks = New Workbooks(Me)
        End Sub

        Friend Property ActiveWorkbook As Workbook

        Public ReadOnly Property Cells As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells
            End Get
        End Property

        ''' <summary>
        ''' In this stub Columns returns every cell of the active sheet, the same Range as Cells,
        ''' whereas in Excel it is the range of the sheet's columns.
        ''' </summary>
        Public ReadOnly Property Columns As Range
            Get
                Return ActiveWorkbook.ActiveSheet.Cells
            End Get
        End Property

        Public Sub Quit()
        End Sub
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class Workbooks
        Private ReadOnly _app As Application

        Friend Sub New(ByVal app As Application)
            _app = app
        End Sub

        Public Function Add() As Workbook
            _app.ActiveWorkbook = New Workbook
            Return _app.ActiveWorkbook
        End Function

        ''' <summary>Opening a workbook shows it to the user; with no window it is only kept.</summary>
        Public Function Open(ByVal Filename As String) As Workbook
            If Not File.Exists(Filename) Then Throw New FileNotFoundException(Filename)
            ' Unlike Excel, which loads the file into a new workbook, this reads nothing from the
            ' file. It returns the current active workbook, or Nothing if Add was never called.
            Return _app.ActiveWorkbook
        End Function
    End Class

    Public Class Sheets
    End Class

    Public Class Workbook
        Public ReadOnly Property ActiveSheet As Worksheet = New Worksheet

        Public Sub SaveAs(ByVal Filename As String)
            Dim Hoja As Worksheet = ActiveSheet
            Using sw As New StreamWriter(Filename, False, New Text.UTF8Encoding(False))
                sw.WriteLine("<?xml version=""1.0""?>")
                sw.WriteLine("<Workbook xmlns=""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
                sw.WriteLine("<Worksheet ss:Name=""" & SecurityElement.Escape(Hoja.Name) & """><Table>")
                For fila As Integer = 1 To Hoja.Cells.Filas
                    sw.Write("<Row>")
                    For col As Integer = 1 To Hoja.Cells.Columnas
                        Dim v As Object = Hoja.Cells(fila, col)
                        Dim tipo As String = If(TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Double OrElse TypeOf v Is Decimal, "Number", "String")
                        sw.Write("<Cell ss:Index=""" & col & """><Data ss:Type=""" & tipo & """>" & SecurityElement.Escape(Convert.ToString(v)) & "</Data></Cell>")
                    Next
                    sw.WriteLine("</Row>")
                Next
                sw.WriteLine("</Table></Worksheet></Workbook>")
            End Using
        End Sub
    End Class

    Public Class Worksheet
        Public Property Name As String = "Hoja1"
        Public ReadOnly Property Cells As New Range
    End Class

    ''' <summary>The cells of a sheet, 1-based.</summary>
    Public Class Range
        Private ReadOnly _celdas As New Dictionary(Of Tuple(Of Integer, Integer), Object)
        Friend Filas As Integer
        Friend Columnas As Integer

        Default Public Property Item(ByVal RowIndex As Object, ByVal ColumnIndex As Object) As Object
            Get
                Dim v As Object = Nothing
                _celdas.TryGetValue(Tuple.Create(CInt(RowIndex), CInt(ColumnIndex)), v)
                Return v
            End Get
            Set(ByVal value As Object)
                _celdas(Tuple.Create(CInt(RowIndex), CInt(ColumnIndex))) = If(TypeOf value Is DBNull, Nothing, value)
                Filas = Math.Max(Filas, CInt(RowIndex))
                Columnas = Math.Max(Columnas, CInt(ColumnIndex))
            End Set
        End Property

        Public Sub AutoFit()
        End Sub
    End Class
End Namespace
