''' <summary>
''' Holds a score total and match count per person and finger; Promedio returns their mean, or 0
''' without matches.
''' </summary>
Public Class MxCl_PuntajeHuella
    Public IdPersona As Long
    Public IdDedo As Long
    Public PuntajeAcumulado As Long
    Public NumEncuentro As Long
    Function Promedio() As Double
        Promedio = 0
        If NumEncuentro <> 0 Then
            Promedio = PuntajeAcumulado / NumEncuentro
        End If
    End Function
End Class
