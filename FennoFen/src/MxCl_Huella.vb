Imports System.Data.OleDb
''' <summary>
''' Fingerprint record fields. Only actualizar_Huella touches the database.
''' </summary>
Public Class MxCl_Huella


    Public IdHuella As Double
    Public IdCliente As Double
    Public IdPersonal As Double
    Public IdDedo As Double
    Public IdCRC32 As String
    Public Huella As Byte()
    Public HuellaBMP As Byte()
    Public Resolucion As Long
    Public Actualizacion As String
    Public Eliminacion As String


    Public Sub New()
        MyBase.New()
    End Sub


    
    ''' <summary>
    ''' Funcion utilizada para actualizar unicamente la Huella por medio del ID de Huella
    ''' </summary>
    ''' <param name="Id_Huellas">ID con el cual se realiza la actualizacion</param>
    ''' <param name="objConexion">Conexion activa a la Base de Datos</param>
    ''' <returns>True si la actualizacion ha resultado en exito </returns>
    ''' <remarks>Se utiliza de forma sencilla simplemente proporcionando los valores necesarios</remarks>
    Public Function actualizar_Huella(ByVal Id_Huellas As Long, ByVal Huella As Object, ByRef objConexion As OleDbConnection) As Boolean
        actualizar_Huella = False
        Try
            Dim str As String = " Update Mx03_Huella " & _
                        " Set MX03_HUELLA=?  " & _
             " Where " & _
                        "  Mx03_Id=?  "
            Dim cmAct As New OleDbCommand(str, objConexion)

            ' Parameters bind by position, so the fingerprint must be added before the ID.
            cmAct.Parameters.Add("@MX03_HUELLA", Huella)

            cmAct.Parameters.Add("@Mx03_Id", Id_Huellas)

            cmAct.ExecuteNonQuery()
            cmAct.Dispose()
            cmAct = Nothing
            actualizar_Huella = True
        Catch ex As Exception
            actualizar_Huella = False
        End Try

    End Function
End Class
