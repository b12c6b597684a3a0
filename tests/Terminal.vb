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

    ''' <summary>Waits until the log holds the text (after a point of it, if given).</summary>
    Public Function Esperar(ByVal texto As String, Optional ByVal segundos As Integer = 90, Optional ByVal desde As Integer = 0) As Boolean
        Return Hasta(Function() Log.Substring(Math.Min(desde, Log.Length)).Contains(texto), segundos)
    End Function

    ''' <summary>Starts FennoFen and waits until its display is up.</summary>
    Public Function IniciarFennoFen() As Process
        Dim p As Process = Iniciar("FennoFen.exe")
        Assert.IsTrue(Esperar("Mensaje Display"), Log)
        Return p
    End Function

    Public Sub Detener()
        For Each p As Process In Procesos
            If Not p.HasExited Then p.Kill()
        Next
        ' Programs this terminal's programs started (FennoFen again, RunAppBioSign): by their command line.
        For Each p As Process In Process.GetProcesses()
            Try
                If File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(Carpeta) Then p.Kill()
            Catch ex As Exception
            End Try
        Next
    End Sub
End Class

''' <summary>Tests that take a terminal of their own each, stopped after the test.</summary>
Public MustInherit Class PruebaConTerminal
    Protected t As Terminal

    <SetUp>
    Public Sub NuevaTerminal()
        t = New Terminal()
    End Sub

    <TearDown>
    Public Sub Detener()
        t.Detener()
    End Sub
End Class

''' <summary>What a user does on the screen: xdotool on the test's X display.</summary>
Public Module Pantalla
    ''' <summary>Waits until the condition holds, at most that many seconds; says whether it did.</summary>
    Public Function Hasta(ByVal condicion As Func(Of Boolean), Optional ByVal segundos As Integer = 30) As Boolean
        Dim limite As Date = Now.AddSeconds(segundos)
        While Not condicion()
            If Now >= limite Then Return False
            Threading.Thread.Sleep(500)
        End While
        Return True
    End Function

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
        Process.Start("import", "-window root /tmp/biosign_sin_ventana.png").WaitForExit()
        Throw New Exception("No window " & titulo)
    End Function

    ''' <summary>Clicks a form's point given as in its designer, for a form designed that wide: Mono
    ''' widens forms by its font (AutoScaleBaseSize), not their height. The client area is the
    ''' window's first child (xwininfo -tree: size, then position on the screen).</summary>
    Public Sub Clic(ByVal ventana As String, ByVal anchoDiseno As Integer, ByVal x As Integer, ByVal y As Integer)
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Xwininfo("-tree -id " & ventana), "\(\)\s+(\d+)x\d+\+-?\d+\+-?\d+\s+\+(-?\d+)\+(-?\d+)")
        Xdotool("mousemove " & (CInt(m.Groups(2).Value) + x * CInt(m.Groups(1).Value) \ anchoDiseno) & " " & (CInt(m.Groups(3).Value) + y) & " click 1")
        Threading.Thread.Sleep(300)
    End Sub

    ''' <summary>Clicks the middle of a control's window (xwininfo: its place on the screen).</summary>
    Public Sub ClicAlCentro(ByVal ventana As String)
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Xwininfo("-id " & ventana), "X:\s+(-?\d+).*?Y:\s+(-?\d+).*?Width: (\d+).*?Height: (\d+)", Text.RegularExpressions.RegexOptions.Singleline)
        Xdotool("mousemove " & (CInt(m.Groups(1).Value) + CInt(m.Groups(3).Value) \ 2) & " " & (CInt(m.Groups(2).Value) + CInt(m.Groups(4).Value) \ 2) & " click 1")
    End Sub

    Private Function Xwininfo(ByVal argumentos As String) As String
        Dim p As Process = Process.Start(New ProcessStartInfo("xwininfo", argumentos) With {.UseShellExecute = False, .RedirectStandardOutput = True})
        Dim salida As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return salida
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

''' <summary>The terminal's jobs as a user does them: its tray icon, the RUT window, the display.</summary>
Public Module Usuario
    ''' <summary>The terminal's main tray icon: the first (leftmost) 24x24 window in the tray at the bottom.</summary>
    Public Function IconoBandeja() As String
        Dim limite As Date = Now.AddSeconds(120)
        Do
            Dim elegido As String = Nothing, menorX As Integer = Integer.MaxValue
            For Each id As String In Xdotool("search --onlyvisible --name """"").Split(CChar(vbLf))
                Dim g As String = Xdotool("getwindowgeometry " & id)
                Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(g, "Position: (-?\d+),(-?\d+).*Geometry: 24x24", Text.RegularExpressions.RegexOptions.Singleline)
                If m.Success AndAlso CInt(m.Groups(2).Value) > 500 AndAlso CInt(m.Groups(1).Value) < menorX Then
                    elegido = id
                    menorX = CInt(m.Groups(1).Value)
                End If
            Next
            If elegido IsNot Nothing Then Return elegido
            Threading.Thread.Sleep(500)
        Loop While Now < limite
        Xdotool("key Escape")
        Process.Start("import", "-window root /tmp/biosign_sin_icono.png").WaitForExit()
        Throw New Exception("No tray icon")
    End Function

    ''' <summary>Left click on the tray icon, RUT (and key when asked) typed in the RUT window.</summary>
    Public Sub Marcar(ByVal t As Terminal, ByVal rut As String, Optional ByVal clave As String = Nothing)
        ' The display takes the next person once it has hidden itself after the last mark
        ' (after 7 s, or 90 s of inactivity once a mark has kept it active).
        Hasta(Function() t.Log.TrimEnd().EndsWith("cargando display de marcación."), 120)
        ' A click that comes while the display is still busy is lost: the user clicks again.
        Dim v As String = Nothing
        For intento As Integer = 1 To 4
            Xdotool("mousemove --window " & IconoBandeja() & " 12 12 click 1")
            Try
                v = Ventana("Validacion de Rut", 15)
                Exit For
            Catch ex As Exception When intento < 4
            End Try
        Next
        Escribir(v, 120, 66, rut, "Return")
        If clave IsNot Nothing Then
            Threading.Thread.Sleep(1500)
            Escribir(v, 120, 101, clave, "Return")
        End If
    End Sub

    ''' <summary>Right click on the tray icon, then a click on the menu's item (0 Inicio, 1 Marcaciones
    ''' Diarias, 2 Forzar Sincronización, 3 Tickets, 4 Verificación, 5 Reparar, 6 Acerca de, 7 Salir, 8 Marcación con Clave).</summary>
    Public Sub Menu(ByVal item As Integer)
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(Xdotool("getwindowgeometry " & IconoBandeja()), "Position: (-?\d+),(-?\d+)")
        Dim x As Integer = CInt(m.Groups(1).Value) + 12, y As Integer = CInt(m.Groups(2).Value) + 12
        Xdotool("mousemove " & x & " " & y & " click 3")
        Threading.Thread.Sleep(1500)
        ' The menu opens upwards from the click: nine items of 19 pixels.
        Xdotool("mousemove " & (x + 48) & " " & (y - 164 + 19 * item) & " click 1")
    End Sub

    ''' <summary>The display's message after the log's current end.</summary>
    Public Function Mensaje(ByVal t As Terminal, ByVal desde As Integer, Optional ByVal segundos As Integer = 30) As String
        Dim limite As Date = Now.AddSeconds(segundos)
        While Now < limite
            Dim nuevo As String = t.Log.Substring(Math.Min(desde, t.Log.Length))
            For Each linea As String In nuevo.Split(CChar(vbLf))
                If linea.Contains("Mensaje Display : ") AndAlso Not linea.Contains("Espere un momento") AndAlso Not linea.Contains("Reintente") Then
                    Return linea.Substring(linea.IndexOf("Mensaje Display : ") + 18).Trim()
                End If
            Next
            Threading.Thread.Sleep(500)
        End While
        Return ""
    End Function

    ''' <summary>Gives a person today's shift at minutes from now (entry, lunch out, lunch in, exit),
    ''' with no events of theirs here or on the server.</summary>
    Public Sub Turno(ByVal t As Terminal, ByVal persona As Integer, ByVal ParamArray minutos() As Integer)
        Ejecutar(t.Base, "DELETE FROM MX13_REG_EVENTO WHERE MX01_ID=?", persona)
        Ejecutar(t.Base, "DELETE FROM MX12_EVNT_FALLIDO")
        Ejecutar(t.Base, "DELETE FROM MX21_EVNT_NOASIGN")
        Servidor.EjecutarEnServidor("DELETE FROM MX13_REG_EVENTO WHERE MX01_ID=@p0", persona)
        Ejecutar(t.Base, "UPDATE MX10_ASIGNACIONTURNO SET FECHAELIMINACION=? WHERE MX01_ID=?", Now, persona)
        Ejecutar(t.Base, "DELETE FROM MX10_ASIGNACIONTURNO WHERE MX10_ID=?", 9000 + persona)
        If minutos.Length = 4 Then
            Ejecutar(t.Base, "INSERT INTO MX10_ASIGNACIONTURNO (MX10_ID, MX00_IDCLIENTE, MX01_ID, MX04_ID, MX10_FECHA, MX10_FH1, MX10_FH2, MX10_FH3, MX10_FH4, FECHAACTUALIZACION) VALUES (?, 1, ?, 1, ?, ?, ?, ?, ?, ?)",
                     9000 + persona, persona, Today, Now.AddMinutes(minutos(0)), Now.AddMinutes(minutos(1)), Now.AddMinutes(minutos(2)), Now.AddMinutes(minutos(3)), Now)
        End If
    End Sub

    ''' <summary>Luis, his entry two minutes ago, marks in his lunch-out window alone: the lunch out
    ''' is checked against his entry, so it is refused as a repeat and his lunch out stays empty.</summary>
    Public Sub SalidaAColacionTrasLaEntrada_SeRechaza(ByVal t As Terminal)
        Turno(t, 2, -600, 0, 250, 600)
        Ejecutar(t.Base, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX04_IDTURNO, MX07_IDSUCURSAL, MX06_IDEMPRESA, MX10_ASIGTURNO, MX01_ID, MX13_FH1, MX13_FH1_REAL, MX13_FH1_TURNO, MX13_FH2_TURNO, MX13_FH3_TURNO, MX13_FH4_TURNO, MX13_REGCERRADO, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, 10, 1, 9002, 2, ?, ?, ?, ?, ?, ?, 0, 101, ?)",
                 Now.AddMinutes(-2), Now.AddMinutes(-2), Now.AddMinutes(-600), Now, Now.AddMinutes(250), Now.AddMinutes(600), Now)
        Dim desde As Integer = t.Log.Length
        Marcar(t, "123456785", "1234")
        StringAssert.Contains("2 marcaciones tan seguidas", Mensaje(t, desde))
        Assert.IsTrue(IsDBNull(Consultar(t.Base, "SELECT MX13_FH2 FROM MX13_REG_EVENTO WHERE MX01_ID=2").Rows(0)(0)))
    End Sub
End Module
