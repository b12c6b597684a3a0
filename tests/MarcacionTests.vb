Imports NUnit.Framework

''' <summary>Jobs 3 to 6: identify and mark from the tray icon, each on a terminal of its own.</summary>
<TestFixture>
Public Class MarcacionTests
    Private t As Terminal

    <SetUp>
    Public Sub Iniciar()
        t = New Terminal()
        t.Iniciar("FennoFen.exe")
        Assert.IsTrue(t.Esperar("Mensaje Display"), t.Log)
    End Sub

    <TearDown>
    Public Sub Detener()
        t.Detener()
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

    <Test, Order(2)>
    Public Sub Entrada_DentroDeLaVentana_SeRegistraYSubeAlServidor()
        Turno(t, 1, -1, 180, 240, 480)
        StringAssert.Contains("entrada al Turno", MarcarYLeer("111111111"))
        Dim fila As DataRow = Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)
        Assert.IsFalse(IsDBNull(fila("MX13_FH1")))
        Assert.AreEqual(101, CInt(fila("MX05_ID")))
        ' The mark goes up at once: a server id is reserved and the row is stored there.
        Dim limite As Date = Now.AddSeconds(20)
        While IsDBNull(Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)) AndAlso Now < limite
            Threading.Thread.Sleep(500)
        End While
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
End Class
