Imports System.Drawing.Printing

''' <summary>
''' Sends a ticket's text to a printer by name, through the framework's printing.
''' </summary>
Public Class RawPrinterHelper
    Public Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim Documento As New PrintDocument
        Documento.PrinterSettings.PrinterName = szPrinterName
        Documento.DocumentName = "Ticket BioSign"
        AddHandler Documento.PrintPage, Sub(sender As Object, e As PrintPageEventArgs)
                                            Using Fuente As New Font("Courier New", 8)
                                                e.Graphics.DrawString(szString, Fuente, Brushes.Black, e.MarginBounds.Left, e.MarginBounds.Top)
                                            End Using
                                        End Sub
        Documento.Print()
        Return True
    End Function
End Class
