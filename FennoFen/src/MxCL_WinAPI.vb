''' <summary>
''' Keeps a window above the others, or lets it go, by its handle.
''' </summary>
Public Module MxCL_WinAPI
    Public Sub SiempreEncima(ByVal hwnd As Integer)
        Dim Ventana As Form = TryCast(Control.FromHandle(New IntPtr(hwnd)), Form)
        If Not Ventana Is Nothing Then Ventana.TopMost = True
    End Sub

    Public Sub NoSiempreEncima(ByVal hwnd As Integer)
        Dim Ventana As Form = TryCast(Control.FromHandle(New IntPtr(hwnd)), Form)
        If Not Ventana Is Nothing Then Ventana.TopMost = False
    End Sub
End Module
