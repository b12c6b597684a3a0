' Turns one date and time into the XML text a DataSet writes for a single-row table, so the value
' can be passed as a string.
Option Strict Off
Option Explicit On

Imports System

Module MxMd_Funciones
    Public Function Fecha_Str(ByVal FechaHora As Date) As String

        Dim dtDate As New DataTable
        Dim dcColumn As New DataColumn
        Dim dRow As DataRow
        Dim DS As New DataSet

        With dtDate
            .TableName = "Date"
            dcColumn.ColumnName = "Date"
            dcColumn.DataType = System.Type.GetType("System.DateTime")
            .Columns.Add(dcColumn)
            dRow = .NewRow()
            dRow("Date") = FechaHora
            .Rows.Add(dRow)
        End With

        DS.Tables.Add(dtDate)


        Dim Sr1 As New System.IO.StringWriter

        ' WriteXml without a mode writes no schema, so the text is only a root element wrapping
        ' one Date row element that holds a Date child.
        DS.WriteXml(Sr1)
        Fecha_Str = Sr1.ToString

    End Function
End Module
