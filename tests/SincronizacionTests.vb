Imports System.Data.OleDb
Imports NUnit.Framework

<TestFixture>
Public Class SincronizacionTests
    <Test>
    Public Sub ActualizaTablaBD_InsertaYActualizaPorClave()
        ' Each call to `NuevaBase` gives a fresh database, so the test starts with only the row
        ' inserted next.
        Dim archivo As String = NuevaBase()
        Ejecutar(archivo, "INSERT INTO MX04_TURNO (MX04_ID, MX04_NOMBRE) VALUES (?, ?)", 5, "A")
        ' The server sends rows with every column of the client's table.
        Dim envio As DataTable = Consultar(archivo, "SELECT * FROM MX04_TURNO WHERE 1=2")
        ' The rows fill every column of `MX04_TURNO` by position, in the table's own order: 5 and
        ' 9 are the keys, the middle value fills the second column, "B" and "C" are the names.
        envio.Rows.Add(5, 1, "B")
        envio.Rows.Add(9, 1, "C")
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            ' Rows are matched on `MX04_ID`: key 5 exists, so its name goes from A to B; key 9 is
            ' new, so it is inserted, giving two rows.
            MxSincronizacion.MxFc_Funciones.Actualiza_TablaBD(envio, "MX04_TURNO", "MX04_ID", cn)
        End Using
        Dim dt As DataTable = Consultar(archivo, "SELECT MX04_ID, MX04_NOMBRE FROM MX04_TURNO ORDER BY MX04_ID")
        Assert.AreEqual(2, dt.Rows.Count)
        Assert.AreEqual("B", dt.Rows(0)("MX04_NOMBRE"))
        Assert.AreEqual(9, CInt(dt.Rows(1)("MX04_ID")))
        Assert.AreEqual("C", dt.Rows(1)("MX04_NOMBRE"))

        ' A server table without one of the client's columns still inserts and updates the
        ' columns it has.
        Dim parcial As New DataTable()
        parcial.Columns.Add("MX04_ID", GetType(Integer))
        parcial.Columns.Add("MX04_NOMBRE", GetType(String))
        ' Key 5 changes from B to E and key 12 is inserted, so the rows are 5, 9 and 12, and index
        ' 2 is 12 with "D".
        parcial.Rows.Add(5, "E")
        parcial.Rows.Add(12, "D")
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            MxSincronizacion.MxFc_Funciones.Actualiza_TablaBD(parcial, "MX04_TURNO", "MX04_ID", cn)
        End Using
        dt = Consultar(archivo, "SELECT MX04_ID, MX04_NOMBRE FROM MX04_TURNO ORDER BY MX04_ID")
        Assert.AreEqual(3, dt.Rows.Count)
        Assert.AreEqual("E", dt.Rows(0)("MX04_NOMBRE"))
        Assert.AreEqual("D", dt.Rows(2)("MX04_NOMBRE"))
    End Sub
End Class

<TestFixture>
Public Class ServidorTests
    <Test>
    Public Sub TraerFechaServidor_FechaDelServidorYClaveErrada()
        Dim conf As String = NuevaConfig()
        ' Reads the server's clock; the one-minute tolerance allows for the time the call takes.
        Dim fecha As Date = New MxUpdateBioSign.MxFc_Update(PuntoPrueba, ClavePunto).TraerFechaServidor(conf)
        Assert.That(fecha, [Is].EqualTo(Now).Within(TimeSpan.FromMinutes(1)))
        ' A wrong key gives the default Date rather than an exception.
        Assert.AreEqual(CDate(Nothing), New MxUpdateBioSign.MxFc_Update(PuntoPrueba, "otra").TraerFechaServidor(conf))
    End Sub

    <Test>
    Public Sub SincronizacionFragmentada_BajaYLuegoSube()
        Dim conf As String = NuevaConfig()
        Dim archivo As String = NuevaBase()
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            Dim xConf As New MxStdBioSign.MxCL_ConfXML(conf)
            ' The fragmented download fills the empty database: 4 people and 21 shift assignments,
            ' per the asserts below.
            Call New MxSincronizacion.MxCl_SincronizacionFragmentada(PuntoPrueba, ClavePunto).SincronizacionBajada(cn, xConf)
        End Using
        Assert.AreEqual(4, Consultar(archivo, "SELECT * FROM MX01_PERSONAL").Rows.Count)
        Assert.AreEqual(21, Consultar(archivo, "SELECT * FROM MX10_ASIGNACIONTURNO").Rows.Count)
        Assert.AreEqual("Luis", Consultar(archivo, "SELECT MX01_NOMBRE FROM MX01_PERSONAL WHERE MX01_RUT=?", "123456785").Rows(0)(0))
        ' The download writes its start time to `MX66_FECINIBAJADA`, which is why it must no
        ' longer be null.
        Assert.IsFalse(IsDBNull(Consultar(archivo, "SELECT MX66_FECINIBAJADA FROM MX66_PROCESOS").Rows(0)(0)))

        ' A mark made here goes up: a server id is reserved for it and the row is stored there.
        Ejecutar(archivo, "INSERT INTO MX13_REG_EVENTO (MX00_IDCLIENTE, MX01_ID, MX13_FH1, MX05_ID, FECHAACTUALIZACION) VALUES (1, 1, ?, 101, ?)", Now, Now)
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            ' The upload stores the local mark on the server and writes the server's id back into
            ' `ID_SERVIDOR`.
            Call New MxSincronizacion.MxCL_Sincronizacion(PuntoPrueba, ClavePunto).SincronizacionSubida(cn, New MxStdBioSign.MxCL_ConfXML(conf), "")
        End Using
        Dim idServidor As Object = Consultar(archivo, "SELECT ID_SERVIDOR FROM MX13_REG_EVENTO").Rows(0)(0)
        Assert.IsFalse(IsDBNull(idServidor))
        ' The id read from the local row is concatenated into the SQL, and exactly one server row
        ' must carry it for person 1.
        Assert.AreEqual(1L, Convert.ToInt64(Servidor.ConsultarServidor("SELECT COUNT(*) FROM MX13_REG_EVENTO WHERE MX13_ID=" & idServidor & " AND MX01_ID=1")))

        ' MxCl_SinEventos brings that person's server events into another terminal's database.
        Dim otra As String = NuevaBase()
        Using cn As New OleDbConnection(CadenaJet(otra))
            cn.Open()
            ' A second new database starts with no events, so the row checked below can only have
            ' come from the server.
            Call New MxSincronizacion.MxCl_SinEventos(cn).Sincroniza_EventosServidor(1, 10, 1, CLng(PuntoPrueba), ClavePunto, conf)
        End Using
        ' Matching `ID_SERVIDOR` shows it is the same server row that the upload created.
        Assert.AreEqual(1, Consultar(otra, "SELECT * FROM MX13_REG_EVENTO WHERE MX01_ID=1 AND ID_SERVIDOR=?", idServidor).Rows.Count)
    End Sub
