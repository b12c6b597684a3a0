Imports System.IO
Imports NUnit.Framework

''' <summary>Jobs 7 and 8: ticket printers, on CUPS queues whose jobs end in files
''' (stubs/Impresoras, set up by .ci/run: SEWOO_TICKET and Termica in /var/spool/biosign).</summary>
<TestFixture>
Public Class ImpresionTests
    Inherits PruebaConTerminal
    Private Const Carpeta As String = "/var/spool/biosign"

    Private Function Ticket(ByVal cola As String, ByVal desde As Long) As String
        Dim archivo As String = Path.Combine(Carpeta, cola & ".txt")
        Hasta(Function() Largo(archivo) > desde, 30)
        Dim datos() As Byte = File.ReadAllBytes(archivo)
        Return Text.Encoding.UTF8.GetString(datos, CInt(desde), datos.Length - CInt(desde))
    End Function

    Private Shared Function Largo(ByVal archivo As String) As Long
        Return If(File.Exists(archivo), New FileInfo(archivo).Length, 0)
    End Function

    ''' <summary>Job 8: the Tickets form lists the installed printers and saves the chosen one.</summary>
    <Test>
    Public Sub Tickets_GrabaLaImpresoraElegida()
        t.IniciarFennoFen()
        Menu(3)
        Dim v As String = Ventana("Impresion de Tickets", 30)
        Threading.Thread.Sleep(1000)
        Clic(v, 472, 212, 73)
        Clic(v, 472, 312, 113)
        Xdotool("key Down Return")
        Clic(v, 472, 124, 197)
        Threading.Thread.Sleep(1500)
        StringAssert.Contains("<IMPRESORA>SEWOO_TICKET</IMPRESORA>", File.ReadAllText(Path.Combine(t.Carpeta, "Config", "ConfXML.xml")))
    End Sub

    ''' <summary>Job 7: a mark's ticket goes to the chosen printer: a SEWOO drawn through
    ''' PrintDocument, any other printer as raw text.</summary>
    <TestCase("SEWOO_TICKET")>
    <TestCase("Termica")>
    Public Sub Marca_ImprimeSuTicket(ByVal cola As String)
        Dim config As String = Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
        File.WriteAllText(config, File.ReadAllText(config).Replace("<IMPRESORA></IMPRESORA>", "<IMPRESORA>" & cola & "</IMPRESORA>"))
        t.IniciarFennoFen()
        Turno(t, 1, -1, 180, 240, 480)
        Dim desde As Long = Largo(Path.Combine(Carpeta, cola & ".txt"))
        Marcar(t, "111111111")
        Dim texto As String = Ticket(cola, desde)
        If texto.StartsWith("%!PS") Then
            Dim archivo As String = Path.GetTempFileName()
            File.WriteAllText(archivo, texto)
            Dim ps As Process = Process.Start(New ProcessStartInfo("ps2ascii", archivo) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            texto = ps.StandardOutput.ReadToEnd()
            ps.WaitForExit()
            Assert.AreEqual("SEWOO_TICKET", cola)
        Else
            Assert.AreEqual("Termica", cola)
        End If
        StringAssert.Contains("Ana", texto)
        StringAssert.Contains("Se ha Registrado", texto)
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows.Count)
    End Sub
End Class
