''' <summary>
''' Exercises the Gauge on a shown form through screen captures: which side the needle points at Min
''' and at Max, rejection of out-of-range values, the limit on the two colour-range percentages, the
''' shape for each Angle, and where scale labels fall. Each test builds a fresh gauge, so no state
''' carries between them.
''' </summary>
Public Class GaugeTests
    <Fact>
    Sub NeedleShowsValueOnTheDial()
        Dim g As New Gauge With {.Height = 100, .Angle = GaugeAngles.Angle180, .ForeColor = Color.Blue}
        Using f As Form = Show(g)
            g.Value = 0
            Dim atMin As Bitmap = Snap(g)
            g.Value = 100
            Dim atMax As Bitmap = Snap(g)
            ' The needle runs from the hub at (100, 90): left at Min, right at Max.
            AssertColor(Color.Blue, atMin.GetPixel(70, 90))
            ' A tolerance of 60 per channel requires the opposite side to be clearly not blue, so
            ' a needle drawn on both sides fails.
            Assert.False(Near(Color.Blue, atMin.GetPixel(130, 90), 60))
            AssertColor(Color.Blue, atMax.GetPixel(130, 90))
            Assert.False(Near(Color.Blue, atMax.GetPixel(70, 90), 60))
        End Using
    End Sub

    <Fact>
    Sub ValueOutsideMinMaxIsIgnored()
        Dim g As New Gauge With {.Min = 10, .Max = 50}
        Using f As Form = Show(g)
            g.Value = 40
            ' 51 and 9 lie just outside 10..50 and must leave 40. Setting 50 then shows the upper
            ' bound is inclusive.
            g.Value = 51
            g.Value = 9
            Assert.Equal(40.0, g.Value)
            g.Value = 50
            Assert.Equal(50.0, g.Value)
        End Using
    End Sub

    <Fact>
    Sub ColorRangesNeverExceedTheDial()
        Dim g As New Gauge
        g.ColorRange1Percent = 70
        Assert.Equal(25, g.ColorRange2Percent)
        ' With range 1 at 70, a range 2 of 31 would total 101 and is refused. 30 totals exactly
        ' 100 and is taken.
        g.ColorRange2Percent = 31
        Assert.Equal(25, g.ColorRange2Percent)
        g.ColorRange2Percent = 30
        Assert.Equal(30, g.ColorRange2Percent)
        ' 71 plus the 30 now held exceeds 100, so range 1 keeps 70.
        g.ColorRange1Percent = 71
        Assert.Equal(70, g.ColorRange1Percent)
    End Sub

    <Fact>
    Sub AngleSetsTheShape()
        Dim g As New Gauge With {.Height = 80}
        Using f As Form = Show(g)
            g.Angle = GaugeAngles.Angle90
            ' Height fixes the size: 90 and 360 are square, and 180 is twice as wide as tall.
            Assert.Equal(New Size(80, 80), g.Size)
            g.Angle = GaugeAngles.Angle180
            Assert.Equal(New Size(160, 80), g.Size)
            g.Angle = GaugeAngles.Angle360
            Assert.Equal(New Size(80, 80), g.Size)
        End Using
    End Sub

    ''' <summary>
    ''' Marks are Min plus their share of (Max - Min): with Min 50 and Max 150 the 360 dial labels
    ''' its top 75 and bottom 125, the 270 dial its top 83 and right 117.
    ''' </summary>
    <Theory>
    <InlineData(GaugeAngles.Angle360, "75", "50", 0.0, -1.0, -80.0, 0.0)>
    <InlineData(GaugeAngles.Angle360, "125", "150", 0.0, -1.5, 80.0, -1.5)>
    <InlineData(GaugeAngles.Angle270, "83", "67", 0.0, -1.5, -80.0, 0.0)>
    <InlineData(GaugeAngles.Angle270, "117", "133", 80.0, -3.0, 0.0, -1.0)>
    Sub ScaleLabelsMeasureFromMin(ByVal angle As GaugeAngles, ByVal right As String, ByVal wrong As String, ByVal x0 As Double, ByVal xFont As Double, ByVal y As Double, ByVal yFont As Double)
        Dim g As New Gauge With {.Height = 200, .Angle = angle, .Min = 50, .Max = 150, .ForeColor = Color.Blue}
        Using f As Form = Show(g)
            g.Value = 50
            Dim shot As Bitmap = Snap(g)
            Dim size As Single = g.Font.Size
            ' Positions from the dial's centre (100, 100), in pixels plus font sizes, as the Gauge
            ' places them.
            Dim x As Single = CSng(100 + x0 + xFont * size)
            Dim top As Single = CSng(100 + y + yFont * size)
            Dim region As New Rectangle(CInt(x) - 2, CInt(top), CInt(size * 4), g.Font.Height + 2)
            Dim hit As Integer = TextMisses(shot, region, right, g.Font, x, top, Color.Blue)
            ' The expected label must match the captured ink with fewer differing pixels than the
            ' wrong one, which tells the two apart without needing pixel-exact text.
            Assert.True(hit < TextMisses(shot, region, wrong, g.Font, x, top, Color.Blue), right & " is not what the dial shows")
        End Using
    End Sub
End Class
