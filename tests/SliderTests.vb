''' <summary>
''' Drives a slider with raised mouse events and checks its Value, its ValueChanged event and the
''' pixels of its lime thumb. A click uses the pointer position from the preceding move, so each
''' test moves first and then clicks or drags. Setting Value is checked to clamp into Min..Max.
''' </summary>
Public Class SliderTests
    Private Shared Sub Move(ByVal s As Slider, ByVal y As Integer)
        ' All moves use x 20, inside the track, so only y matters.
        Raise(s, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 20, y, 0))
    End Sub

    ''' <summary>
    ''' On a 148 px slider with SliderHeight 10 the track runs from y 10 (Max) to y 128 (Min).
    ''' </summary>
    <Fact>
    Sub ClickMapsPointerToValueAndRaisesValueChanged()
        Dim s As New Slider
        Dim seen As New List(Of Double)
        AddHandler s.ValueChanged, Sub(v As Double) seen.Add(v)
        Using f As Form = Show(s)
            Move(s, 69)
            Raise(s, "OnClick", EventArgs.Empty)
            ' y 69 is 59 px above the track's bottom: 100 × 59 / 118 = 50.
            Assert.Equal(50.0, s.Value)
            ' The thumb is drawn from y 69, so y 74 falls inside its 10 px height.
            AssertColor(Color.Lime, Pixel(s, 10, 74))
            Move(s, 3)
            Raise(s, "OnClick", EventArgs.Empty)
            ' y 3 is above the top of the track and clamps to Max. Likewise y 140 below the track
            ' clamps to Min.
            Assert.Equal(100.0, s.Value)
            Move(s, 140)
            Raise(s, "OnClick", EventArgs.Empty)
            Assert.Equal(0.0, s.Value)
            ' ValueChanged is raised once per click, with the values in order.
            Assert.Equal(New Double() {50, 100, 0}, seen)
        End Using
    End Sub

    <Fact>
    Sub DragMovesValueOnlyWhileTheButtonIsDown()
        Dim s As New Slider With {.Min = 20, .Max = 120}
        Using f As Form = Show(s)
            Move(s, 40)
            ' A move without the button down leaves Value at Min.
            Assert.Equal(20.0, s.Value)
            Raise(s, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 20, 40, 0))
            Move(s, 39)
            ' 120 - 100 * 29 / 118 = 95.42, read back to one decimal place.
            Assert.Equal(95.4, s.Value)
            s.DecimalPlaces = 2
            ' Value keeps more digits than it reports, so raising DecimalPlaces shows 95.42
            ' without another move.
            Assert.Equal(95.42, s.Value)
            Raise(s, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 20, 39, 0))
            Move(s, 100)
            ' Once the button is up, moving to y 100 no longer changes the value.
            Assert.Equal(95.42, s.Value)
        End Using
    End Sub

    ''' <summary>The thumb, 10 px high, stands at the value also when Min or Max change.</summary>
    <Fact>
    Sub ThumbFollowsTheValueWhenTheRangeChanges()
        Dim s As New Slider
        Using f As Form = Show(s)
            s.Min = 0
            ' Min lands at y 128.
            AssertColor(Color.Lime, Pixel(s, 10, 133))
            s.Value = 50
            s.Max = 200
            ' 128 - 118 * 50 / 200 = 98.5, drawn from y 98.
            AssertColor(Color.Lime, Pixel(s, 10, 103))
            ' y 74, where 50 of 100 would stand, is no longer lime after Max doubles.
            Assert.False(Near(Color.Lime, Pixel(s, 10, 74)))
        End Using
    End Sub

    <Fact>
    Sub ValueIsClampedToMinMax()
        Dim s As New Slider With {.Min = 10, .Max = 20}
        s.Value = 25
        Assert.Equal(20.0, s.Value)
        s.Value = 5
        ' Values outside the range are stored as the nearer limit.
        Assert.Equal(10.0, s.Value)
    End Sub
End Class
