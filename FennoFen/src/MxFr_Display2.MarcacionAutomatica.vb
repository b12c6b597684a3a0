' Decides which of a shift's four slots a punch time should fill, using the scheduled times in a
' DataRow (mx13_fh1_turno to mx13_fh4_turno) and the marks already recorded in it (mx13_fh1 to
' mx13_fh4). The slots map to Marcacion_Entrada, Marcacion_Salida_Colacion,
' Marcacion_Entrada_Colacion and Marcacion_Salida. Both deciders walk the same ladder of windows,
' each narrowed by the threshold at both ends. They pass the window and the punch to
' marcacion_Cercana and write the outcome to Marcacion_Automatica rather than returning it.
' marcacion_UmbralCercano also enables tmrIngreso on every assignment, while
' marcacion_UmbralEntrada leaves the timer alone and moves on to the next empty slot when the
' nearest one is filled. The remaining handlers swap button images from ImgLitBotones on hover.
Imports Microsoft.VisualBasic.Compatibility
Imports Microsoft.VisualBasic.FileIO.FileSystem

Imports System.Data
Imports System.Data.SqlClient
Imports System.Drawing.SystemIcons
Imports System.Math
Imports System.DateTime
Imports System.Threading
Imports System.Convert
Imports System.Data.SqlDbType
Imports System.Media.SystemSounds
Imports System.Windows.Forms.Button
Imports System.Windows.Forms.Timer

Imports NSUAREU32LIB
Imports AxNSUAREU32LIB
Imports MxStdBioSign

Imports ZALVENOR
Imports AxZALVENOR

Imports Microsoft.Office.Interop

Partial Public Class MxFr_Display2
    Inherits System.Windows.Forms.Form


