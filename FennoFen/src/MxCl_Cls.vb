''' <summary>
''' Wraps database operations that share one OleDb connection, passed to each constructor: company
''' records (MX06), special days (MX17), periodic purging of event and shift tables, and a
''' clock-change record (MX69). Company and day rows are soft-deleted by stamping FechaEliminacion,
''' and the existence and listing queries skip rows where it is set, while the Leer methods still
''' read them. InsertUpdate picks UPDATE or INSERT by calling the matching Existe method first, and
''' after an insert it takes the new key from Mx_Def_Generales.Identity. Statements use positional ?
''' placeholders, so parameters must be added in placeholder order.
''' </summary>
Public Class MxCl_Empresa
    ''' <summary>
    ''' Key of the loaded company. LeerEmpresa sets it before querying, and InsertUpdate overwrites
    ''' it on the object it was given after an insert.
    ''' </summary>
    Public Id As Double
    Public Id_Comuna As Double
    Public Id_Cliente As Double
    ''' <summary>
    ''' Only LeerEmpresa fills this field and Id_Ciudad, through the comuna → ciudad → region joins;
    ''' nothing here writes them back.
    ''' </summary>
    Public Id_Region As Double
    Public Id_Ciudad As Double
    Public Nombre As String
    Public Rut As String
    Public Direccion As String
    Public Contacto As String
    Public FonoContacto As String
    ''' <summary>
    ''' Shared by every method. OleDbCommand.ExecuteNonQuery needs it already open, while
    ''' DataAdapter.Fill opens and closes a closed connection on its own, so callers must open it
    ''' before any insert, update or annul.
    ''' </summary>
    Private cnBase As OleDb.OleDbConnection


    ''' <summary>
    ''' Builds a filtered SELECT in which each non-zero or non-empty argument adds one equality
    ''' condition, and returns the matching active rows. On any error, including a bad connection,
    ''' it returns Nothing instead of throwing.
    ''' </summary>
    Public Function Traer_Empresas(Optional ByVal Id_Empresa As Long = 0, _
     Optional ByVal Id_Comuna As Long = 0, _
     Optional ByVal Id_Cliente As Long = 0, _
     Optional ByVal Nombre As String = "", _
     Optional ByVal Rut As String = "", _
     Optional ByVal Direccion As String = "", _
     Optional ByVal Contacto As String = "", _
     Optional ByVal FonoContacto As String = "", _
     Optional ByVal MailContacto As String = "" _
    ) As DataTable

        Dim DA As OleDb.OleDbDataAdapter

        Dim SCRIPT As String = ""
        Dim DT As New DataTable
        Try
            ' IsNull turns null columns into 0 or '', so Traer_Empresas_Formato can write every
            ' row as attribute text.
            SCRIPT = "Select mx06_id , " & _
                    " IsNull(mx08_Id,0) as mx08_id, " & _
                    " IsNull(mx00_IdCliente,0) as mx00_idcliente, " & _
                    " IsNull(mx06_Nombre,'') as mx06_Nombre, " & _
                    " IsNull(mx06_Rut,'') as mx06_Rut, " & _
                    " IsNull(mx06_Direccion,'') as mx06_Direccion , " & _
                    " IsNull(mx06_Contacto,'') as mx06_Contacto, " & _
                    " IsNull(mx06_FonoContacto,'') as mx06_FonoContacto, " & _
                    " IsNull(mx06_MailContacto,'') as mx06_MailContacto " & _
                    " From mx06_Empresa "

            If Id_Empresa = 0 Then
                ' An always-true condition gives the WHERE clause a fixed start, so each optional
                ' filter below can simply append " and ...".
                SCRIPT &= " Where mx06_id=mx06_id "
            Else
                SCRIPT &= " Where mx06_id=? "
            End If

            ' Conditions are appended in the same order as the parameters added below. OleDb binds
            ' ? by position, not by the @ names, so the two sequences must stay aligned. For
            ' example, Id_Empresa=5 with Rut="X" yields "mx06_id=? and mx06_rut=?", bound as 5
            ' then "X".
            If Id_Comuna <> 0 Then SCRIPT &= " and mx08_id=?"
            If Id_Cliente <> 0 Then SCRIPT &= " and mx00_idcliente= ? "
            If Nombre <> "" Then SCRIPT &= " and mx06_nombre =? "
            If Rut <> "" Then SCRIPT &= " and mx06_rut=? "
            If Direccion <> "" Then SCRIPT &= " and mx06_Direccion=? "
            If Contacto <> "" Then SCRIPT &= " and mx06_contacto=? "
            If FonoContacto <> "" Then SCRIPT &= " and mx06_FonoContacto=? "
            If MailContacto <> "" Then SCRIPT &= " and mx06_MailContacto=? "
            ' Leaves out soft-deleted companies, matching the rule used by ExisteEmpresa.
            SCRIPT &= " and fechaeliminacion is null "

            DA = New OleDb.OleDbDataAdapter(SCRIPT, cnBase)
            If Id_Empresa <> 0 Then DA.SelectCommand.Parameters.Add("@mx06_id", Id_Empresa)
            If Id_Comuna <> 0 Then DA.SelectCommand.Parameters.Add("@mx08_id", Id_Comuna)
            If Id_Cliente <> 0 Then DA.SelectCommand.Parameters.Add("@mx00_idcliente", Id_Cliente)
            If Nombre <> "" Then DA.SelectCommand.Parameters.Add("@mx06_nombre", Nombre)
            If Rut <> "" Then DA.SelectCommand.Parameters.Add("@mx06_rut", Rut)
            If Direccion <> "" Then DA.SelectCommand.Parameters.Add("@mx06_Direccion", Direccion)
            If Contacto <> "" Then DA.SelectCommand.Parameters.Add("@mx06_contacto", Contacto)
            If FonoContacto <> "" Then DA.SelectCommand.Parameters.Add("@mx06_FonoContacto", FonoContacto)
            If MailContacto <> "" Then DA.SelectCommand.Parameters.Add("@mx06_MailContacto", MailContacto)
            ' AddWithKey copies the table's primary key into DT, so rows can be found by key after
            ' filling.
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DT)

            Return DT
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Output kinds for Traer_Empresas_Formato. TXT is accepted but produces an empty string.
    ''' </summary>
    Public Enum Tipo_Formatos
        XML = 1
        TXT = 2

    End Enum
    ''' <summary>
    ''' Expects a non-null table with the columns returned by Traer_Empresas. DataTable column
    ''' lookup ignores case, so "mx06_nombre" matches the "mx06_Nombre" alias.
    ''' </summary>
    Public Function Traer_Empresas_Formato(ByRef dtDatos As DataTable, ByVal Formato As Tipo_Formatos) As String
        Dim i As Long = 0
        Dim ls_Xml As String = ""
        Select Case Formato
            Case Tipo_Formatos.XML
                Dim Doc As New Xml.XmlDocument
                Dim Columna As Xml.XmlElement
                Dim Celda As Xml.XmlElement
                Columna = Doc.CreateElement("EMPRESAS")
                ' The first EMPRESA element is a prompt entry with empty ids and the text
                ' "Seleccione Empresa", placed ahead of the data rows. An empty table therefore
                ' still yields one element.
                Celda = Doc.CreateElement("EMPRESA")
                Celda.SetAttribute("ID_EMPRESA", "")
                Celda.SetAttribute("ID_COMUNA", "")
                Celda.SetAttribute("ID_CLIENTE", "")
                Celda.SetAttribute("NOMBRE_EMPRESA", "Seleccione Empresa")
                Celda.SetAttribute("RUT_EMPRESA", "")
                Columna.AppendChild(Celda)
                For i = 0 To dtDatos.Rows.Count - 1
                    Celda = Doc.CreateElement("EMPRESA")
                    Celda.SetAttribute("ID_EMPRESA", dtDatos.Rows(i).Item("mx06_id"))
                    Celda.SetAttribute("ID_COMUNA", dtDatos.Rows(i).Item("mx08_id"))
                    Celda.SetAttribute("ID_CLIENTE", dtDatos.Rows(i).Item("mx00_idcliente"))
                    Celda.SetAttribute("NOMBRE_EMPRESA", dtDatos.Rows(i).Item("mx06_nombre"))
                    Celda.SetAttribute("RUT_EMPRESA", dtDatos.Rows(i).Item("mx06_rut"))
                    Columna.AppendChild(Celda)
                Next
                Doc.AppendChild(Columna)
                ' OuterXml of a document built this way carries no declaration, so a UTF-8
                ' declaration line is put in front by hand.
                ls_Xml = "<?xml version=" & Chr(34) & "1.0" & Chr(34) & " encoding=" & Chr(34) & "UTF-8" & Chr(34) & " ?>" & vbCrLf & Doc.OuterXml

            Case Tipo_Formatos.TXT

        End Select
        Return ls_Xml
    End Function

    ''' <summary>
    ''' Soft-deletes a company by stamping both dates with the server time. It does nothing if the
    ''' company is missing or already annulled. Errors from the UPDATE are not caught.
    ''' </summary>
    Public Sub Anular_Empresa(ByVal IdEmpresa As Double)

        Dim SQL As String = ""
        Dim cmd As OleDb.OleDbCommand
        If ExisteEmpresa(IdEmpresa) Then
            SQL = ""
            SQL = " UPDATE  MX06_EMPRESA " & _
                        "                      SET     FechaEliminacion = getdate(),FechaActualizacion=getDate() " & _
                        " WHERE   MX06_id                       = ? "

            cmd = New OleDb.OleDbCommand(SQL, Me.cnBase)
            cmd.Parameters.Add("@MX06_id", IdEmpresa)
            cmd.ExecuteNonQuery()

        End If


    End Sub

    ''' <summary>
    ''' Returns True only for a row with this key whose FechaEliminacion is null. Any exception also
    ''' gives False, which InsertUpdate treats the same as a missing company.
    ''' </summary>
    Public Function ExisteEmpresa(ByVal IdEmpresa As Double) As Boolean
        Dim DA As OleDb.OleDbDataAdapter
        Dim resultado As Boolean = False
        Dim DT As New DataTable
        Dim Sql As String = ""
        Try
            Sql = " SELECT  *  " & _
                        "                             FROM    MX06_EMPRESA " & _
                        "                   WHERE   MX06_id       = ?  " & _
                        "             AND     FechaEliminacion is null  "


            DA = New OleDb.OleDbDataAdapter(Sql, Me.cnBase)
            ' The @ name does not matter. The single ? is bound by position.
            DA.SelectCommand.Parameters.Add("@MX01_id", IdEmpresa)
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DT)
            If DT.Rows.Count > 0 Then
                ExisteEmpresa = True
            Else
                ExisteEmpresa = False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads a company into this object's public fields by key. Because of the inner joins, a
    ''' company whose comuna, ciudad or region row is missing returns nothing. In that case, or on
    ''' any error, all fields except Id are reset to 0 or "".
    ''' </summary>
    Public Sub LeerEmpresa(ByVal IdEmpresa As Double)
        Id = IdEmpresa

        Dim DA As OleDb.OleDbDataAdapter
        Dim Sql As String = ""
        Dim DT As New DataTable
        Dim strsql As String = ""
        Try
            ' Unlike the other queries, this one does not filter on FechaEliminacion, so annulled
            ' companies can still be read. Id_Cliente is neither selected nor assigned.
            strsql = " SELECT dbo.MX06_EMPRESA.MX08_ID, dbo.MX06_EMPRESA.MX06_NOMBRE, dbo.MX06_EMPRESA.MX06_RUT, " & _
                    "dbo.MX06_EMPRESA.MX06_DIRECCION, dbo.MX06_EMPRESA.MX06_CONTACTO, " & _
                    " dbo.MX06_EMPRESA.MX06_FONOCONTACTO, dbo.MX15_CIUDAD.MX15_ID, " & _
                    " MX16_REGION.MX16_ID" & _
                    " FROM         dbo.MX06_EMPRESA INNER JOIN" & _
                        " dbo.MX08_COMUNA ON dbo.MX06_EMPRESA.MX08_ID = dbo.MX08_COMUNA.MX08_ID INNER JOIN" & _
                        " dbo.MX15_CIUDAD ON dbo.MX08_COMUNA.MX15_ID = dbo.MX15_CIUDAD.MX15_ID INNER JOIN" & _
                        " dbo.MX16_REGION ON dbo.MX15_CIUDAD.MX16_ID = MX16_REGION.MX16_ID" & _
                            " WHERE(dbo.MX06_EMPRESA.MX06_ID = ?)"

            DA = New OleDb.OleDbDataAdapter(strsql, Me.cnBase)
            DA.SelectCommand.Parameters.Add("@mx06_id", Id)
            DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
            DA.Fill(DT)
            If DT.Rows.Count > 0 Then
                ' Columns are read without IsNull, so a null Nombre, Rut or similar column makes
                ' the string assignment throw. The Catch then resets every field.
                Id_Region = DT.Rows(0).Item("mx16_Id")
                Id_Ciudad = DT.Rows(0).Item("mx15_Id")
                Id_Comuna = DT.Rows(0).Item("mx08_Id")
                Nombre = DT.Rows(0).Item("mx06_nombre")
                Rut = DT.Rows(0).Item("mx06_rut")
                Direccion = DT.Rows(0).Item("mx06_direccion")
                Contacto = DT.Rows(0).Item("mx06_contacto")
                FonoContacto = DT.Rows(0).Item("mx06_fonocontacto")
            Else
                Id_Region = 0
                Id_Ciudad = 0
                Id_Comuna = 0
                Nombre = ""
                Rut = ""
                Direccion = ""
                Contacto = ""
                FonoContacto = ""
            End If

        Catch ex As Exception
            Id_Region = 0
            Id_Ciudad = 0
            Id_Comuna = 0
            Nombre = ""
            Rut = ""
            Direccion = ""
            Contacto = ""
            FonoContacto = ""
        End Try
    End Sub

    ''' <summary>
    ''' Saves objEmpresa through this instance's connection. If ExisteEmpresa finds an active row
    ''' with objEmpresa.Id, that row is updated; otherwise a new row is inserted, so an Id of 0 or
    ''' an annulled company's Id always produces an insert.
    ''' </summary>
    Public Sub InsertUpdate(ByVal objEmpresa As MxCl_Empresa)
        Dim DA As OleDb.OleDbDataAdapter
        Dim DT As New DataTable
        Dim scriptInsert As String
        Dim scriptupdate As String = ""
        Dim cmd, cmd1 As OleDb.OleDbCommand

        scriptInsert = ""

        If ExisteEmpresa(objEmpresa.Id) Then
            scriptupdate = ""
            ' The update changes comuna, name, RUT, address and contact data but never
            ' mx00_IdCliente, so a company's client is fixed once it is inserted.
            scriptupdate = " UPDATE    mx06_Empresa " & _
                    "       SET " & _
                    "                                       mx08_Id   = ?  ," & _
                    "           mx06_Nombre    = ?  ," & _
                    "           mx06_Rut       = ?  ," & _
                    "           mx06_Direccion     = ?  ," & _
                    "           mx06_Contacto     = ?  ," & _
                    "           mx06_FonoContacto    = ? ," & _
                    "             FechaActualizacion    = GETDATE() " & _
                    "   WHERE     mx06_id" & vbTab & "        = ?   "



            cmd1 = New OleDb.OleDbCommand(scriptupdate, cnBase)
            cmd1.Parameters.Add("@Id_Comuna", objEmpresa.Id_Comuna)
            cmd1.Parameters.Add("@Nombre", objEmpresa.Nombre)
            cmd1.Parameters.Add("@Rut", objEmpresa.Rut)
            cmd1.Parameters.Add("@Direccion", objEmpresa.Direccion)
            cmd1.Parameters.Add("@Contacto", objEmpresa.Contacto)
            cmd1.Parameters.Add("@Fonocontacto", objEmpresa.FonoContacto)
            ' Id is added last because its ? is the last placeholder, in the WHERE clause.
            cmd1.Parameters.Add("@Id", objEmpresa.Id)
            cmd1.ExecuteNonQuery()

        Else
            scriptInsert = ""
            ' FechaEliminacion is not set, so the new row counts as active for ExisteEmpresa and
            ' Traer_Empresas.
            scriptInsert = " Insert INTO mx06_Empresa  " & _
                           " ( mx08_id, mx00_IdCliente,    mx06_nombre, " & _
                           "               mx06_Rut,                mx06_Direccion, " & _
                           "                  mx06_Contacto, " & _
                           "                mx06_Fonocontacto, " & _
                           "              FechaActualizacion) " & _
                              "            Values (?,?,?,?,?,?,?,GETDATE()) " & _
                           "        "
            cmd = New OleDb.OleDbCommand(scriptInsert, Me.cnBase)
            cmd.Parameters.Add("@mx08_Id", objEmpresa.Id_Comuna)
            cmd.Parameters.Add("@mx00_IdCliente", objEmpresa.Id_Cliente)
            cmd.Parameters.Add("@mx06_nombre", objEmpresa.Nombre)
            cmd.Parameters.Add("@mx06_Rut", objEmpresa.Rut)
            cmd.Parameters.Add("@mx06_Direccion", objEmpresa.Direccion)
            cmd.Parameters.Add("@mx06_Contacto", objEmpresa.Contacto)
            cmd.Parameters.Add("@mx06_Fonocontacto", objEmpresa.FonoContacto)
            cmd.ExecuteNonQuery()
            ' The new key is taken from Mx_Def_Generales.Identity on the same connection,
            ' immediately after the insert, and written back into the caller's object.
            objEmpresa.Id = Mx_Def_Generales.Identity(Me.cnBase)

        End If
    End Sub

    ''' <summary>
    ''' Inserts a company with only client, name, RUT, address and contact data. The comuna and
    ''' FechaActualizacion columns are left out, and defaults such as 0 or "" are stored as given.
    ''' Returns the key reported by Mx_Def_Generales.Identity.
    ''' </summary>
    Public Function Agregar_Empresa(Optional ByVal Id_Cliente As Long = 0, _
          Optional ByVal Nombre As String = "", _
          Optional ByVal Rut As String = "", _
          Optional ByVal Direccion As String = "", _
          Optional ByVal Contacto As String = "", _
          Optional ByVal FonoContacto As String = "" _
         ) As Long

        Dim ssql As String = ""
        Dim cmd As OleDb.OleDbCommand
        Dim Id_Insertado As Long = 0


        ssql = "INSERT INTO mx06_Empresa" & _
                "(" & _
                "mx00_idcliente, mx06_Nombre," & _
                "mx06_Rut," & _
                "mx06_Direccion," & _
                "mx06_Contacto, mx06_FonoContacto" & _
                ")" & _
                "VALUES (?,?,?,?,?,?)"

        cmd = New OleDb.OleDbCommand(ssql, cnBase)
        cmd.Parameters.Add("@mx00_idcliente", Id_Cliente)
        cmd.Parameters.Add("@mx06_Nombre", Nombre)
        cmd.Parameters.Add("@mx06_Rut", Rut)
        cmd.Parameters.Add("@mx06_Direccion", Direccion)
        cmd.Parameters.Add("@mx06_Contacto", Contacto)
        cmd.Parameters.Add("@mx06_FonoContacto", FonoContacto)

        cmd.ExecuteNonQuery()
        Id_Insertado = Mx_Def_Generales.Identity(Me.cnBase)


        cmd = Nothing
        Return Id_Insertado
    End Function

    ''' <summary>
    ''' Keeps the caller's connection reference. Each method here works through it, and none opens
    ''' or closes it.
    ''' </summary>
    Public Sub New(ByRef conexionSQL As OleDb.OleDbConnection)
        'Se toman las propiedades y metodos de conexión
        Me.cnBase = conexionSQL
    End Sub
End Class

''' <summary>
''' Purges old rows from event and shift-assignment tables, measured back from a reference date.
''' </summary>
Public Class MxCl_Elimina

    Private cnBase As OleDb.OleDbConnection

    ''' <summary>
    ''' Keeps the caller's connection reference. Every delete here uses ExecuteNonQuery, so the
    ''' connection must already be open.
    ''' </summary>
    Public Sub New(ByRef conexionSQL As OleDb.OleDbConnection)
        'Se toman las propiedades y metodos de conexión
        Me.cnBase = conexionSQL
    End Sub

    ''' <summary>
    ''' Runs the four purges in a fixed order with no transaction. If one throws, the later ones do
    ''' not run, and rows already deleted stay deleted.
    ''' </summary>
    Public Sub Eliminacion(ByVal fecha As Date)

        Elimina_Reg_Evento(fecha)
        Elimina_Evento_Fallido(fecha)
        Elimina_Evento_Fallido_NoAsig(fecha)
        Elimina_Asig_Turno(fecha)

    End Sub

    Public Sub Elimina_Reg_Evento(ByVal FechadeHoy As Date)
        ' Subtracts three days but keeps the time of day, unlike the other purges that use .Date.
        ' For a reference of day D at 15:30, the cutoff here is D-3 at 15:30.
        FechadeHoy = DateAdd(DateInterval.Day, -3, FechadeHoy)
        Dim SQL As String = ""
        Dim cmd As OleDb.OleDbCommand

        SQL = "  DELETE FROM mx13_Reg_Evento" & _
              "             "
        ' Only rows that have an id_servidor are removed. Rows with a null id_servidor are kept
        ' regardless of age.
        SQL &= " WHERE  id_servidor IS NOT NULL          "
        SQL &= " AND    fechaactualizacion <=    ?          "

        cmd = New OleDb.OleDbCommand(SQL, Me.cnBase)
        cmd.Parameters.Add("@fechaactualizacion", FechadeHoy)

        cmd.ExecuteNonQuery()
    End Sub

    Public Sub Elimina_Evento_Fallido(ByVal FechadeHoy As Date)
        ' The cutoff is three days back, truncated to midnight by .Date below. Day D at 15:30
        ' gives D-3 00:00, so rows stamped later on D-3 survive.
        FechadeHoy = DateAdd(DateInterval.Day, -3, FechadeHoy)
        Dim SQL As String = ""
        Dim cmd As OleDb.OleDbCommand

        SQL = "  DELETE FROM mx12_evnt_fallido" & _
              "             "
        SQL &= " WHERE  id_servidor IS NOT NULL          "
        SQL &= " AND    fechaactualizacion <= ?          "

        cmd = New OleDb.OleDbCommand(SQL, Me.cnBase)
        cmd.Parameters.Add("@fechaactualizacion", FechadeHoy.Date)

        cmd.ExecuteNonQuery()
    End Sub

    Public Sub Elimina_Evento_Fallido_NoAsig(ByVal FechadeHoy As Date)
        ' Uses the same three-day, midnight-truncated cutoff and the id_servidor rule as
        ' Elimina_Evento_Fallido.
        FechadeHoy = DateAdd(DateInterval.Day, -3, FechadeHoy)
        Dim SQL As String = ""
        Dim cmd As OleDb.OleDbCommand

        SQL = "  DELETE FROM MX21_EVNT_NOASIGN" & _
              "             "
        SQL &= " WHERE  id_servidor IS NOT NULL          "
        SQL &= " AND    fechaactualizacion <= ?          "

        cmd = New OleDb.OleDbCommand(SQL, Me.cnBase)
        cmd.Parameters.Add("@fechaactualizacion", FechadeHoy.Date)

        cmd.ExecuteNonQuery()
    End Sub

    Public Sub Elimina_Asig_Turno(ByVal FechadeHoy As Date)
        ' Uses a two-day window, and its WHERE has no id_servidor condition, so every assignment
        ' stamped on or before D-2 at 00:00 is deleted.
        FechadeHoy = DateAdd(DateInterval.Day, -2, FechadeHoy)
        Dim SQL As String = ""
        Dim cmd As OleDb.OleDbCommand

        SQL = "  DELETE FROM MX10_ASIGNACIONTURNO" & _
              "        "
        SQL &= " WHERE  fechaactualizacion <= ?          "

        cmd = New OleDb.OleDbCommand(SQL, Me.cnBase)
        cmd.Parameters.Add("@fechaactualizacion", FechadeHoy.Date)

        cmd.ExecuteNonQuery()
    End Sub

