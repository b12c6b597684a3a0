Option Explicit On 
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Module MxFc_Funciones

    ''' <summary>
    ''' Performs the same insert-or-overwrite merge as the event version, but overwrites every
    ''' matched row without checking dates and rethrows exceptions so the caller sees failures.
    ''' </summary>
    Public Sub Actualiza_TablaBD(ByRef Tabla_Envio As DataTable, ByVal Nombre_Tabla As String, ByVal Campo_ClaveExterno As String, ByRef Conexion_BD As OleDbConnection)
        Dim Dx_Datos As New DataSet
        Dim Da_UpLoad As OleDbDataAdapter
        Dim Cb_Dataset As OleDbCommandBuilder
        Dim Reg_Select() As DataRow
        Dim Llave_Busqueda_Array() As DataColumn
        Dim Reg_Dataset As DataRow
        Dim Filtro As String = String.Empty
        Dim Select_Datos As String

        Try
            If Conexion_BD.State = ConnectionState.Open Then
                Select_Datos = "SELECT * FROM " & Nombre_Tabla
                Da_UpLoad = New OleDbDataAdapter(Select_Datos, Conexion_BD)
                ' AddWithKey supplies the primary key that the command builder needs for its
                ' UPDATE statements, and the auto-increment flags checked below.
                Da_UpLoad.MissingSchemaAction = MissingSchemaAction.AddWithKey
                Da_UpLoad.Fill(Dx_Datos, Nombre_Tabla)
                Cb_Dataset = New OleDbCommandBuilder(Da_UpLoad)

                If Tabla_Envio.Rows.Count > 0 Then
                    For Each Fila_Envio As DataRow In Tabla_Envio.Rows
                        ' The filter is built as key column equals the incoming value, unquoted,
                        ' for example "ID_SERVIDOR=42".
                        Filtro = Campo_ClaveExterno & "=" & Fila_Envio(Campo_ClaveExterno)
                        Reg_Select = Dx_Datos.Tables(0).Select(Filtro)
                        ' A missing key adds a new row from the shared columns only.
                        If Reg_Select.Length = 0 Then
                            Reg_Dataset = Dx_Datos.Tables(0).NewRow
                            For Each column_Envio As DataColumn In Dx_Datos.Tables(0).Columns
                                If Tabla_Envio.Columns.Contains(column_Envio.ColumnName) Then
                                    Reg_Dataset(column_Envio.ColumnName) = Fila_Envio(column_Envio.ColumnName)
                                End If
                            Next
                            Dx_Datos.Tables(0).Rows.Add(Reg_Dataset)
                        Else
                            ' Only the first matching local row is overwritten, with
                            ' auto-increment columns left unchanged.
                            Reg_Dataset = Reg_Select(0)
                            For Each ColDataSet As DataColumn In Dx_Datos.Tables(0).Columns
                                If Tabla_Envio.Columns.Contains(ColDataSet.ColumnName) Then
                                    If Dx_Datos.Tables(0).Columns(ColDataSet.ColumnName).AutoIncrement = False Then
                                        Reg_Dataset(ColDataSet.ColumnName) = Fila_Envio(ColDataSet.ColumnName)
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' A single Update writes all inserts and changes through the builder's
                    ' commands.
                    Da_UpLoad.Update(Dx_Datos, Nombre_Tabla)
                    Reg_Select = Nothing
                End If
            End If
        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for the caller.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Returns the column's value, or Nothing when the row is Nothing or its table lacks the
    ''' column; a DBNull value is returned unchanged, so callers must test for both.
    ''' </summary>
    Public Function Traer_CampoFila(ByRef Fila_Datos As DataRow, ByVal Nombre_Campo As String) As Object
        Dim vxCampo_Valor As Object = Nothing
        If Not IsNothing(Fila_Datos) Then
            If Fila_Datos.Table.Columns.Contains(Nombre_Campo) Then
                vxCampo_Valor = Fila_Datos(Nombre_Campo)
            End If
        End If
        Return vxCampo_Valor
    End Function
End Module
