Imports NUnit.Framework

''' <summary>Jobs 3 to 6: identify and mark from the tray icon, on one running terminal.</summary>
<TestFixture>
Public Class MarcacionTests
    Private t As Terminal

    <OneTimeSetUp>
    Public Sub Iniciar()
        t = New Terminal()
        t.Iniciar("FennoFen.exe")
        Assert.IsTrue(t.Esperar("Mensaje Display"), t.Log)
    End Sub

    <OneTimeTearDown>
    Public Sub Detener()
        t.Detener()
    End Sub

    Private Function MarcarYLeer(ByVal rut As String, Optional ByVal clave As String = Nothing) As String
        Dim desde As Integer = t.Log.Length
        ' Two marks of one person within 10 s are refused; the tests leave that gap.
        Threading.Thread.Sleep(11000)
        Marcar(t, rut, clave)
        Return Mensaje(t, desde)
    End Function

    <Test>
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

    <Test>
    Public Sub Repeticion_DosMarcasSeguidas_LaSegundaNoSeRegistra()
        Turno(t, 1, -1, 180, 240, 480)
        StringAssert.Contains("entrada al Turno", MarcarYLeer("111111111"))
        Dim desde As Integer = t.Log.Length
        Marcar(t, "111111111")
        StringAssert.Contains("Ud. ya marco", Mensaje(t, desde))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows.Count)
    End Sub

    <Test>
    Public Sub Bloqueado_SeRegistraComoFallido()
        Turno(t, 4, -1, 180, 240, 480)
        MarcarYLeer("100000040")
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX12_EVNT_FALLIDO").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=4").Rows.Count)
    End Sub

    <Test>
    Public Sub SinTurno_ConP4EnNO_SeRegistraComoNoAsignado()
        Turno(t, 1)
        MarcarYLeer("111111111")
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX21_EVNT_NOASIGN WHERE MX01_ID=1").Rows.Count)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows.Count)
    End Sub

    <Test>
    Public Sub MarcaConClave_ClaveErradaSeRechazaYLaCorrectaMarca()
        Turno(t, 2, -1, 180, 240, 480)
        Dim desde As Integer = t.Log.Length
        Threading.Thread.Sleep(11000)
        Marcar(t, "123456785", "9999")
        Threading.Thread.Sleep(3000)
        Assert.AreEqual(0, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows.Count)
        Escribir(Ventana("Validacion de Rut"), 120, 101, "1234", "Return")
        StringAssert.Contains("entrada al Turno", Mensaje(t, desde))
        Assert.AreEqual(1, Consultar(t.Base, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows.Count)
    End Sub
End Class
