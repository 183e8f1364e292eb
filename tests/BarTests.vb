Public Class BarTests
    ''' <summary>
    ''' A 36x104 bar at Value 50 of 0..100 fills the lower 52 px; LED lights only the whole 10.4 px
    ''' segments below the value.
    ''' </summary>
    <Fact>
    Sub FillsFromTheBottomInProportionToValue()
        Dim b As New Bar With {.StartColor = Color.Lime, .StopColor = Color.Lime}
        Using f As Form = Show(b)
            b.Value = 50
            Dim solid As Bitmap = Snap(b)
            AssertColor(Color.Lime, solid.GetPixel(18, 100))
            AssertColor(Color.Lime, solid.GetPixel(18, 56))
            AssertColor(Color.Black, solid.GetPixel(18, 48))
            AssertColor(Color.Black, solid.GetPixel(18, 4))

            b.Style = BarStyles.Darkened
            ' The empty part shows the colours at half brightness.
            AssertColor(Color.FromArgb(0, 128, 0), Snap(b).GetPixel(18, 4))

            b.Style = BarStyles.LED
            b.Value = 55
            Dim led As Bitmap = Snap(b)
            AssertColor(Color.Lime, led.GetPixel(18, 104 - 47))
            AssertColor(Color.FromArgb(0, 128, 0), led.GetPixel(18, 104 - 55))
        End Using
    End Sub

    <Fact>
    Sub ValueOutsideMinMaxIsIgnored()
        Dim b As New Bar With {.Min = 20, .Max = 80}
        Using f As Form = Show(b)
            b.Value = 81
            b.Value = 19
            Assert.Equal(50.0, b.Value)
            b.Value = 20
            Assert.Equal(20.0, b.Value)
        End Using
    End Sub
End Class
