Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

#Region " Métodos Privados "

    ''' <summary>
    '''     Habilita los botones de marcación indicados en la colección
    ''' </summary>
    ''' <param name="colBotones">Códigos de los botones a habilitar ("E", "SC", "EC", "S")</param>
    Private Function Botonera(ByVal colBotones As Collection)
        Dim comando As String
        Dim valor_retorno

        swicth_Paneles(Panel_Activo.Panel_Botones)
        ' All four buttons are disabled first so that only the listed codes end up enabled.
        ' Unknown codes are ignored, duplicates are harmless, and an empty collection leaves
        ' every button off.
        btnEntrada.Enabled = False
        BtnSalColacion.Enabled = False
        BtnEntColacion.Enabled = False
        BtnSalida.Enabled = False

        For Each comando In colBotones

            Select Case comando
                Case "E" ' se envia cadena "E" es entrada
                    btnEntrada.Enabled = True
                Case "SC" ' se envia cadena "SC" es salida_colacion
                    BtnSalColacion.Enabled = True
                Case "EC" ' se envia cadena "EC" es entrada_colacion
                    BtnEntColacion.Enabled = True
                Case "S" ' se envia cadena "S" es Salida
                    BtnSalida.Enabled = True
            End Select

        Next

        Botonera = valor_retorno

    End Function


    ''' <summary>
    ''' Returns False when the punch before MarcaActual exists and MarcaActual falls within
    ''' Lapso minutes of it. A null earlier punch, or any other mark name including MX13_FH1,
    ''' gives True. The name is matched case-insensitively.
    ''' </summary>
    Private Function esta_dentro_marcacion(ByRef objFila As DataRow, _
              ByVal MarcaActual As String, ByVal FechaHoraMarca As Date, _
              ByVal Lapso As Long) As Boolean
        Dim valor_retorno As Boolean = True
        Dim fec_hor_marc_ant As Date

        Select Case UCase(MarcaActual)

            Case "MX13_FH4"

                If Not IsDBNull(objFila("MX13_FH3")) Then
                    fec_hor_marc_ant = CType(objFila("MX13_FH3"), Date)
                    ' The comparison is inclusive: with FH3 at 13:00 and Lapso 30, a punch at
                    ' or before 13:30 still counts as inside the interval and gives False.
                    If CType(fec_hor_marc_ant.AddMinutes(Lapso), Date) >= FechaHoraMarca Then
                        'Existe una marcacion anterior caracterizada como MX13_FH3_TURNO
                        'pero dentro del rango del Lapso
                        valor_retorno = False
                    End If
                End If
            Case "MX13_FH3"

                If Not IsDBNull(objFila("MX13_FH2")) Then
                    fec_hor_marc_ant = CType(objFila("MX13_FH2"), Date)
                    If CType(fec_hor_marc_ant.AddMinutes(Lapso), Date) >= FechaHoraMarca Then
                        'Existe una marcacion anterior caracterizada como MX13_FH2_TURNO
                        'pero dentro del rango del Lapso
                        valor_retorno = False
                    End If
                End If
            Case "MX13_FH2"

                If Not IsDBNull(objFila("MX13_FH1")) Then
                    fec_hor_marc_ant = CType(objFila("MX13_FH1"), Date)
                    If CType(fec_hor_marc_ant.AddMinutes(Lapso), Date) >= FechaHoraMarca Then
                        'Existe una marcacion anterior caracterizada como MX13_FH1_TURNO
                        'pero dentro del rango del Lapso
                        valor_retorno = False
                    End If
                End If

        End Select

        esta_dentro_marcacion = valor_retorno

    End Function


    Private Function proceso_decisionSecuencia(ByRef objFila As DataRow, _
                                               ByVal MarcaActual As String) As Boolean

        Dim valor_retorno As Boolean = False


        ' Buttons are offered only when the sequence check fails, that is when the punch
        ' expected before MarcaActual is missing. A result of True means the buttons were
        ' shown.
        If verifica_secuenciaMarca(objFila, MarcaActual) = False Then
            Dim colBotones As New Collection

            swicth_Paneles(Panel_Activo.Panel_Botones)
            ' ********************************
            ' Si es turno sin colación MX13_FH3 
            ' y MX13_FH2 no tienen informacion
            '
            ' ********************************
            If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then

                ' Both shift columns being null marks a shift without lunch. Here only
                ' MX13_FH4 can arrive, since the sequence check fails for nothing else in that
                ' kind of shift.
                Select Case UCase(MarcaActual)

                    Case "MX13_FH4"

                        'Si no existen marcaciones se habilita las salida y entrada, para tomar la que se acerque mas
                        colBotones.Add("S")
                        colBotones.Add("E")

                End Select

            Else

                Select Case UCase(MarcaActual)

                    Case "MX13_FH4"

                        'Como no existe MX13_FH3 entonces hay que re-preguntar si existe MX13_FH1
                        colBotones.Add("S")
                        colBotones.Add("EC")

                        ' SC is offered only when no lunch-out is recorded, and E only when
                        ' there is also no entry.
                        If IsDBNull(objFila("mx13_fh2")) Then 'Si es un turno sin colación
                            'pero si no hay marcacion de salida colacion (salio a trabajar directamente)
                            'O Despues de una salida a colación (hay que diferenciar
                            'que viene de colación . No debemos presentar los botones de colación)
                            colBotones.Add("SC")
                            If IsDBNull(objFila("mx13_fh1")) Then
                                'pero si no hay marcaciones entonces significa que la marcación
                                'actual debe caracterizarse como Entrada (No hay marcas anteriores)"
                                colBotones.Add("E")
                            End If

                        End If

                    Case "MX13_FH3"



                        'Si es turno sin colación (sin lapso)
                        '(No se considera colación) solo se puede visualizar:
                        '1-> marcacion de salida (se olvido hacer salida)
                        '2-> marcacion de entrada a colacion (va a regresar a trabajar)

                        colBotones.Add("S")
                        colBotones.Add("EC")
                        colBotones.Add("SC")

                        ' E is added only when no entry is recorded for the day.
                        If IsDBNull(objFila("mx13_fh1")) Then 'Si es un turno sin colación
                            'y NO Hay marcacion de entrada (va a volver)
                            colBotones.Add("E")
                        End If

                    Case "MX13_FH2"

                        'Si es turno sin colación (sin lapso)
                        '(No se considera colación) solo se puede visualizar:
                        '1-> marcacion de salida (se olvido hacer salida)
                        '2-> marcacion de entrada a colacion (va a regresar a trabajar)

                        colBotones.Add("S")
                        colBotones.Add("EC")
                        colBotones.Add("SC")
                        colBotones.Add("E")


                    Case "MX13_FH1"


                End Select

            End If
            Botonera(colBotones)

            'Activo la Accion
            ApagaTimerAccion()

            valor_retorno = True
        End If
        proceso_decisionSecuencia = valor_retorno

    End Function


    ''' <summary>
    ''' Returns False when the punch that must precede MarcaActual is missing. Without lunch,
    ''' FH4 needs FH1; with lunch, FH4 needs FH3, FH3 needs FH2 and FH2 needs FH1. Any other
    ''' name, including MX13_FH1, returns True.
    ''' </summary>
    Private Function verifica_secuenciaMarca(ByRef objFila As DataRow, ByVal MarcaActual As String) As Boolean
        Dim valor_retorno As Boolean = True
        ' ********************************
        ' Si es turno sin colación MX13_FH3 
        ' NO tiene informacion
        '
        ' ********************************

        If IsDBNull(objFila("mx13_fh2_turno")) And IsDBNull(objFila("mx13_fh3_turno")) Then

            Select Case LCase(MarcaActual)

                Case "mx13_fh4"
                    If IsDBNull(objFila("mx13_fh1")) Then
                        valor_retorno = False
                    End If
            End Select

        Else 'Si hay Colacion 

            Select Case LCase(MarcaActual)

                Case "mx13_fh4"


                    If IsDBNull(objFila("mx13_fh3")) Then
                        valor_retorno = False
                    End If

                Case "mx13_fh3"

                    If IsDBNull(objFila("mx13_fh2")) Then
                        valor_retorno = False
                    End If

                Case "mx13_fh2"

                    If IsDBNull(objFila("mx13_fh1")) Then
                        valor_retorno = False
                    End If

            End Select

        End If


        verifica_secuenciaMarca = valor_retorno

    End Function


    ''' <summary>
    ''' Looks only at the first row and returns the lowercase name of the highest filled column,
    ''' from FH4 down to FH1, even when lower columns are null. No rows, or all four columns
    ''' null, give an empty string.
    ''' </summary>
    Private Function ultima_Marcacion(ByRef objData As DataTable) As String
        Dim valor_retorno As String = ""

        If objData.Rows.Count > 0 Then
            If Not IsDBNull(objData.Rows(0).Item("mx13_fh4")) Then
                'el Campo MX13_FH4 no es null
                'existe informacion
                valor_retorno = "mx13_fh4"

            Else

                If Not IsDBNull(objData.Rows(0).Item("mx13_fh3")) Then
                    'el Campo MX13_FH3 no es null
                    'existe informacion
                    valor_retorno = "mx13_fh3"
                Else


                    If Not IsDBNull(objData.Rows(0).Item("mx13_fh2")) Then
                        'el Campo MX13_FH2 no es null
                        'existe informacion
                        valor_retorno = "mx13_fh2"
                    Else

                        If Not IsDBNull(objData.Rows(0).Item("mx13_fh1")) Then
                            valor_retorno = "mx13_fh1"
                        End If
                    End If
                End If
            End If
        End If
        ultima_Marcacion = valor_retorno
    End Function

#Region "Calendario Global"


    ''' <summary>
    ''' Returns True only after showing buttons for the still-open later punches. This requires
    ''' the punch named by Marca_Actual to be filled and at least Tiempo_Marca minutes old; with
    ''' the default of 0, any punch at or before FechaHora qualifies.
    ''' </summary>
    Private Function asegurar_Marcacion(ByRef objFila As DataRow, ByVal FechaHora As Date, Optional ByVal Tiempo_Marca As Long = 0, Optional ByVal Marca_Actual As Horarios_Marcacion = Horarios_Marcacion.Marcacion_Nula) As Boolean
        Dim valor_retorno As Boolean
        Dim asegurada As Boolean = True
        ' Stays False unless a button set was actually displayed, and becomes the returned
        ' value.
        Dim marca_asegurada As Boolean = False

        'Busca las marcaciones antes de Desplegar los botones
        Select Case Marca_Actual
            Case Horarios_Marcacion.Marcacion_Salida
                If Not IsDBNull(objFila("MX13_FH4")) Then
                    asegurada = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada_Colacion
                If Not IsDBNull(objFila("MX13_FH3")) Then
                    asegurada = False
                End If
            Case Horarios_Marcacion.Marcacion_Salida_Colacion
                If Not IsDBNull(objFila("MX13_FH2")) Then
                    asegurada = False
                End If
            Case Horarios_Marcacion.Marcacion_Entrada
                If Not IsDBNull(objFila("MX13_FH1")) Then
                    asegurada = False
                End If
        End Select

        ' Only a punch slot that is already filled reaches this block. An empty slot, an
        ' unknown Marca_Actual or the default Marcacion_Nula all end with False.
        If Not asegurada Then
            Select Case Marca_Actual
                ' A recorded exit never leads to buttons, whatever the time.
                Case Horarios_Marcacion.Marcacion_Salida
                    marca_asegurada = False


                ' FH3 cannot be DBNull here, because asegurada is only False when that column
                ' is filled. The same holds for FH2 and FH1 in the cases below. Example: FH3
                ' at 13:45 and Tiempo_Marca 10 allow the exit button from 13:55 on, since the
                ' comparison is inclusive.
                Case Horarios_Marcacion.Marcacion_Entrada_Colacion

                    'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_entrada_laboral hasta la fecha hora actual
                    If DateTime.Compare(CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then

                        'Se permite la entrada a colacion
                        'Si existe la marcacion de salida laboral el proceso de salida entrada se termina y comienza en modo salida 

                        If IsDBNull(objFila("MX13_FH4")) Then
                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim colBotones As New Collection
                            If IsDBNull(objFila("MX13_FH4")) Then ' Pregunto si hay salida a laboral
                                colBotones.Add("S")
                            End If
                            Botonera(colBotones)

                            'Activo la Accion
                            ApagaTimerAccion()

                            marca_asegurada = True

                        Else
                            marca_asegurada = False
                        End If
                    Else
                        marca_asegurada = False
                    End If


                Case Horarios_Marcacion.Marcacion_Salida_Colacion

                    If DateTime.Compare(CType(objFila("MX13_FH2"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then

                        ' Buttons are offered only while FH4 or FH3 is still open; with both
                        ' filled the result is False.
                        If IsDBNull(objFila("MX13_FH4")) Or IsDBNull(objFila("MX13_FH3")) Then
                            'Si existen uan de las marcaciones que caracterizan las marcaciones
                            'Posteriores a la actual no se permite la asegurada

                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim colBotones As New Collection
                            ' A filled FH4 lets the flow go on only while FH4 plus
                            ' Tiempo_Marca is still later than FechaHora. Once that time has
                            ' passed, Exit Function returns False, because the function name
                            ' is never assigned.
                            If IsDBNull(objFila("MX13_FH4")) Then
                                colBotones.Add("S")
                            Else
                                'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_entrada_laboral hasta la fecha hora actual
                                If DateTime.Compare(CType(objFila("MX13_FH4"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                                    marca_asegurada = False
                                    'salir de la funcion
                                    Exit Function
                                End If
                            End If
                            If IsDBNull(objFila("MX13_FH3")) Then
                                colBotones.Add("EC")
                            Else
                                'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_marcaSupinf hasta la fecha hora actual
                                If DateTime.Compare(CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                                    marca_asegurada = False
                                    'salir de la funcion
                                    Exit Function
                                End If
                            End If

                            Botonera(colBotones)

                            'Activo la Accion
                            ApagaTimerAccion()

                            marca_asegurada = True
                        Else
                            marca_asegurada = False
                        End If

                    Else
                        marca_asegurada = False

                    End If

                Case Horarios_Marcacion.Marcacion_Entrada
                    If DateTime.Compare(CType(objFila("MX13_FH1"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                        ' Buttons are offered only while at least one of FH4, FH3 or FH2 is
                        ' still open; with all three filled the result is False.
                        If IsDBNull(objFila("MX13_FH4")) Or _
                           IsDBNull(objFila("MX13_FH3")) Or _
                           IsDBNull(objFila("MX13_FH2")) Then
                            'Si existen uan de las marcaciones que caracterizan las marcaciones
                            'Posteriores a la actual no se permite la asegurada

                            swicth_Paneles(Panel_Activo.Panel_Botones)
                            Dim colBotones As New Collection

                            ' Later punches are checked in the order FH4, FH3, FH2. An empty
                            ' one adds its button, and a filled one whose minimum time has
                            ' passed stops with False. Example: Tiempo_Marca 10, FH1 08:00,
                            ' FH4 08:01 and now 08:12 give False at FH4.
                            If IsDBNull(objFila("MX13_FH4")) Then
                                colBotones.Add("S")
                            Else

                                'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_entrada_laboral hasta la fecha hora actual
                                If DateTime.Compare(CType(objFila("MX13_FH4"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                                    marca_asegurada = False
                                    'salir de la funcion
                                    Exit Function
                                End If

                            End If

                            If IsDBNull(objFila("MX13_FH3")) Then
                                colBotones.Add("EC")
                            Else
                                'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_marcaSupinf hasta la fecha hora actual
                                If DateTime.Compare(CType(objFila("MX13_FH3"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                                    marca_asegurada = False
                                    'salir de la funcion
                                    Exit Function
                                End If

                            End If

                            If IsDBNull(objFila("MX13_FH2")) Then
                                colBotones.Add("SC")
                            Else
                                'Pregunto si ya cumplió su tiempo minimo desde la fecha_Hora_entrada_laboral hasta la fecha hora actual
                                If DateTime.Compare(CType(objFila("MX13_FH2"), Date).AddMinutes(Tiempo_Marca), FechaHora) <= 0 Then
                                    marca_asegurada = False
                                    'salir de la funcion
                                    Exit Function
                                End If

                            End If

                            Botonera(colBotones)

                            'Activo la Accion
                            ApagaTimerAccion()

                            marca_asegurada = True

                        Else
                            marca_asegurada = False
                        End If
                    Else
                        marca_asegurada = False

                    End If


            End Select

        Else
            marca_asegurada = False
        End If

        valor_retorno = marca_asegurada
        Return valor_retorno

    End Function

#End Region

#Region "Marcación Y Accion Global"

    ''' <param name="FechaMarcaInf">Fecha de la marcacion si distancia </param>
    ''' <param name="FechaMarcaSup">Fecha de la marcacion mas lejana de la selección actual de Marcaciones</param>
    ''' <param name="FechaMarca">Fecha de acción actual que se desea validar</param>
    ''' <param name="Min_Sensibilidad">cantidad de minutos que hay que considerar como sensibilidad a la hora analzada</param>
    ''' <returns>Marcación Superior</returns>
    Private Function marcacion_Cercana(ByVal FechaMarcaInf As String, ByVal FechaMarcaSup As String, ByVal FechaMarca As String, Optional ByVal Min_Sensibilidad As Long = 0) As Decision_Marca
        Dim valor_retorno As Decision_Marca
        Dim dif_marca_menor As Long = 0
        Dim dif_marca_superior As Long = 0

        valor_retorno = Decision_Marca.Marcacion_Nula

        ' A blank lower date leaves its distance at 0; a blank FechaMarcaSup makes its distance
        ' the largest value, so the punch resolves to Inferior. Non-blank strings are converted
        ' to Date by CType using the current culture.
        If Not FechaMarcaInf.Trim = "" And Not FechaMarca.Trim = "" Then
            dif_marca_menor = DateDiff(DateInterval.Minute, CType(FechaMarcaInf, Date), CType(FechaMarca, Date))
        End If

        If Not FechaMarcaSup.Trim = "" And Not FechaMarca.Trim = "" Then
            dif_marca_superior = DateDiff(DateInterval.Minute, CType(FechaMarca, Date), CType(FechaMarcaSup, Date))
        ElseIf FechaMarcaSup.Trim = "" Then
            dif_marca_superior = Long.MaxValue
        End If

        ' Ties go to the lower punch. Min_Sensibilidad 0 means no limit; otherwise the chosen
        ' side must lie within that many minutes, or the result is Marcacion_Nula. Example:
        ' Inf 08:00, Sup 13:00 and a punch at 08:20 give 20 against 280 minutes, so Inferior,
        ' or Nula with a sensitivity of 15.
        If dif_marca_superior >= dif_marca_menor Then
            valor_retorno = CInt(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Inferior, _
                        (IIf(dif_marca_menor <= Min_Sensibilidad, Decision_Marca.Marcacion_Inferior, Decision_Marca.Marcacion_Nula))))

        Else
            valor_retorno = CInt(IIf(Min_Sensibilidad = 0, Decision_Marca.Marcacion_Superior, _
                        (IIf(dif_marca_superior <= Min_Sensibilidad, Decision_Marca.Marcacion_Superior, Decision_Marca.Marcacion_Nula))))

        End If

        Return valor_retorno
    End Function


#End Region

#End Region


End Class
