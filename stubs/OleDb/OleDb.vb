' STAND-IN for the Jet OLE DB provider (System.Data.OleDb with Microsoft.Jet.OLEDB.4.0).
' Mono has no OLE DB and there is no Jet engine here, so these System.Data.OleDb classes keep
' the database in a SQLite file (Mono.Data.Sqlite) at the path the connection string names.
' They translate the Jet SQL that BioSign sends (positional ?, @@Identity, TOP n, IIF/IsNull,
' FORMAT, + on text, ALTER COLUMN, SET t.col) and keep the Jet database password in the file.
' Only the members that BioSign calls are here.
Imports System.Data.Common
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Enum OleDbType
        Empty = 0
        [Date] = 7
        BigInt = 20
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        Private Shared FuncionesRegistradas As Boolean
        Private _cadena As String = ""
        Friend Interna As SqliteConnection
        Friend TransaccionActiva As OleDbTransaction

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            _cadena = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cadena
            End Get
            Set(ByVal value As String)
                _cadena = value
            End Set
        End Property

        Friend Shared Function Valor(ByVal cadena As String, ByVal clave As String) As String
            For Each parte As String In cadena.Split(";"c)
                Dim i As Integer = parte.IndexOf("="c)
                If i > 0 AndAlso String.Equals(parte.Substring(0, i).Trim(), clave, StringComparison.OrdinalIgnoreCase) Then
                    Return parte.Substring(i + 1).Trim()
                End If
            Next
            Return ""
        End Function

        ''' <summary>The file of a Jet connection string, as a path of this system.</summary>
        Friend Shared Function Archivo(ByVal cadena As String) As String
            Return Valor(cadena, "Data Source").Replace("\"c, "/"c)
        End Function

        Friend Shared Function Clave(ByVal cadena As String) As String
            Return Valor(cadena, "Jet OLEDB:Database Password")
        End Function

        Public ReadOnly Property Provider As String
            Get
                Return Valor(_cadena, "Provider")
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Archivo(_cadena)
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' ServerVersion is this fixed text whether or not the connection is open, while
                ' the real OleDbConnection asks the provider and throws InvalidOperationException
                ' on a closed connection.
                Return "04.00.0000"
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Interna Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Overrides Sub Open()
            If Interna IsNot Nothing Then Throw New InvalidOperationException("The connection is already open.")
            Dim ruta As String = Archivo(_cadena)
            ' A missing file throws FileNotFoundException in this stub, where the real Jet
            ' provider reports it as an OleDbException.
            If Not File.Exists(ruta) Then Throw New FileNotFoundException("Could not find file '" & ruta & "'.", ruta)
            RegistrarFunciones()
            Dim cn As New SqliteConnection("Data Source=" & ruta & ";Version=3;Default Timeout=60")
            cn.Open()
            Dim guardada As String = ClaveGuardada(cn)
            If guardada <> "" AndAlso guardada <> Clave(_cadena) Then
                cn.Close()
                ' A wrong password throws InvalidOperationException here, where the real Jet
                ' provider raises an OleDbException with this message.
                Throw New InvalidOperationException("Not a valid password.")
            End If
            Interna = cn
        End Sub

        ''' <summary>The Jet database password kept in the file ("" when it has none).</summary>
        Friend Shared Function ClaveGuardada(ByVal cn As SqliteConnection) As String
            Using cm As New SqliteCommand("SELECT name FROM sqlite_master WHERE name='MSysPassword'", cn)
                If cm.ExecuteScalar() Is Nothing Then Return ""
            End Using
            Using cm As New SqliteCommand("SELECT Clave FROM MSysPassword", cn)
                Dim v As Object = cm.ExecuteScalar()
                Return If(v Is Nothing OrElse IsDBNull(v), "", CStr(v))
            End Using
        End Function

        Friend Shared Sub GuardarClave(ByVal cn As SqliteConnection, ByVal clave As String)
            Using cm As New SqliteCommand("CREATE TABLE IF NOT EXISTS MSysPassword (Clave TEXT); DELETE FROM MSysPassword; INSERT INTO MSysPassword VALUES (@c)", cn)
                cm.Parameters.AddWithValue("@c", clave)
                cm.ExecuteNonQuery()
            End Using
        End Sub

        Public Overrides Sub Close()
            If TransaccionActiva IsNot Nothing Then TransaccionActiva.Rollback()
            If Interna IsNot Nothing Then
                Interna.Close()
                Interna.Dispose()
                Interna = Nothing
            End If
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return CType(BeginDbTransaction(IsolationLevel.ReadCommitted), OleDbTransaction)
        End Function

        ''' <summary>
        ''' The isolationLevel argument is ignored, so every transaction here reports ReadCommitted,
        ''' while the real OleDbTransaction reports the level it was begun with.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            If Interna Is Nothing Then Throw New InvalidOperationException("The connection is closed.")
            TransaccionActiva = New OleDbTransaction(Me, Interna.BeginTransaction())
            Return TransaccionActiva
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ''' <summary>Tables (user tables, TABLE_NAME at 2, TABLE_TYPE at 3) or Columns (COLUMN_NAME).</summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim tabla As New DataTable("SchemaTable")
            For Each nombre As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME"}
                tabla.Columns.Add(nombre, GetType(String))
            Next
            Dim filtroTabla As String = Nothing
            If restrictions IsNot Nothing AndAlso restrictions.Length > 2 AndAlso restrictions(2) IsNot Nothing Then filtroTabla = CStr(restrictions(2))
            Dim tablas As New List(Of String)
            Using cm As New SqliteCommand("SELECT name FROM sqlite_master WHERE type='table' AND name NOT LIKE 'sqlite%' AND name NOT LIKE 'MSys%' ORDER BY name", Interna)
                Using dr As SqliteDataReader = cm.ExecuteReader()
                    While dr.Read()
                        If filtroTabla Is Nothing OrElse String.Equals(filtroTabla, dr.GetString(0), StringComparison.OrdinalIgnoreCase) Then tablas.Add(dr.GetString(0))
                    End While
                End Using
            End Using
            If schema = OleDbSchemaGuid.Tables Then
                tabla.Columns.Add("TABLE_TYPE", GetType(String))
                Dim tipo As String = Nothing
                If restrictions IsNot Nothing AndAlso restrictions.Length > 3 AndAlso restrictions(3) IsNot Nothing Then tipo = CStr(restrictions(3))
                If tipo Is Nothing OrElse tipo = "TABLE" Then
                    For Each t As String In tablas
                        tabla.Rows.Add(Nothing, Nothing, t, "TABLE")
                    Next
                End If
            ElseIf schema = OleDbSchemaGuid.Columns Then
                tabla.Columns.Add("COLUMN_NAME", GetType(String))
                tabla.Columns.Add("ORDINAL_POSITION", GetType(Long))
                ' DATA_TYPE holds SQLite's declared type name as text, while the real Columns
                ' rowset gives the numeric OLE DB type code. System tables and views never appear
                ' here, and any schema but Tables or Columns throws NotSupportedException below,
                ' unlike the real provider.
                tabla.Columns.Add("DATA_TYPE", GetType(String))
                For Each t As String In tablas
                    Using cm As New SqliteCommand("PRAGMA table_info([" & t & "])", Interna)
                        Using dr As SqliteDataReader = cm.ExecuteReader()
                            While dr.Read()
                                tabla.Rows.Add(Nothing, Nothing, t, dr("name"), CLng(dr("cid")) + 1, dr("type"))
                            End While
                        End Using
                    End Using
                Next
            Else
                Throw New NotSupportedException("Schema " & schema.ToString())
            End If
            Return tabla
        End Function

        Private Shared Sub RegistrarFunciones()
            If FuncionesRegistradas Then Return
            SyncLock GetType(OleDbConnection)
                If Not FuncionesRegistradas Then
                    SqliteFunction.RegisterFunction(GetType(FuncionIsNull))
                    SqliteFunction.RegisterFunction(GetType(FuncionFormat))
                    SqliteFunction.RegisterFunction(GetType(FuncionGetDate))
                    SqliteFunction.RegisterFunction(GetType(FuncionNow))
                    FuncionesRegistradas = True
                End If
            End SyncLock
        End Sub
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction

        Private ReadOnly _conexion As OleDbConnection
        Friend Interna As SqliteTransaction

        Friend Sub New(ByVal conexion As OleDbConnection, ByVal interna As SqliteTransaction)
            _conexion = conexion
            Me.Interna = interna
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _conexion
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return IsolationLevel.ReadCommitted
            End Get
        End Property

        Public Overrides Sub Commit()
            ' Commit on a finished transaction fails here with NullReferenceException because
            ' Interna is Nothing, and a second Rollback does nothing. The real OleDbTransaction
            ' throws InvalidOperationException in both cases.
            Interna.Commit()
            Terminar()
        End Sub

        Public Overrides Sub Rollback()
            If Interna IsNot Nothing Then Interna.Rollback()
            Terminar()
        End Sub

        Private Sub Terminar()
            Interna = Nothing
            If _conexion.TransaccionActiva Is Me Then _conexion.TransaccionActiva = Nothing
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        ''' <summary>
        ''' A new parameter starts here with OleDbType Empty and DbType Object, where the real
        ''' OleDbParameter starts as VarWChar with DbType String.
        ''' </summary>
        Private _tipo As OleDbType
        Private _dbType As DbType = DbType.Object
        Private _valor As Object

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            _valor = value
        End Sub

        Public Sub New(ByVal name As String, ByVal dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub

        Public Property OleDbType As OleDbType
            Get
                Return _tipo
            End Get
            Set(ByVal value As OleDbType)
                _tipo = value
                ' Only Date and BigInt map to a DbType here, and any other OleDbType gives Object.
                ' Setting DbType leaves OleDbType unchanged, whereas the real class keeps the two
                ' in step for every type.
                _dbType = If(value = OleDbType.Date, DbType.DateTime, If(value = OleDbType.BigInt, DbType.Int64, DbType.Object))
            End Set
        End Property

        Public Overrides Property DbType As DbType
            Get
                Return _dbType
            End Get
            Set(ByVal value As DbType)
                _dbType = value
            End Set
        End Property

        Public Overrides Sub ResetDbType()
            _dbType = DbType.Object
        End Sub

        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current

        Public Overrides Property Value As Object
            Get
                Return _valor
            End Get
            Set(ByVal value As Object)
                _valor = value
            End Set
        End Property

        ''' <summary>The value as SQLite stores it: dates as sortable text, day first when given as text.</summary>
        Friend Function ValorSqlite() As Object
            Dim v As Object = _valor
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Dim soloFecha As Boolean = (_dbType = DbType.Date)
            If TypeOf v Is String AndAlso (soloFecha OrElse _dbType = DbType.DateTime OrElse Regex.IsMatch(CStr(v), "^\s*\d{1,2}/\d{1,2}/\d{4}(\s+\d{1,2}:\d{2}(:\d{2})?)?\s*$")) Then
                Dim f As DateTime
                If DateTime.TryParseExact(CStr(v).Trim(), {"d/M/yyyy H:mm:ss", "d/M/yyyy H:mm", "d/M/yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, f) _
                    OrElse DateTime.TryParse(CStr(v), CultureInfo.CurrentCulture, DateTimeStyles.None, f) Then v = f
            End If
            If TypeOf v Is DateTime Then
                Dim f As DateTime = CDate(v)
                Return If(soloFecha, f.Date, f).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            End If
            ' True is stored as 1 here, where Jet's Yes/No fields hold True as -1.
            If TypeOf v Is Boolean Then Return If(CBool(v), 1L, 0L)
            If TypeOf v Is Decimal Then
                Dim d As Decimal = CDec(v)
                If d = Decimal.Truncate(d) AndAlso Math.Abs(d) < Long.MaxValue Then Return CLng(d)
                Return CDbl(d)
            End If
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then Return CLng(v)
            Return v
        End Function
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection

        Private ReadOnly _lista As New List(Of OleDbParameter)

        Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
            ' Nothing is accepted and added here, where the real collection throws
            ' ArgumentNullException.
            _lista.Add(value)
            Return value
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal oleDbType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, oleDbType))
        End Function

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            _lista.Add(CType(value, OleDbParameter))
            Return _lista.Count - 1
        End Function

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each v As Object In values
                Add(v)
            Next
        End Sub

        Public Overrides Sub Clear()
            _lista.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return _lista.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(_lista, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _lista.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return _lista.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return _lista(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return _lista(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return _lista.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return _lista.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            _lista.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides ReadOnly Property IsFixedSize As Boolean = False
        Public Overrides ReadOnly Property IsReadOnly As Boolean = False
        Public Overrides ReadOnly Property IsSynchronized As Boolean = False

        Public Overrides Sub Remove(ByVal value As Object)
            _lista.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            _lista.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            _lista.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            _lista(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            _lista(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _lista
            End Get
        End Property

        Default Public Shadows Property Item(ByVal index As Integer) As OleDbParameter
            Get
                Return _lista(index)
            End Get
            Set(ByVal value As OleDbParameter)
                _lista(index) = value
            End Set
        End Property

        Default Public Shadows Property Item(ByVal parameterName As String) As OleDbParameter
            Get
                ' An unknown name gives an index of -1, so List throws ArgumentOutOfRangeException
                ' here, while the real collection throws IndexOutOfRangeException.
                Return _lista(IndexOf(parameterName))
            End Get
            Set(ByVal value As OleDbParameter)
                _lista(IndexOf(parameterName)) = value
            End Set
        End Property
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand

        Private _conexion As OleDbConnection
        Private _transaccion As OleDbTransaction
        Private ReadOnly _parametros As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            _conexion = connection
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection, ByVal transaction As OleDbTransaction)
            Me.New(cmdText, connection)
            _transaccion = transaction
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' CommandType is never read, and Preparar always runs CommandText as SQL text. The real
        ''' OleDbCommand also runs StoredProcedure and TableDirect commands.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

        Public Shadows Property Connection As OleDbConnection
            Get
                Return _conexion
            End Get
            Set(ByVal value As OleDbConnection)
                _conexion = value
            End Set
        End Property

        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return _transaccion
            End Get
            Set(ByVal value As OleDbTransaction)
                _transaccion = value
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _parametros
            End Get
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _conexion
            End Get
            Set(ByVal value As DbConnection)
                _conexion = CType(value, OleDbConnection)
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _transaccion
            End Get
            Set(ByVal value As DbTransaction)
                _transaccion = CType(value, OleDbTransaction)
            End Set
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _parametros
            End Get
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub, while the real OleDbCommand passes both to
        ''' the provider.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        ''' <summary>The SQLite command for this Jet command, with the ? parameters bound by position.</summary>
        Private Function Preparar() As SqliteCommand
            If _conexion Is Nothing OrElse _conexion.Interna Is Nothing Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection.")
            Dim sql As String = TraductorJet.Traducir(CommandText, _conexion.Interna)
            Dim cm As New SqliteCommand(sql, _conexion.Interna)
            ' A timeout below 60 seconds is raised to 60 here, while the real command uses
            ' CommandTimeout as set.
            cm.CommandTimeout = Math.Max(CommandTimeout, 60)
            ' With no Transaction set, the command joins the connection's pending transaction
            ' here. The real OleDbCommand instead throws InvalidOperationException when the
            ' connection has a pending transaction that the command does not name.
            Dim tr As OleDbTransaction = If(_transaccion, _conexion.TransaccionActiva)
            If tr IsNot Nothing AndAlso tr.Interna IsNot Nothing Then cm.Transaction = tr.Interna
            For i As Integer = 0 To _parametros.Count - 1
                cm.Parameters.Add(New SqliteParameter("@p" & i, _parametros(i).ValorSqlite()))
            Next
            Return cm
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cm As SqliteCommand = Preparar()
                Return cm.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using cm As SqliteCommand = Preparar()
                Return cm.ExecuteScalar()
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Dim cm As SqliteCommand = Preparar()
            ' CloseConnection is stripped, so closing this reader never closes the connection,
            ' unlike the real OleDbDataReader.
            Return New OleDbDataReader(cm.ExecuteReader(behavior And Not CommandBehavior.CloseConnection), cm)
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader

        Private ReadOnly _lector As SqliteDataReader
        Private ReadOnly _comando As SqliteCommand

        Friend Sub New(ByVal lector As SqliteDataReader, ByVal comando As SqliteCommand)
            _lector = lector
            _comando = comando
        End Sub

        Public Overrides Sub Close()
            _lector.Close()
            _comando.Dispose()
        End Sub

        ''' <summary>As Mono.Data.Sqlite gives it: sizes from the declared types (TEXT(14)), dates, AutoNumber keys, as Jet does.</summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Return _lector.GetSchemaTable()
        End Function

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _lector.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _lector.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _lector.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _lector.RecordsAffected
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property

        Public Overrides Function NextResult() As Boolean
            Return _lector.NextResult()
        End Function

        Public Overrides Function Read() As Boolean
            Return _lector.Read()
        End Function

        ''' <summary>
        ''' These getters convert whatever value is stored, where the real OleDbDataReader throws
        ''' InvalidCastException when the column's type differs. GetString on a Null returns
        ''' String.Empty here rather than throwing.
        ''' </summary>
        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Byte, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _lector.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer() As Char, ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return _lector.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return _lector.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As DateTime
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return _lector.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return _lector.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return _lector.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return _lector.GetOrdinal(name)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return Convert.ToString(GetValue(ordinal))
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return _lector.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values() As Object) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return _lector.IsDBNull(ordinal)
        End Function
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        ''' <summary>
        ''' RowUpdating uses the general EventHandler(Of RowUpdatingEventArgs) here, unlike the real
        ''' adapter's OleDbRowUpdatingEventHandler with OleDbRowUpdatingEventArgs.
        ''' </summary>
        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New()
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnectionString As String)
            SelectCommand = New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString))
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return CType(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand As OleDbCommand
            Get
                Return CType(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As OleDbCommand
            Get
                Return CType(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New()
            QuotePrefix = "["
            QuoteSuffix = "]"
        End Sub

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Me.New()
            DataAdapter = adapter
        End Sub

        ''' <summary>
        ''' ApplyParameterInfo is empty, so built parameters get no OleDbType from the schema row,
        ''' unlike the real OleDbCommandBuilder.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "?"
        End Function

        ''' <summary>Commands it builds run inside the transaction of the adapter's select command.</summary>
        Protected Overrides Function InitializeCommand(ByVal command As DbCommand) As DbCommand
            Dim cm As DbCommand = MyBase.InitializeCommand(command)
            Dim origen As OleDbCommand = CType(DataAdapter, OleDbDataAdapter).SelectCommand
            If origen IsNot Nothing Then
                cm.Connection = origen.Connection
                cm.Transaction = origen.Transaction
            End If
            Return cm
        End Function

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            Dim a As OleDbDataAdapter = CType(adapter, OleDbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler a.RowUpdating, AddressOf AlActualizar
            Else
                AddHandler a.RowUpdating, AddressOf AlActualizar
            End If
        End Sub

        Private Sub AlActualizar(ByVal sender As Object, ByVal e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

    ''' <summary>Jet SQL as SQLite runs it.</summary>
    Friend NotInheritable Class TraductorJet
        Private Sub New()
        End Sub

        Public Shared Function Traducir(ByVal sql As String, ByVal cn As SqliteConnection) As String
            ' String literals are set aside so the rewrites touch only the SQL around them.
            Dim literales As New List(Of String)
            Dim s As String = Regex.Replace(sql, "'(?:[^']|'')*'", Function(m)
                                                                     literales.Add(m.Value)
                                                                     Return ChrW(1) & (literales.Count - 1) & ChrW(2)
                                                                 End Function)
            s = s.Trim().TrimEnd(";"c)
            Dim n As Integer = 0
            s = Regex.Replace(s, "\?", Function(m)
                                           n += 1
                                           Return "@p" & (n - 1)
                                       End Function)
            s = Regex.Replace(s, "@@identity", "last_insert_rowid()", RegexOptions.IgnoreCase)
            ' ISNULL is an operator in SQLite, so Jet's IsNull() goes by another name.
            s = Regex.Replace(s, "\bIsNull\s*\(", "JET_ISNULL(", RegexOptions.IgnoreCase)
            ' + next to a text literal joins text, as Jet does.
            s = Regex.Replace(s, "\+(?=\s*\x01)", "||")
            s = Regex.Replace(s, "(?<=\x02\s*)\+", "||")
            ' TOP n of the outer select becomes LIMIT n.
            Dim top As Match = Regex.Match(s, "\bSELECT\s+(DISTINCT\s+)?TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then
                s = s.Remove(top.Index, top.Length).Insert(top.Index, "SELECT " & top.Groups(1).Value) & " LIMIT " & top.Groups(2).Value
            End If
            ' UPDATE t SET t.col = ...: SQLite names the columns of the updated table bare.
            Dim upd As Match = Regex.Match(s, "^UPDATE\s+\[?(\w+)\]?\s+", RegexOptions.IgnoreCase)
            If upd.Success Then
                s = Regex.Replace(s, "\[?\b" & upd.Groups(1).Value & "\]?\.(?=\[?\w)", "", RegexOptions.IgnoreCase)
            End If
            Dim alter As Match = Regex.Match(s, "^ALTER\s+TABLE\s+\[?(\w+)\]?\s+ALTER\s+COLUMN\s+\[?(\w+)\]?\s+(.+)$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If alter.Success Then
                CambiarTipoColumna(cn, alter.Groups(1).Value, alter.Groups(2).Value, Restaurar(alter.Groups(3).Value, literales))
                Return "SELECT 0 WHERE 0"
            End If
            s = Regex.Replace(s, "^(ALTER\s+TABLE\s+\[?\w+\]?\s+)ADD\s+(?!COLUMN\b)", "$1ADD COLUMN ", RegexOptions.IgnoreCase)
            Return Restaurar(s, literales)
        End Function

        Private Shared Function Restaurar(ByVal s As String, ByVal literales As List(Of String)) As String
            Return Regex.Replace(s, "\x01(\d+)\x02", Function(m) literales(CInt(m.Groups(1).Value)))
        End Function

        ''' <summary>Jet's ALTER COLUMN: the rows stay, the column's declared type changes.</summary>
        Private Shared Sub CambiarTipoColumna(ByVal cn As SqliteConnection, ByVal tabla As String, ByVal columna As String, ByVal tipo As String)
            Dim crear As String
            Using cm As New SqliteCommand("SELECT sql FROM sqlite_master WHERE type='table' AND name=@t COLLATE NOCASE", cn)
                cm.Parameters.AddWithValue("@t", tabla)
                crear = CStr(cm.ExecuteScalar())
            End Using
            Dim m As Match = Regex.Match(crear, "([(,]\s*\[?" & columna & "\]?\s+)([^,()]+(\([^)]*\))?[^,()]*)", RegexOptions.IgnoreCase)
            If Not m.Success Then Throw New InvalidOperationException("Column " & columna & " not found in " & tabla)
            Dim nuevo As String = crear.Substring(0, m.Groups(2).Index) & tipo & crear.Substring(m.Groups(2).Index + m.Groups(2).Length)
            Dim version As Long
            Using cm As New SqliteCommand("PRAGMA schema_version", cn)
                version = CLng(cm.ExecuteScalar())
            End Using
            Using cm As New SqliteCommand("PRAGMA writable_schema=ON; UPDATE sqlite_master SET sql=@s WHERE type='table' AND name=@t COLLATE NOCASE; PRAGMA schema_version=" & (version + 1) & "; PRAGMA writable_schema=OFF;", cn)
                cm.Parameters.AddWithValue("@s", nuevo)
                cm.Parameters.AddWithValue("@t", tabla)
                cm.ExecuteNonQuery()
            End Using
        End Sub
    End Class

    ''' <summary>Jet's IsNull(x) (True when x is Null) and SQL Server's ISNULL(x, y).</summary>
    <SqliteFunction(Name:="JET_ISNULL", Arguments:=-1, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FuncionIsNull
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Dim nulo As Boolean = args(0) Is Nothing OrElse IsDBNull(args(0))
            ' With one argument a Null gives 1 here, where Jet's IsNull returns True as -1.
            If args.Length = 1 Then Return If(nulo, 1L, 0L)
            Return If(nulo, args(1), args(0))
        End Function
    End Class

    ''' <summary>Jet's FORMAT(x, '@' | 'YYYYMMDD' | 'DD/MM/YYYY' | 'HH:MM'); MM after HH is minutes.</summary>
    <SqliteFunction(Name:="FORMAT", Arguments:=2, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FuncionFormat
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            If args(0) Is Nothing OrElse IsDBNull(args(0)) Then Return DBNull.Value
            Dim formato As String = Convert.ToString(args(1)).ToUpperInvariant()
            Dim texto As String = Convert.ToString(args(0), CultureInfo.InvariantCulture)
            If formato = "@" Then Return texto
            Dim f As DateTime
            If Not DateTime.TryParse(texto, CultureInfo.InvariantCulture, DateTimeStyles.None, f) Then Return texto
            Dim net As String = formato.Replace("YYYY", "yyyy").Replace("DD", "dd").Replace("HH:MM", "HH:mm").Replace("NN", "mm")
            Return f.ToString(net, CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="GETDATE", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FuncionGetDate
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class

    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Friend NotInheritable Class FuncionNow
        Inherits SqliteFunction
        Public Overrides Function Invoke(ByVal args() As Object) As Object
            Return DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
        End Function
    End Class
End Namespace
