Module Main


    ''' <summary>
    ''' punto de paratida de la aplicacion
    ''' </summary>
    ''' <param name="Args">argumento</param>
    <STAThread()>
    Public Sub main(ByVal Args As String())
        ' Only a single, exact, case-sensitive "-Run" argument starts the restart; otherwise
        ' nothing happens.
        If Args.Length = 1 AndAlso Args(0) = "-Run" Then
            Dim Frm As New MxFr_Reinicio
            Application.Run(Frm)
        End If
    End Sub

End Module
