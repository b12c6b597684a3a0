Imports System.Security.Cryptography
Imports ZalveNor
''' <summary>
''' Holds one employee's data and fingerprints, and runs queries on MX01_PERSONAL and
''' MX22_JUSTIFICACION through the connection given to the first constructor; the second constructor
''' fills the fields from a remote web service instead.
''' </summary>
Public Class MxCL_Personal

    'Si agregan alguna propiedad al empleado , deben agregarla en la clase MxCL_Personal de la carpeta auxiliares"

    Public IdPersonal As Double
    Public idSucursal As Double
    Public idEmpresa As Double
    Public IdCliente As Double
    Public CodEmpleado As String
    Public Nombre As String
    Public APaterno As String
    Public AMaterno As String
    Public Rut As String
    Public Sexo As Boolean
    Public Id_Seccion As Double
    Public Id_Area As Double
    Public Id_TEmpleado As Double
    Public Id_Perfil As Double
    Public FecAviso As String
    Public FecNacimiento As String
    Public FecIngreso As String
    Public FecDespido As String
    Public Aviso As String
    Public Bloqueo As Boolean
    Public Presencia As Integer
    ''' <summary>
    ''' Filled only by Llena_Huellas, from the web-service constructor; items are MxCl_Huella
    ''' objects, and like any VB Collection it is indexed from 1.
    ''' </summary>
    Public Huellas As New Collection
    ''' <summary>
    ''' Set only by the connection constructor; each query method hands it to an OleDbDataAdapter,
    ''' whose Fill opens it and closes it again when it was closed.
    ''' </summary>
    Dim cnBase As OleDb.OleDbConnection
    Sub New(ByRef conexionSQL As OleDb.OleDbConnection)
        cnBase = conexionSQL
    End Sub
    ''' <summary>
    ''' Appends one MxCl_Huella per row without clearing Huellas first; every column except
    ''' FECHAELIMINACION must hold a value, since CDbl, CStr and CLng throw on DBNull.
    ''' </summary>
    Private Sub Llena_Huellas(ByVal DTHUELLAS As DataTable)
        Dim row As DataRow
        For Each row In DTHUELLAS.Rows
            Dim Huella As New MxCl_Huella
            Huella.IdPersonal = CDbl(row("MX01_ID"))
            Huella.IdCliente = CDbl(row("MX00_IDCLIENTE"))
            Huella.IdHuella = CDbl(row("MX03_ID"))
            Huella.IdDedo = CDbl(row("MX03_IDDEDO"))
            Huella.IdCRC32 = CStr(row("MX03_CRC32"))
            Huella.Resolucion = CLng(row("MX03_RESOLUCION"))
            Huella.Actualizacion = CStr(row("FECHAACTUALIZACION"))
            Huella.Eliminacion = CStr(IIf(IsDBNull(row("FECHAELIMINACION")) = True, "", row("FECHAELIMINACION")))
            Huellas.Add(Huella)
        Next
    End Sub
    ''' <summary>
    ''' Returns the MX01_ID of the non-deleted employee with this RUT and password, 0.0 when none
    ''' matches and -1 when the query fails, so callers must treat both 0 and negative results as a
    ''' failed login.
    ''' </summary>
    Function RutClave_Valida(ByVal Rut As String, ByVal Clave As String) As Double
        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable
        Try
            Dim SQL As String = " SELECT      MX01_PERSONAL.mx01_id " & _
                                "                               FROM        MX01_PERSONAL " & _
                                "                                       WHERE       MX01_rut = ? AND MX01_PASSWORD = ? " & _
                                "                  AND         FECHAELIMINACION IS NULL   "

            DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)
            ' OleDb binds ? placeholders by position, not by name, so these Add calls must stay in
            ' the same order as the ? marks in the SQL.
            DAPersonal.SelectCommand.Parameters.Add("@MX01_rut", Rut)
            DAPersonal.SelectCommand.Parameters.Add("@MX01_PASSWORD", Clave)
            DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DAPersonal.Fill(DTPersonal)

            If DTPersonal.Rows.Count > 0 Then
                ' If several live rows share the RUT and password, only the first row returned is
                ' used.
                Return CDbl(DTPersonal.Rows(0).Item(0))
            Else
                Return 0.0
            End If
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Returns MX01_MARCACIONCLAVE for a live employee, 0 when no live row exists and -1 on any
    ''' error; a DBNull value makes CInt throw, so it also ends as -1.
    ''' </summary>
    Function Existe_MarcacionClave(ByVal Id_Usuario As Long) As Integer
        Existe_MarcacionClave = 0
        Try
            Dim SQL As String
            Dim Dacnsn As OleDb.OleDbDataAdapter
            Dim Dtcnsn As DataTable

            SQL = "    SELECT        MX01_MARCACIONCLAVE "
            SQL += "   FROM          MX01_PERSONAL "
            SQL += "   WHERE         MX01_ID=? "
            SQL += "   AND           FECHAELIMINACION IS NULL "

            Dtcnsn = New DataTable
            Dacnsn = New OleDb.OleDbDataAdapter(SQL, cnBase)
            Dacnsn.SelectCommand.Parameters.Add("@MX01_ID", Id_Usuario)
            Dacnsn.Fill(Dtcnsn)
            Dacnsn.Dispose()
            Dacnsn = Nothing
            If Dtcnsn.Rows.Count > 0 Then
                Existe_MarcacionClave = CInt(Dtcnsn.Rows(0)("MX01_MARCACIONCLAVE"))
            End If

            Dtcnsn.Dispose()
            Dtcnsn = Nothing

            Return Existe_MarcacionClave
        Catch ex As Exception
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Asks the web service on host HTTPXML for the employee's dataset, sending the point number
    ''' and client password from Mx_Def_Generales; on any failure it returns Nothing, because
    ''' m_dstemp is only assigned when the call succeeds.
    ''' </summary>
    Private Function Busca_Server_Empleado(ByVal IdPersonal As Double, ByVal HTTPXML As String) As DataSet
        Dim ds As DataSet
        Dim m_dstemp As DataSet = Nothing
        Try
            Dim wsAutentia As New MxWs_Personal.MxWs_Personal
            ' HTTPXML supplies only the host part; the http scheme and the service path are fixed
            ' here.
            wsAutentia.Url = "http://" & HTTPXML & "/WebService/MxWs_Personal.asmx"
            m_dstemp = wsAutentia.BuscaDatos_Persona(IdPersonal, Mx_Def_Generales.NumPunto, Mx_Def_Generales.PassCliente)
            ds = m_dstemp

            Return ds
        Catch ex As Exception
            Return m_dstemp
        End Try
    End Function
    ''' <summary>
    ''' Returns the MX01_ID of a live employee with this RUT, or 0.0; unlike RutClave_Valida it has
    ''' no Try, so query errors reach the caller.
    ''' </summary>
    Function Existe_Rut(ByVal Rut As String) As Double
        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable
        Dim SQL As String = " SELECT      MX01_PERSONAL.mx01_id " & _
                            "                               FROM        MX01_PERSONAL " & _
                            "                                       WHERE       MX01_rut=? and fechaeliminacion is null             "
        DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)
        DAPersonal.SelectCommand.Parameters.Add("@MX01_rut", Rut)
        DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DAPersonal.Fill(DTPersonal)
        If DTPersonal.Rows.Count > 0 Then
            Return CDbl(DTPersonal.Rows(0).Item(0))
        Else
            Return 0.0
        End If
    End Function
    ''' <summary>
    ''' True when any MX01_PERSONAL row has this id, including rows with FECHAELIMINACION set, since
    ''' the query has no deletion filter; errors reach the caller.
    ''' </summary>
    Function Existe_Persona(ByVal idPersona As Double) As Boolean
        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable


        Dim SQL As String = " SELECT      MX01_PERSONAL.mx01_id " & _
                            "                               FROM        MX01_PERSONAL " & _
                            "                                       WHERE       MX01_ID=?                                           "

        DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)

        DAPersonal.SelectCommand.Parameters.Add("@MX01_id1", idPersona)


        DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DAPersonal.Fill(DTPersonal)

        If DTPersonal.Rows.Count > 0 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' True only when the employee is not deleted, not blocked (MX01_BLOQUEO = 0), and either has
    ''' no dismissal date or was dismissed on or after Fecha_Server's day; any error returns False.
    ''' </summary>
    Function Persona_es_Valida(ByVal idPersona As Double, ByVal Fecha_Server As Date) As Boolean
        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable
        Try


            ' Both dates are formatted as YYYYMMDD text, so only the day counts: a dismissal at
            ' 08:00 checked at 17:00 the same day still passes, while a dismissal the day before
            ' fails.
            Dim SQL As String = "SELECT     MX01_PERSONAL.mx01_id " & _
                                "                               FROM        MX01_PERSONAL " & _
                                "                                       WHERE       ( FECHAELIMINACION Is NULL And MX01_BLOQUEO = 0 AND MX01_ID = ? )  AND         ( MX01_FECHADES Is NULL OR  FORMAT(MX01_FECHADES,'YYYYMMDD')>=FORMAT( ?,'YYYYMMDD') ) "
            DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)

            DAPersonal.SelectCommand.Parameters.Add("@MX01_id1", idPersona)
            ' This second Add fills the second ? (the date); typing it as Date lets the database
            ' apply FORMAT to it.
            DAPersonal.SelectCommand.Parameters.Add("@MX01_FECHADES", Fecha_Server).OleDbType = OleDb.OleDbType.Date

            DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DAPersonal.Fill(DTPersonal)
            If DTPersonal.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' True when a non-deleted MX22_JUSTIFICACION row for the person covers the given day; BETWEEN
    ''' includes both ends, and any error returns False.
    ''' </summary>
    Function Persona_Ausente(ByVal idPersona As Double, ByVal Fecha_Server As Date) As Boolean

        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable
        Try
            Dim SQL As String = "  SELECT     * " & _
                                " FROM         MX22_JUSTIFICACION"
            SQL += " WHERE      MX01_ID = ? "
            SQL += " AND        FECHAELIMINACION IS NULL"
            SQL += " AND  ? BETWEEN MX22_FECHA1"
            SQL += " AND MX22_FECHA2"
            DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)

            DAPersonal.SelectCommand.Parameters.Add("@MX01_ID", idPersona)
            ' .Date sets the time to midnight, so if MX22_FECHA1 holds a later time on that same
            ' day, the period's first day does not match.
            DAPersonal.SelectCommand.Parameters.Add("@deHoy", Fecha_Server.Date).OleDbType = OleDb.OleDbType.Date


            DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DAPersonal.Fill(DTPersonal)

            If DTPersonal.Rows.Count > 0 Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Loads every field except Huellas from the row with this id, whether deleted or not; the id
    ''' must exist, because Rows(0) on an empty table throws, and unguarded columns such as
    ''' MX01_CODEMPLEADO, MX07_ID or MX20_ID throw on DBNull.
    ''' </summary>
    Sub LeePersona(ByVal idPersona As Double)
        Dim existe As Boolean = False
        Dim DTPersonal As DataTable
        Dim DAPersonal As OleDb.OleDbDataAdapter
        DTPersonal = New DataTable

        Dim SQL As String = " SELECT MX01_CODEMPLEADO,MX01_RUT, MX01_NOMBRE, MX01_APEPAT, MX01_APEMAT,MX01_FECHANAC,   MX01_SEXO, MX07_ID, MX09_ID, MX19_ID, MX11_ID, MX01_FECHAING, MX01_FECHADES, MX20_ID , " & _
                            "  MX01_BLOQUEO, MX01_AVISO, MX01_AVISOFECHA, MX00_IDCLIENTE, MX06_ID, MX01_ID,mx06_id, MX01_PRESENCIA  " & _
                            " FROM   MX01_PERSONAL                                                                    " & _
                            " WHERE  MX01_PERSONAL.mx01_id =   ?                                                      "


        DAPersonal = New OleDb.OleDbDataAdapter(SQL, cnBase)

        ' OleDb ignores this parameter name; the value fills the single ? for MX01_ID.
        DAPersonal.SelectCommand.Parameters.Add("@MX06_id", idPersona)

        DAPersonal.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DAPersonal.Fill(DTPersonal)

        IdPersonal = CDbl(DTPersonal.Rows(0).Item("MX01_ID"))
        CodEmpleado = CStr(DTPersonal.Rows(0).Item("MX01_CODEMPLEADO"))
        Rut = CStr(DTPersonal.Rows(0).Item("MX01_RUT"))
        Nombre = CStr(DTPersonal.Rows(0).Item("MX01_NOMBRE"))
        APaterno = CStr(DTPersonal.Rows(0).Item("MX01_APEPAT"))

        AMaterno = CStr(IIf(IsDBNull(DTPersonal.Rows(0).Item("MX01_APEMAT")) = True, "", DTPersonal.Rows(0).Item("MX01_APEMAT")))
        FecNacimiento = CStr(IIf(IsDBNull(DTPersonal.Rows(0).Item("MX01_FECHANAC")) = True, "", DTPersonal.Rows(0).Item("MX01_FECHANAC")))

        Sexo = CBool(DTPersonal.Rows(0).Item("MX01_SEXO"))
        idSucursal = CDbl(DTPersonal.Rows(0).Item("MX07_ID"))
        Id_TEmpleado = CDbl(DTPersonal.Rows(0).Item("MX09_ID"))
        Id_Seccion = CDbl(DTPersonal.Rows(0).Item("MX19_ID"))
        Id_Area = CDbl(DTPersonal.Rows(0).Item("MX11_ID"))

        IdCliente = CDbl(DTPersonal.Rows(0).Item("MX00_IDCLIENTE"))
        idEmpresa = CDbl(DTPersonal.Rows(0).Item("MX06_ID"))
        ' A null MX01_PRESENCIA becomes 0.
        Presencia = CInt(IIf(IsDBNull(DTPersonal.Rows(0).Item("MX01_PRESENCIA")) = True, 0, DTPersonal.Rows(0).Item("MX01_PRESENCIA")))

        ' Dates are turned into text by CStr, so their format follows the current culture's
        ' settings.
        If DTPersonal.Rows(0).Item("MX01_FECHAING") Is DBNull.Value Then
            FecIngreso = ""
        Else
            FecIngreso = CStr(DTPersonal.Rows(0).Item("MX01_FECHAING"))
        End If

        If DTPersonal.Rows(0).Item("MX01_FECHADES") Is DBNull.Value Then
            FecDespido = ""
        Else
            FecDespido = CStr(DTPersonal.Rows(0).Item("MX01_FECHADES"))
        End If
        Id_Perfil = CDbl(DTPersonal.Rows(0).Item("MX20_ID"))
        Bloqueo = CBool(DTPersonal.Rows(0).Item("MX01_BLOQUEO"))
        'observacion 
        Aviso = CStr(IIf(IsDBNull(DTPersonal.Rows(0).Item("MX01_AVISO")) = True, "", DTPersonal.Rows(0).Item("MX01_AVISO")))
        If DTPersonal.Rows(0).Item("MX01_AVISOFECHA") Is DBNull.Value Then
            FecAviso = ""
        Else
            FecAviso = CStr(DTPersonal.Rows(0).Item("MX01_AVISOFECHA"))
        End If

    End Sub
    ''' <summary>
    ''' Fills the identity fields and fingerprints from the first web-service host, HTTP1 to HTTP4
    ''' in the XML file, that returns a dataset with tables; if none answers, the fields keep their
    ''' defaults. cnBase is not set here, so the query methods need an object made with the
    ''' connection constructor.
    ''' </summary>
    Sub New(ByVal IdPersonal As Double, ByVal PathXML As String)
        '-----------------------------------------------------------
        Dim existe_Server As Integer = 0
        Dim MyRow As DataRow
        Dim DSSERVER As DataSet
        ' Hosts are tried in order from 1 to 4 and the loop stops at the first usable reply, so a
        ' lower-numbered host that answers always wins.
        For i As Integer = 1 To 4
            DSSERVER = Busca_Server_Empleado(IdPersonal, MxFc_Generales.ExtraerValoresXML(PathXML, "HTTP" & i.ToString))
            If DSSERVER IsNot Nothing AndAlso DSSERVER.Tables.Count <> 0 Then
                existe_Server = 1
                Exit For
            End If
        Next
        If existe_Server = 1 Then
            Dim DTPersonal As DataTable = DSSERVER.Tables(0)
            ' The reply must carry the fingerprint table as Tables(1); a reply with only one table
            ' makes this line throw.
            Dim DTHuellas As DataTable = DSSERVER.Tables(1)
            If DTPersonal.Rows.Count > 0 Then
                For Each MyRow In DTPersonal.Rows
                    'rutinas de lectura '

                    Me.IdPersonal = CDbl(MyRow.Item("MX01_ID"))
                    Me.IdCliente = CDbl(MyRow.Item("MX00_IDCLIENTE"))
                    ' A null employee code becomes "0" here, whereas LeePersona requires a value.
                    Me.CodEmpleado = CStr(IIf(IsDBNull(MyRow.Item("MX01_CODEMPLEADO")) = True, "0", MyRow.Item("MX01_CODEMPLEADO")))
                    Me.Nombre = CStr(MyRow.Item("MX01_NOMBRE"))
                    Me.APaterno = CStr(MyRow.Item("MX01_APEPAT"))
                    Me.AMaterno = CStr(IIf(IsDBNull(MyRow.Item("MX01_APEMAT")) = True, "", MyRow.Item("MX01_APEMAT")))
                    ' Llena_Huellas runs once per personal row and never clears Huellas, so two
                    ' personal rows and three fingerprint rows leave six entries; the last row's
                    ' fields win.
                    Me.Rut = CStr(MyRow.Item("MX01_RUT")) : Llena_Huellas(DTHuellas)
                Next
            End If

        End If
    End Sub
End Class
