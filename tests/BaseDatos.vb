Imports System.IO
Imports System.Data.OleDb

''' <summary>Test databases: a fresh client database built from the schema that ships with FennoFen.</summary>
Public Module BaseDatos
    ''' <summary>
    ''' The repository root is two folders above the folder holding the test assembly. NuevaBase
    ''' reads the client schema from under it.
    ''' </summary>
    Public ReadOnly RaizRepositorio As String = Path.GetFullPath(Path.Combine(TestContext_Dir(), "..", ".."))

    Private Function TestContext_Dir() As String
        Return Path.GetDirectoryName(GetType(BaseDatos).Assembly.Location)
    End Function

    Public Const PuntoPrueba As String = "101"
    Public Const ClavePunto As String = "<CLIENT_PASSWORD_HASH>"

    ''' <summary>A terminal config (ConfXML.xml) whose HTTP1..HTTP4 point at the server replacement.</summary>
    Public Function NuevaConfig(Optional ByVal carpeta As String = Nothing, Optional ByVal host As String = Nothing) As String
        ' Without a folder, each call gets its own folder under the temp directory, named from a
        ' new GUID, so tests do not share configs.
        If carpeta Is Nothing Then carpeta = Path.Combine(Path.GetTempPath(), "conf_" & Guid.NewGuid.ToString("N"))
        If host Is Nothing Then host = Servidor.Host
        Directory.CreateDirectory(carpeta)
        Dim ruta As String = Path.Combine(carpeta, "ConfXML.xml")
        ' The same host goes into all four HTTP entries, and IMPRESORA starts empty, which the
        ' printing tests later replace by text substitution.
        File.WriteAllText(ruta, "<?xml version=""1.0"" standalone=""yes""?>" & vbCrLf &
            "<CONFIGURACION><IDPUNTO>" & PuntoPrueba & "</IDPUNTO><HTTP1>" & host & "</HTTP1><HTTP2>" & host & "</HTTP2><HTTP3>" & host & "</HTTP3><HTTP4>" & host & "</HTTP4>" &
            "<IDCLIENTE>1</IDCLIENTE><SHOWDIALOGSYNC>0</SHOWDIALOGSYNC><NEWVERSION>1.3.3</NEWVERSION><SOLOVERIFICA>0</SOLOVERIFICA><IMPRESORA></IMPRESORA></CONFIGURACION>")
        Return ruta
    End Function

    Public Function CadenaJet(ByVal archivo As String, Optional ByVal clave As String = "") As String
        ' With the default empty clave, the password part is left empty. NuevaBase opens the file
        ' it creates this way.
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & archivo & ";Jet OLEDB:Database Password=" & clave & ";"
    End Function

    ''' <summary>A new database file in a new folder, with the client schema.</summary>
    Public Function NuevaBase(Optional ByVal carpeta As String = Nothing) As String
        If carpeta Is Nothing Then carpeta = Path.Combine(Path.GetTempPath(), "biosign_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(carpeta)
        Dim archivo As String = Path.Combine(carpeta, "MxBiox_Cliente.mdb")
        ' The file is created with zero bytes before the connection opens it and the schema
        ' statements run.
        File.WriteAllBytes(archivo, New Byte() {})
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            Dim esquema As String = File.ReadAllText(Path.Combine(RaizRepositorio, "FennoFen", "src", "BD", "MxBiox_Cliente.sql"))
            ' Lines starting with "--" are dropped before splitting on ";", so a semicolon inside
            ' such a line cannot cut a statement. A comment line indented with spaces is kept,
            ' since StartsWith checks the line's very first characters.
            esquema = String.Join(vbLf, esquema.Split(CChar(vbLf)).Where(Function(l) Not l.StartsWith("--")))
            ' Each non-blank piece between semicolons runs as one statement, in file order. A
            ' failing statement throws and stops the build.
            For Each sentencia As String In esquema.Split(";"c)
                If sentencia.Trim() <> "" Then
                    Dim cm As New OleDbCommand(sentencia, cn)
                    cm.ExecuteNonQuery()
                End If
            Next
        End Using
        Return archivo
    End Function

    Public Function Ejecutar(ByVal archivo As String, ByVal sql As String, ParamArray valores() As Object) As Integer
        ' The password is looked up by the exact path string, so a file registered in Claves under
        ' a different spelling of its path opens with an empty password.
        Using cn As New OleDbConnection(CadenaJet(archivo, ClaveDe(archivo)))
            cn.Open()
            Dim cm As New OleDbCommand(sql, cn)
            For i As Integer = 0 To valores.Length - 1
                ' Parameters bind by position: valores(0) fills the first ? in sql, valores(1) the
                ' second. The names p0, p1 only label them.
                cm.Parameters.Add("p" & i, valores(i))
            Next
            Return cm.ExecuteNonQuery()
        End Using
    End Function

    Public Function Consultar(ByVal archivo As String, ByVal sql As String, ParamArray valores() As Object) As DataTable
        Using cn As New OleDbConnection(CadenaJet(archivo, ClaveDe(archivo)))
            cn.Open()
            Dim da As New OleDbDataAdapter(sql, cn)
            For i As Integer = 0 To valores.Length - 1
                da.SelectCommand.Parameters.Add("p" & i, valores(i))
            Next
            Dim dt As New DataTable
            ' The filled table stays usable after the Using block closes the connection.
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>Passwords that test databases are given, by file.</summary>
    Public ReadOnly Claves As New Dictionary(Of String, String)

    Private Function ClaveDe(ByVal archivo As String) As String
        ' Files never added to Claves get an empty password.
        Return If(Claves.ContainsKey(archivo), Claves(archivo), "")
    End Function
End Module
