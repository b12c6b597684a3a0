''' <summary>
''' Sends a ticket's text to a printer by name as it is (a raw job, no drawing), through the
''' printing system's lp command (CUPS).
''' </summary>
Public Class RawPrinterHelper
    Public Shared Function SendStringToPrinter(ByVal szPrinterName As String, ByVal szString As String) As Boolean
        Dim Inicio As New ProcessStartInfo("lp", "-d """ & szPrinterName & """ -o raw") With {.UseShellExecute = False, .RedirectStandardInput = True, .RedirectStandardOutput = True}
        Using Lp As Process = Process.Start(Inicio)
            Lp.StandardInput.Write(szString)
            Lp.StandardInput.Close()
            Lp.StandardOutput.ReadToEnd()
            Lp.WaitForExit()
            Return Lp.ExitCode = 0
        End Using
    End Function
End Class
