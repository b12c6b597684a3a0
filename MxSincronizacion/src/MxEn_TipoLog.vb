''' <summary>
''' The level given to EscribirLogs by the sync classes: a handled warning, written at the
''' log's first level.
''' </summary>
Public Enum _MxTipoLog
    AvisoControlado = 1
End Enum
