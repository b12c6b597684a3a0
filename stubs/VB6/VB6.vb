' STAND-IN for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which is not
' on this machine: the two screen-unit helpers BioSign calls, at 96 pixels per inch (15 twips a
' pixel, the screen's resolution where it can be read).
Namespace Global.Microsoft.VisualBasic.Compatibility.VB6
    Public Module Support
        Public Function TwipsPerPixelX() As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return 1440.0! / g.DpiX
            End Using
        End Function

        Public Function TwipsPerPixelY() As Single
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromHwnd(IntPtr.Zero)
                Return 1440.0! / g.DpiY
            End Using
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixelY()
        End Function
    End Module
End Namespace
