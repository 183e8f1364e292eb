''' <summary>
''' Checks that each display control shows the same picture after a later repaint as its property
''' setters drew immediately. Also checks that controls squeezed to zero size on a shown form get
''' through their paints and timer ticks. The first test writes each control's named property back
''' to its own value, then compares pixel by pixel a snapshot taken before a forced repaint with one
''' taken after it.
''' </summary>
Public Class RepaintTests
    ''' <summary>
    ''' Each display with a property whose setter redraws it at once: a later repaint, as when the
    ''' control is uncovered, must show the same picture, not an empty control.
    ''' </summary>
    <Fact>
    Sub RepaintShowsWhatTheSettersDraw()
        ' Each control is paired with the name of a property whose setter redraws it. The controls
        ' are spread out so that none overlaps another on the form.
        Dim redraws As New Dictionary(Of Control, String) From {
            {New Slider With {.Location = New Point(0, 0)}, "SliderColor"},
            {New Gauge With {.Location = New Point(110, 0)}, "Value"},
            {New Bar With {.Location = New Point(260, 0)}, "Value"},
            {New Tank With {.Location = New Point(300, 0), .DisplayMinMax = True}, "Value"},
            {New Hopper With {.Location = New Point(430, 0)}, "HopperColor"},
            {New LED With {.Location = New Point(530, 0)}, "OffColor"},
            {New Valve With {.Location = New Point(0, 160)}, "OffColor"},
            {New RotaryValve With {.Location = New Point(100, 160), .RotorColor = Color.Orange}, "RotorColor"},
            {New Pump With {.Location = New Point(190, 160)}, "RotorColor"},
            {New PipeJoint With {.Location = New Point(300, 160), .JointColor = Color.Green}, "JointColor"},
            {New PipeSplit With {.Location = New Point(360, 160), .SplitColor = Color.Green}, "SplitColor"}}
        Using f As Form = Show(redraws.Keys.ToArray())
            For Each c As Control In redraws.Keys
                ' The property is read and written back with late binding, so the setter's redraw
                ' runs without changing the control's state.
                CallByName(c, redraws(c), CallType.Set, CallByName(c, redraws(c), CallType.Get))
                Dim drawn As Bitmap = Snap(c)
                ' Refresh forces a full repaint, as when the control is uncovered, so the second
                ' snapshot shows what the paint handler draws.
                c.Refresh()
                Dim shown As Bitmap = Snap(c)
                Dim differ As Integer = 0
                For x As Integer = 0 To c.Width - 1
                    For y As Integer = 0 To c.Height - 1
                        If Not Near(drawn.GetPixel(x, y), shown.GetPixel(x, y)) Then differ += 1
                    Next
                Next
                ' Fewer than a tenth of the pixels may differ: a 100 by 148 control allows up to
                ' 14800 \ 10 − 1 = 1479.
                Assert.True(differ < c.Width * c.Height \ 10, c.GetType().Name & ": " & differ & " pixels changed by a repaint")
            Next
        End Using
    End Sub

    ''' <summary>A layout may squeeze a control to nothing; it then draws nothing and raises nothing.</summary>
    <Fact>
    Sub ControlsSqueezedToZeroSizeRaiseNothing()
        ' The pipe is animated so that its timer keeps ticking after it has been squeezed.
        Dim controls As Control() = {New Valve, New Tank, New Hopper, New RotaryValve, New PipeControl With {.Animate = True}}
        Using f As Form = Show(controls)
            For Each c As Control In controls
                c.Width = 0
                c.Height = 0
            Next
            ' The wait gives the zero-size controls time to repaint and the pipe's timer time to
            ' tick. Nothing is asserted beyond getting through.
            Wait(250)
        End Using
    End Sub
End Class
