''' <summary>
''' Checks that every control switches to its expired view once its licence has run 30 minutes. Each
''' control's private licence is reached by reflection, its start is pushed back, and the message
''' loop runs so the licence can report expiry. Snapshots taken inside the expiry handler record
''' what each control had drawn by then.
''' </summary>
Public Class LicenseTests
    Private Shared Sub StartedMinutesAgo(ByVal licence As License, ByVal minutes As Double)
        licence.GetType().GetField("startTime", Hidden).SetValue(licence, Now.AddMinutes(-minutes))
    End Sub

    ''' <summary>The banner: black, with red text in its top line.</summary>
    Private Shared Function ShowsBanner(ByVal shot As Bitmap) As Boolean
        ' A pixel counts as red when R is above 150 and G below 80, searched across the top 10
        ' rows.
        Dim red As Boolean = Enumerable.Range(0, shot.Width).Any(Function(x) Enumerable.Range(0, 10).Any(Function(y) shot.GetPixel(x, y).R > 150 AndAlso shot.GetPixel(x, y).G < 80))
        Return red AndAlso Near(Color.Black, shot.GetPixel(shot.Width - 3, shot.Height - 3))
    End Function

    ''' <summary>
    ''' The licence's start is moved back rather than waited for. What each control draws is read as
    ''' its licence reports expiry; the pipe draws the banner on its next timer tick.
    ''' </summary>
    <Fact>
    Sub EveryControlShowsDemoExpiredThirtyMinutesAfterLoad()
        Dim controls As Control() = {New Gauge, New Bar, New Slider, New Writebox, New FineTune, New LED, New Valve, New RotaryValve,
                                     New Motor, New Pump, New Tank, New Hopper, New PipeControl, New PipeJoint, New PipeSplit}
        For i As Integer = 0 To controls.Length - 1
            controls(i).Location = New Point((i Mod 5) * 125, (i \ 5) * 155)
        Next
        Dim atExpiry As New Dictionary(Of Control, Bitmap)
        Using f As Form = Show(controls)
            For Each c As Control In controls
                Dim licence As License = CType(Part(c, "myLicense"), License)
                Assert.NotNull(licence)
                Dim shown As Control = c
                ' This handler is added after the control's own, so it runs second and its
                ' snapshot already holds the control's reaction. shown gives each lambda its own
                ' control, and only the first report is kept.
                AddHandler licence.LicenseExpired, Sub(t As String)
                                                       Assert.Equal("DEMO", t)
                                                       If Not atExpiry.ContainsKey(shown) Then atExpiry(shown) = Snap(shown)
                                                   End Sub
                StartedMinutesAgo(licence, 29.9)
            Next
            ' 29.9 minutes plus 1.3 s stays under 30, so no licence may report yet.
            Wait(1300)
            Assert.Empty(atExpiry)
            For Each c As Control In controls
                StartedMinutesAgo(CType(Part(c, "myLicense"), License), 30.1)
            Next
            Wait(1300)
            Assert.Equal(15, atExpiry.Count)
            Dim plain = controls.Where(Function(c) Not ShowsBanner(If(TypeOf c Is PipeControl, Snap(c), atExpiry(c))))
            Assert.Empty(plain.Select(Function(c) c.GetType().Name))
            ' controls(4) is the FineTune, whose buttons must be hidden once expired.
            Assert.All(controls(4).Controls.OfType(Of Button)(), Sub(b) Assert.False(b.Visible))
        End Using
    End Sub
End Class
