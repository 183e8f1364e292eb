''' <summary>
''' Reads pixels and child labels of a tank and a hopper. The tank's fill must rise with Value
''' within Min..Max, and its High and Low labels show at or beyond their limits. The hopper rounds
''' both its values to DecimalPlaces and draws each with its own suffix. For the hopper's text,
''' TextMisses scores the expected string and several wrong ones at the computed position, and the
''' expected string must score lowest.
''' </summary>
Public Class TankAndHopperTests
    ''' <summary>
    ''' A 120x148 tank's scale column is 80% of its height, from y 148 up to y 30, around x 60.
    ''' </summary>
    <Fact>
    Sub TankFillFollowsValueInMinMax()
        Dim t As New Tank With {.Min = 20, .Max = 100, .ContentColor1 = Color.Blue, .ContentColor2 = Color.Blue, .TankColor = Color.SteelBlue}
        Using f As Form = Show(t)
            t.Value = 20
            Dim shot As Bitmap = Snap(t)
            AssertColor(Color.SteelBlue, shot.GetPixel(10, 74))
            ' At Value = Min the column is empty: black, not blue, near its bottom. x 10 lies
            ' outside the column on the tank body.
            AssertColor(Color.Black, shot.GetPixel(60, 140))
            t.Value = 60
            shot = Snap(t)
            ' 60 is halfway through 20..100, so the fill reaches 148 − 118 × 0.5 = 89. y 98 lies
            ' below that level and y 78 above it.
            AssertColor(Color.Blue, shot.GetPixel(60, 98))
            AssertColor(Color.Black, shot.GetPixel(60, 78))
            t.Value = 100
            shot = Snap(t)
            AssertColor(Color.Blue, shot.GetPixel(60, 33))
            ' At Max the fill reaches the column's top at y 30, so y 33 is blue and y 25 shows the
            ' tank body.
            AssertColor(Color.SteelBlue, shot.GetPixel(60, 25))
        End Using
    End Sub

    <Fact>
    Sub TankHighAndLowLabelsShowAtAndBeyondTheirLimits()
        Dim t As New Tank With {.High = 90, .Low = 10}
        Using f As Form = Show(t)
            ' Single requires exactly one label with each text.
            Dim high As Label = t.Controls.OfType(Of Label)().Single(Function(l) l.Text = "High")
            Dim low As Label = t.Controls.OfType(Of Label)().Single(Function(l) l.Text = "Low")
            t.Value = 90
            Assert.True(high.Visible)
            t.Value = 89
            ' High shows at or above 90, so 89 hides it. Likewise Low shows only at or below 10.
            Assert.False(high.Visible)
            t.Value = 10
            Assert.True(low.Visible)
            t.Value = 11
            Assert.False(low.Visible)
            ' Moving a limit past the value shows its label at once.
            t.High = 11
            Assert.True(high.Visible)
            t.Low = 11
            Assert.True(low.Visible)
        End Using
    End Sub

    ''' <summary>
    ''' The 96x88 hopper draws its setpoint at y 17.6 and its actual value at y 44, each centred
    ''' by a third of the font size per character.
    ''' </summary>
    <Fact>
    Sub HopperShowsValuesRoundedWithTheirSuffixes()
        Dim h As New Hopper With {.DecimalPlaces = 1, .Suffix = "kg", .SetpointSuffix = "t", .HopperColor = Color.Goldenrod}
        Using f As Form = Show(h)
            ' 7.26 rounds to 7.3 and 12.345 to 12.3 at one decimal place.
            h.SetpointValue = 7.26
            h.Value = 12.345
            Assert.Equal(7.3, h.SetpointValue)
            Assert.Equal(12.3, h.Value)
            Dim shot As Bitmap = Snap(h)
            ' (5, 80) lies inside the hopper's body.
            AssertColor(Color.Goldenrod, shot.GetPixel(5, 80))
            Dim size As Single = h.Font.Size
            For Each row In {New With {.Y = 44.0F, .Right = "12.3 kg", .Wrong = {"12.345 kg", "12.3 t", "12 kg"}},
                             New With {.Y = 17.6F, .Right = "7.3 t", .Wrong = {"7.26 t", "7.3 kg"}}}
                ' The text is centred on x 48: with a font size of 9, "12.3 kg" (7 characters)
                ' starts at 48 − 9 × 7 / 3 = 27.
                Dim x As Single = 48 - size * row.Right.Length / 3
                ' The scored region spans the hopper's inner width from x 10 and one font height
                ' down from the text's row.
                Dim region As New Rectangle(10, CInt(row.Y), 76, h.Font.Height)
                Dim hit As Integer = TextMisses(shot, region, row.Right, h.Font, x, row.Y, Color.White)
                For Each w As String In row.Wrong
                    ' The wrong strings are the unrounded value, the other value's suffix and a
                    ' different precision. Each one must score worse than the right string.
                    Assert.True(hit < TextMisses(shot, region, w, h.Font, 48 - size * w.Length / 3, row.Y, Color.White), row.Right & " is not what the hopper shows")
                Next
            Next
        End Using
    End Sub
End Class
