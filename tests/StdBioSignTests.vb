Imports System.IO
Imports NUnit.Framework
Imports MxStdBioSign

<TestFixture>
Public Class StdBioSignTests

    <Test>
    Public Sub ConfXML_LeeClavesYGrabaValores()
        ' The host "h" is expected as the fourth entry of `HttpColeccion`, at index 3.
        Dim ruta As String = NuevaConfig(host:="h")
        Dim conf As New MxCL_ConfXML(ruta)
        Assert.AreEqual(101, conf.IDPunto)
        Assert.AreEqual(1, conf.IDCliente)
        Assert.AreEqual(0, conf.SoloVerifica)
        Assert.AreEqual(4, conf.HttpColeccion.Count)
        Assert.AreEqual("h", conf.HttpColeccion(3))

        ' After writing, the file is expected to be read-only, which is why its attributes are
        ' reset before deleting it.
        conf.GrabaValoresXML(ruta, "NEWVERSION", "2.5")
        Assert.AreEqual("2.5", conf.ExtraerValoresXML(ruta, "NEWVERSION"))
        Assert.IsTrue((File.GetAttributes(ruta) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly)
        ' A key missing from the file gives Nothing, not an empty string.
        Assert.IsNull(conf.ExtraerValoresXML(ruta, "NOEXISTE"))
        File.SetAttributes(ruta, FileAttributes.Normal)
        File.Delete(ruta)
    End Sub

    ''' <summary>
    ''' Rewrites the zip's single `DataSet.xml` entry with CRLF line ends; replacing CRLF by LF
    ''' first keeps existing CRLFs from becoming CR CR LF.
    ''' </summary>
    Private Function ConFinDeLineaCRLF(zip As Byte()) As Byte()
        Dim entrada As New ICSharpCode.SharpZipLib.Zip.ZipInputStream(New MemoryStream(zip))
        Assert.AreEqual("DataSet.xml", entrada.GetNextEntry().Name)
        Dim texto As String = New StreamReader(entrada).ReadToEnd().Replace(vbCrLf, vbLf).Replace(vbLf, vbCrLf)
        Dim salida As New MemoryStream
        Dim zs As New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(salida)
        zs.PutNextEntry(New ICSharpCode.SharpZipLib.Zip.ZipEntry("DataSet.xml"))
        Dim datos As Byte() = Text.Encoding.UTF8.GetBytes(texto)
        zs.Write(datos, 0, datos.Length)
        ' `Finish` completes the zip without closing `salida`, so `ToArray` still works.
        zs.Finish()
        Return salida.ToArray()
    End Function

    <Test>
    Public Sub Compresion_IdaYVueltaConservaClavesYFechas()
        Dim ds As New DataSet("NewDataSet")
        Dim t As DataTable = ds.Tables.Add("MX01_PERSONAL")
        t.Columns.Add("MX01_ID", GetType(Integer))
        t.Columns.Add("MX01_NOMBRE", GetType(String))
        t.Columns.Add("MX01_FECHA", GetType(DateTime))
        ' `Rows.Find` below works only if the primary key survives the round trip.
        t.PrimaryKey = New DataColumn() {t.Columns(0)}
        Dim fecha As New DateTime(2026, 12, 15, 8, 30, 0, DateTimeKind.Local)
        t.Rows.Add(1, "Ana", fecha)
        t.Rows.Add(2, "Luis", fecha.AddDays(1))

        ' The server writes its DataSets with CRLF line ends; Mono's WriteXml writes LF.
        Dim ds2 As DataSet = MxCL_Compresion.DecompressDataSet(ConFinDeLineaCRLF(MxCL_Compresion.CompressDataSet(ds)))
        Dim t2 As DataTable = ds2.Tables("MX01_PERSONAL")
        Assert.AreEqual(2, t2.Rows.Count)
        Assert.AreEqual("MX01_ID", t2.PrimaryKey(0).ColumnName)
        Assert.AreEqual("Luis", t2.Rows.Find(2)("MX01_NOMBRE"))
        ' The date must come back with the same value after compression, decompression and the
        ' CRLF rewrite.
        Assert.AreEqual(fecha, CDate(t2.Rows.Find(1)("MX01_FECHA")))
    End Sub

    <Test>
    Public Sub ZonaHoraria_AjustaDesfaseAlLocal()
        Dim local As New DateTime(2026, 6, 1, 12, 0, 0)
        Dim desfase As TimeSpan = TimeZoneInfo.Local.GetUtcOffset(local)
        ' The input carries a +05:00 offset; the result must keep the clock time and carry the
        ' machine's own offset for that date, formatted with a sign and two digits, for example
        ' -03.
        Dim xml As String = "<Date>2026-06-01T12:00:00.0000000+05:00</Date>"
        Dim ajustado As String = MxCl_ZonaHoraria.AjustarValoresFechaHora(xml)
        Assert.IsTrue(ajustado.StartsWith("<Date>2026-06-01T12:00:00.0000000" & desfase.Hours.ToString("+0#;-0#;-0#")), ajustado)
        ' An empty input comes back empty.
        Assert.AreEqual("", MxCl_ZonaHoraria.AjustarValoresFechaHora(""))
    End Sub

    <Test>
    Public Sub ValidaRut_DigitoVerificador()
        Dim v As New MxCl_Validar("1", "x")
        ' The cases follow the modulo-11 rule: 11111111 gives a digit sum of 32, 32 mod 11 = 10,
        ' 11 - 10 = 1; 10000013 gives 12, so 11 - 1 = 10, written k (lowercase is accepted);
        ' 10000004 gives 11, so 11 - 0 = 11, written 0.
        Assert.IsTrue(v.Valida_Rut("11111111", "1"))
        Assert.IsFalse(v.Valida_Rut("11111111", "2"))
        Assert.IsTrue(v.Valida_Rut("10000013", "k"))
        Assert.IsTrue(v.Valida_Rut("10000004", "0"))
    End Sub
End Class

<TestFixture>
Public Class OleDbJetTests
    <Test>
    Public Sub LeeFechaServer_GetDateDelMotor()
        Dim archivo As String = NuevaBase()
        Using cn As New System.Data.OleDb.OleDbConnection(CadenaJet(archivo))
            cn.Open()
            ' `Lee_FechaServer` takes the date from the Jet engine through the open connection, so
            ' it should be within a minute of the local clock.
            Dim fecha As DateTime = New MxCL_ConfXML(NuevaConfig()).Lee_FechaServer(cn)
            Assert.That(fecha, [Is].EqualTo(DateTime.Now).Within(TimeSpan.FromMinutes(1)))
        End Using
    End Sub

    <Test>
    Public Sub CompactDatabase_CopiaConClaveNueva_LaClaveErradaNoAbre()
        Dim origen As String = NuevaBase()
        Ejecutar(origen, "INSERT INTO MX04_TURNO (MX04_ID, MX04_NOMBRE) VALUES (?, ?)", 1, "DIURNO")
        Dim destino As String = origen & ".nueva"
        ' Compacts into a new file that is protected by the password "clave".
        Call New JRO.JetEngineClass().CompactDatabase(CadenaJet(origen), CadenaJet(destino, "clave"))
        Using cn As New System.Data.OleDb.OleDbConnection(CadenaJet(destino, "otra"))
            ' Opening the copy with the wrong password must fail.
            Assert.Catch(Sub() cn.Open())
        End Using
        ' Records the right password for the copy's path so `Consultar` can open it.
        Claves(destino) = "clave"
        Assert.AreEqual("DIURNO", Consultar(destino, "SELECT MX04_NOMBRE FROM MX04_TURNO").Rows(0)(0))
    End Sub
End Class