End Class
''' <summary>
''' Represents a special-day record (MX17) for a client, with a listing query, existence check, soft
''' delete, single-row load and save.
''' </summary>
Public Class MxCl_Dias
    Public Id As Double
    Public Fecha As Date
    Public Descripcion As String
    Public Id_Cliente As Double
    Private cnBase As OleDb.OleDbConnection


    ''' <summary>
    ''' Fecha is passed as a string and compared for equality with mx17_fecha. Unlike
    ''' Traer_Empresas, this method has no Try, so database errors reach the caller.
    ''' </summary>
    Public Function Traer_Dias(Optional ByVal Id_Dia As Long = 0, _
     Optional ByVal Fecha As String = "", _
     Optional ByVal Descripcion As String = "", _
     Optional ByVal Id_Cliente As Long = 0 _
       ) As DataTable

        Dim DA As OleDb.OleDbDataAdapter
        Dim DT As New DataTable

        Dim SCRIPT As String = " SELECT        MX17_ID, ISNULL(MX00_IDCLIENTE,0) as mx00_idcliente , IsNull(MX17_DESCRIPCION,'') as mx17_descripcion, IsNull(MX17_FECHA,'') as mx17_fecha FROM MX17_DIAS_ESPECIALES (nolock) "

        If Id_Dia = 0 Then
            ' An always-true base condition lets the optional filters below be appended with " and
            ' ...".
            SCRIPT &= " Where mx17_id=mx17_id "
        Else
            SCRIPT &= " Where mx17_id=? "
        End If

        If Fecha <> "" Then SCRIPT &= " and mx17_fecha=? "
        If Id_Cliente <> 0 Then SCRIPT &= " and mx00_idcliente=? "
        SCRIPT &= " and fechaeliminacion is null"


        DA = New OleDb.OleDbDataAdapter(SCRIPT, Me.cnBase)
        With DA
            ' The parameter name is unused by OleDb. Position is what matters, and the order here
            ' matches the order of the appended conditions.
            If Id_Dia <> 0 Then .SelectCommand.Parameters.Add("@mx06_id", Id_Dia)
            If Fecha <> "" Then .SelectCommand.Parameters.Add("@mx17_fecha", Fecha)
            If Id_Cliente <> 0 Then .SelectCommand.Parameters.Add("@mx00_idcliente", Id_Cliente)
            .MissingSchemaAction = MissingSchemaAction.AddWithKey
            .Fill(DT)
        End With
        DA = Nothing


        Return DT

    End Function
    ''' <summary>
    ''' Soft-deletes a special day by stamping FechaEliminacion and FechaActualizacion, but only if
    ''' ExisteDia finds it active.
    ''' </summary>
    Public Function Anular_Dia(ByVal IdDia As Double)

        If ExisteDia(IdDia) Then

            Dim Sql As String = ""
            Dim Cmd As OleDb.OleDbCommand

            Sql = " UPDATE  MX17_DIAS_ESPECIALES " & _
                        "          SET     FechaEliminacion = getdate(),FechaActualizacion=getDate() " & _
                        "  WHERE   MX17_id          = ?          "

            Cmd = New OleDb.OleDbCommand(Sql, cnBase)
            Cmd.Parameters.Add("@MX17_id", IdDia)
            Cmd.ExecuteNonQuery()
        End If
    End Function

    ''' <summary>
    ''' True only when an unannulled row with this key exists. There is no error handling, so a
    ''' failing query throws instead of returning False.
    ''' </summary>
    Public Function ExisteDia(ByVal IdDia As Double) As Boolean
        Dim DA As OleDb.OleDbDataAdapter
        Dim resultado As Boolean = False
        Dim DT As New DataTable

        Dim Sql As String = " SELECT  *  " & _
                    "                             FROM    MX17_DIAS_ESPECIALES " & _
                    "                   WHERE   MX17_id       = ?  " & _
                    "             AND     FechaEliminacion is null  "


        DA = New OleDb.OleDbDataAdapter(Sql, Me.cnBase)
        DA.SelectCommand.Parameters.Add("@MX17_id", IdDia)
        DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DA.Fill(DT)
        If DT.Rows.Count > 0 Then
            ExisteDia = True
        Else
            ExisteDia = False
        End If

    End Function

    ''' <summary>
    ''' Loads only Fecha and Descripcion. Annulled rows are still found, and when no row matches,
    ''' both fields keep whatever values they had.
    ''' </summary>
    Public Sub LeerDia(ByVal IdDia As Double)
        Id = IdDia

        Dim DA As OleDb.OleDbDataAdapter
        Dim Sql As String = ""
        Dim DT As New DataTable
        Dim Strsql As String = " SELECT  MX17_DIAS_ESPECIALES.MX17_ID,ISNULL(MX17_DIAS_ESPECIALES.MX00_IDCLIENTE,0)," & _
                    "dbo.MX17_DIAS_ESPECIALES.MX17_DESCRIPCION, dbo.MX17_DIAS_ESPECIALES.MX17_FECHA " & _
                    " FROM    MX17_DIAS_ESPECIALES WHERE MX17_DIAS_ESPECIALES.MX17_ID = ? "


        DA = New OleDb.OleDbDataAdapter(Strsql, Me.cnBase)
        DA.SelectCommand.Parameters.Add("@mx17_id", Id)
        DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DA.Fill(DT)
        If DT.Rows.Count > 0 Then
            Fecha = DT.Rows(0).Item("mx17_fecha")
            Descripcion = DT.Rows(0).Item("mx17_descripcion")
        End If

    End Sub

    ''' <summary>
    ''' Updates the day if ExisteDia finds it active; otherwise it inserts a new row and writes the
    ''' key from Mx_Def_Generales.Identity into objDia.Id.
    ''' </summary>
    Public Sub InsertUpdate(ByVal objDia As MxCl_Dias)
        Dim DA As OleDb.OleDbDataAdapter
        Dim DT As New DataTable
        Dim scriptInsert As String
        Dim scriptupdate As String
        Dim cmd, cmd1 As OleDb.OleDbCommand

        If ExisteDia(objDia.Id) Then

            scriptupdate = ""
            ' The update rewrites date and description only. The owning client, mx00_IdCliente, is
            ' set once by the insert branch.
            scriptupdate = " UPDATE    mx17_Dias_Especiales " & _
                    "               SET " & _
                    "                                                    mx17_fecha              = ?," & _
                    "                  mx17_descripcion        = ?," & _
                    "                  fechaactualizacion      = getdate()" & _
                    " WHERE     mx17_id" & vbTab & "                = ?        "


            cmd1 = New OleDb.OleDbCommand(scriptupdate, Me.cnBase)
            ' Parameters follow the placeholder order, with the WHERE key last.
            cmd1.Parameters.Add("@Fecha", objDia.Fecha)
            cmd1.Parameters.Add("@Descripcion", objDia.Descripcion)
            cmd1.Parameters.Add("@Id", objDia.Id)
            cmd1.ExecuteNonQuery()

        Else

            scriptInsert = ""
            scriptInsert = " Insert INTO mx17_Dias_Especiales  " & _
                           " ( mx00_IdCliente, " & _
                           "                   mx17_fecha, " & _
                           "                       mx17_descripcion, " & _
                           "                 fechaactualizacion) " & _
                              "             Values (?,?,?,getdate()) " & _
                           "         "
            cmd = New OleDb.OleDbCommand(scriptInsert, Me.cnBase)
            cmd.Parameters.Add("@mx00_IdCliente", objDia.Id_Cliente)
            cmd.Parameters.Add("@mx17_Fecha", objDia.Fecha)
            cmd.Parameters.Add("@mx17_Descripcion", objDia.Descripcion)
            cmd.ExecuteNonQuery()
            objDia.Id = Mx_Def_Generales.Identity(Me.cnBase)


        End If
    End Sub
    Public Sub New(ByRef conexionSQL As OleDb.OleDbConnection)
        'Se toman las propiedades y metodos de conexión
        Me.cnBase = conexionSQL
    End Sub
