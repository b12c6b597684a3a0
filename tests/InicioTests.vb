Imports System.IO
Imports NUnit.Framework

<TestFixture>
Public Class InicioTests
    ''' <summary>Job 1: the terminal starts on an old database and a damaged config with the server
    ''' asking for a wipe; it restores the config, wipes, upgrades the schema, syncs and shows its display.</summary>
    <Test>
    Public Sub Inicio_RestauraConfigBorraActualizaEsquemaYMuestraDisplay()
        Dim t As New Terminal()
        Try
            ' An old database: shift names of 10, employee codes as numbers, no later columns, no MX22.
            Using cn As New System.Data.OleDb.OleDbConnection(CadenaJet(t.Base, Terminal.ClaveBD))
                cn.Open()
                For Each sql As String In {"DROP TABLE MX01_PERSONAL",
                        "CREATE TABLE MX01_PERSONAL (MX01_ID INTEGER PRIMARY KEY, MX00_IDCLIENTE INT, MX01_CODEMPLEADO INT, MX01_RUT TEXT(12), MX01_NOMBRE TEXT(50), MX01_APEPAT TEXT(50), MX01_APEMAT TEXT(50), MX06_ID INT, MX07_ID INT, MX09_ID INT, MX19_ID INT, MX11_ID INT, MX01_PASSWORD TEXT(50), MX01_BLOQUEO INT, FECHAELIMINACION DATETIME, FECHAACTUALIZACION DATETIME)",
                        "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX01_ID) VALUES (1, 99)"}
                    Call New System.Data.OleDb.OleDbCommand(sql, cn).ExecuteNonQuery()
                Next
            End Using
            Dim conf As String = Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
            File.Copy(conf, Path.Combine(t.Carpeta, "CfgBck.mx"))
            File.WriteAllText(conf, "<CONFIGURACION><HTTP1></HTTP1></CONFIGURACION>")
            Servidor.EjecutarEnServidor("UPDATE SRV_PUNTO SET BORRADOBD=1 WHERE MX05_ID=101")

            t.IniciarFennoFen()

            StringAssert.Contains("<HTTP1>" & Servidor.Host & "</HTTP1>", File.ReadAllText(conf))
            Assert.AreEqual(0L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT BORRADOBD FROM SRV_PUNTO WHERE MX05_ID=101")))
            Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=99").Rows.Count)
            Assert.AreEqual(4, Consultar(t.Base, "SELECT * FROM MX01_PERSONAL").Rows.Count)
            Dim personal As DataTable = Consultar(t.Base, "SELECT * FROM MX01_PERSONAL WHERE 1=2")
            For Each columna As String In {"MX01_PRESENCIA", "MX01_SOLOSUCURSAL", "MX01_MARCACIONCLAVE", "MX01_FHUSOHUELLA"}
                Assert.IsTrue(personal.Columns.Contains(columna), columna)
            Next
            Assert.AreEqual(GetType(String), personal.Columns("MX01_CODEMPLEADO").DataType)
            Assert.AreEqual(9, Consultar(t.Base, "SELECT * FROM MX22_JUSTIFICACION WHERE 1=2").Columns.Count)
            StringAssert.Contains("MX04_NOMBRE TEXT(14)", Consultar(t.Base, "SELECT sql FROM sqlite_master WHERE name='MX04_TURNO'").Rows(0)(0))
        Finally
            t.Detener()
        End Try
    End Sub

    ''' <summary>Job 1's single-instance check: a second start while one runs ends at once.</summary>
    <Test>
    Public Sub Inicio_SegundaCopiaTermina()
        Dim t As New Terminal()
        Try
            t.IniciarFennoFen()
            Assert.IsTrue(t.Iniciar("FennoFen.exe").WaitForExit(60000))
            StringAssert.Contains("No se pudo validar proceso unico", t.Log)
        Finally
            t.Detener()
        End Try
    End Sub

    ''' <summary>Job 17: RunAppBioSign -Run ends the running FennoFen and starts it again from its folder.</summary>
    <Test>
    Public Sub RunAppBioSign_ReiniciaFennoFen()
        Dim t As New Terminal()
        Try
            Dim primero As Process = t.IniciarFennoFen()
            Assert.IsTrue(t.Iniciar("RunAppBioSign.exe", "-Run").WaitForExit(60000))
            Assert.IsTrue(primero.WaitForExit(10000))
            Dim inicio As Integer = t.Log.Length
            Assert.IsTrue(t.Esperar("Mensaje Display", 90, inicio), t.Log)
            StringAssert.Contains("Se inicio la Aplicaci", t.Log.Substring(inicio))
            Assert.IsTrue(t.Iniciar("RunAppBioSign.exe").WaitForExit(30000))
        Finally
            t.Detener()
        End Try
    End Sub

    ''' <summary>Job 14: the restart time the server sets (DameFechaHoraReinicio, read at start-up):
    ''' when it comes, FennoFen starts RunAppBioSign -Run and ends, and FennoFen starts again.</summary>
    <Test>
    Public Sub Reinicio_ALaHoraDelServidor_VuelveAIniciar()
        Dim t As New Terminal()
        Servidor.EjecutarEnServidor("UPDATE SRV_PUNTO SET FHREINICIO=@p0 WHERE MX05_ID=101", Now.AddSeconds(50).ToString("yyyy-MM-dd HH:mm:ss"))
        Try
            Dim primero As Process = t.IniciarFennoFen()
            Assert.IsTrue(primero.WaitForExit(120000), t.Log)
            Dim reinicio As Integer = t.Log.IndexOf("Se Reinicio Remotamente la aplicaci")
            Assert.That(reinicio, [Is].GreaterThan(0), t.Log)
            Assert.IsTrue(t.Esperar("Mensaje Display", 90, reinicio), t.Log)
            StringAssert.Contains("Se inicio la Aplicaci", t.Log.Substring(reinicio))
        Finally
            Servidor.EjecutarEnServidor("UPDATE SRV_PUNTO SET FHREINICIO=NULL WHERE MX05_ID=101")
            t.Detener()
        End Try
    End Sub
End Class
