' A Windows Forms user control that draws a pump: a body image turned to one of four angles, and a
' rotor image that spins in 45-degree steps while the pump is active, each tinted through a colour
' matrix from Translate. The Style and Angle setters and the Resize handler force the control into
' a square or 2:1 shape and then call PaintBackground. PaintBackground builds each frame in an
' off-screen bitmap and copies it either to the Paint event's Graphics or to one it creates. A 125
' ms timer advances rotorAngle and repaints, and it re-arms itself only while bOn is set and
' bDisposed is not. Load sets bLoaded, which every drawing routine waits for, and at run time
' creates the License and hooks the parent form's Closed event.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Imaging

Public Class Pump
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' UserPaint and DoubleBuffer send all drawing through the Paint handler into a back
        ' buffer. ResizeRedraw invalidates the whole control on every size change, so Paint
        ' redraws the body at its new scale.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

#Region "Properties"

#Region "Masked Properties"
    ''' <summary>
    ''' These members are hidden from the property grid. Their getters have no Return, so they yield
    ''' the type's default (False, zero enum values, an empty Size), and their setters discard the
    ''' value. Setting Anchor here therefore has no effect.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
        Public Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
        Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal Value As RightToLeft)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
        Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' The empty override replaces the base scrollbar adjustment, so scrollbars are never laid out
    ''' for this control.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
        Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub
    ''' <summary>
    ''' Declared without Overrides, this hides the base member by name only. Code that reaches the
    ''' control through a ScrollableControl reference still gets the base property.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property AutoScrollMargin() As Size
        Get

        End Get
        Set(ByVal Value As Size)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property AutoScrollMinSize() As Size
        Get

        End Get
        Set(ByVal Value As Size)

        End Set
    End Property
