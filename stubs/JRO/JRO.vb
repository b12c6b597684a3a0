' STAND-IN for Jet's JRO (Jet and Replication Objects) engine, the part of the Jet host that
' compacts a database. It works on the OleDb stand-in's files: CompactDatabase writes a compacted
' copy of the source to the destination, carrying the destination connection string's password.
' Only what BioSign calls is here.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace Global.JRO

    <ComImport(), Guid("9F63D980-FF25-11D1-BB6F-00C04FAE22DA"), CoClass(GetType(JetEngineClass))>
    Public Interface JetEngine
        Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String)
    End Interface

    Public Class JetEngineClass
        Implements JetEngine

        Public Sub CompactDatabase(ByVal SourceConnection As String, ByVal Destconnection As String) Implements JetEngine.CompactDatabase
            Dim destino As String = OleDbConnection.Archivo(Destconnection)
            If File.Exists(destino) Then Throw New IOException("Database '" & destino & "' already exists.")
            ' Opening the source checks its password.
            Using origen As New OleDbConnection(SourceConnection)
                origen.Open()
                Using cm As New SqliteCommand("VACUUM INTO @d", origen.Interna)
                    cm.Parameters.AddWithValue("@d", destino)
                    cm.ExecuteNonQuery()
                End Using
            End Using
            Using cn As New SqliteConnection("Data Source=" & destino & ";Version=3")
                cn.Open()
                OleDbConnection.GuardarClave(cn, OleDbConnection.Clave(Destconnection))
            End Using
        End Sub
    End Class
End Namespace