End Class

''' <summary>
''' Holds and updates the clock-change record in MX69_CAMBIOHORA, with a pending date and a state
''' value.
''' </summary>
Public Class MxCl_CambiodeHora
    Public FechadeCambio As Date
    Public EstadodeCambio As Integer
    Private cnBase As OleDb.OleDbConnection

    Public Sub New(ByRef conexionSQL As OleDb.OleDbConnection)
        'Se toman las propiedades y metodos de conexión
        Me.cnBase = conexionSQL
    End Sub

    ''' <summary>
    ''' Inserts a row with MX69_ID fixed at 1 and state 0, using the given date as the change date.
    ''' </summary>
    Public Sub GrabaCambio(ByVal Fecha As Date)
        Dim DT As New DataTable
        Dim scriptInsert As String
        Dim cmd As OleDb.OleDbCommand
        Dim Existe As Boolean = False

        scriptInsert = ""
        scriptInsert = " INSERT INTO MX69_CAMBIOHORA " & _
                "(MX69_ID, MX69_FECHADECAMBIO, MX69_ESTADOCAMBIO) " & _
                " VALUES (1,?,0)" & _
                "                                       "
        cmd = New OleDb.OleDbCommand(scriptInsert, Me.cnBase)
        cmd.Parameters.Add("MX69_FECHADECAMBIO", Fecha)
        cmd.ExecuteNonQuery()

    End Sub

    ''' <summary>
    ''' Copies the change date and state from the first row returned into the public fields. The
    ''' SELECT has no ORDER BY, so with several rows which one comes first is not defined. If the
    ''' table is empty, the fields keep their previous values.
    ''' </summary>
    Public Sub LeeTabla()

        'Se lee la Tabla 69

        Dim DA As OleDb.OleDbDataAdapter
        Dim DT As New DataTable
        Dim Sql As String
        Dim Existe As Boolean = False

        Sql = " SELECT * FROM MX69_CAMBIOHORA    " & _
              " "

        DA = New OleDb.OleDbDataAdapter(Sql, Me.cnBase)
        DA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        DA.Fill(DT)
        If DT.Rows.Count > 0 Then
            FechadeCambio = DT.Rows(0).Item("MX69_FECHADECAMBIO")
            EstadodeCambio = DT.Rows(0).Item("MX69_ESTADOCAMBIO")
        End If

    End Sub

    ''' <summary>
    ''' The UPDATE has no WHERE clause, so it sets the state and date on every row in the table.
    ''' </summary>
    Public Sub ActualizaCambio(ByVal Estado As Integer, ByVal FechaServidor As Date)
        Dim DT As New DataTable
        Dim Sql As String
        Dim cmd As OleDb.OleDbCommand
        Dim Existe As Boolean = False

        Sql = " UPDATE MX69_CAMBIOHORA SET MX69_ESTADOCAMBIO = ?, MX69_FECHADELCAMBIO = ? " & _
              " "
        cmd = New OleDb.OleDbCommand(Sql, Me.cnBase)
        cmd.Parameters.Add("MX69_ESTADOCAMBIO", Estado)
        ' The date parameter is typed explicitly as OleDbType.Date instead of being inferred from
        ' the value.
        cmd.Parameters.Add("MX69_FECHADELCAMBIO", FechaServidor).OleDbType = OleDb.OleDbType.Date
        cmd.ExecuteNonQuery()

    End Sub

End Class
