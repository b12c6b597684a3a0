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
