' Finding a program's processes by name. Under Mono every program runs in the runtime's process,
' so another program's ProcessName is the runtime's ("mono-sgen"); its command line names the
' program. The programs' by-name checks go through here so they also find them there.
Public Module MxMd_Procesos
    Public Function EsProceso(ByVal Proceso As Process, ByVal Nombre As String) As Boolean
        Try
            If String.Equals(Proceso.ProcessName, Nombre, StringComparison.OrdinalIgnoreCase) Then Return True
            Dim Linea As String = "/proc/" & Proceso.Id & "/cmdline"
            If Not IO.File.Exists(Linea) Then Return False
            Dim Argumentos() As String = IO.File.ReadAllText(Linea).Split(ChrW(0))
            Return IO.Path.GetFileName(Argumentos(0)).StartsWith("mono") AndAlso
                Argumentos.Skip(1).Any(Function(a) String.Equals(IO.Path.GetFileName(a), Nombre & ".exe", StringComparison.OrdinalIgnoreCase))
        Catch ex As Exception
            ' A process that ended meanwhile is not counted.
            Return False
        End Try
    End Function

    Public Function ProcesosPorNombre(ByVal Nombre As String) As Process()
        Return Process.GetProcesses().Where(Function(p) EsProceso(p, Nombre)).ToArray()
    End Function
End Module
