' Inspects and alters a database schema through the single OleDbConnection given to the
' constructor, which must be open for the schema and command calls. Existence checks read OLE DB
' schema rowsets. The column-changing methods call ExisteTabla and ExisteColumna first, so they do
' nothing when the table is missing or the column is already in the wanted state. Table, column
' and type text are concatenated into SQL exactly as given.
Imports System.Data.OleDb
Public Class MxCl_Estructura
    Private Con As OleDbConnection
    Sub New(ByRef Conexion As OleDbConnection)
        Con = Conexion
    End Sub
    ''' <summary>
    ''' Restricting TABLE_NAME returns one schema row per column of that table. ArrayList.Contains
    ''' compares with Equals, so the column name must match exactly, case included. An unknown table
    ''' gives no rows and False.
    ''' </summary>
    Function ExisteColumna(ByVal Tabla As String, ByVal Columna As String) As Boolean
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Restricciones(3) As Object
        Restricciones(0) = Nothing ' TABLE_CATALOG
        Restricciones(1) = Nothing ' TABLE_SCHEMA
        Restricciones(2) = Tabla 'TABLE_NAME
        Restricciones(3) = Nothing ' COLUMN_NAME
        dt = Con.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, Restricciones)
        Dim arrColumnas As New ArrayList
        For Each dr In dt.Rows
            arrColumnas.Add(dr("COLUMN_NAME"))
        Next

        Return arrColumnas.Contains(Columna)
    End Function
    Function ListarColumnas(ByVal Tabla As String) As String()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Restricciones(3) As Object
        Restricciones(0) = Nothing ' TABLE_CATALOG
        Restricciones(1) = Nothing ' TABLE_SCHEMA
        Restricciones(2) = Tabla 'TABLE_NAME
        Restricciones(3) = Nothing ' COLUMN_NAME
        dt = Con.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, Restricciones)
        Dim arrColumnas As New ArrayList
        For Each dr In dt.Rows
            arrColumnas.Add(dr("COLUMN_NAME"))
        Next

        Return CType(arrColumnas.ToArray(GetType(String)), String())
    End Function
    ''' <summary>
    ''' WHERE 1=2 returns no rows, so FillSchema reads only the column metadata. Returns Nothing
    ''' when the query fails or when the table has no column of that name.
    ''' </summary>
    Public Function TraerColumna(ByVal Tabla As String, ByVal Columna As String) As DataColumn
        Dim dac As OleDbDataAdapter
        Dim dtc As DataTable
        Dim ColumnaDevuelta As DataColumn
        Try
            Dim Comando As String = "SELECT * FROM " & Tabla & " WHERE 1=2"

            dac = New OleDbDataAdapter(Comando, Con)
            dtc = New DataTable
            dac.FillSchema(dtc, SchemaType.Mapped)
            dac = Nothing
            ColumnaDevuelta = dtc.Columns(Columna)
            Return ColumnaDevuelta
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' CadenaCreacion is appended verbatim after the column name, so it must be a full type and
    ''' nullability clause like the examples below.
    ''' </summary>
    Sub CrearColumna(ByVal Tabla As String, ByVal Columna As String, ByVal CadenaCreacion As String)
        ' CadenaCreacion = NUMBER(1,1) NULL
        '                = CHAR(11) NOT NULL 

        If ExisteTabla(Tabla) Then
            If Not ExisteColumna(Tabla, Columna) Then
                Dim Comando As String = "ALTER TABLE " & Tabla & " ADD " & Columna & " " & CadenaCreacion
                Dim szSQl As OleDbCommand

                szSQl = New OleDbCommand(Comando, Con)
                szSQl.ExecuteNonQuery()
            End If
        End If
    End Sub
    Sub AlterarColumna(ByVal Tabla As String, ByVal Columna As String, ByVal CadenaAlteracion As String)
        ' CadenaAlteracion = NUMBER(1,1) NULL
        '                  = CHAR(11) NOT NULL 

        If ExisteTabla(Tabla) Then
            If ExisteColumna(Tabla, Columna) Then
                Dim Comando As String = "ALTER TABLE " & Tabla & " ALTER COLUMN " & Columna & " " & CadenaAlteracion
                Dim szSQl As OleDbCommand
                szSQl = New OleDbCommand(Comando, Con)
                szSQl.ExecuteNonQuery()
            End If
        End If
    End Sub
    Function ListarTablas() As String()
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Restricciones(3) As Object
        Restricciones(0) = Nothing ' TABLE_CATALOG
        Restricciones(1) = Nothing ' TABLE_SCHEMA
        Restricciones(2) = Nothing ' TABLE_NAME
        ' The fourth restriction of the Tables rowset is TABLE_TYPE. The value "TABLE" keeps user
        ' tables and leaves out views and system tables.
        Restricciones(3) = "TABLE" ' TYPE
        dt = Con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Restricciones)
        Dim arrTablas As New ArrayList
        For Each dr In dt.Rows
            arrTablas.Add(dr("TABLE_NAME"))
        Next
        Return CType(arrTablas.ToArray(GetType(String)), String())
    End Function
    Function ExisteTabla(ByVal Tabla As String) As Boolean
        Dim dt As DataTable
        Dim dr As DataRow
        Dim Restricciones(3) As Object
        Restricciones(0) = Nothing ' TABLE_CATALOG
        Restricciones(1) = Nothing ' TABLE_SCHEMA
        Restricciones(2) = Nothing ' TABLE_NAME
        Restricciones(3) = "TABLE" ' TYPE
        dt = Con.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, Restricciones)
        Dim arrTablas As New ArrayList
        For Each dr In dt.Rows
            arrTablas.Add(dr("TABLE_NAME"))
        Next
        ' Matches the name exactly, case included, against all user table names. CrearColumna and
        ' AlterarColumna rely on this, so a name with different casing makes them do nothing.
        Return arrTablas.Contains(Tabla)
    End Function
    ''' <summary>
    ''' Returns the DATA_TYPE of the MX01_CODEMPLEADO column of the given table, read from
    ''' INFORMATION_SCHEMA, with the table bound to the positional ? parameter. Rows(0) throws if
    ''' the query yields no row.
    ''' </summary>
    Function Tipo_de_Campo_BD(ByVal Tabla As String) As String
        Dim dtCampos As New DataTable
        Dim SQL As String = "SELECT DATA_TYPE " & _
        "FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = ? " & _
        "AND COLUMN_NAME = 'MX01_CODEMPLEADO'"
        Dim Acampos As New OleDbDataAdapter(SQL, Con)
        Acampos.SelectCommand.Parameters.AddWithValue("@Tabla", Tabla)
        Acampos.MissingSchemaAction = MissingSchemaAction.AddWithKey
        Acampos.Fill(dtCampos)
        Return dtCampos.Rows(0).Item(0)
    End Function

    ''' <summary>
    ''' Sets Campo to Valor in every row of Tabla, since there is no WHERE clause. Valor is pasted
    ''' into the SQL as literal text, so text values must arrive already quoted. Uses the cnbase
    ''' argument, not the connection held by the class.
    ''' </summary>
    Sub Inicializa_Campo(ByVal Tabla As String, ByVal Campo As String, ByVal Valor As String, ByRef cnbase As OleDbConnection)

        Dim Sql As String = ""
        Dim Rz As OleDbCommand
        Sql = ""
        Sql = " UPDATE  " & Tabla
        Sql += " SET    " & Campo & " = " & Valor
        Rz = New OleDbCommand(Sql, cnbase)
        Rz.ExecuteNonQuery()
    End Sub
End Class