#Region "Marcación Cercana para "

    ''' <summary>
    ''' Tests windows from the latest to the earliest: first past mx13_fh4_turno plus
    ''' UmbralMarcacion minutes, then between consecutive scheduled times, each bound moved inward
    ''' by UmbralMarcacion. mx13_fh1_turno and mx13_fh4_turno must hold dates, because CDate on
    ''' DBNull throws. VB's And evaluates both operands, so every scheduled time named in a
    ''' condition is converted even when the first comparison already fails. A punch within
    ''' UmbralMarcacion of a scheduled time, or before mx13_fh1_turno plus the threshold, matches no
    ''' branch. In that case Marcacion_Automatica is not assigned and tmrIngreso is not enabled.
    ''' </summary>
    Private Function marcacion_UmbralCercano(ByVal FechaMarcacion As Date, ByVal UmbralMarcacion As Long, ByVal ObjRow As DataRow, _
    Optional ByVal GradoSensibilidad As Long = 0) As Object

        ' Seg is passed as the last argument to every marcacion_Cercana call. A GradoSensibilidad
        ' of zero or less keeps the default of 60.
        Dim Seg As Long

        ' Sensibilidad del módulo de marcación cercana
        Seg = 60          ' +- 1 Minuto

        ' Carga de Grado de Sensibilidad sugerido
        If (GradoSensibilidad > 0) Then
            Seg = GradoSensibilidad
        End If

        ' Every .Item read below refers to ObjRow. Each read returns DBNull for an empty column,
        ' which is what the IsDBNull checks rely on.
        With ObjRow

            ' There is one decision variable per window. DRes4 is for mx13_fh3_turno to
            ' mx13_fh4_turno, DRes3 for fh2 to fh3, DRes2 for fh1 to fh2, and DRes1 for fh1 to fh4
            ' when there is no lunch schedule.
            Dim DRes1 As Decision_Marca
            Dim DRes2 As Decision_Marca
            Dim DRes3 As Decision_Marca
            Dim DRes4 As Decision_Marca

            ' Evaluar todas las posibilidades invocando al módulo Umbral Cercano
            ' que entrega una decisión sobre la marcación

            If FechaMarcacion <> Nothing Then

                ' The lunch ladder runs only when both lunch times are set. If just one of them is
                ' null, the else branch treats the shift as having no lunch and ignores the other.
                If Not IsDBNull(.Item("mx13_fh3_turno")) And Not IsDBNull(.Item("mx13_fh2_turno")) Then

                    ' Horario de Salida Colación y Entrada de Colación <> Nulo, iterar entre hora de colación
                    If CDate(.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "*"
                        ' Movimiento a la derecha
                        tmrIngreso.Enabled = True

                        ' A punch well after the scheduled exit fills the exit slot only while
                        ' mx13_fh4 is empty. Once an exit is recorded, a later punch yields
                        ' Marcacion_Nula.
                        Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                        Horarios_Marcacion.Marcacion_Salida, _
                        Horarios_Marcacion.Marcacion_Nula)

                    ElseIf CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "**"

                        ' Example: mx13_fh3_turno 14:00, mx13_fh4_turno 18:00 and UmbralMarcacion
                        ' 15 give the window 14:15 to 17:45. A punch at 16:00 lands here. The
                        ' bounds and the punch go in as text from CStr, so they use the current
                        ' culture's date format.
                        DRes4 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        ' Marcacion_Inferior points to the slot at the window's start and
                        ' Marcacion_Superior to the slot at its end. Any other decision value
                        ' matches no case and leaves Marcacion_Automatica unassigned.
                        Select Case DRes4

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                ' tmrIngreso is enabled in each branch that reaches a decision,
                                ' including Marcacion_Nula, but not when the punch falls outside
                                ' every window.
                                tmrIngreso.Enabled = True

                                ' The lunch-return slot is filled only if mx13_fh3 is still empty.
                                ' Otherwise the result is Marcacion_Nula, even when the exit slot
                                ' is free.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh3")), _
                                Horarios_Marcacion.Marcacion_Entrada_Colacion, _
                                Horarios_Marcacion.Marcacion_Nula)

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                                Horarios_Marcacion.Marcacion_Salida, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    ElseIf CDate(.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "***"

                        ' Verificado
                        DRes3 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        ' Example: mx13_fh2_turno 13:00, mx13_fh3_turno 14:00 and UmbralMarcacion
                        ' 15 give a window of 13:15 to 13:45. A punch at 13:30 is judged here,
                        ' while one at 13:05 fails both bounds and gets no decision.
                        Select Case DRes3

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                tmrIngreso.Enabled = True

                                ' The lower side of the lunch window maps to the lunch-out slot,
                                ' mx13_fh2.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh2")), _
                                Horarios_Marcacion.Marcacion_Salida_Colacion, _
                                Horarios_Marcacion.Marcacion_Nula)

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh3")), _
                                Horarios_Marcacion.Marcacion_Entrada_Colacion, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    ElseIf CDate(.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then

                        ' Verificado
                        DRes2 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        ' This window runs from the scheduled entry to the scheduled lunch-out.
                        ' The checks above it take priority because they test later times first.
                        Select Case DRes2

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                tmrIngreso.Enabled = True

                                ' A punch near the start of the morning window becomes the entry,
                                ' but only if mx13_fh1 has not been recorded yet.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh1")), _
                                Horarios_Marcacion.Marcacion_Entrada, _
                                Horarios_Marcacion.Marcacion_Nula)

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh2")), _
                                Horarios_Marcacion.Marcacion_Salida_Colacion, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    End If

                Else

                    ' Horario de Salida Colación y Entrada de Colación = Nulo
                    ' Los dos Horarios, de Salida y Entrada en formato de Colación = Nulos, iterar entre hora de SALIDA y ENTRADA

                    If CDate(.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then
                        ' Marcar a la derecha
                        tmrIngreso.Enabled = True

                        ' The no-lunch ladder uses the same exit test as the lunch ladder. It then
                        ' uses a single window from entry to exit.
                        Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                        Horarios_Marcacion.Marcacion_Salida, _
                        Horarios_Marcacion.Marcacion_Nula)

                    ElseIf CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then

                        ' Verificado
                        DRes1 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        ' Example: mx13_fh1_turno 08:00, mx13_fh4_turno 17:00 and UmbralMarcacion
                        ' 10 give a window of 08:10 to 16:50. marcacion_Cercana picks between
                        ' entry and exit for a punch inside it.
                        Select Case DRes1

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh1")), _
                                Horarios_Marcacion.Marcacion_Entrada, _
                                Horarios_Marcacion.Marcacion_Nula)

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                                Horarios_Marcacion.Marcacion_Salida, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                tmrIngreso.Enabled = True

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    End If

                End If

            End If

        End With

    End Function
    ''' <summary>
    ''' Hover and leave handlers for each button swap between a pair of ImgLitBotones images. Moving
    ''' the mouse over a button selects the odd index of its pair, and leaving selects the even one.
    ''' </summary>
    Private Sub BtnSalida_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnSalida.MouseMove
        Me.BtnSalida.Image = ImgLitBotones.Images(7)
    End Sub
    ''' <summary>
    ''' BtnSalida uses indexes 6 and 7.
    ''' </summary>
    Private Sub BtnSalida_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSalida.MouseLeave
        Me.BtnSalida.Image = ImgLitBotones.Images(6)
    End Sub
    ''' <summary>
    ''' btnEntrada uses indexes 0 and 1.
    ''' </summary>
    Private Sub btnEntrada_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnEntrada.MouseMove
        Me.btnEntrada.Image = ImgLitBotones.Images(1)
    End Sub

    Private Sub btnEntrada_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEntrada.MouseLeave
        Me.btnEntrada.Image = ImgLitBotones.Images(0)
    End Sub
    ''' <summary>
    ''' BtnSalColacion uses indexes 2 and 3.
    ''' </summary>
    Private Sub BtnSalColacion_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSalColacion.MouseLeave
        Me.BtnSalColacion.Image = ImgLitBotones.Images(2)
    End Sub

    Private Sub BtnSalColacion_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnSalColacion.MouseMove
        Me.BtnSalColacion.Image = ImgLitBotones.Images(3)
    End Sub
    ''' <summary>
    ''' BtnEntColacion uses indexes 4 and 5.
    ''' </summary>
    Private Sub BtnEntColacion_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEntColacion.MouseLeave
        Me.BtnEntColacion.Image = ImgLitBotones.Images(4)
    End Sub

    Private Sub BtnEntColacion_MouseMove(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnEntColacion.MouseMove
        Me.BtnEntColacion.Image = ImgLitBotones.Images(5)
    End Sub

    ''' <summary>
    ''' Uses the same windows, thresholds and marcacion_Cercana calls as marcacion_UmbralCercano,
    ''' but never touches tmrIngreso. When the slot chosen for a decision is already filled, it
    ''' tries the next later slot before falling back to Marcacion_Nula. The same precondition
    ''' holds: mx13_fh1_turno and mx13_fh4_turno must hold dates. Punches within the threshold of a
    ''' scheduled time still leave Marcacion_Automatica unassigned.
    ''' </summary>
    Private Function marcacion_UmbralEntrada(ByVal FechaMarcacion As Date, ByVal UmbralMarcacion As Long, ByVal ObjRow As DataRow, _
    Optional ByVal GradoSensibilidad As Long = 0) As Object

        ' The sensitivity defaults to 60, and a positive GradoSensibilidad replaces it. The value
        ' is forwarded unchanged to marcacion_Cercana.
        Dim Seg As Long

        ' Sensibilidad del módulo de marcación cercana
        Seg = 60          ' +- 1 Minuto

        ' Carga de Grado de Sensibilidad sugerido
        If (GradoSensibilidad > 0) Then
            Seg = GradoSensibilidad
        End If

        With ObjRow

            Dim DRes1 As Decision_Marca
            Dim DRes2 As Decision_Marca
            Dim DRes3 As Decision_Marca
            Dim DRes4 As Decision_Marca

            ' Evaluar todas las posibilidades invocando al módulo Umbral Cercano
            ' que entrega una decisión sobre la marcación

            If FechaMarcacion <> Nothing Then

                ' Both lunch times must be non-null for the four-slot ladder. Otherwise the
                ' two-slot entry and exit ladder below is used.
                If Not IsDBNull(.Item("mx13_fh3_turno")) And Not IsDBNull(.Item("mx13_fh2_turno")) Then

                    ' Horario de Salida Colación y Entrada de Colación <> Nulo, iterar entre hora de colación
                    If CDate(.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "*"
                        ' Movimiento a la derecha

                        Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                        Horarios_Marcacion.Marcacion_Salida, _
                        Horarios_Marcacion.Marcacion_Nula)

                    ElseIf CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "**"

                        ' The window runs from lunch return plus the threshold to exit minus the
                        ' threshold, and is judged the same way as in marcacion_UmbralCercano.
                        DRes4 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        Select Case DRes4

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                ' Falls forward one slot. With mx13_fh3 filled and mx13_fh4 empty,
                                ' a lower-side punch becomes the exit. With both filled, it
                                ' becomes Marcacion_Nula.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh3")), _
                                Horarios_Marcacion.Marcacion_Entrada_Colacion, _
                                IIf(IsDBNull(.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                ' Exit is the last slot, so there is nothing later to fall forward
                                ' to.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                                Horarios_Marcacion.Marcacion_Salida, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    ElseIf CDate(.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then      ' ------------>  "***"

                        ' Lunch window from lunch-out to lunch return, narrowed by UmbralMarcacion
                        ' on each side.
                        DRes3 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        Select Case DRes3

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                ' A lower-side punch fills lunch-out, or lunch return if lunch-out
                                ' is already recorded. It is Marcacion_Nula only when both are
                                ' set.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh2")), _
                                Horarios_Marcacion.Marcacion_Salida_Colacion, _
                                IIf(IsDBNull(.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula))

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                ' An upper-side punch fills lunch return, or the exit if lunch
                                ' return is recorded. The first two slots are never reconsidered
                                ' from here.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh3")), _
                                Horarios_Marcacion.Marcacion_Entrada_Colacion, _
                                IIf(IsDBNull(.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    ElseIf CDate(.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then

                        ' Morning window from entry to lunch-out. It is reached only when the
                        ' punch is earlier than lunch-out minus the threshold.
                        DRes2 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        Select Case DRes2

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                ' A lower-side punch fills entry, or lunch-out when entry is
                                ' already recorded.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh1")), _
                                Horarios_Marcacion.Marcacion_Entrada, _
                                IIf(IsDBNull(.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, Horarios_Marcacion.Marcacion_Nula))

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                ' An upper-side punch fills lunch-out, or lunch return when
                                ' lunch-out is recorded. The fall-forward never skips more than
                                ' one slot.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh2")), _
                                Horarios_Marcacion.Marcacion_Salida_Colacion, _
                                IIf(IsDBNull(.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula))

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    End If

                Else

                    ' Horario de Salida Colación y Entrada de Colación = Nulo
                    ' Los dos Horarios, de Salida y Entrada en formato de Colación = Nulos, iterar entre hora de SALIDA y ENTRADA

                    If CDate(.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then
                        ' Marcar a la derecha

                        Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                        Horarios_Marcacion.Marcacion_Salida, _
                        Horarios_Marcacion.Marcacion_Nula)

                    ElseIf CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion _
                    And CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion Then

                        ' With no lunch schedule, one window spans from entry plus the threshold
                        ' to exit minus the threshold.
                        DRes1 = marcacion_Cercana(CStr(CDate(.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion)), _
                        CStr(CDate(.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion)), _
                        CStr(FechaMarcacion), Seg)

                        Select Case DRes1

                            ' Asignación a la izquierda
                            Case Decision_Marca.Marcacion_Inferior

                                ' A lower-side punch becomes the entry, or the exit if entry is
                                ' already recorded, so a second mid-shift punch can close the
                                ' shift.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh1")), _
                                Horarios_Marcacion.Marcacion_Entrada, _
                                IIf(IsDBNull(.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))

                                ' Asignación a la derecha
                            Case Decision_Marca.Marcacion_Superior

                                ' An upper-side punch only ever targets the exit slot.
                                Marcacion_Automatica = IIf(IsDBNull(.Item("mx13_fh4")), _
                                Horarios_Marcacion.Marcacion_Salida, _
                                Horarios_Marcacion.Marcacion_Nula)

                            ' No se Asigna nada
                            Case Decision_Marca.Marcacion_Nula

                                Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula

                        End Select

                    End If

                End If

            End If

        End With

    End Function

#End Region


End Class
