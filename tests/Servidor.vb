Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports NUnit.Framework

''' <summary>Starts the server replacement (stubs/Server) once for the tests, on a free port of
''' this machine, with its own data folder, and stops it at the end.</summary>
<SetUpFixture>
Public Class Servidor
    ''' <summary>
    ''' Chosen once in `Iniciar`; `Host`, and through it every URL the tests build, depends on it.
    ''' </summary>
    Public Shared Puerto As Integer
    ''' <summary>
    ''' Holds `servidor.db`, which `EjecutarEnServidor` and `ConsultarServidor` open directly to set
    ''' up and check the server's data.
    ''' </summary>
    Public Shared Carpeta As String
    Private Shared Proceso As Process

    Public Shared ReadOnly Property Host As String
        Get
            Return "127.0.0.1:" & Puerto
        End Get
    End Property

    <OneTimeSetUp>
    Public Sub Iniciar()
        ' Binding port 0 makes the OS pick a free loopback port; the listener is stopped again so
        ' the server process can bind that port.
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        Puerto = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
        Carpeta = Path.Combine(Path.GetTempPath(), "biosign_srv_" & Guid.NewGuid.ToString("N"))
        Dim dll As String = Path.Combine(RaizRepositorio, "stubs", "Server", "bin", "Debug", "net10.0", "BioSignServer.dll")
        ' The port and data folder go to the server as arguments; the quotes keep paths that
        ' contain spaces in one argument.
        Proceso = Process.Start(New ProcessStartInfo("dotnet", """" & dll & """ " & Puerto & " """ & Carpeta & """") With {.UseShellExecute = False})
        ' Polls up to 100 times, 200 ms apart (about 20 seconds), and returns as soon as a TCP
        ' connection is accepted.
        For i As Integer = 1 To 100
            Try
                Using c As New TcpClient("127.0.0.1", Puerto)
                    Return
                End Using
            Catch ex As SocketException
                Threading.Thread.Sleep(200)
            End Try
        Next
        ' Reached only when all 100 connection attempts failed.
        Throw New Exception("The server replacement did not start")
    End Sub

    <OneTimeTearDown>
    Public Sub Detener()
        ' `Proceso` is Nothing when setup failed before `Process.Start`, and `Kill` is skipped
        ' when the server already exited.
        If Proceso IsNot Nothing AndAlso Not Proceso.HasExited Then Proceso.Kill()
    End Sub

    ''' <summary>Runs SQL on the server's own data (to set up what a test needs).</summary>
    Public Shared Sub EjecutarEnServidor(ByVal sql As String, ParamArray valores() As Object)
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(Carpeta, "servidor.db"))
            cn.Open()
            Using cm As New Mono.Data.Sqlite.SqliteCommand(sql, cn)
                For i As Integer = 0 To valores.Length - 1
                    ' Values bind by position as `@p0`, `@p1`, …, so the SQL must use those names,
                    ' as in the update that binds `Now.AddMinutes(1)` to `@p0`.
                    cm.Parameters.AddWithValue("@p" & i, valores(i))
                Next
                cm.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function ConsultarServidor(ByVal sql As String) As Object
        Using cn As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & Path.Combine(Carpeta, "servidor.db"))
            cn.Open()
            Using cm As New Mono.Data.Sqlite.SqliteCommand(sql, cn)
                ' `ExecuteScalar` gives the first column of the first row; SQLite integers come
                ' back as Int64, which is why callers convert and compare with 1L.
                Return cm.ExecuteScalar()
            End Using
        End Using
    End Function
End Class
