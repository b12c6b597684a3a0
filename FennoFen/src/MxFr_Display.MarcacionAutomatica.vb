' Decides which punch type (shift entry, break exit, break entry or shift exit) a clock time
' should be recorded as. It compares the time against the scheduled times `mx13_fh1_turno` to
' `mx13_fh4_turno` in a schedule row and checks which recorded slots `mx13_fh1` to `mx13_fh4` are
' still empty. Both decision functions build windows between consecutive scheduled times, each
' shrunk by the threshold at both ends. They ask `marcacion_Cercana` which end of the window the
' punch belongs to and write the mapped punch type into the form field `Marcacion_Automatica`.
' `marcacion_UmbralCercano` also enables `tmrIngreso` when a window matches;
' `marcacion_UmbralEntrada` leaves the timer alone and falls back to later empty slots. The mouse
' handlers swap button images from `ImgLitBotones` on hover and leave.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Threading
Imports System.Net.Sockets
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal
Partial Public Class MxFr_Display
    Inherits System.Windows.Forms.Form

#Region "Decisión Marcación Automática"

    ''' <summary>
    ''' The decision is written to `Marcacion_Automatica` rather than returned; the function is
    ''' declared without a result type and never assigns its own return value. `mx13_fh1_turno` and
    ''' `mx13_fh4_turno` are passed through `CDate` on every path that reaches a comparison, so the
    ''' row must hold dates in those columns.
    ''' </summary>
    Private Function marcacion_UmbralCercano(ByVal FechaMarcacion As Date, ByVal UmbralMarcacion As Long, ByVal ObjRow As DataRow, Optional ByVal GradoSensibilidad As Long = 0)
        ' The precision defaults to 60 and is replaced only by a positive `GradoSensibilidad`;
        ' zero or a negative value keeps 60. It is passed unchanged as the last argument of every
        ' `marcacion_Cercana` call.
        Dim PrecisionMarca As Long = 60
        If GradoSensibilidad > 0 Then
            PrecisionMarca = GradoSensibilidad
        End If
        ' A `Date` equal to `Nothing` is the default `Date` value, so an unset punch time skips
        ' every branch and leaves `Marcacion_Automatica` and the timer as they were.
        If FechaMarcacion <> Nothing Then
            ' When both break times are present, the row is treated as a four-punch schedule with
            ' three windows. Otherwise only entry and exit are considered. `And` evaluates both
            ' `IsDBNull` checks without short-circuiting.
            If Not IsDBNull(ObjRow.Item("mx13_fh3_turno")) And Not IsDBNull(ObjRow.Item("mx13_fh2_turno")) Then
                ' A punch later than the scheduled exit plus the threshold is taken as an exit.
                ' With exit 18:00 and threshold 15, a punch at 18:20 qualifies. A punch at 17:50
                ' matches no branch, because it is neither past 18:15 nor before 17:45, so nothing
                ' changes. The same holds for any punch within the threshold of a scheduled time.
                If (CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion) Then
                    tmrIngreso.Enabled = True
                    Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                ElseIf ((CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                    (CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    ' The window runs from break entry plus threshold to exit minus threshold,
                    ' with strict comparisons. With break entry 14:00, exit 18:00 and threshold
                    ' 15, the bounds sent are 14:15 and 17:45. Only the enum answer is used:
                    ' `Inferior` maps to the earlier bound's punch type and `Superior` to the
                    ' later one's.
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        ' The break entry is proposed only while `mx13_fh3` is still empty. An
                        ' already filled slot gives `Marcacion_Nula`, so one slot is never
                        ' proposed twice.
                        Case Decision_Marca.Marcacion_Inferior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como entrada de colación
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Superior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como salida
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                        ' Even when the punch is judged outside any opportunity, the timer is
                        ' enabled. In this function, every matched window enables `tmrIngreso`
                        ' whatever the outcome.
                        Case Decision_Marca.Marcacion_Nula
                            'La marcación se sale del rango u opotunidad de marcación 
                            tmrIngreso.Enabled = True
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                ElseIf ((CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                        (CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    ' The middle window lies between break exit and break entry. Its lower end
                    ' maps to break exit, guarded by `mx13_fh2`, and its upper end to break entry,
                    ' guarded by `mx13_fh3`.
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como salida de colación
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Superior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como entrada de colación
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Nula
                            'La marcación se sale del rango u opotunidad de marcación 
                            tmrIngreso.Enabled = True
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                ElseIf ((CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                        (CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    ' The first window lies between shift entry and break exit. There is no branch
                    ' for punches earlier than the entry time plus threshold, so those leave the
                    ' field unchanged.
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como entrada de turno
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh1")), Horarios_Marcacion.Marcacion_Entrada, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Superior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como salida de colación
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Nula
                            'La marcación se sale del rango u opotunidad de marcación 
                            tmrIngreso.Enabled = True
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                End If
            Else
                ' On a two-punch schedule the break times are ignored. The late-exit rule is the
                ' same as in the four-punch case.
                If (CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion) Then
                    tmrIngreso.Enabled = True
                    'La marcación debe ser registrada como salida
                    Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                ElseIf ((CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                (CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    ' A single window spans the whole shift, from entry plus threshold to exit
                    ' minus threshold. Its lower end maps to entry and its upper end to exit.
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como entrada
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh1")), Horarios_Marcacion.Marcacion_Entrada, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Superior
                            tmrIngreso.Enabled = True
                            'La marcación debe ser registrada como salida
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Nula
                            'La marcación se sale del rango u opotunidad de marcación 
                            tmrIngreso.Enabled = True
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' The buttons use paired images in `ImgLitBotones`: an odd index while the pointer moves over
    ''' a button and the preceding even index when it leaves. Exit uses 7 and 6, entry uses 1 and 0.
    ''' </summary>
    Private Sub BtnSalida_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnSalida.MouseMove
        Me.BtnSalida.Image = Me.ImgLitBotones.Images(7)
    End Sub
    Private Sub BtnSalida_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSalida.MouseLeave
        Me.BtnSalida.Image = Me.ImgLitBotones.Images(6)
    End Sub
    Private Sub btnEntrada_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnEntrada.MouseMove
        Me.btnEntrada.Image = Me.ImgLitBotones.Images(1)
    End Sub
    Private Sub btnEntrada_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnEntrada.MouseLeave
        Me.btnEntrada.Image = Me.ImgLitBotones.Images(0)
    End Sub

    ''' <summary>
    ''' Break exit uses indices 3 (hover) and 2 (normal), and break entry uses 5 and 4. Reordering
    ''' the image list changes which picture each button shows.
    ''' </summary>
    Private Sub BtnSalColacion_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnSalColacion.MouseLeave
        Me.BtnSalColacion.Image = Me.ImgLitBotones.Images(2)
    End Sub
    Private Sub BtnSalColacion_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnSalColacion.MouseMove
        Me.BtnSalColacion.Image = Me.ImgLitBotones.Images(3)
    End Sub

    Private Sub BtnEntColacion_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnEntColacion.MouseLeave
        Me.BtnEntColacion.Image = Me.ImgLitBotones.Images(4)
    End Sub
    Private Sub BtnEntColacion_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles BtnEntColacion.MouseMove
        Me.BtnEntColacion.Image = Me.ImgLitBotones.Images(5)
    End Sub

    ''' <summary>
    ''' Uses the same windows, threshold handling and precision default as
    ''' `marcacion_UmbralCercano`, but never touches `tmrIngreso`. When the slot for the chosen end
    ''' is already filled, it proposes the next later empty slot instead of giving up at once.
    ''' </summary>
    Private Function marcacion_UmbralEntrada(ByVal FechaMarcacion As Date, ByVal UmbralMarcacion As Long, ByVal ObjRow As DataRow, Optional ByVal GradoSensibilidad As Long = 0)
        Dim PrecisionMarca As Long = 60
        If GradoSensibilidad > 0 Then
            PrecisionMarca = GradoSensibilidad
        End If
        If FechaMarcacion <> Nothing Then
            If Not IsDBNull(ObjRow.Item("mx13_fh3_turno")) And Not IsDBNull(ObjRow.Item("mx13_fh2_turno")) Then
                If (CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion) Then
                    Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                ElseIf ((CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                    (CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            ' Example: the punch falls nearer break entry, `mx13_fh3` is already
                            ' recorded and `mx13_fh4` is empty, so the result is exit. Only when
                            ' both slots are filled is it `Marcacion_Nula`.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Superior
                            ' The upper end of the last window has no later slot to fall back to,
                            ' so a filled exit gives `Marcacion_Nula`.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Nula
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                ElseIf ((CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                        (CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh3_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            ' Near the break exit end, the result is break exit if `mx13_fh2` is
                            ' empty, otherwise break entry if `mx13_fh3` is empty. The chain only
                            ' moves forward through the day, never back to entry.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Superior
                            ' Near the break entry end, the chain is break entry, then exit, then
                            ' `Marcacion_Nula` once `mx13_fh3` and `mx13_fh4` are both filled.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Nula
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                ElseIf ((CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                        (CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh2_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            ' Near the entry end of the first window, an already recorded entry
                            ' moves the proposal on to break exit if `mx13_fh2` is still empty.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh1")), Horarios_Marcacion.Marcacion_Entrada, IIf(IsDBNull(ObjRow.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Superior
                            ' Near the break exit end, a filled `mx13_fh2` moves on to break
                            ' entry. The chain stops there and does not reach exit from this
                            ' window.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh2")), Horarios_Marcacion.Marcacion_Salida_Colacion, IIf(IsDBNull(ObjRow.Item("mx13_fh3")), Horarios_Marcacion.Marcacion_Entrada_Colacion, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Nula
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                End If
            Else
                ' On a two-punch schedule, the late-exit rule matches the four-punch case and has
                ' no fallback.
                If (CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion) Then
                    Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                ElseIf ((CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion) > FechaMarcacion) And _
                (CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion) < FechaMarcacion)) Then
                    Select Case marcacion_Cercana(CDate(ObjRow.Item("mx13_fh1_turno")).AddMinutes(UmbralMarcacion), _
                                                  CDate(ObjRow.Item("mx13_fh4_turno")).AddMinutes(-UmbralMarcacion), _
                                                  FechaMarcacion, PrecisionMarca)
                        Case Decision_Marca.Marcacion_Inferior
                            ' In the whole-shift window, a punch nearer the start is entry while
                            ' `mx13_fh1` is empty and otherwise exit while `mx13_fh4` is empty. A
                            ' second early punch therefore becomes the exit.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh1")), Horarios_Marcacion.Marcacion_Entrada, IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula))
                        Case Decision_Marca.Marcacion_Superior
                            ' A punch nearer the end is exit only. An already recorded exit gives
                            ' `Marcacion_Nula`, even if entry is still empty.
                            Marcacion_Automatica = IIf(IsDBNull(ObjRow.Item("mx13_fh4")), Horarios_Marcacion.Marcacion_Salida, Horarios_Marcacion.Marcacion_Nula)
                        Case Decision_Marca.Marcacion_Nula
                            Marcacion_Automatica = Horarios_Marcacion.Marcacion_Nula
                    End Select
                End If
            End If
        End If
    End Function

#End Region

End Class
