Imports office = Microsoft.Office.Interop
Imports System.Security.Cryptography
Imports System.Web.Mail
Imports Microsoft.Office.Core
Imports System.Web.UI.WebControls
Imports System.Web.UI

Imports SICC

Partial Public Class MxFr_Display2

    Inherits System.Windows.Forms.Form
#Region "metodos botones"

    ''' <summary>
    ''' All four buttons are disabled first, so an empty collection leaves none enabled. Codes other
    ''' than E, SC, EC and S are ignored. A code repeated in the collection has no further effect.
    ''' </summary>
    Private Function Botonera(ByVal colBotones As Collection)
        Dim strBoton As String

        swicth_Paneles(Panel_Activo.Panel_Botones)

        btnEntrada.Enabled = False
        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = False
        For Each strBoton In colBotones

            Select Case strBoton
                Case "E"
                    btnEntrada.Enabled = True
                Case "SC"
                    BtnSalColacion.Enabled = True
                Case "EC"
                    BtnEntColacion.Enabled = True
                Case "S"
                    BtnSalida.Enabled = True
            End Select

        Next

    End Function


#End Region

#Region "Manejo de Marcaciones"

    ''' <summary>
    ''' Returns False when FechaHoraMarca falls within Lapso minutes of the punch recorded just
    ''' before MarcaActual. The name is matched case-insensitively.
    ''' </summary>
    Private Function esta_dentro_marcacion(ByRef objFila As DataRow, ByVal MarcaActual As String, ByVal FechaHoraMarca As DateTime, ByVal Lapso As Long) As Boolean
        Dim ValorRetorno As Boolean
        Dim fechaInicial As Date

        ' The result stays True when the previous punch is missing or MarcaActual is MX13_FH1 or
        ' any other value.
        ValorRetorno = True
        '--------------------------------------------------------------------
        Select Case UCase(MarcaActual)
            Case "MX13_FH4"
                '-------------------- ventana de salida -------------------
                If Not IsDBNull(objFila("MX13_FH3")) Then     ' Registro de Entrada Colación
                    fechaInicial = CType(objFila("MX13_FH3"), Date)
                    ' The punch is refused while it is still inside the minimum interval. The
                    ' comparison is >=, so a punch at exactly start + Lapso is also refused. With
                    ' FH3 at 13:30 and Lapso 30, a punch at 14:00 returns False and one at 14:01
                    ' returns True.
                    If fechaInicial.AddMinutes(Lapso) >= FechaHoraMarca Then
                        ValorRetorno = False
                    End If
                End If

            Case "MX13_FH3"
                '-------------------- ventana de entrada colación -------------------
                If Not IsDBNull(objFila("MX13_FH2")) Then     ' Registro de Salida Colación
                    fechaInicial = CType(objFila("MX13_FH2"), Date)
                    If fechaInicial.AddMinutes(Lapso) >= FechaHoraMarca Then
                        ValorRetorno = False
                    End If
                End If

            Case "MX13_FH2"
                '-------------------- ventana de salida colación -------------------
                If Not IsDBNull(objFila("MX13_FH1")) Then ' Registro de Entrada
                    fechaInicial = CType(objFila("MX13_FH1"), Date)
                    If fechaInicial.AddMinutes(Lapso) >= FechaHoraMarca Then ' Entrada + lapso >= fecha hora marca
                        ValorRetorno = False
                    End If
                End If

        End Select

        Return ValorRetorno

    End Function

    ''' <summary>
    ''' Returns True when the recorded punches are out of order for MarcaActual and the screen has
    ''' been switched to the buttons the employee may still press.
    ''' </summary>
    Private Function proceso_decisionSecuencia(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean

        Dim ValorRetorno As Boolean
        Dim botones As Collection
        Dim Marca As String

        ValorRetorno = False

        ' verifica_secuenciaMarca always returns True for mx13_fh1, so the MX13_FH1 case below
        ' never runs.
        If verifica_secuenciaMarca(objFila, MarcaActual) = False Then

            botones = New Collection
            '-----------------------------------------------------
            swicth_Paneles(Panel_Activo.Panel_Botones)
            ' Both shift lunch columns are empty, so the shift has no lunch. Only a missing entry
            ' before an exit can get here, and the screen then offers Entrada and Salida.
            If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then
                Marca = UCase(MarcaActual)
                Select Case Marca

                    Case "MX13_FH4"
                        botones.Add("S")
                        botones.Add("E")

                End Select

            Else
                Marca = UCase(MarcaActual)
                Select Case Marca

                    ' The exit came without a lunch return. The earlier punches are offered only
                    ' while their own column is still empty, from lunch out down to entry.
                    Case "MX13_FH4"
                        botones.Add("S")
                        botones.Add("EC")
                        '------------------------------------------
                        If IsDBNull(objFila("mx13_fh2")) Then ' Para ver si debe botón Pausa Colación
                            botones.Add("SC")
                            If IsDBNull(objFila("mx13_fh1")) Then ' Para ver si debe botón Entrada
                                botones.Add("E")
                            End If
                        End If

                    Case "MX13_FH3"
                        botones.Add("S")
                        botones.Add("EC")
                        botones.Add("SC")
                        If IsDBNull(objFila("mx13_fh1")) Then ' Para ver si debe botón Entrada
                            botones.Add("E")
                        End If

                    Case "MX13_FH2"
                        botones.Add("S")
                        botones.Add("EC")
                        botones.Add("SC")
                        botones.Add("E")

                    Case "MX13_FH1"
                End Select


            End If
            ' Returns True only after it has taken over the screen: buttons set and the action
            ' timer stopped.
            Call Botonera(botones)
            Call ApagaTimerAccion()

            ValorRetorno = True
        End If

        Return ValorRetorno

    End Function
    ''' <summary>
    ''' Returns False when the punch that must come before MarcaActual is missing.
    ''' </summary>
    Private Function verifica_secuenciaMarca(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean

        Dim valorRetorno As Boolean

        valorRetorno = True

        ' The sequence breaks when a punch arrives and the column of the punch just before it is
        ' empty. With no lunch in the shift, only entry is required before exit.
        If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then
            Select Case LCase(MarcaActual)
                Case "mx13_fh4"

                    If IsDBNull(objFila("mx13_fh1")) Then
                        valorRetorno = False

                    End If

            End Select

        Else

            Select Case LCase(MarcaActual)
                Case "mx13_fh4"

                    If IsDBNull(objFila("mx13_fh3")) Then
                        valorRetorno = False
                    End If
                Case "mx13_fh3"

                    If IsDBNull(objFila("mx13_fh2")) Then
                        valorRetorno = False
                    End If

                Case "mx13_fh2"

                    If IsDBNull(objFila("mx13_fh1")) Then
                        valorRetorno = False
                    End If

                Case "mx13_fh1"

            End Select
        End If

        Return valorRetorno

    End Function
    Private Function ultima_Marcacion(ByRef objData As DataTable) As String


        Dim valorRetorno As String

        valorRetorno = ""

        ' Only the first row is read. The latest filled column wins even when earlier ones are
        ' empty. Returns an empty string when there are no rows or every column is empty. Names
        ' are lower case.
        If objData.Rows.Count > 0 Then
            If Not IsDBNull(objData.Rows(0)("mx13_fh4")) Then
                valorRetorno = "mx13_fh4"
            ElseIf Not IsDBNull(objData.Rows(0)("mx13_fh3")) Then
                valorRetorno = "mx13_fh3"
            ElseIf Not IsDBNull(objData.Rows(0)("mx13_fh2")) Then
                valorRetorno = "mx13_fh2"
            ElseIf Not IsDBNull(objData.Rows(0)("mx13_fh1")) Then
                valorRetorno = "mx13_fh1"
            End If
        End If

        Return valorRetorno

    End Function
    ''' <summary>
    ''' Returns True only when the requested punch was already recorded, its minimum time has
    ''' passed, and a later punch is still open to offer. The buttons panel is then shown.
    ''' </summary>
    Private Function asegurar_Marcacion(ByRef objFila As DataRow, ByVal FechaHora As DateTime, Optional ByVal Tiempo_Marca As Long = 0, Optional ByVal Marca_Actual As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula) As Boolean

        Dim valorRetorno As Boolean
        Dim es_posible As Boolean

        es_posible = True
        valorRetorno = False
        ''----------------------------------------------------------------------------
        Select Case Marca_Actual
            Case Horarios_Marcacion.Marcacion_Salida
                If Not IsDBNull(objFila("MX13_FH4")) Then
                    es_posible = False
                End If

            Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                If Not IsDBNull(objFila("MX13_FH3")) Then
                    es_posible = False
                End If

            Case Horarios_Marcacion.Marcacion_Salida_Colacion
                If Not IsDBNull(objFila("MX13_FH2")) Then
                    es_posible = False
                End If

            Case Horarios_Marcacion.Marcacion_Entrada
                If Not IsDBNull(objFila("MX13_FH1")) Then
                    es_posible = False
                End If

        End Select
        '-------------------------------------------------------------------
        If Not es_posible Then

            Select Case Marca_Actual
                Case Horarios_Marcacion.Marcacion_Salida
                    valorRetorno = False
                    '-------------------------------
                Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                    ''Como puedo registrar EntradaColacion - no debo considerar Praámetros Tabla A06
                    '---tengo la Salida Colación se debe asegurar Entrada Colación

                    'primero veriificar que se ha cumplido el mínimo tiempo de colación para poder volver
                    'en este caso se tendría salida y entrada colación
                    If CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then
                        ' Me quedo con FEcha Entrada Colación > Liberar Sistema de ACceso
                        ' Verificar que se trata de Entrada Última Marca - No ha terminado turno
                        ' Anotar Botonera Activa según Requisitos ctsNumeroRegistro
                        '-------------------------
                        If IsDBNull(objFila("MX13_FH4")) Then

                            ' Only Salida remains once the lunch return is recorded and the exit
                            ' is not.
                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim botones As New Collection
                            If IsDBNull(objFila("MX13_FH4")) Then
                                botones.Add("S") ' Para ver si debe botón Salida
                            End If


                            Call Botonera(botones)
                            Call ApagaTimerAccion()

                            valorRetorno = True
                        Else
                            valorRetorno = False

                        End If
                        '-----------------------------------------------
                    Else
                        valorRetorno = False
                    End If

                    '----------------------------------------------------
                Case Horarios_Marcacion.Marcacion_Salida_Colacion
                    ''Como puedo registrar Salida_Colacion - no debo considerar Elementos (A06)

                    '-- tengo Entrada - puedo permitir una Salida Colación
                    'primero veriificar que se ha cumplido el mínimo tiempo para salir a colación
                    If CType(objFila("MX13_FH2"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then


                        ' Me quedo con Salida Colación > Liberar Sistema de ACceso
                        ' Verificar que se trata de Salida Colocación
                        ' Anotar Botonera Activa según Requisitos ctsNumeroRegistro
                        ''----------------------------------------------------------------------------
                        If IsDBNull(objFila("MX13_FH4")) Or IsDBNull(objFila("MX13_FH3")) Then

                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim botones As New Collection
                            If IsDBNull(objFila("MX13_FH4")) Then ' Para ver si debe botón Salida de la JOrnada
                                botones.Add("S")
                            Else
                                ' The panel was already switched above, so this early False return
                                ' leaves the buttons panel showing with whatever buttons were
                                ' enabled before.
                                If CType(objFila("MX13_FH4"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then ' Para ver si debe botón Salida de la JOrnada
                                    valorRetorno = False
                                    Exit Function
                                End If
                            End If

                            ' A recorded lunch return whose interval has passed ends the check
                            ' with False, the same as a recorded exit above.
                            If IsDBNull(objFila("MX13_FH3")) Then ' Para ver si debe botó Entrada Colación
                                botones.Add("EC")
                            Else
                                If CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then ' Para ver si debe botó Entrada Colación
                                    valorRetorno = False
                                    Exit Function
                                End If
                            End If


                            Call Botonera(botones)
                            Call ApagaTimerAccion()

                            valorRetorno = True
                        Else
                            valorRetorno = False

                        End If
                        ''----------------------------------------------------------------------------
                    Else
                        valorRetorno = False
                    End If

                    '--------------------------------------------------------------------------------------------------
                Case Horarios_Marcacion.Marcacion_Entrada
                    ''Como puedo registrar Entrada - no debo considerar Elementos (A06)
                    '-- tengo salida se debe asegurar Entrada
                    'primero veriificar que se ha cumplido el mínimo tiempo de colación para poder volver
                    ' En este caso se dan las 4 Marcas (Jornada Truncada con Colación - Trabaj | Colación | Trabaj | ) 

                    If CType(objFila("MX13_FH1"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then


                        ' Me quedo con FEcha Entrada Colación > Liberar Sistema de ACceso
                        ' Verificar que se trata de Salida Colocación

                        ' Anotar Botonera Activa según Requisitos ctsNumeroRegistro
                        ''-----------------------------------------------------------------------------------

                        If IsDBNull(objFila("MX13_FH4")) Or IsDBNull(objFila("MX13_FH3")) Or IsDBNull(objFila("MX13_FH2")) Then

                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim botones As New Collection
                            If IsDBNull(objFila("MX13_FH4")) Then ' Para ver si debe botón Salida
                                botones.Add("S")
                            Else '' No es Vacio
                                If CType(objFila("MX13_FH4"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then ' Para ver si debe botón Salida, se ha cumplido el período
                                    valorRetorno = False
                                    Exit Function
                                End If
                            End If

                            If IsDBNull(objFila("MX13_FH3")) Then ' Para ver si debe botó Entrada Colación
                                botones.Add("EC")
                            Else '' No es Vacio
                                If CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then ' Para ver si debe botó Entrada Colación
                                    valorRetorno = False
                                    Exit Function
                                End If
                            End If

                            If IsDBNull(objFila("MX13_FH2")) Then ' Para ver si debe botó Salida Colación
                                botones.Add("SC")
                            Else '' No es Vacio
                                If CType(objFila("MX13_FH2"), Date).AddMinutes(Tiempo_Marca) <= FechaHora Then ' Para ver si debe botó Salida Colación
                                    valorRetorno = False
                                    Exit Function
                                End If
                            End If

                            Call Botonera(botones)
                            Call ApagaTimerAccion()

                            valorRetorno = True
                        Else
                            valorRetorno = False

                        End If
                        ''-----------------------------------------------------------------------------------

                    Else
                        valorRetorno = False
                    End If

                Case Else

            End Select

        Else
            valorRetorno = False
        End If


        Return valorRetorno
    End Function
#Region "Obtiene Marca Cercana"
    ''' <summary>
    ''' Dates are passed as strings and parsed with CDate. An empty or blank lower bound leaves its
    ''' distance at 0; an empty or blank upper bound makes its distance the largest value.
    ''' </summary>
    Private Function marcacion_Cercana(ByVal FechaMarcaInf As String, ByVal FechaMarcaSup As String, ByVal FechaMarca As String, Optional ByVal Min_Sensibilidad As Long = 0) As Decision_Marca


        Dim Sup As Long
        Dim inf As Long
        Dim valorRetorno As Decision_Marca

        inf = 0
        Sup = 0
        valorRetorno = Decision_Marca.Marcacion_Nula


        If (((FechaMarcaInf.Trim = "") = False) And (FechaMarca.Trim = "") = False) Then
            ' DateDiff in minutes, positive when the punch is after the lower bound and negative
            ' when it is before it. For a bound of 08:00 and a punch of 08:20, inf = 20.
            inf = DateDiff(DateInterval.Minute, CDate(FechaMarcaInf), CDate(FechaMarca))
        End If

        If (((FechaMarcaSup.Trim = "") = False) And (FechaMarca.Trim = "") = False) Then
            Sup = DateDiff(DateInterval.Minute, CDate(FechaMarca), CDate(FechaMarcaSup))
        ElseIf FechaMarcaSup.Trim = "" Then
            Sup = Long.MaxValue
        End If

        ' On a tie the lower punch wins. An empty upper bound makes Sup the largest value, so the
        ' lower punch is chosen.
        If Sup >= inf Then
            ' A Min_Sensibilidad of 0 means no limit. Otherwise the nearer punch must be within
            ' that many minutes. With bounds 08:00 and 13:00, a punch at 08:20 and a sensitivity
            ' of 15, inf = 20 and Sup = 280, so the result is Marcacion_Nula.
            valorRetorno = CType(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Inferior, IIf(inf <= Min_Sensibilidad, Decision_Marca.Marcacion_Inferior, Decision_Marca.Marcacion_Nula)), Decision_Marca)
        Else
            valorRetorno = CType(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Superior, IIf(Sup <= Min_Sensibilidad, Decision_Marca.Marcacion_Superior, Decision_Marca.Marcacion_Nula)), Decision_Marca)
        End If
        Return valorRetorno
    End Function


#End Region
#End Region



End Class
