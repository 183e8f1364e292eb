''' <summary>
''' Checks two state displays by screen pixels. The LED shows Red when active and DarkRed when not,
''' and a new OffColor shows at once. The valve's band is Lime when active and Red when not, over a
''' SlateGray body, and it moves from the top to the bottom at Angle180 and to the right side at
''' Angle90.
''' </summary>
Public Class LampAndValveTests
    <Fact>
    Sub LedShowsOnColorWhenActiveElseOffColor()
        Dim led As New LED
        Using f As Form = Show(led)
            led.Active = True
            AssertColor(Color.Red, Pixel(led, 30, 28))
            led.Active = False
            AssertColor(Color.DarkRed, Pixel(led, 30, 28))
            led.OffColor = Color.Navy
            AssertColor(Color.Navy, Pixel(led, 30, 28))
        End Using
    End Sub

    ''' <summary>
    ''' The band is the first 28% of the picture: the top at Angle 0, turned with the valve by Angle.
    ''' </summary>
    <Fact>
    Sub ValveBandShowsActiveStateAndTurnsWithAngle()
        Dim v As New Valve With {.ForeColor = Color.SlateGray}
        Using f As Form = Show(v)
            v.Active = True
            Dim shot As Bitmap = Snap(v)
            AssertColor(Color.Lime, shot.GetPixel(46, 10))
            AssertColor(Color.SlateGray, shot.GetPixel(46, 70))
            v.Active = False
            AssertColor(Color.Red, Pixel(v, 46, 10))
            v.Angle = ValveAngles.Angle180
            shot = Snap(v)
            AssertColor(Color.Red, shot.GetPixel(46, 82))
            AssertColor(Color.SlateGray, shot.GetPixel(46, 10))
            v.Angle = ValveAngles.Angle90
            shot = Snap(v)
            AssertColor(Color.Red, shot.GetPixel(82, 46))
            AssertColor(Color.SlateGray, shot.GetPixel(10, 46))
        End Using
    End Sub
End Class
