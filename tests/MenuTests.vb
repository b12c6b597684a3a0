Imports System.IO
Imports NUnit.Framework

''' <summary>The display's tray menu, as a user opens it, on a terminal of its own per test.</summary>
<TestFixture>
Public Class MenuTests
    Inherits PruebaConTerminal
    ''' <summary>Job 9: "Marcaciones Diarias" shows today's marks; its export writes them to Reportes\reporte_diario_*.xls.</summary>
    <Test>
    Public Sub MarcacionesDiarias_ExportaLasMarcasDeHoy()
        Dim entrada As Date = Today.AddHours(8).AddMinutes(5)
        Ejecutar(t.Base, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX01_ID, MX04_IDTURNO, MX07_IDSUCURSAL, MX13_FH1, MX13_FH1_REAL, MX13_FH1_TURNO, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, 1, 10, ?, ?, ?, 101, ?)",
                 entrada, entrada, Today.AddHours(8), Now)
        t.IniciarFennoFen()
        Menu(1)
        Dim v As String = Ventana("Marcaciones Diarias", 30)
        Threading.Thread.Sleep(2000)
        Clic(v, 994, 932, 32)
        Dim reportes As String = Path.Combine(t.Carpeta, "Reportes")
        Hasta(Function() Directory.Exists(reportes) AndAlso Directory.GetFiles(reportes, "reporte_diario_*.xls").Length > 0, 30)
        Dim libro As String = File.ReadAllText(Directory.GetFiles(reportes, "reporte_diario_*.xls")(0))
        For Each valor As String In {"Perez Soto,Ana", "111111111", "DIURNO", ">08:00<", ">08:05<"}
            StringAssert.Contains(valor, libro)
        Next
    End Sub

    ''' <summary>Job 10: "Verificación" checks a RUT with the identity component, reports it to the
    ''' server and writes it to Log\LogIdentificador.txt.</summary>
    <Test>
    Public Sub Verificacion_InformaAlServidorYRegistra()
        t.IniciarFennoFen()
        Menu(4)
        Dim v As String = Ventana("Verificador de Identidad", 30)
        Threading.Thread.Sleep(1000)
        Clic(v, 352, 152, 75)
        Xdotool("type --delay 50 111111111")
        Clic(v, 352, 100, 150)
        Dim registro As String = Path.Combine(t.Carpeta, "Log", "LogIdentificador.txt")
        Hasta(Function() File.Exists(registro) AndAlso File.ReadAllText(registro).Contains("Es Valido"), 30)
        Dim lineas As String = File.ReadAllText(registro)
        StringAssert.Contains("Persona Sincronizada con base Exitosamente", lineas)
        StringAssert.Contains("Rut: 111111111", lineas)
        StringAssert.Contains("Es Valido en Autentia: Si", lineas)
        Assert.AreEqual(1L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM SRV_IDENTIFICA WHERE RUT='111111111'")))
    End Sub

    ''' <summary>Job 11: "Forzar Sincronización" brings a change made on the server down at once.</summary>
    <Test>
    Public Sub ForzarSincronizacion_BajaUnCambioDelServidor()
        t.IniciarFennoFen()
        Servidor.EjecutarEnServidor("UPDATE MX01_PERSONAL SET MX01_APEMAT='Forzado', FECHAACTUALIZACION=@p0 WHERE MX01_ID=2", Now.AddMinutes(1))
        Try
            Menu(2)
            Hasta(Function() "Forzado".Equals(Consultar(t.Base, "SELECT MX01_APEMAT FROM MX01_PERSONAL WHERE MX01_ID=2").Rows(0)(0)), 60)
            Assert.AreEqual("Forzado", Consultar(t.Base, "SELECT MX01_APEMAT FROM MX01_PERSONAL WHERE MX01_ID=2").Rows(0)(0))
            ' The menu handler writes "0" back only after the upload and FechasdeProceso, so wait for it too.
            Dim conf As String = Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
            Hasta(Function() File.ReadAllText(conf).Contains("<SHOWDIALOGSYNC>0</SHOWDIALOGSYNC>"), 60)
            StringAssert.Contains("<SHOWDIALOGSYNC>0</SHOWDIALOGSYNC>", File.ReadAllText(conf))
        Finally
            Servidor.EjecutarEnServidor("UPDATE MX01_PERSONAL SET MX01_APEMAT=NULL WHERE MX01_ID=2")
        End Try
    End Sub

    ''' <summary>Job 15: "Reparar" syncs and starts MxReparador SECUENCIA, which ends FennoFen, puts the
    ''' server's database of the point in place and starts FennoFen again.</summary>
    <Test>
    Public Sub Reparar_TraeLaBaseDelServidorYReinicia()
        Dim primero As Process = t.IniciarFennoFen()
        Ejecutar(t.Base, "DELETE FROM MX01_PERSONAL")
        Menu(5)
        ' MxReparador SECUENCIA waits for its [DESCARGAR] link.
        Threading.Thread.Sleep(3000)
        ClicAlCentro(Ventana("DESCARGAR", 60))
        Assert.IsTrue(primero.WaitForExit(120000), t.Log)
        Dim desde As Integer = t.Log.IndexOf("Se procedera a ejecutar reparador.")
        Assert.That(desde, [Is].GreaterThan(0), t.Log)
        Assert.IsTrue(t.Esperar("Mensaje Display", 120, desde), t.Log)
        Assert.AreEqual(4, Consultar(t.Base, "SELECT * FROM MX01_PERSONAL").Rows.Count)
    End Sub
End Class