End Class

<TestFixture>
Public Class LibreriasTests
    ''' <summary>Job 19: the full, unfragmented sync down inserts the client's rows, then updates them by key.</summary>
    <Test>
    Public Sub SincronizacionBajadaCompleta_InsertaYActualizaPorClave()
        Dim conf As String = NuevaConfig()
        Dim archivo As String = NuevaBase()
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            ' The first full download fills the new database: 4 people, and shift 1 named DIURNO.
            Call New MxSincronizacion.MxCL_Sincronizacion(PuntoPrueba, ClavePunto).SincronizacionBajada(cn, New MxStdBioSign.MxCL_ConfXML(conf), "")
        End Using
        Assert.AreEqual(4, Consultar(archivo, "SELECT * FROM MX01_PERSONAL").Rows.Count)
        Assert.AreEqual("DIURNO", Consultar(archivo, "SELECT MX04_NOMBRE FROM MX04_TURNO WHERE MX04_ID=1").Rows(0)(0))

        ' Setting `FECHAACTUALIZACION` one minute ahead marks the row as changed after the first
        ' download, so the second download brings it down.
        Servidor.EjecutarEnServidor("UPDATE MX04_TURNO SET MX04_NOMBRE='NOCTURNO', FECHAACTUALIZACION=datetime('now','localtime','+1 minute') WHERE MX04_ID=1")
        Try
            Using cn As New OleDbConnection(CadenaJet(archivo))
                cn.Open()
                Call New MxSincronizacion.MxCL_Sincronizacion(PuntoPrueba, ClavePunto).SincronizacionBajada(cn, New MxStdBioSign.MxCL_ConfXML(conf), "")
            End Using
            Assert.AreEqual("NOCTURNO", Consultar(archivo, "SELECT MX04_NOMBRE FROM MX04_TURNO WHERE MX04_ID=1").Rows(0)(0))
            ' One row only: the changed shift updated the existing key rather than adding a
            ' duplicate.
            Assert.AreEqual(1, Consultar(archivo, "SELECT * FROM MX04_TURNO").Rows.Count)
        Finally
            ' Restores the name on the shared server so later tests still see DIURNO.
            Servidor.EjecutarEnServidor("UPDATE MX04_TURNO SET MX04_NOMBRE='DIURNO' WHERE MX04_ID=1")
        End Try
    End Sub

    ''' <summary>Job 20: the user check at the server gives the user's ids for the right password only.</summary>
    <Test>
    Public Sub ValidarUsuarioServidor_ClaveCorrectaYErrada()
        Dim v As New MxStdBioSign.MxCl_Validar(PuntoPrueba, ClavePunto)
        ' Points the check at the test server's web service.
        v.urlBaseMxBiox = "http://" & Servidor.Host & "/webservice/wsMxBiox_30.asmx"
        Assert.AreEqual(True, v.Validar_UsuarioServidor(1, "admin", "admin"))
        Assert.AreEqual(1, v.Id_Perfil)
        Assert.AreEqual(10, v.Id_Sucursal)
        ' The wrong-password check runs on a new instance, so profile and branch values from the
        ' first call cannot affect it.
        Assert.AreEqual(False, New MxStdBioSign.MxCl_Validar(PuntoPrueba, ClavePunto) With {.urlBaseMxBiox = v.urlBaseMxBiox}.Validar_UsuarioServidor(1, "admin", "otra"))
    End Sub
End Class
