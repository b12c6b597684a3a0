Imports System.IO
Imports NUnit.Framework

<TestFixture>
Public Class ProcesosTests
    ''' <summary>Jobs 12 and 13: the periodic process (MX18 P7 = 300 s, the shortest interval the code
    ''' takes) uploads the log and purges when the server asks, reports the version, downloads the
    ''' version the server publishes and shows the notice; its link runs the package's installer and FennoFen exits.</summary>
    <Test>
    Public Sub Periodico_DescargaVersionYElAvisoLaInstala()
        Dim t As New Terminal()
        Try
            Ejecutar(t.Base, "UPDATE MX18_CONFIGURACION SET MX18_P7=300")
            Servidor.EjecutarEnServidor("UPDATE SRV_CONFIG SET VALOR='1.3.4' WHERE CLAVE='VERSION'")
            Servidor.EjecutarEnServidor("UPDATE SRV_PUNTO SET LOGARCHIVO=1, BORRAREGISTROS=1, VERSION=NULL WHERE MX05_ID=101")
            ' The version is known from an earlier cycle (the config is read before the download), its package not yet here.
            Dim config As String = Path.Combine(t.Carpeta, "Config", "ConfXML.xml")
            File.WriteAllText(config, Text.RegularExpressions.Regex.Replace(File.ReadAllText(config), "<NEWVERSION>.*</NEWVERSION>", "<NEWVERSION>1.3.4</NEWVERSION>"))
            Dim fennoFen As Process = t.IniciarFennoFen()
            Assert.IsTrue(t.Esperar("Se descargó correctamente la versión del Servidor1.3.4", 420), t.Log)

            Assert.IsTrue(File.Exists(Path.Combine(t.Carpeta, "Update", "1.3.4", "SetupBioSign.bio")))
            Assert.AreEqual(0L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT LOGARCHIVO + BORRAREGISTROS FROM SRV_PUNTO WHERE MX05_ID=101")))
            Assert.AreEqual(1L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM SRV_LOGARCHIVO WHERE MX05_ID=101")))
            Assert.AreEqual("1.3.3", Servidor.ConsultarServidor("SELECT VERSION FROM SRV_PUNTO WHERE MX05_ID=101"))

            ' The notice's link, in the notice at the bottom right.
            Dim aviso As String = ""
            Hasta(Function()
                      aviso = Xdotool("search --onlyvisible --name ""^Actualizador$""").Split(CChar(vbLf))(0)
                      Return aviso <> ""
                  End Function)
            Clic(aviso, 152, 72, 92)
            Dim registro As String = Path.Combine(t.Carpeta, "Update", "1.3.4", "InstallClienteBioSign.log")
            Assert.IsTrue(Hasta(Function() File.Exists(registro), 60), t.Log)
            StringAssert.Contains("FennoFen 1.3.4", File.ReadAllText(registro))
            Assert.IsTrue(fennoFen.WaitForExit(30000), t.Log)
        Finally
            Servidor.EjecutarEnServidor("UPDATE SRV_CONFIG SET VALOR='1.3.3' WHERE CLAVE='VERSION'")
            t.Detener()
        End Try
    End Sub

    ''' <summary>The periodic process's instance check: another instance registered on the server
    ''' (a second terminal started as this point) ends this one, after telling the server.</summary>
    <Test>
    Public Sub Periodico_OtraInstanciaEnElServidor_Termina()
        Dim t As New Terminal()
        Try
            Ejecutar(t.Base, "UPDATE MX18_CONFIGURACION SET MX18_P7=300")
            Dim fennoFen As Process = t.IniciarFennoFen()
            Servidor.EjecutarEnServidor("UPDATE SRV_PUNTO SET INSTANCIA=1 WHERE MX05_ID=101")
            Assert.IsTrue(fennoFen.WaitForExit(420000), t.Log)
            StringAssert.Contains("Se cerrara la aplicacion por no coincidir la instancia", t.Log)
            Assert.That(Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM SRV_IDENTIFICA WHERE NOMBRE='CIERRE INSTANCIA'")), [Is].GreaterThan(0))
        Finally
            t.Detener()
        End Try
    End Sub
End Class
