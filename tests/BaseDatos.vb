Imports System.IO
Imports System.Data.OleDb

''' <summary>Test databases: a fresh client database built from the schema that ships with FennoFen.</summary>
Public Module BaseDatos
    Public ReadOnly RaizRepositorio As String = Path.GetFullPath(Path.Combine(TestContext_Dir(), "..", ".."))

    Private Function TestContext_Dir() As String
        Return Path.GetDirectoryName(GetType(BaseDatos).Assembly.Location)
    End Function

    Public Function NuevaConfig() As String
        Dim ruta As String = Path.Combine(Path.GetTempPath(), "conf_" & Guid.NewGuid.ToString("N") & ".xml")
        File.WriteAllText(ruta, "<?xml version=""1.0"" standalone=""yes""?>" & vbCrLf &
            "<CONFIGURACION><IDPUNTO>7</IDPUNTO><Http1>http://127.0.0.1:1</Http1><Http2>h2</Http2><Http3>h3</Http3><Http4>h4</Http4>" &
            "<IDCliente>3</IDCliente><SHOWDIALOGSYNC>0</SHOWDIALOGSYNC><NEWVERSION>1.0</NEWVERSION><SOLOVERIFICA>1</SOLOVERIFICA></CONFIGURACION>")
        Return ruta
    End Function

    Public Function CadenaJet(ByVal archivo As String, Optional ByVal clave As String = "") As String
        Return "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & archivo & ";Jet OLEDB:Database Password=" & clave & ";"
    End Function

    ''' <summary>A new database file in a new folder, with the client schema.</summary>
    Public Function NuevaBase(Optional ByVal carpeta As String = Nothing) As String
        If carpeta Is Nothing Then carpeta = Path.Combine(Path.GetTempPath(), "biosign_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(carpeta)
        Dim archivo As String = Path.Combine(carpeta, "MxBiox_Cliente.mdb")
        File.WriteAllBytes(archivo, New Byte() {})
        Using cn As New OleDbConnection(CadenaJet(archivo))
            cn.Open()
            Dim esquema As String = File.ReadAllText(Path.Combine(RaizRepositorio, "008_FennoFen", "src", "BD", "MxBiox_Cliente.sql"))
            esquema = String.Join(vbLf, esquema.Split(CChar(vbLf)).Where(Function(l) Not l.StartsWith("--")))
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
        Using cn As New OleDbConnection(CadenaJet(archivo, ClaveDe(archivo)))
            cn.Open()
            Dim cm As New OleDbCommand(sql, cn)
            For i As Integer = 0 To valores.Length - 1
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
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>Passwords that test databases are given, by file.</summary>
    Public ReadOnly Claves As New Dictionary(Of String, String)

    Private Function ClaveDe(ByVal archivo As String) As String
        Return If(Claves.ContainsKey(archivo), Claves(archivo), "")
    End Function
End Module