#End Region

    ''' <summary>
    ''' The Windows Forms timer ticks on the UI thread, so the tick handler can draw directly. Load
    ''' sets the interval and the Active setter starts it.
    ''' </summary>
    Private WithEvents myTimer As New Timer
    ''' <summary>
    ''' This is created in Load only outside design mode and disposed when the control is disposed.
    ''' Its LicenseExpired event is handled below.
    ''' </summary>
    Private WithEvents myLicense As License
    ''' <summary>
    ''' It holds a PumpAngles value as an Integer. The value goes straight to RotateTransform, which
    ''' reads it as degrees.
    ''' </summary>
    Private mAngle As Integer
    Private lRotorColor As Color = Color.Lime
    Private bOn As Boolean
    ''' <summary>
    ''' The current rotor rotation in degrees, kept in 0..315 by the tick handler.
    ''' </summary>
    Private rotorAngle As Integer
    ''' <summary>
    ''' Set both on dispose and when the parent form closes. Once set, neither the Active setter nor
    ''' a tick can re-enable the timer.
    ''' </summary>
    Private bDisposed As Boolean
    Private bInvert As Boolean
    ''' <summary>
    ''' Set by the license event. While it is True, PaintBackground draws the expired panel instead
    ''' of the pump.
    ''' </summary>
    Private bExpired As Boolean
    Private bLoaded As Boolean
    Private mStyle As PumpStyles

    <System.ComponentModel.BrowsableAttribute(True)> _
  <System.ComponentModel.CategoryAttribute("Appearance")> _
  <System.ComponentModel.DescriptionAttribute("")> _
Public Property Invert() As Boolean
        Get
            Return bInvert
        End Get
        Set(ByVal Value As Boolean)
            bInvert = Value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    <System.ComponentModel.CategoryAttribute("Appearance")> _
    <System.ComponentModel.DescriptionAttribute("")> _
    Public Property Style() As PumpStyles
        Get
            Return mStyle
        End Get
        Set(ByVal value As PumpStyles)
            mStyle = value
            Try
                ' SingleConnector grows the shorter side to match the longer one, so 80x60 becomes
                ' 80x80. DoubleConnector halves the cross-axis side: a width of 101 gives Height =
                ' CInt(50.5) = 50, since CInt rounds halves to even. Each size change raises
                ' Resize, which applies the same rules again.
                Select Case mStyle
                    Case PumpStyles.SingleConnector
                        If Me.Height > Me.Width Then
                            Me.Width = Me.Height
                        Else
                            Me.Height = Me.Width
                        End If
                    Case PumpStyles.DoubleConnector
                        Select Case mAngle
                            Case PumpAngles.Angle0, PumpAngles.Angle180
                                Me.Height = CInt(Me.Width / 2)
                            Case PumpAngles.Angle90, PumpAngles.Angle270
                                Me.Width = CInt(Me.Height / 2)
                        End Select
                End Select
                ' This repaints at once through CreateGraphics instead of waiting for a Paint
                ' message. Any exception from resizing or drawing is discarded by the empty Catch.
                PaintBackground()
            Catch

            End Try
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Appearance")> _
    <System.ComponentModel.DescriptionAttribute("")> _
    <System.ComponentModel.BrowsableAttribute(True)> _
    Public Property Active() As Boolean
        Get
            Return bOn
        End Get
        Set(ByVal Value As Boolean)
            bOn = Value
            ' Turning Active off does not stop the timer here. The tick already in progress
            ' disables the timer, and its Finally declines to re-enable it, so at most one more
            ' 45-degree step is drawn.
            If Value And Not bDisposed Then
                myTimer.Enabled = True
            End If
        End Set
    End Property

    <System.ComponentModel.CategoryAttribute("Appearance")> _
    <System.ComponentModel.BrowsableAttribute(True)> _
    <System.ComponentModel.DescriptionAttribute("")> _
    Public Property RotorColor() As Color
        Get
            Return lRotorColor
        End Get
        Set(ByVal Value As Color)
            lRotorColor = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True)> _
    <System.ComponentModel.DescriptionAttribute("")> _
    <System.ComponentModel.CategoryAttribute("Appearance")> _
    Public Property Angle() As PumpAngles
        Get
            Return mAngle
        End Get
        Set(ByVal Value As PumpAngles)
            ' mAngle is stored before Style is reassigned because the Style setter reads it to
            ' decide which side to halve.
            mAngle = Value
            ' Style's setter applies the shape rules along the new axis and repaints.
            Style = mStyle
        End Set
    End Property
#End Region

    ''' <summary>
    ''' pg is the Paint event's Graphics when called from Pump_Paint, and Nothing otherwise. Only a
    ''' Graphics this method creates itself is disposed at the end, because the event owns the other
    ''' one.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        ' Property setters can run before Load, for instance from InitializeComponent in a form.
        ' Until bLoaded is set, drawing does nothing, and the first Paint after Load draws the
        ' control on its own Graphics, the buffer that reaches the screen.
        If Not bLoaded Then
            Exit Sub
        End If
        Dim bg As Image, bodyRect As Rectangle, turnedBodyRect As Rectangle, RotorArea As Rectangle
        Try
            Select Case mStyle
            Case PumpStyles.SingleConnector
                bg = PictureBox1.Image
            Case PumpStyles.DoubleConnector
                bg = PictureBox3.Image
            End Select
            ' The body and rotor are composed into this full-size bitmap, then copied to the
            ' screen in a single DrawImage, so a frame never appears half drawn.
            Dim buffer As New Bitmap(Me.Width, Me.Height)
            Dim bufferGraphics As Graphics = Graphics.FromImage(buffer)
            ' The two-argument If evaluates CreateGraphics only when pg is Nothing.
            Dim g As Graphics = If(pg, Me.CreateGraphics)

            If Not bExpired Then

                ' Moving the origin to the centre before rotating makes the body turn about the
                ' control's centre rather than its top-left corner.
                bufferGraphics.TranslateTransform(Me.Width / 2.0!, Me.Height / 2.0!)
                bufferGraphics.RotateTransform(mAngle)
                Dim a As New ImageAttributes
                a.SetColorMatrix(Translate(Me.ForeColor.R, Me.ForeColor.G, Me.ForeColor.B))
                Select Case mAngle
                    ' For quarter turns the destination rectangle swaps width and height, because
                    ' after rotating, its width runs along the control's vertical axis. On a
                    ' 50x100 control at 90 degrees, the rectangle is 100x50 at (-50,-25), and
                    ' rotated it fills 50x100.
                    Case PumpAngles.Angle0, PumpAngles.Angle180, 360
                        bodyRect = New Rectangle((0 - CInt(Me.Width / 2)), (0 - CInt(Me.Height / 2)), Me.Width, Me.Height)
                        bufferGraphics.DrawImage(bg, bodyRect, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel, a)
                    Case PumpAngles.Angle90, PumpAngles.Angle270
                        turnedBodyRect = New Rectangle((0 - CInt(Me.Height / 2)), (0 - CInt(Me.Width / 2)), Me.Height, Me.Width)
                        bufferGraphics.DrawImage(bg, turnedBodyRect, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel, a)
                End Select
                ' The body pass is finished, so its Graphics is released before the variable is
                ' reused for the rotor bitmap.
                bufferGraphics.Dispose()
                bg = PictureBox2.Image
                Select Case mStyle
                    Case PumpStyles.SingleConnector
                        ' The rotor bitmap is half the control in each direction, and CropRotor is
                        ' centred on the origin. After the translate to the bitmap centre,
                        ' RotateTransform spins the rotor about its own middle. On an 80x80
                        ' control the bitmap is 40x40 and CropRotor is (-20,-20,40,40).
                        Dim myBitmap As New Bitmap(CInt(Me.Width / 2), CInt(Me.Height / 2))
                        Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)

                        bufferGraphics = Graphics.FromImage(myBitmap)
                        bufferGraphics.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                        bufferGraphics.RotateTransform(rotorAngle)
                        bufferGraphics.DrawImage(bg, CropRotor, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel)
                        bufferGraphics.Dispose()
                        bg = myBitmap
                    Case PumpStyles.DoubleConnector
                        Select Case mAngle
                            Case PumpAngles.Angle0, PumpAngles.Angle180
                                ' On a 2:1 horizontal control, a quarter of the width by half of
                                ' the height is square: 200x100 gives a 50x50 rotor bitmap. The
                                ' vertical case below mirrors this, so 50x100 gives 25x25.
                                Dim myBitmap As New Bitmap(CInt(Me.Width / 4), CInt(Me.Height / 2))
                                Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)
                                bufferGraphics = Graphics.FromImage(myBitmap)
                                bufferGraphics.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                                bufferGraphics.RotateTransform(rotorAngle)
                                bufferGraphics.DrawImage(bg, CropRotor, 0, 0, bg.Width, bg.Height, GraphicsUnit.Pixel)
                                bufferGraphics.Dispose()
                                bg = myBitmap
                            Case PumpAngles.Angle90, PumpAngles.Angle270
                                Dim myBitmap As New Bitmap(CInt(Me.Width / 2), CInt(Me.Height / 4))
                                Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)
                                bufferGraphics = Graphics.FromImage(myBitmap)
                                bufferGraphics.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                                bufferGraphics.RotateTransform(rotorAngle)
                                bufferGraphics.DrawImage(bg, CropRotor, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel)
                                bufferGraphics.Dispose()
                                bg = myBitmap
                        End Select
                End Select
                ' A fresh Graphics on the buffer carries no transform, so RotorArea is in plain
                ' control pixels.
                bufferGraphics = Graphics.FromImage(buffer)

                ' The rotor's position is a fixed fraction of the control size for each style and
                ' angle. Its size is half the rotor bitmap for SingleConnector and 1/1.6 of it for
                ' DoubleConnector. Single at Angle0 on 80x80 gives (19,24,20,20). Double at Angle0
                ' on 200x100 gives (78,36,31,31), where 36.5 rounds to even.
                Select Case mStyle
                    Case PumpStyles.SingleConnector
                        Select Case mAngle
                            Case PumpAngles.Angle0
                                RotorArea = New Rectangle(CInt(Me.Width * 0.2387), CInt(Me.Height * 0.295), CInt(bg.Width / 2), CInt(bg.Height / 2))
                            Case PumpAngles.Angle180
                                RotorArea = New Rectangle(CInt(Me.Width * 0.51), CInt(Me.Height * 0.46), CInt(bg.Width / 2), CInt(bg.Height / 2))
                            Case PumpAngles.Angle90
                                RotorArea = New Rectangle(CInt(Me.Width * 0.46), CInt(Me.Height * 0.24), CInt(bg.Width / 2), CInt(bg.Height / 2))
                            Case PumpAngles.Angle270
                                RotorArea = New Rectangle(CInt(Me.Width * 0.29), CInt(Me.Height * 0.51), CInt(bg.Width / 2), CInt(bg.Height / 2))
                        End Select
                    Case PumpStyles.DoubleConnector
                        Select Case mAngle
                            Case PumpAngles.Angle0
                                RotorArea = New Rectangle(CInt(Me.Width * 0.39), CInt(Me.Height * 0.365), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                            Case PumpAngles.Angle180
                                RotorArea = New Rectangle(CInt(Me.Width * 0.45), CInt(Me.Height * 0.32), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                            Case PumpAngles.Angle90
                                RotorArea = New Rectangle(CInt(Me.Width * 0.32), CInt(Me.Height * 0.39), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                            Case PumpAngles.Angle270
                                RotorArea = New Rectangle(CInt(Me.Width * 0.37), CInt(Me.Height * 0.45), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                        End Select
                End Select
                ' SetColorMatrix replaces the ForeColor matrix on the same ImageAttributes, so the
                ' rotor is tinted with RotorColor instead.
                With lRotorColor
                    a.SetColorMatrix(Translate(.R, .G, .B))
                End With

                bufferGraphics.DrawImage(bg, RotorArea, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel, a)
                bufferGraphics.Dispose()

                g.DrawImage(buffer, 0, 0, Me.Width, Me.Height)
                If pg Is Nothing Then g.Dispose()
                a.Dispose()
                ' In both style branches bg is by now a temporary rotor bitmap made by this call.
                ' The identity check stops the picture box's own image from being disposed.
                If bg IsNot PictureBox2.Image Then bg.Dispose()
            Else
                ' In the expired state no images are drawn: the buffer is filled black and the
                ' text is drawn in red at the top-left in the control's Font.
                Dim b As New SolidBrush(Color.Black)
                Dim red As New SolidBrush(Color.Red)
                bufferGraphics.FillRectangle(b, New RectangleF(0, 0, Me.Width, Me.Height))
                bufferGraphics.DrawString("DEMO EXPIRED", Me.Font, red, 0, 0)
                bufferGraphics.Dispose()
                g.DrawImage(buffer, 0, 0, Me.Width, Me.Height)
                If pg Is Nothing Then g.Dispose()
                b.Dispose()
                red.Dispose()
            End If
            buffer.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws only the rotor, straight onto the control, with no back buffer and no body. Its bitmap
    ''' sizes and RotorArea fractions repeat those in PaintBackground, so a geometry change has to
    ''' be made in both places.
    ''' </summary>
    Private Sub DrawRotor()
        Dim g As Graphics
        Dim a As New ImageAttributes()
        If Not bLoaded Then
            Exit Sub
        End If
        Try
            Dim bg As Image
            bg = PictureBox2.Image
            Select Case mStyle
                Case PumpStyles.SingleConnector
                    Dim myBitmap As New Bitmap(CInt(Me.Width / 2), CInt(Me.Height / 2))
                    Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)

                    g = Graphics.FromImage(myBitmap)
                    g.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                    g.RotateTransform(rotorAngle)
                    g.DrawImage(bg, CropRotor, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel)
                    g.Dispose()
                    bg = myBitmap
                Case PumpStyles.DoubleConnector
                    Select Case mAngle
                        Case PumpAngles.Angle0, PumpAngles.Angle180
                            Dim myBitmap As New Bitmap(CInt(Me.Width / 4), CInt(Me.Height / 2))
                            Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)
                            g = Graphics.FromImage(myBitmap)
                            g.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                            g.RotateTransform(rotorAngle)
                            g.DrawImage(bg, CropRotor, 0, 0, bg.Width, bg.Height, GraphicsUnit.Pixel)
                            g.Dispose()
                            bg = myBitmap
                        Case PumpAngles.Angle90, PumpAngles.Angle270
                            Dim myBitmap As New Bitmap(CInt(Me.Width / 2), CInt(Me.Height / 4))
                            Dim CropRotor As New Rectangle(CInt((0 - myBitmap.Width) / 2), CInt((0 - myBitmap.Height) / 2), myBitmap.Width, myBitmap.Height)
                            g = Graphics.FromImage(myBitmap)
                            g.TranslateTransform(myBitmap.Width / 2.0!, myBitmap.Height / 2.0!)
                            g.RotateTransform(rotorAngle)
                            g.DrawImage(bg, CropRotor, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel)
                            g.Dispose()
                            bg = myBitmap
                    End Select
            End Select
            g = Me.CreateGraphics
            Dim RotorArea As Rectangle
            Select Case mStyle
                Case PumpStyles.SingleConnector
                    Select Case mAngle
                        Case PumpAngles.Angle0
                            RotorArea = New Rectangle(CInt(Me.Width * 0.2387), CInt(Me.Height * 0.295), CInt(bg.Width / 2), CInt(bg.Height / 2))
                        Case PumpAngles.Angle180
                            RotorArea = New Rectangle(CInt(Me.Width * 0.51), CInt(Me.Height * 0.46), CInt(bg.Width / 2), CInt(bg.Height / 2))
                        Case PumpAngles.Angle90
                            RotorArea = New Rectangle(CInt(Me.Width * 0.46), CInt(Me.Height * 0.24), CInt(bg.Width / 2), CInt(bg.Height / 2))
                        Case PumpAngles.Angle270
                            RotorArea = New Rectangle(CInt(Me.Width * 0.29), CInt(Me.Height * 0.51), CInt(bg.Width / 2), CInt(bg.Height / 2))
                    End Select
                Case PumpStyles.DoubleConnector
                    Select Case mAngle
                        Case PumpAngles.Angle0
                            RotorArea = New Rectangle(CInt(Me.Width * 0.39), CInt(Me.Height * 0.365), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                        Case PumpAngles.Angle180
                            RotorArea = New Rectangle(CInt(Me.Width * 0.45), CInt(Me.Height * 0.32), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                        Case PumpAngles.Angle90
                            RotorArea = New Rectangle(CInt(Me.Width * 0.32), CInt(Me.Height * 0.39), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                        Case PumpAngles.Angle270
                            RotorArea = New Rectangle(CInt(Me.Width * 0.37), CInt(Me.Height * 0.45), CInt(bg.Width / 1.6), CInt(bg.Height / 1.6))
                    End Select
            End Select

            With lRotorColor
                a.SetColorMatrix(Translate(.R, .G, .B))
            End With

            g.DrawImage(bg, RotorArea, (0), (0), bg.Width, bg.Height, GraphicsUnit.Pixel, a)
            g.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Builds a 5x5 GDI+ colour matrix that keeps each channel and adds an offset from the fifth
    ''' row. Each colour's offset is (value - 128) / 255: 128 leaves a channel unchanged, 255 adds
    ''' about 0.498, and 0 subtracts about 0.502. Lime (0,255,0) gives r = -0.502, g = 0.498, b =
    ''' -0.502.
    ''' </summary>
    Public Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As ColorMatrix
        Dim r As Single = (red - 128) / 255
        Dim g As Single = (green - 128) / 255
        Dim b As Single = (blue - 128) / 255
        ' With the default alpha of 0 the alpha offset is zero, so transparency in the source
        ' images is kept. The callers here never pass a colour's own alpha.
        Dim a As Single = alpha / 255
        Dim colorMatrixElements As Single()() = _
     {New Single() {1, 0, 0, 0, 0}, _
    New Single() {0, 1, 0, 0, 0}, _
    New Single() {0, 0, 1, 0, 0}, _
    New Single() {0, 0, 0, 1, 0}, _
    New Single() {r, g, b, a, 1}}

        Return New ColorMatrix(colorMatrixElements)
    End Function
    Private Sub Pump_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Passing e.Graphics makes the frame land on the surface being painted, so clipping and
        ' the double buffer apply.
        PaintBackground(e.Graphics)
    End Sub
    Private Sub Pump_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' These are the same shape rules as the Style setter. A size change made here raises
        ' Resize again, and the second pass finds the shape already matching, so it changes
        ' nothing and the chain stops. Each pass still repaints.
        Select Case mStyle
            Case PumpStyles.SingleConnector
                If Me.Height > Me.Width Then
                    Me.Width = Me.Height
                Else
                    Me.Height = Me.Width
                End If
            Case PumpStyles.DoubleConnector
                Select Case mAngle
                    Case PumpAngles.Angle0, PumpAngles.Angle180
                        Me.Height = CInt(Me.Width / 2)
                    Case PumpAngles.Angle90, PumpAngles.Angle270
                        Me.Width = CInt(Me.Height / 2)
                End Select
        End Select

        PaintBackground()
    End Sub
    Private Sub Pump_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' bLoaded is set before the design-mode exit so that the designer still draws the pump. In
        ' design mode no License is made and no Closed handler is attached.
        bLoaded = True
        ' Each tick adds 45 degrees, so at 125 ms a full turn takes eight ticks, or one second.
        myTimer.Interval = 125
        If DesignMode Then Exit Sub

        ' Creating the license only at run time means LicenseExpired can never fire in the
        ' designer.
        myLicense = New License

        ' When the form has closed, the timer stops before the control is disposed, so no tick
        ' can turn it back on. A cancelled close leaves the pump running.
        AddHandler Me.ParentForm.Closed, AddressOf ParentForm_Closed
    End Sub
    Private Sub myTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myTimer.Tick
        ' This exit comes before the Try, so the timer stays enabled and keeps ticking while the
        ' control is hidden, without advancing the rotor.
        If Not Me.Visible Then Exit Sub
        Try
            ' Disabling the timer during the step stops ticks from queuing behind a slow paint.
            ' The Finally decides whether it runs again.
            myTimer.Enabled = False
            ' The Mod keeps the angle in 0..315, so 315 + 45 wraps to 0.
            rotorAngle = (rotorAngle + 45) Mod 360
            PaintBackground()
        Catch

        Finally
            ' This is the only point where a running rotation continues. Clearing Active,
            ' disposing the control or closing the form all end it here.
            If bOn And Not bDisposed Then
                myTimer.Enabled = True
            End If
        End Try
    End Sub
    Private Sub Pump_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' In design mode, or if Load never ran, myLicense is Nothing and Dispose throws a
            ' NullReferenceException, which the Catch absorbs.
            myLicense.Dispose()
        Catch ex As Exception

        End Try
        bDisposed = True
    End Sub
    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Trim and UCase make the type match regardless of case or surrounding spaces, so " demo "
        ' counts. Nothing in this class clears bExpired once it is set.
        If UCase(Trim(lType)) = "DEMO" And Not DesignMode Then
            bExpired = True
            PaintBackground()
        End If
    End Sub
    Private Sub ParentForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            myTimer.Enabled = False
            ' Setting bDisposed before the control is actually disposed also makes any later
            ' Active = True leave the timer off.
            bDisposed = True
        Catch

        End Try
    End Sub
End Class
