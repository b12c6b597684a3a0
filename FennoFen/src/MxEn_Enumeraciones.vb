''' <summary>
''' Values the terminal sends and compares by name.
''' </summary>
Public Class Enumeracion
    ''' <summary>The point's status sent with ActualizaFechaHorasTablaPunto (MxCl_Procesos sends 1).</summary>
    Public Enum eEstatusPunto
        Activo = 1
    End Enum
End Class

''' <summary>MX01_PRESENCIA: 1 marks presence-only staff.</summary>
Public Enum tipo_personal
    Presencia = 1
End Enum
