Imports System.IO
Imports System.Windows.Forms
Imports NUnit.Framework

<TestFixture>
Public Class ReparadorTests
    ''' <summary>Jobs 2 and 18: a new terminal asks for its point; an unknown one is refused, a known
    ''' one is written with its client and backups, MxReparador SILENCIO fetches the database and
    ''' starts the terminal again, which shows its display.</summary>
    <Test>
    Public Sub RegistroDePunto_ReparadorTraeLaBaseYReiniciaLaTerminal()
        ' `conBase:=False` starts the terminal with no database, so startup has to register the
        ' point and fetch the database before the display can appear.
        Dim t As New Terminal(conBase:=False)
        Try
            Dim conf As String = Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
            Dim xConf As New MxStdBioSign.MxCL_ConfXML(conf)
            ' With `IDPUNTO` and `IDCLIENTE` blank, FennoFen treats the terminal as unregistered
            ' and opens the "Inicio del Sistema" prompt that the next lines type into.
            xConf.GrabaValoresXML(conf, "IDPUNTO", "")
            xConf.GrabaValoresXML(conf, "IDCLIENTE", "")
            t.Iniciar("FennoFen.exe")
            Dim v As String = Ventana("Inicio del Sistema")
            Escribir(v, 180, 48, "999", "Return")
            Threading.Thread.Sleep(2000)
            ' The unknown point 999 must leave `IDPUNTO` blank; the two-second sleep before this
            ' gives the refusal time to finish.
            Assert.AreEqual("", xConf.ExtraerValoresXML(conf, "IDPUNTO"))

            Escribir(v, 180, 48, "101", "Return")
            ' "Mensaje Display" is logged only after MxReparador has fetched the database and
            ' restarted the terminal, so the wait covers download and restart together.
            Assert.IsTrue(t.Esperar("Mensaje Display", 120), t.Log)
            Assert.AreEqual("101", xConf.ExtraerValoresXML(conf, "IDPUNTO"))
            Assert.AreEqual("1", xConf.ExtraerValoresXML(conf, "IDCLIENTE"))
            Assert.IsTrue(File.Exists(Path.Combine(t.Carpeta, "CfgBck.mx")))
            Assert.IsTrue(File.Exists(Path.Combine(t.Carpeta, "BD", "campfix.mx")))
            ' The fetched database is protected by `Terminal.ClaveBD`; recording it under the
            ' file's path lets `Consultar` open that file.
            Claves(t.Base) = Terminal.ClaveBD
            Assert.AreEqual(4, Consultar(t.Base, "SELECT * FROM MX01_PERSONAL").Rows.Count)
            Assert.IsNotNull(Servidor.ConsultarServidor("SELECT FECHACONFIRMACION FROM SRV_PUNTO WHERE MX05_ID=101"))
        Finally
            ' Detener sits in Finally so it runs even when an assertion above fails.
            t.Detener()
        End Try
    End Sub

    ''' <summary>The CRC check of the downloaded database: right for the server's file, wrong once a byte changes.</summary>
    <Test>
    Public Sub DescargaDeLaBase_CrcCorrectoYErrado()
        ' A folder named from a new GUID keeps each run's zip and extracted database apart from
        ' earlier runs.
        Dim carpeta As String = Path.Combine(Path.GetTempPath(), "biosign_dl_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(carpeta)
        Dim descarga As New MxReparador.MxCl_Descarga()
        ' The CRC returned here is the server's value for the point's database; it is compared
        ' below with the file extracted from the downloaded zip.
        Dim crc As String = descarga.Genera_ArchivoBaseServer("101", "SERVICE_KEY_PLACEHOLDER", "1", "http://" & Servidor.Host & "/Webservice/MXWs_RestauradorBaseCliente.asmx")
        Dim zip As String = Path.Combine(carpeta, "MxBiox_Cliente.zip")
        Assert.IsTrue(descarga.Descarga_ArchivoBaseServer("101", "SERVICE_KEY_PLACEHOLDER", "1", zip, "http://" & Servidor.Host & "/DescargasClientesAU/101/MxBiox_Cliente.zip", New ProgressBar()))
        Call New ICSharpCode.SharpZipLib.Zip.FastZip().ExtractZip(zip, carpeta, "")
        Dim mdb As String = Path.Combine(carpeta, "MxBiox_Cliente.mdb")
        Assert.IsTrue(MxReparador.MxFx_Funciones.Comparar_CRC32Archivo(crc, mdb))
        Dim bytes As Byte() = File.ReadAllBytes(mdb)
        ' Xor 1 flips the lowest bit of the last byte, and a CRC32 catches any single-bit change,
        ' so the comparison must now fail.
        bytes(bytes.Length - 1) = CByte(bytes(bytes.Length - 1) Xor 1)
        File.WriteAllBytes(mdb, bytes)
        Assert.IsFalse(MxReparador.MxFx_Funciones.Comparar_CRC32Archivo(crc, mdb))
        ' `Assert.Catch` passes on any exception type, so any failure of the call with the wrong
        ' key counts as a refusal.
        Assert.Catch(Sub() descarga.Genera_ArchivoBaseServer("101", "otra", "1", "http://" & Servidor.Host & "/Webservice/MXWs_RestauradorBaseCliente.asmx"), "a wrong key is refused")
    End Sub
End Class
