''' <summary>
''' The example host: one of each control, inputs joined to displays through their events, and a
''' timer that feeds the displays as a process would.
''' </summary>
Public Class MainForm
    Inherits Form

    ''' <summary>
    ''' WithEvents lets the Handles clauses below receive these three inputs' events. The displays
    ''' only receive values, so they are plain fields.
    ''' </summary>
    Dim WithEvents Slider1 As New Slider With {.Location = New Point(10, 10), .Value = 40}
    Dim WithEvents FineTune1 As New FineTune With {.Location = New Point(680, 10), .Maximum = 200.0, .Value = 50, .IncrementAmount = 5, .DecrementAmount = 5}
    Dim WithEvents Writebox1 As New Writebox With {.Location = New Point(680, 60), .InputType = WriteBoxTypes.FloatType, .Max = 200}
    Dim Gauge1 As New Gauge With {.Location = New Point(130, 10), .Height = 100, .Angle = GaugeAngles.Angle180}
    Dim Bar1 As New Bar With {.Location = New Point(350, 10), .Style = BarStyles.LED}
    Dim Tank1 As New Tank With {.Location = New Point(410, 10), .TankColor = Color.SteelBlue, .DisplayMinMax = True}
    Dim Hopper1 As New Hopper With {.Location = New Point(550, 10), .Size = New Size(120, 110), .HopperColor = Color.Goldenrod, .Suffix = "kg", .SetpointSuffix = "kg"}
    Dim LED1 As New LED With {.Location = New Point(10, 200)}
    Dim Valve1 As New Valve With {.Location = New Point(90, 200), .ForeColor = Color.SlateGray}
    Dim RotaryValve1 As New RotaryValve With {.Location = New Point(200, 200), .ForeColor = Color.SlateGray, .RotorColor = Color.Orange}
    Dim Motor1 As New Motor With {.Location = New Point(300, 200), .Size = New Size(37, 100)}
    Dim Pump1 As New Pump With {.Location = New Point(360, 200), .Size = New Size(100, 100), .RotorColor = Color.Lime}
    Dim PipeControl1 As New PipeControl With {.Location = New Point(120, 420), .Size = New Size(200, 20), .Style = PipeStyles.Trangle, .Animate = True}
    Dim PipeJoint1 As New PipeJoint With {.Location = New Point(500, 380), .JointColor = Color.Green}
    Dim PipeSplit1 As New PipeSplit With {.Location = New Point(500, 460), .SplitColor = Color.Green, .Style = PipeSplitStyles.TJunction, .Angle = PipeSplitAngles.Angle180}
    ''' <summary>
    ''' Each 500 ms tick drives the whole simulation. tick counts the ticks since Load enabled the
    ''' timer.
    ''' </summary>
    Dim WithEvents Timer1 As New Timer With {.Interval = 500}
    Dim tick As Integer

    Public Sub New()
        Text = "alveMex example"
        ClientSize = New Size(820, 520)
        Controls.AddRange(New Control() {Slider1, FineTune1, Writebox1, Gauge1, Bar1, Tank1, Hopper1, LED1, Valve1, RotaryValve1, Motor1, Pump1, PipeControl1, PipeJoint1, PipeSplit1})
    End Sub

    Shared Sub Main()
        Application.Run(New MainForm)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Dropped onto the ends of the pipe, the joint and the split snap to it (Magnet).
        PipeJoint1.Location = New Point(310, 415)
        PipeSplit1.Location = New Point(110, 415)
        Timer1.Enabled = True
    End Sub

    ''' <summary>
    ''' The slider's value goes to both displays unchanged. Bar ignores a value outside its
    ''' Min..Max, default 0..100, instead of clamping it.
    ''' </summary>
    Private Sub Slider1_ValueChanged(ByVal Value As Double) Handles Slider1.ValueChanged
        Gauge1.Value = Value
        Bar1.Value = Value
    End Sub

    ''' <summary>
    ''' Only the hopper's setpoint moves here. Its level follows it in Timer1_Tick.
    ''' </summary>
    Private Sub FineTune1_ValueChanged(ByVal Value As Double) Handles FineTune1.ValueChanged
        Hopper1.SetpointValue = Value
    End Sub

    ''' <summary>
    ''' Val reads the leading number of the text, so an empty or non-numeric entry sends 0 to
    ''' FineTune1.
    ''' </summary>
    Private Sub Writebox1_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Writebox1.KeyUp
        ' The Writebox has accepted or restored its text by now.
        If e.KeyCode = Keys.Enter Then FineTune1.Value = Val(Writebox1.Text)
    End Sub

    ''' <summary>
    ''' The tank swings on a sine between 10 and 90. A full cycle takes about 50 ticks (2π × 8), or
    ''' 25 s.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles Timer1.Tick
        tick += 1
        ' Integer division groups ticks in sixes. Ticks 1 to 5 give 0 (running), 6 to 11 give 1
        ' (stopped) and 12 to 17 give 2 (running), so after a shorter first phase the machine
        ' toggles every 3 s.
        Dim running As Boolean = (tick \ 6) Mod 2 = 0
        ' The level follows the setpoint; the slider is re-sent so its displays stay drawn.
        Tank1.Value = 50 + 40 * Math.Sin(tick / 8)
        ' Each tick closes a quarter of the gap to the setpoint. For example, from 0 toward 50 the
        ' level goes to 12.5, then 21.875.
        Hopper1.Value = Hopper1.Value + (Hopper1.SetpointValue - Hopper1.Value) / 4
        Slider1.Value = Slider1.Value
        LED1.Active = running
        Valve1.Active = running
        RotaryValve1.Active = running
        Motor1.Active = running
        Pump1.Active = running
        PipeControl1.Animate = running
        ' Green while running, gray when stopped. The split copies the joint's colour on the next
        ' line, so the two always match.
        PipeJoint1.JointColor = If(running, Color.Green, Color.Gray)
        PipeSplit1.SplitColor = PipeJoint1.JointColor
    End Sub
End Class
