Imports NUnit.Framework

''' <summary>Job 3 on MxFr_Display2, the display of screens narrower than 1024 px: a screen of
''' 800x600 (an Xvfb of its own, with its tray) for this test.</summary>
<TestFixture>
Public Class Display2Tests
    <Test>
    Public Sub Entrada_EnPantallaAngosta_SeRegistraYSube()
        Dim anterior As String = Environment.GetEnvironmentVariable("DISPLAY")
        Dim pantalla As String = ":" & (60 + New Random().Next(30))
        Dim xvfb As Process = Process.Start("Xvfb", pantalla & " -screen 0 800x600x24")
        Threading.Thread.Sleep(2000)
        Environment.SetEnvironmentVariable("DISPLAY", pantalla)
        Process.Start("sh", IO.Path.Combine(RaizRepositorio, ".ci", "bandeja.sh")).WaitForExit()
        Dim t As New Terminal()
        Try
            t.IniciarFennoFen()
            Turno(t, 1, -1, 180, 240, 480)
            Dim desde As Integer = t.Log.Length
            Marcar(t, "111111111")
            StringAssert.Contains("entrada al Turno", Mensaje(t, desde))
            Assert.IsTrue(Hasta(Function() Not IsDBNull(Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)), 20))
            SalidaAColacionTrasLaEntrada_SeRechaza(t)
            ' Outside her windows with no button pressed, the automatic entry goes up at once too.
            Turno(t, 1, -540, -300, -240, -10)
            desde = t.Log.Length
            Marcar(t, "111111111")
            StringAssert.Contains("entrada al Turno", Mensaje(t, desde, 120))
            Assert.IsTrue(Hasta(Function() Not IsDBNull(Consultar(t.Base, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO WHERE MX01_ID=1").Rows(0)(0)), 20))
        Finally
            t.Detener()
            xvfb.Kill()
            Environment.SetEnvironmentVariable("DISPLAY", anterior)
        End Try
    End Sub
End Class
