Imports NUnit.Framework

''' <summary>Jobs 3 to 6: identify and mark from the tray icon, each on a terminal of its own.</summary>
<TestFixture>
Public Class MarcacionTests
    Inherits PruebaConTerminal

    <SetUp>
    Public Sub Iniciar()
        t.IniciarFennoFen()
    End Sub

    Private Function MarcarYLeer(ByVal rut As String, Optional ByVal clave As String = Nothing) As String
        Dim desde As Integer = t.Log.Length
        Marcar(t, rut, clave)
        Return Mensaje(t, desde)
    End Function

    ''' <summary>A person of this terminal only, with a shift at minutes from now.</summary>
    Private Sub Persona(ByVal id As Integer, ByVal rut As String, ByVal ParamArray minutos() As Integer)
        Ejecutar(t.Base, "DELETE FROM MX01_PERSONAL WHERE MX01_ID=?", id)
        Ejecutar(t.Base, "INSERT INTO MX01_PERSONAL (MX01_ID, MX00_IDCLIENTE, MX01_CODEMPLEADO, MX01_RUT, MX01_NOMBRE, MX01_APEPAT, MX06_ID, MX07_ID, MX09_ID, MX19_ID, MX11_ID, MX20_ID, MX01_SEXO, MX01_BLOQUEO, MX01_MARCACIONCLAVE) VALUES (?, 1, ?, ?, 'Prueba', 'Marca', 1, 10, 1, 1, 1, 1, 0, 0, 0)", id, "E" & id, rut)
        Turno(t, id, minutos)
    End Sub

    Private Sub MarcarConClaveDesdeElMenu()
        Menu(8)
        Dim v As String = Ventana("con Clave ::", 30)
        Clic(v, 304, 144, 67)
        Xdotool("type --delay 50 123456785")
        Clic(v, 304, 144, 103)
        Xdotool("type --delay 50 1234")
        Clic(v, 304, 92, 150)
    End Sub

    <Test, Order(2)>
    Public Sub Entrada_DentroDeLaVentana_SeRegistraYSubeAlServidor()
        Turno(t, 1, -1, 180, 240, 480)
        StringAssert.Contains("entrada al Turno", MarcarYLeer("111111111"))
        Dim fila As DataRow = Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)
        Assert.IsFalse(IsDBNull(fila("MX13_FH1")))
        Assert.AreEqual(101, CInt(fila("MX05_ID")))
        ' The mark goes up at once: a server id is reserved and the row is stored there.
        Hasta(Function() Not IsDBNull(Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)), 20)
        Dim idServidor As Object = Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)
        Assert.AreEqual(1L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM MX13_REG_EVENTO WHERE MX13_ID=" & idServidor.ToString() & " AND MX01_ID=1")))
    End Sub

    <Test, Order(1)>
    Public Sub Bloqueado_SeRegistraComoFallido()
        Turno(t, 4, -1, 180, 240, 480)
        MarcarYLeer("100000040")
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX12_EVNT_FALLIDO").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=4").Rows.Count)
    End Sub

    <Test, Order(6)>
    Public Sub SinTurno_ConP4EnNO_SeRegistraComoNoAsignado()
        Persona(63, "100000024")
        MarcarYLeer("100000024")
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX21_EVNT_NOASIGN WHERE MX01_ID=63").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=63").Rows.Count)
    End Sub

    <Test, Order(5)>
    Public Sub MarcaConClave_ClaveErradaSeRechazaYLaCorrectaMarca()
        Turno(t, 2, -1, 180, 240, 480)
        Dim desde As Integer = t.Log.Length
        Marcar(t, "123456785", "9999")
        Threading.Thread.Sleep(3000)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows.Count)
        Escribir(Ventana("Validacion de Rut"), 120, 101, "1234", "Return")
        StringAssert.Contains("entrada al Turno", Mensaje(t, desde))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows.Count)
    End Sub

    <Test, Order(3)>
    Public Sub FueraDeLasVentanas_LaTecla1RegistraLaEntrada()
        Persona(65, "100000059", -540, -300, -240, -10)
        Dim desde As Integer = t.Log.Length
        Marcar(t, "100000059")
        Threading.Thread.Sleep(3000)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=65").Rows.Count)
        Xdotool("mousemove --window " & Ventana("Display de Marcacion") & " 300 100")
        Xdotool("key 1")
        StringAssert.Contains("entrada al Turno", Mensaje(t, desde))
        Assert.IsFalse(IsDBNull(Consultar(t.Base, "SELECT MX13_FH1 FROM MX13_REG_EVENTO WHERE MX01_ID=65").Rows(0)(0)))
    End Sub

    <Test, Order(7)>
    Public Sub SoloVerifica_RegistraSinAsignarTurno()
        Persona(64, "100000032", -1, 180, 240, 480)
        Dim conf As String = IO.Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
        Dim x As New MxStdBioSign.MxCL_ConfXML(conf)
        x.GrabaValoresXML(conf, "SOLOVERIFICA", "1")
        Try
            MarcarYLeer("100000032")
        Finally
            x.GrabaValoresXML(conf, "SOLOVERIFICA", "0")
        End Try
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX21_EVNT_NOASIGN WHERE MX01_ID=64").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=64").Rows.Count)
    End Sub

    ''' <summary>The identity component refuses a RUT whose check digit is wrong: nothing is marked.</summary>
    <Test, Order(4)>
    Public Sub Identidad_DigitoVerificadorErrado_NoMarca()
        Persona(50, "222222221", -1, 180, 240, 480)
        Marcar(t, "222222221")
        Threading.Thread.Sleep(4000)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=50").Rows.Count)
        Xdotool("mousemove --window " & Ventana("Validacion de Rut") & " 250 150 click 1")
    End Sub

    ''' <summary>The day's last mark: an open record with entry and lunch marks gets its exit, is
    ''' closed and its minutes are computed (calculos_Registros): 8 hours less the hour's lunch.</summary>
    <Test, Order(8)>
    Public Sub Salida_CierraElRegistroConSusMinutos()
        Persona(66, "100000067", -480, -240, -180, 0)
        Dim e As Date = Now.AddMinutes(-480), sc As Date = Now.AddMinutes(-240), ec As Date = Now.AddMinutes(-180)
        Ejecutar(t.Base, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX04_IDTURNO, MX07_IDSUCURSAL, MX06_IDEMPRESA, MX10_ASIGTURNO, MX01_ID, MX13_FH1, MX13_FH2, MX13_FH3, MX13_FH1_REAL, MX13_FH2_REAL, MX13_FH3_REAL, MX13_FH1_TURNO, MX13_FH2_TURNO, MX13_FH3_TURNO, MX13_FH4_TURNO, MX13_REGCERRADO, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, 10, 1, 9066, 66, ?, ?, ?, ?, ?, ?, ?, ?, ?, ?, 0, 101, ?)",
                 e, sc, ec, e, sc, ec, e, sc, ec, Now, Now)
        StringAssert.Contains("su Salida", MarcarYLeer("100000067"))
        Dim fila As DataRow = Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=66").Rows(0)
        Assert.IsFalse(IsDBNull(fila("MX13_FH4")))
        Assert.AreNotEqual(0, CInt(fila("MX13_REGCERRADO")))
        Assert.That(CInt(fila("MX13_MIN_TRABAJADOS")), [Is].InRange(415, 425))
    End Sub

    ''' <summary>Presence staff get the whole day in one row.</summary>
    <Test, Order(9)>
    Public Sub Presencia_RegistraElDiaCompleto()
        Turno(t, 3, -1, 180, 240, 480)
        StringAssert.Contains("Registrado correctamente", MarcarYLeer("10000013K"))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=3").Rows.Count)
    End Sub

    ''' <summary>A justified absence today: the mark is refused and kept as failed.</summary>
    <Test, Order(10)>
    Public Sub AusenciaJustificada_SeRegistraComoFallido()
        Turno(t, 1, -1, 180, 240, 480)
        Ejecutar(t.Base, "INSERT INTO MX22_JUSTIFICACION (MX22_ID, MX00_IDCLIENTE, MX14_ID, MX01_ID, MX22_FECHA1, MX22_FECHA2, MX22_OBS) VALUES (1, 1, 1, 1, ?, ?, 'Vacaciones')", Today.AddDays(-1), Today.AddDays(1))
        StringAssert.Contains("ausencia", MarcarYLeer("111111111"))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX12_EVNT_FALLIDO").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows.Count)
    End Sub

    ''' <summary>The repeat-mark guard: the same person again within the lapse is refused.</summary>
    <Test, Order(11)>
    Public Sub MarcaRepetida_SeRechaza()
        Turno(t, 1, -1, 180, 240, 480)
        StringAssert.Contains("entrada al Turno", MarcarYLeer("111111111"))
        StringAssert.Contains("2 marcaciones tan seguidas", MarcarYLeer("111111111"))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows.Count)
    End Sub

    ''' <summary>An unknown RUT is refused in the RUT window: nothing is recorded.</summary>
    <Test, Order(12)>
    Public Sub RutDesconocido_SeRechaza()
        Marcar(t, "100000075")
        Ventana("Persona no reconocida en la base BioSign", 20)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO").Rows.Count)
    End Sub

    ''' <summary>Job 4: outside the windows, with no button pressed, the automatic mark comes after 85 s.</summary>
    <Test, Order(13)>
    Public Sub FueraDeLasVentanas_SinTecla_MarcaSolaA85Segundos()
        Persona(67, "100000083", -540, -300, -240, -10)
        Dim desde As Integer = t.Log.Length
        Marcar(t, "100000083")
        Threading.Thread.Sleep(60000)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=67").Rows.Count)
        StringAssert.Contains("entrada al Turno", Mensaje(t, desde, 60))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=67").Rows.Count)
        ' The automatic mark goes up at once, as the button's does.
        Assert.IsTrue(Hasta(Function() Not IsDBNull(Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=67").Rows(0)(0)), 20))
    End Sub

    ''' <summary>Job 5: key marking from the menu, in MxFr_MarcacionClave.</summary>
    <Test, Order(14)>
    Public Sub MarcacionConClave_DesdeElMenu()
        Turno(t, 2, -1, 180, 240, 480)
        Dim desde As Integer = t.Log.Length
        MarcarConClaveDesdeElMenu()
        StringAssert.Contains("entrada al Turno", Mensaje(t, desde))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows.Count)
    End Sub

    ''' <summary>Luis, with his entry and a shift whose windows are all away from now, marks as the
    ''' given way; key 2 on his display records his lunch out, here and on the server.</summary>
    Private Sub LaTecla2RegistraLaSalidaAColacion(ByVal marcarLuis As Action)
        EntradaConBotones(2)
        marcarLuis()
        Dim desde As Integer = t.Log.Length
        Threading.Thread.Sleep(3000)
        Xdotool("mousemove --window " & Ventana("Display de Marcacion") & " 300 100")
        Xdotool("key 2")
        StringAssert.Contains("Salida a Colación", Mensaje(t, desde))
        Assert.IsFalse(IsDBNull(Consultar(t.Base, "SELECT MX13_FH2 FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows(0)(0)))
        Assert.IsTrue(Hasta(Function() Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM MX13_REG_EVENTO WHERE MX01_ID=2 AND MX13_FH2 IS NOT NULL")) = 1, 20))
    End Sub

    ''' <summary>The person's entry, and a shift whose windows are all away from now: the next mark needs a button.</summary>
    Private Sub EntradaConBotones(ByVal id As Integer)
        Turno(t, id, -600, 200, 300, 600)
        Ejecutar(t.Base, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX04_IDTURNO, MX07_IDSUCURSAL, MX06_IDEMPRESA, MX10_ASIGTURNO, MX01_ID, MX13_FH1, MX13_FH1_REAL, MX13_FH1_TURNO, MX13_FH2_TURNO, MX13_FH3_TURNO, MX13_FH4_TURNO, MX13_REGCERRADO, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, 10, 1, ?, ?, ?, ?, ?, ?, ?, ?, 0, 101, ?)",
                 9000 + id, id, Now.AddMinutes(-600), Now.AddMinutes(-600), Now.AddMinutes(-600), Now.AddMinutes(200), Now.AddMinutes(300), Now.AddMinutes(600), Now)
    End Sub

    ''' <summary>Key marking for a mark that needs a button: Luis's buttons stay up for the key
    ''' mode's 8 s, and key 2 records his lunch out.</summary>
    <Test, Order(17)>
    Public Sub MarcacionConClave_LaTecla2RegistraLaSalidaAColacion()
        LaTecla2RegistraLaSalidaAColacion(AddressOf MarcarConClaveDesdeElMenu)
    End Sub

    ''' <summary>"Acerca de" closed with a key, as its box has it: the display takes keys again, and
    ''' key 2 records Luis's lunch out.</summary>
    <Test, Order(18)>
    Public Sub AcercaDe_CerradoConUnaTecla_LaTecla2RegistraLaSalidaAColacion()
        Menu(6)
        Xdotool("mousemove --window " & Ventana("Acerca De", 30) & " 300 100")
        Threading.Thread.Sleep(1000)
        Xdotool("key a")
        LaTecla2RegistraLaSalidaAColacion(Sub() Marcar(t, "123456785", "1234"))
    End Sub

    ''' <summary>Ana marks her lunch out by a mouse click on its button, which keeps the focus: the
    ''' next person's key 2 still reaches the display.</summary>
    <Test, Order(19)>
    Public Sub TrasUnaMarcaConClic_LaTecla2RegistraLaSalidaAColacion()
        EntradaConBotones(1)
        LaTecla2RegistraLaSalidaAColacion(Sub()
                                              Marcar(t, "111111111")
                                              Threading.Thread.Sleep(3000)
                                              Clic(Ventana("Display de Marcacion"), 800, 309, 381)
                                              Assert.IsTrue(Hasta(Function() Not IsDBNull(Consultar(t.Base, "SELECT MX13_FH2 FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)), 10))
                                              Marcar(t, "123456785", "1234")
                                          End Sub)
    End Sub

    ''' <summary>A slot already filled: an entry marked earlier, and an entry again in its window, is
    ''' refused and kept as failed.</summary>
    <Test, Order(15)>
    Public Sub EntradaYaMarcada_SeRegistraComoFallido()
        Persona(68, "100000091", -1, 180, 240, 480)
        Ejecutar(t.Base, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX04_IDTURNO, MX07_IDSUCURSAL, MX06_IDEMPRESA, MX10_ASIGTURNO, MX01_ID, MX13_FH1, MX13_FH1_REAL, MX13_FH1_TURNO, MX13_FH2_TURNO, MX13_FH3_TURNO, MX13_FH4_TURNO, MX13_REGCERRADO, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, 10, 1, 9068, 68, ?, ?, ?, ?, ?, ?, 0, 101, ?)",
                 Now.AddMinutes(-5), Now.AddMinutes(-5), Now.AddMinutes(-1), Now.AddMinutes(180), Now.AddMinutes(240), Now.AddMinutes(480), Now)
        StringAssert.Contains("2 marcaciones tan seguidas", MarcarYLeer("100000091"))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX12_EVNT_FALLIDO").Rows.Count)
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=68").Rows.Count)
    End Sub

    <Test, Order(20)>
    Public Sub SalidaAColacion_DosMinutosTrasLaEntrada_SeRechaza()
        SalidaAColacionTrasLaEntrada_SeRechaza(t)
    End Sub

    ''' <summary>A day at one running terminal: every use of its tray icon (marks of several people, a
    ''' wrong RUT, a key, a blocked person, verification from the menu): each of eight uses opens its window.</summary>
    <Test, Order(16)>
    Public Sub UnDiaDeUso_CadaUsoDeLaBandejaAbreSuVentana()
        For Each id As Integer In {1, 2, 3, 4}
            Turno(t, id, -1, 180, 240, 480)
        Next
        StringAssert.Contains("entrada al Turno", MarcarYLeer("111111111"))
        Marcar(t, "100000075")
        Ventana("Persona no reconocida en la base BioSign", 20)
        Xdotool("mousemove --window " & Ventana("Validacion de Rut") & " 212 150 click 1")
        StringAssert.Contains("entrada al Turno", MarcarYLeer("123456785", "1234"))
        MarcarYLeer("100000040")
        StringAssert.Contains("Registrado correctamente", MarcarYLeer("10000013K"))
        Menu(4)
        Clic(Ventana("Verificador de Identidad", 30), 352, 220, 150)
        StringAssert.Contains("tan seguidas", MarcarYLeer("111111111"))
        StringAssert.Contains("tan seguidas", MarcarYLeer("123456785", "1234"))
        Assert.AreEqual(3, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO").Rows.Count)
    End Sub
End Class
