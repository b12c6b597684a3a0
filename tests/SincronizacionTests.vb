Imports System.Data.OleDb
Imports NUnit.Framework

<TestFixture>
Public Class SincronizacionTests
    <Test>
    Public Sub ActualizaTablaBD_InsertaYActualizaPorClave()
        Dim archivo As String = NuevaBase()
        Ejecutar(archivo, "INSERT INTO MX04_TURNO (MX04_ID, MX04_NOMBRE) VALUES (?, ?)", 5, "A")
        ' The server sends rows with every column of the client's table.
        Dim envio As DataTable = Consultar(archivo, "SELECT * FROM MX04_TURNO WHERE 1=2")
        envio.Rows.Add(5, 1, "B")
        envio.Rows.Add(9, 1, "C")
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            MxSincronizacion.MxFc_Funciones.Actualiza_TablaBD(envio, "MX04_TURNO", "MX04_ID", cn)
        End Using
        Dim dt As DataTable = Consultar(archivo, "SELECT MX04_ID, MX04_NOMBRE FROM MX04_TURNO ORDER BY MX04_ID")
        Assert.AreEqual(2, dt.Rows.Count)
        Assert.AreEqual("B", dt.Rows(0)("MX04_NOMBRE"))
        Assert.AreEqual(9, CInt(dt.Rows(1)("MX04_ID")))
        Assert.AreEqual("C", dt.Rows(1)("MX04_NOMBRE"))
    End Sub
End Class
