Imports System.IO
Imports NUnit.Framework

''' <summary>A terminal as a user runs it: the built programs in an app folder of their own, with a
''' config pointing at the server replacement and a client database, started under Mono.</summary>
Public Class Terminal
    Public ReadOnly Carpeta As String = Path.Combine(Path.GetTempPath(), "biosign_app_" & Guid.NewGuid.ToString("N"))
    Public ReadOnly Property Base As String
        Get
            Return Path.Combine(Carpeta, "BD", "MxBiox_Cliente.mdb")
        End Get
    End Property
    Public ReadOnly Property Log As String
        Get
            Dim f As String = Path.Combine(Carpeta, "Log", "Log.txt")
            Return If(File.Exists(f), File.ReadAllText(f), "")
        End Get
    End Property
    Private ReadOnly Procesos As New List(Of Process)

    ''' <summary>The terminal's database password, as FennoFen opens it.</summary>
    Public Const ClaveBD As String = "<DB_PASSWORD>"

    Public Sub New(Optional ByVal conBase As Boolean = True)
        Dim app As String = Path.Combine(RaizRepositorio, "app")
        Directory.CreateDirectory(Path.Combine(Carpeta, "BD"))
        For Each f As String In Directory.GetFiles(app)
            File.Copy(f, Path.Combine(Carpeta, Path.GetFileName(f)))
        Next
        NuevaConfig(Path.Combine(Carpeta, "Config"))
        If conBase Then
            ' A client database carrying the terminal's password, through Jet's compaction.
            Dim nueva As String = NuevaBase()
            Call New JRO.JetEngineClass().CompactDatabase(CadenaJet(nueva), CadenaJet(Base, ClaveBD))
            Claves(Base) = ClaveBD
        End If
    End Sub

    Public Function Iniciar(ByVal programa As String, Optional ByVal argumentos As String = "") As Process
        Dim psi As New ProcessStartInfo("mono", programa & " " & argumentos) With {.UseShellExecute = False, .WorkingDirectory = Carpeta}
        psi.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim p As Process = Process.Start(psi)
        Procesos.Add(p)
        Return p
    End Function

    ''' <summary>Waits until the log holds the text.</summary>
    Public Function Esperar(ByVal texto As String, Optional ByVal segundos As Integer = 90) As Boolean
        Dim limite As Date = Now.AddSeconds(segundos)
        While Now < limite
            If Log.Contains(texto) Then Return True
            Threading.Thread.Sleep(500)
        End While
        Return False
    End Function

    Public Sub Detener()
        For Each p As Process In Procesos
            If Not p.HasExited Then p.Kill()
        Next
        For Each p As Process In Process.GetProcessesByName("FennoFen")
            Try
                If p.StartInfo.WorkingDirectory = "" Then p.Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class

''' <summary>What a user does on the screen: xdotool on the test's X display.</summary>
Public Module Pantalla
    Public Function Xdotool(ByVal argumentos As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xdotool", argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim salida As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return salida.Trim()
    End Function

    ''' <summary>The id of the first window with that title, waiting for it to appear.</summary>
    Public Function Ventana(ByVal titulo As String, Optional ByVal segundos As Integer = 60) As String
        Dim limite As Date = Now.AddSeconds(segundos)
        While Now < limite
            Dim id As String = Xdotool("search --name """ & titulo & """").Split(CChar(vbLf))(0)
            If id <> "" Then Return id
            Threading.Thread.Sleep(500)
        End While
        Throw New Exception("No window " & titulo)
    End Function

    ''' <summary>Clicks at a point of a window, then types the text and presses the keys.</summary>
    Public Sub Escribir(ByVal ventana As String, ByVal x As Integer, ByVal y As Integer, ByVal texto As String, ParamArray teclas() As String)
        Xdotool("mousemove --window " & ventana & " " & x & " " & y)
        Threading.Thread.Sleep(300)
        Xdotool("click 1")
        Threading.Thread.Sleep(300)
        Xdotool("key End BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace BackSpace")
        If texto <> "" Then Xdotool("type --delay 50 """ & texto & """")
        For Each t As String In teclas
            Xdotool("key " & t)
        Next
        Threading.Thread.Sleep(500)
    End Sub
End Module
