Public Class MachineTests
    ''' <summary>The colours one pixel shows over the next ticks of the control's timer.</summary>
    Private Shared Function Watch(ByVal c As Control, ByVal x As Integer, ByVal y As Integer, ByVal ticks As Integer) As List(Of Color)
        Dim seen As New List(Of Color)
        For i As Integer = 1 To ticks
            Wait(130)
            seen.Add(Pixel(c, x, y))
        Next
        Return seen
    End Function

    <Fact>
    Sub RotaryValveRotorTurnsWhileActive()
        Dim v As New RotaryValve With {.ForeColor = Color.SlateGray}
        ' A rotor whose halves differ, so its turning shows.
        Dim rotor As New Bitmap(36, 36)
        Using g As Graphics = Graphics.FromImage(rotor)
            g.Clear(Color.White)
            g.FillRectangle(Brushes.Black, 0, 0, 18, 36)
        End Using
        CType(Part(v, "PictureBox2"), PictureBox).Image = rotor
        Using f As Form = Show(v)
            ' A cancelled close leaves the valve running.
            AddHandler f.Closing, Sub(sender As Object, e As ComponentModel.CancelEventArgs) e.Cancel = True
            f.Close()
            v.Active = True
            AssertColor(Color.SlateGray, Pixel(v, 10, 35))
            ' The rotor sits in the lower half at Angle 0: (20, 42) to (60, 82).
            Assert.Equal(2, Watch(v, 28, 56, 12).Select(Function(c) c.R > 128).Distinct().Count())
            v.Active = False
            Wait(300)
            Assert.Single(Watch(v, 28, 56, 4).Distinct())
        End Using
    End Sub

    <Fact>
    Sub MotorStepsThroughItsFramesWhileActive()
        Dim m As New Motor
        Dim frames As ImageList = CType(Part(m, "imgMotor"), ImageList)
        Assert.Equal(30, frames.Images.Count)
        ' Frames told apart by their red; the stopped frame 29 is blue.
        frames.Images.Clear()
        For i As Integer = 0 To 29
            Dim frame As New Bitmap(74, 200)
            Using g As Graphics = Graphics.FromImage(frame)
                g.Clear(If(i = 29, Color.Blue, Color.FromArgb(40 + i * 7, 0, 0)))
            End Using
            frames.Images.Add(frame)
        Next
        Using f As Form = Show(m)
            Assert.True(m.Active)
            Assert.True(Watch(m, 12, 24, 8).Select(Function(c) c.R).Distinct().Count() >= 6)
            m.Active = False
            Wait(300)
            Assert.All(Watch(m, 12, 24, 3), Sub(c) AssertColor(Color.Blue, c))
        End Using
    End Sub

    <Fact>
    Sub PumpKeepsItsShape()
        Dim p As New Pump
        Using f As Form = Show(p)
            Assert.Equal(New Size(100, 100), p.Size)
            p.Width = 120
            Assert.Equal(New Size(120, 120), p.Size)
            p.Style = PumpStyles.DoubleConnector
            Assert.Equal(New Size(120, 60), p.Size)
            p.Angle = PumpAngles.Angle90
            Assert.Equal(New Size(30, 60), p.Size)
            p.Height = 100
            Assert.Equal(New Size(50, 100), p.Size)
        End Using
    End Sub

    ''' <summary>A close that another handler cancels leaves the form, and the pump on it, running.</summary>
    <Fact>
    Sub PumpRotorTurnsWhileActive()
        Dim p As New Pump With {.RotorColor = Color.Lime}
        Using f As Form = Show(p)
            AddHandler f.Closing, Sub(sender As Object, e As ComponentModel.CancelEventArgs) e.Cancel = True
            f.Close()
            p.Active = True
            ' At 45 degrees the rotor's corner at (25, 31) shows the body beneath it.
            Dim seen As List(Of Color) = Watch(p, 25, 31, 6)
            Assert.Contains(seen, Function(c) Near(Color.Lime, c))
            Assert.Contains(seen, Function(c) Near(p.ForeColor, c))
            p.Active = False
            Wait(300)
            Assert.Single(Watch(p, 25, 31, 4).Distinct())
        End Using
    End Sub
End Class
