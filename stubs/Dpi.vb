' Stand-in for Control.LogicalToDeviceUnits (.NET Framework 4.7 and later), which Mono's Control
' lacks: scales a value given at 96 DPI to the screen's DPI.
Friend Module Dpi

    Private ReadOnly Faktor As Single = BildschirmDpi() / 96.0F

    Private Function BildschirmDpi() As Single
        Using g = Graphics.FromHwnd(IntPtr.Zero)
            Return g.DpiX
        End Using
    End Function

    Public Function LogicalToDeviceUnits(wert As Integer) As Integer
        Return CInt(Math.Round(wert * Faktor))
    End Function

    Public Function LogicalToDeviceUnits(groesse As Size) As Size
        Return New Size(LogicalToDeviceUnits(groesse.Width), LogicalToDeviceUnits(groesse.Height))
    End Function

End Module
