''' <summary>
''' Checks the pipe, joint and split controls through their public properties and the bounds or
''' pixels that follow from them. The pipe's Angle swaps its width and height, and its animation
''' moves blue markers along its centre row. Each piece snaps onto an overlapping neighbour when its
''' Location is set after all the pieces are shown on one form, and the same move with Magnet off
''' leaves the location as given. Two tests reach private routines by reflection: the animation tick
''' runs on a worker thread with a join timeout, and the diverter snap runs on a split that has no
''' parent.
''' </summary>
Public Class PipeTests
    <Fact>
    Sub PipeAngleSwapsWidthAndHeightBetweenHorizontalAndVertical()
        Dim p As New PipeControl
        ' A new pipe lies horizontally at 150 by 16. Only the quarter turns, 90 and 270, swap the
        ' two sides, and setting 180 or 0 swaps them back.
        Assert.Equal(New Size(150, 16), p.Size)
        p.Angle = PipeAngles.Angle90
        Assert.Equal(New Size(16, 150), p.Size)
        p.Angle = PipeAngles.Angle270
        Assert.Equal(New Size(16, 150), p.Size)
        p.Angle = PipeAngles.Angle180
        Assert.Equal(New Size(150, 16), p.Size)
        p.Angle = PipeAngles.Angle0
        Assert.Equal(New Size(150, 16), p.Size)
    End Sub

    <Fact>
    Sub AnimateMovesTheFlowMarkers()
        ' Blue ForeColor makes the flow markers the only blue on the centre row, which the lambda
        ' below samples.
        Dim p As New PipeControl With {.ForeColor = Color.Blue, .Animate = True}
        ' The markers on the pipe's centre line.
        Dim markers = Function()
                          ' Each of the 150 columns on row 8, the middle of the 16 px high pipe,
                          ' counts as a marker when its colour is within 40 of blue.
                          Dim shot As Bitmap = Snap(p)
                          Return Enumerable.Range(0, 150).Select(Function(x) Near(Color.Blue, shot.GetPixel(x, 8), 40)).ToArray()
                      End Function
        Using f As Form = Show(p)
            ' The first wait lets the timer place markers before the first sample, and the second
            ' lets them move before the next.
            Wait(200)
            Dim before As Boolean() = markers()
            Wait(150)
            Dim after As Boolean() = markers()
            Assert.Contains(True, before)
            ' The markers must have shifted between the samples, so the two column patterns
            ' differ.
            Assert.NotEqual(before, after)
            p.Animate = False
            Wait(250)
            ' With Animate off, no blue is left on the centre row after 250 ms, so the markers are
            ' removed rather than frozen in place.
            Assert.DoesNotContain(True, markers())
        End Using
    End Sub

    <Fact>
    Sub PipeWithMagnetSnapsToAnOverlappingJointOrSplit()
        Dim joint As New PipeJoint With {.Location = New Point(300, 100), .Angle = PipeJointAngles.Angle90}
        Dim split As New PipeSplit With {.Location = New Point(300, 250), .Size = New Size(60, 66), .Style = PipeSplitStyles.TJunction}
        ' The pipe starts well away from both the joint and the split, which sit at x 300.
        Dim pipe As New PipeControl With {.Location = New Point(10, 400)}
        Using f As Form = Show(joint, split, pipe)
            pipe.Location = New Point(290, 110)
            ' Dropped over the joint at (300, 100), the pipe is moved to start at x 355 and
            ' becomes 24 thick, while its length stays 150.
            Assert.Equal(New Rectangle(355, 129, 150, 24), pipe.Bounds)
            pipe.Location = New Point(200, 270)
            ' Over the 60 by 66 split, the pipe ends at 150 + 150 = 300, the split's left edge,
            ' and becomes 30 thick.
            Assert.Equal(New Rectangle(150, 269, 150, 30), pipe.Bounds)
            pipe.Magnet = False
            pipe.Location = New Point(290, 110)
            ' With Magnet off, the pipe keeps the requested location and the 30 px height from its
            ' last snap.
            Assert.Equal(New Rectangle(290, 110, 150, 30), pipe.Bounds)
        End Using
    End Sub

    ''' <summary>Against a horizontal pipe from (100, 200), 150 long and 20 thick.</summary>
    <Fact>
    Sub JointWithMagnetSizesAndPlacesItselfOnThePipe()
        Dim pipe As New PipeControl With {.Bounds = New Rectangle(100, 200, 150, 20), .Magnet = False}
        Dim large As New PipeJoint
        Dim tight As New PipeJoint With {.Style = PipeJointStyles.Tight}
        Dim left As New PipeJoint With {.Angle = PipeJointAngles.Angle90}
        Dim loose As New PipeJoint With {.Magnet = False}
        Using f As Form = Show(pipe, large, tight, left, loose)
            large.Location = New Point(240, 190)
            ' Near the pipe's right end, the joint's side becomes 2.2 × 20 = 44. It starts at x
            ' 249, and its bottom 176 + 44 = 220 lines up with the pipe's bottom edge.
            Assert.Equal(New Rectangle(249, 176, 44, 44), large.Bounds)
            tight.Location = New Point(240, 190)
            ' The Tight style gives a side of 1.5 × 20 = 30 at the same x.
            Assert.Equal(New Rectangle(249, 192, 30, 30), tight.Bounds)
            left.Location = New Point(90, 190)
            ' Turned 90, the joint goes to the pipe's left end instead: 56 + 44 = 100, the pipe's
            ' start.
            Assert.Equal(New Rectangle(56, 176, 44, 44), left.Bounds)
            loose.Location = New Point(240, 190)
            ' Without Magnet, the joint stays where it was put, at its default 56 by 52.
            Assert.Equal(New Rectangle(240, 190, 56, 52), loose.Bounds)
            large.JointColor = Color.Orange
            ' Pixel (22, 22) is the middle of the 44 px joint, so the new colour is checked inside
            ' the drawn shape.
            AssertColor(Color.Orange, Pixel(large, 22, 22))
        End Using
    End Sub

    <Fact>
    Sub SplitWithMagnetSizesAndPlacesItselfOnThePipe()
        Dim pipe As New PipeControl With {.Bounds = New Rectangle(100, 200, 150, 20), .Magnet = False}
        Dim tee As New PipeSplit With {.Style = PipeSplitStyles.TJunction}
        Dim twoWay As New PipeSplit With {.Style = PipeSplitStyles.TwoWay}
        Dim diverter As New PipeSplit With {.Style = PipeSplitStyles.DiverterValve}
        Dim loose As New PipeSplit With {.Magnet = False}
        Using f As Form = Show(pipe, tee, twoWay, diverter, loose)
            tee.Location = New Point(240, 190)
            ' The tee's left edge lands on the pipe's right end at x 250, and its side is 2.2
            ' times the 20 px thickness.
            Assert.Equal(New Rectangle(250, 187, 44, 44), tee.Bounds)
            ' Left of the pipe's centre and below it: the lower left side.
            twoWay.Location = New Point(90, 205)
            ' Its right edge, 20 + 80 = 100, meets the pipe's left end, and its side is 4 times
            ' the thickness.
            Assert.Equal(New Rectangle(20, 194, 80, 80), twoWay.Bounds)
            ' Right of the pipe's centre: past its right end, 2.5 times its thickness.
            diverter.Location = New Point(240, 190)
            Assert.Equal(New Rectangle(249, 170, 50, 50), diverter.Bounds)
            loose.Location = New Point(240, 190)
            ' Without Magnet, the split keeps the given location at its default 64 by 56.
            Assert.Equal(New Rectangle(240, 190, 64, 56), loose.Bounds)
            tee.SplitColor = Color.Orange
            AssertColor(Color.Orange, Pixel(tee, 22, 22))
        End Using
    End Sub

    ''' <summary>
    ''' Speed 0 pauses the flow. The first animated tick, which seeds the markers, runs on a worker
    ''' here, so a seeding loop that never ends fails the test instead of hanging it.
    ''' </summary>
    <Fact>
    Sub PipeAnimatedAtSpeedZeroReturnsFromItsTick()
        Dim p As New PipeControl With {.Speed = 0}
        Using f As Form = Show(p)
            p.Animate = True
            ' The private tick handler is found by name and invoked with a null sender, the way a
            ' timer event would call it. A background thread cannot keep the test process alive if
            ' the call never returns.
            Dim tick As New Threading.Thread(Sub() GetType(PipeControl).GetMethod("tmrUpdate_Tick", Hidden).Invoke(p, New Object() {Nothing, EventArgs.Empty})) With {.IsBackground = True}
            tick.Start()
            ' Join waits at most five seconds, so a tick that never returns fails the test instead
            ' of hanging it.
            Assert.True(tick.Join(5000), "the tick at Speed 0 did not return")
        End Using
    End Sub

    ''' <summary>
    ''' Designer code sets Location before Controls.Add. The diverter's snap routine must then return
    ''' quietly, as its siblings do, or the failure reaches the MsgBox in LocationChanged.
    ''' </summary>
    <Fact>
    Sub DiverterSnapOfASplitOffAFormReturns()
        Dim split As New PipeSplit With {.Location = New Point(240, 190)}
        ' The split was never added to a form. The snap routine is invoked directly, and the
        ' location must come back unchanged.
        GetType(PipeSplit).GetMethod("Diverter", Hidden).Invoke(split, Nothing)
        Assert.Equal(New Point(240, 190), split.Location)
    End Sub
End Class
