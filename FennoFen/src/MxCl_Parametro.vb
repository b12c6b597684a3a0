' Reads configuration values through an OleDb connection handed to the constructor. VeParametros20
' and VeParametros load five parameters, P1 to P5, and the company id for a person. Each parameter
' comes from the person's company, falling back to the global MX18_CONFIGURACION value. The two
' methods differ only in SQL dialect and in what counts as missing. LeerTolerancia reads one
' tolerance value with a default, and VeParametrosConfiguracion returns the non-deleted
' configuration rows as a table.
Imports System.Data.OleDb
Public Class MxCl_Parametro
    Public P1 As String
    Public P2 As String
    Public P3 As String
    Public P4 As String
    Public P5 As String
    Public IdEmpresa As Double

    ''' <summary>
    ''' Held but not opened here. DataAdapter.Fill opens a closed connection for the query and
    ''' closes it again, and leaves an already open one open.
    ''' </summary>
    Dim cnBase As OleDbConnection
    Sub New(ByRef conexionSQL As OleDbConnection)
        cnBase = conexionSQL
    End Sub

    Public Sub VeParametros20(ByVal idPersona As Double)
        Dim daSQL As OleDbDataAdapter
        Dim dtLocal As New DataTable
        Dim strSQL As String
        Try

            ' IsNull(x,'') makes both NULL and an empty string fall back to the configuration
            ' value: a company mx18_p1 of '' with configuration value A yields P1 = A.
            strSQL = _
                    " SELECT   MX06_EMPRESA.MX06_ID, " & _
                    " Case When IsNull(MX06_EMPRESA.mx18_p1,'')='' Then MX18_CONFIGURACION.mx18_p1 Else MX06_EMPRESA.mx18_p1 End  AS P1," & _
                    " Case When IsNull(MX06_EMPRESA.mx18_p2,'')='' Then MX18_CONFIGURACION.mx18_p2 Else MX06_EMPRESA.mx18_p2 End  AS P2," & _
                    " Case When IsNull(MX06_EMPRESA.mx18_p3,'')='' Then MX18_CONFIGURACION.mx18_p3 Else MX06_EMPRESA.mx18_p3 End  AS P3," & _
                    " Case When IsNull(MX06_EMPRESA.mx18_p4,'')='' Then MX18_CONFIGURACION.mx18_p4 Else MX06_EMPRESA.mx18_p4 End  AS P4," & _
                    " Case When IsNull(MX06_EMPRESA.mx18_p5,'')='' Then MX18_CONFIGURACION.mx18_p5 Else MX06_EMPRESA.mx18_p5 End  AS P5 " & _
                    " FROM     MX01_PERSONAL, MX06_EMPRESA, MX18_CONFIGURACION  " & _
                    "                                                         WHERE    MX01_PERSONAL.MX01_ID = ? and MX01_PERSONAL.MX06_ID = MX06_EMPRESA.MX06_ID " & _
                    "              "

            ' MX18_CONFIGURACION has no join condition, so each configuration row produces a
            ' result row for the person; only row 0 is read below.
            daSQL = New OleDbDataAdapter(strSQL, cnBase)
            daSQL.SelectCommand.Parameters.Add("@MX01_ID", idPersona)
            daSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
            daSQL.Fill(dtLocal)
            daSQL = Nothing

            ' If the person is not found, Rows(0) throws and the Catch leaves every field as it
            ' was. A DBNull value throws on conversion, leaving that field and the fields after it
            ' unchanged.
            Me.P1 = dtLocal.Rows(0).Item("P1")
            Me.P2 = dtLocal.Rows(0).Item("P2")
            Me.P3 = dtLocal.Rows(0).Item("P3")
            Me.P4 = dtLocal.Rows(0).Item("P4")
            Me.P5 = dtLocal.Rows(0).Item("P5")


            Me.IdEmpresa = dtLocal.Rows(0).Item("MX06_ID")
        Catch ex As Exception

        End Try
    End Sub

    'Metodo para obtener el ID de la empresa registrada
    Public Sub VeParametros(ByVal idPersona As Double)
        Dim daSQL As OleDbDataAdapter
        Dim dtLocal As New DataTable
        Dim strSQL As String
        Try

            ' IIf(IsNull(x)) falls back only on NULL. For a company value of '', this version
            ' returns P1 = '' where VeParametros20 returns the configuration value.
            strSQL = _
                    " SELECT   MX06_EMPRESA.MX06_ID, " & _
                    "                                                                             IIf(IsNull(MX06_EMPRESA.mx18_p1),MX18_CONFIGURACION.mx18_p1,MX06_EMPRESA.mx18_p1) AS P1, " & _
                    "          IIf(IsNull(MX06_EMPRESA.mx18_p2),MX18_CONFIGURACION.mx18_p2,MX06_EMPRESA.mx18_p2) AS P2, " & _
                    "          IIf(IsNull(MX06_EMPRESA.mx18_p3),MX18_CONFIGURACION.mx18_p3,MX06_EMPRESA.mx18_p3) AS P3, " & _
                    "          IIf(IsNull(MX06_EMPRESA.mx18_p4),MX18_CONFIGURACION.mx18_p4,MX06_EMPRESA.mx18_p4) AS P4, " & _
                    "          IIf(IsNull(MX06_EMPRESA.mx18_p5),MX18_CONFIGURACION.mx18_p5,MX06_EMPRESA.mx18_p5) AS P5 " & _
                    "  FROM     MX01_PERSONAL, MX06_EMPRESA, MX18_CONFIGURACION  " & _
                    "                                         WHERE    MX01_PERSONAL.MX01_ID = ? and MX01_PERSONAL.MX06_ID = MX06_EMPRESA.MX06_ID " & _
                    "              "

            daSQL = New OleDbDataAdapter(strSQL, cnBase)
            daSQL.SelectCommand.Parameters.Add("@MX01_ID", idPersona)
            daSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
            daSQL.Fill(dtLocal)
            daSQL = Nothing

            Me.P1 = dtLocal.Rows(0).Item("P1")
            Me.P2 = dtLocal.Rows(0).Item("P2")
            Me.P3 = dtLocal.Rows(0).Item("P3")
            Me.P4 = dtLocal.Rows(0).Item("P4")
            Me.P5 = dtLocal.Rows(0).Item("P5")


            Me.IdEmpresa = dtLocal.Rows(0).Item("MX06_ID")
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads MX18_P8 from the first configuration row, returning 25 when the table is empty or the
    ''' value is NULL. Unlike the methods above it has no Try, so query errors reach the caller.
    ''' </summary>
    Public Function LeerTolerancia() As Long
        Dim daSQL As OleDbDataAdapter
        Dim dtLocal As New DataTable
        Dim strSQL As String

        strSQL = _
                " SELECT   MX18_CONFIGURACION.MX18_P8 AS Tolerancia " & _
                " FROM     MX18_CONFIGURACION   " & _
                "                    "

        daSQL = New OleDbDataAdapter(strSQL, cnBase)
        daSQL.Fill(dtLocal)
        daSQL = Nothing
        If dtLocal.Rows.Count > 0 Then
            If Not IsDBNull(dtLocal.Rows(0).Item("Tolerancia")) Then
                LeerTolerancia = dtLocal.Rows(0).Item("Tolerancia")
            Else
                LeerTolerancia = 25
            End If
        Else
            LeerTolerancia = 25
        End If
        dtLocal = Nothing
    End Function

    ''' <summary>
    ''' Declared without a return type, so it returns Object holding the DataTable. Rows with
    ''' fechaeliminacion set are excluded.
    ''' </summary>
    Public Function VeParametrosConfiguracion()
        Dim daSQL As OleDbDataAdapter
        Dim dtLocal As New DataTable
        Dim strSQL As String

        strSQL = _
                " SELECT [MX18_ID], [MX18_P1], [MX18_P2],  " & _
                "           [MX18_P3], [MX18_P4],         [MX18_P5], " & _
                " [MX18_P6],         [MX18_P7],  [MX18_P8],         [MX18_P9]," & _
                " [MX18_P10],        [MX18_P11],  [MX18_P12]" & _
                " FROM MX18_CONFIGURACION  " & _
                "                                      where  fechaeliminacion Is null    " & _
                "                           "
        daSQL = New OleDbDataAdapter(strSQL, cnBase)
        daSQL.MissingSchemaAction = MissingSchemaAction.AddWithKey
        daSQL.Fill(dtLocal)
        daSQL = Nothing
        Return dtLocal
    End Function
End Class
