' Draws a rotary valve as a Windows Forms user control. The body image in PictureBox1 is tinted
' with ForeColor, a band across it is tinted with the on or off colour, and the rotor image in
' PictureBox2 turns in 30-degree steps while Active is set. Property setters, Resize, Paint and
' licence expiry all go through PaintBackground, which composes the body off-screen and then calls
' DrawRotor. Timer ticks redraw only the rotor. Load must run before anything is drawn, and
' closing or disposing stops the timer from restarting.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class RotaryValve
    ''' <summary>
    ''' Backs Angle as a plain integer; PaintBackground passes it straight to RotateTransform as
    ''' degrees, and its Select Case also accepts 360 beside the named angles.
    ''' </summary>
    Dim mAngle As Integer
    Dim lOnColor As Color = Color.Lime
    Dim lOffColor As Color = Color.Red
    Dim lRotorColor As Color = Color.Gray
    Dim bOn As Boolean
    ''' <summary>
    ''' Drives the rotor animation; Load sets its interval, and each tick switches it off and
    ''' re-arms it only while bOn holds and bDisposed is clear.
    ''' </summary>
    Dim WithEvents myTimer As New Timer
    ''' <summary>
    ''' Rotor turn in degrees, stepped by the tick through 0, 30, … 330 and wrapped back to 0.
    ''' </summary>
    Dim rotorAngle As Integer
    ''' <summary>
    ''' Set by Disposed or by the parent form closing; once set, neither Active nor a tick can start
    ''' the timer again.
    ''' </summary>
    Private bDisposed As Boolean
    Dim bInvert As Boolean
    Private WithEvents myLicense As License
    ''' <summary>
    ''' Set only by a DEMO expiry; afterwards PaintBackground shows the expired notice and ticks
    ''' skip the rotor.
    ''' </summary>
    Private bExpired As Boolean
    Private bLoaded As Boolean

    Sub New()
        InitializeComponent()
        ' The control paints itself in Paint through a double buffer, may take a transparent
        ' BackColor, and is invalidated on every resize.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property Invert() As Boolean
        Get
            Return bInvert
        End Get
        Set(ByVal value As Boolean)
            bInvert = value
        End Set
    End Property
    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property Active() As Boolean
        Get
            Return bOn
        End Get
        Set(ByVal value As Boolean)
            ' A Static local in an instance member keeps its value per control between calls, so
            ' the body is repainted only when Active actually changes; setting False first is no
            ' change, since cState starts False.
            Static cState As Boolean
            bOn = value
            ' Only starting is done here; when Active goes False the running timer stops itself in
            ' the tick's Finally.
            If value And Not bDisposed Then myTimer.Enabled = True
            If cState <> bOn Then
                PaintBackground()
                cState = bOn
            End If
        End Set
    End Property


    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property OnColor As Color
        Get
            Return lOnColor
        End Get
        Set(ByVal value As Color)
            lOnColor = value
            ' Colour setters redraw at once through CreateGraphics rather than waiting for a Paint
            ' message.
            PaintBackground()
        End Set
    End Property
    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property OffColor As Color
        Get
            Return lOffColor
        End Get
        Set(ByVal value As Color)
            lOffColor = value
            PaintBackground()
        End Set
    End Property
    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property RotorColor As Color
        Get
            Return lRotorColor
        End Get
        Set(ByVal value As Color)
            lRotorColor = value
            PaintBackground()
        End Set
    End Property
    <Description(""), Browsable(True), Category("Appearance")> _
    Public Property Angle As RotaryValveAngles
        Get
            Return mAngle
        End Get
        Set(ByVal value As RotaryValveAngles)
            mAngle = value
            PaintBackground()
            ' The direct repaint is followed by a queued Paint, so the whole control is drawn
            ' again through the buffered path.
            Me.Invalidate(New Rectangle(0, 0, Me.Width, Me.Height))

        End Set
    End Property
    ''' <summary>
    ''' Draws the valve body off-screen, then copies it to the control in one step: to Paint's own
    ''' Graphics, the buffer that reaches the screen, when it is given. Does nothing until Load has
    ''' set bLoaded, nor at zero width or height, where no bitmap can be made.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        If Not bLoaded Or Me.Width = 0 Or Me.Height = 0 Then Exit Sub
        Dim img As Image
        img = Me.PictureBox1.Image
        Dim bmp As Bitmap
        bmp = New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics
        g = Graphics.FromImage(bmp)
        Dim f As Graphics
        ' Paint's Graphics is used when given; otherwise a temporary one is drawn on directly and
        ' disposed below.
        f = If(pg, Me.CreateGraphics)
        If Not bExpired Then
            ' Moves the origin to the centre so the rotation turns the image about the middle of
            ' the control.
            g.TranslateTransform(Me.Width / 2, Me.Height / 2)

            g.RotateTransform(mAngle)

            Dim myAttributes As New ImageAttributes
            ' First pass: the whole body, shifted toward ForeColor by the colour matrix.
            myAttributes.SetColorMatrix(Translate(Me.ForeColor.R, Me.ForeColor.G, Me.ForeColor.B))
            Select Case mAngle
                Case RotaryValveAngles.Angle0, RotaryValveAngles.Angle180, 360
                    Dim fRect As New Rectangle(0 - CInt(Me.Width / 2), 0 - CInt(Me.Height / 2), Me.Width, Me.Height)
                    g.DrawImage(img, fRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, myAttributes)
                Case RotaryValveAngles.Angle90, RotaryValveAngles.Angle270
                    ' At 90 or 270 the rotated axes swap, so width and height swap here too, and
                    ' the turned image still fills the control.
                    Dim fRect As New Rectangle(0 - CInt(Me.Height / 2), 0 - CInt(Me.Width / 2), Me.Height, Me.Width)
                    g.DrawImage(img, fRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, myAttributes)
            End Select
            Dim fColor As Color
            If bOn = True Then
                fColor = Me.lOnColor
            Else
                fColor = Me.lOffColor
            End If
            ' Second pass: the same image redrawn in the on or off colour but clipped to a band
            ' 0.2807 of the image's height at its top, which turns with the body; at 100x80 and
            ' angle 0 that is the top CInt(22.456) = 22 rows, and at 180 the same band lands at
            ' the bottom.
            myAttributes.SetColorMatrix(Translate(fColor.R, fColor.G, fColor.B))
            If mAngle = RotaryValveAngles.Angle90 Or mAngle = RotaryValveAngles.Angle270 Then
                Dim aRct As New Rectangle(0 - CInt(Me.Height / 2), 0 - CInt(Me.Width / 2), Me.Height, CInt(Me.Width * 0.2807))
                g.SetClip(aRct)
            Else
                Dim aRct As New Rectangle(0, 0, Me.Width, CInt(Me.Height * 0.2807))
                ' Shifting back by half the size before SetClip puts the clip rectangle at the
                ' image's top-left corner in the rotated frame; the next translate restores the
                ' centred origin for the draw.
                g.TranslateTransform((0 - Me.Width) / 2, (0 - Me.Height) / 2)
                g.SetClip(aRct)
                g.TranslateTransform(Me.Width / 2, Me.Height / 2)
            End If
            Select Case mAngle
                Case RotaryValveAngles.Angle0, RotaryValveAngles.Angle180, 360
                    Dim fRect As New Rectangle(0 - CInt(Width / 2) - 2, 0 - CInt(Me.Height / 2) - 1, Me.Width + 2, Me.Height + 1)
                    g.DrawImage(img, fRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, myAttributes)
                Case RotaryValveAngles.Angle90, RotaryValveAngles.Angle270
                    Dim fRect As New Rectangle(0 - CInt(Me.Height / 2) - 2, 0 - CInt(Me.Width / 2) - 1, Me.Height + 2, Me.Width + 1)
                    g.DrawImage(img, fRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, myAttributes)
            End Select

            g.Dispose()
            f.DrawImage(bmp, 0, 0, Me.Width, Me.Height)
            ' Only a Graphics this method created is disposed; the one from Paint belongs to the
            ' caller.
            If pg Is Nothing Then f.Dispose()
            myAttributes.Dispose()
            ' The rotor goes on top of the finished body, through the same Graphics.
            DrawRotor(pg)
        Else
            ' Once expired the body and rotor are replaced by black with red text.
            Dim myBrush As Brush = New SolidBrush(Color.Black)
            Dim myBrush2 As Brush = New SolidBrush(Color.Red)
            g.FillRectangle(myBrush, New RectangleF(0, 0, Me.Width, Me.Height))
            g.DrawString("DEMO EXPIRED", Me.Font, myBrush2, 0, 0)
            f.DrawImage(bmp, 0, 0, Me.Width, Me.Height)
            If pg Is Nothing Then f.Dispose()
            myBrush.Dispose()
            myBrush2.Dispose()
        End If
        g.Dispose()
        bmp.Dispose()
    End Sub
    ''' <summary>
    ''' The rotor is a square half the smaller side, e.g. 80x84 gives 40x40, turned by rotorAngle.
    ''' At 0 it sits in the lower half, at 180 the upper, at 90 the left, at 270 the right.
    ''' </summary>
    Private Sub DrawRotor(Optional ByVal pg As Graphics = Nothing)
        Dim myAttributes As New ImageAttributes
        Dim img As Image
        Dim bmp As Bitmap
        Dim fWidth As Integer
        Dim g As Graphics
        Dim rect As New Rectangle
        img = PictureBox2.Image
        If Me.Width < Me.Height Then
            fWidth = Me.Width
        Else
            fWidth = Me.Height
        End If
        ' The rotor is first turned inside its own square bitmap, so at angles that are not
        ' multiples of 90 its corners past that square are cut off.
        bmp = New Bitmap(CInt(fWidth / 2), CInt(fWidth / 2))
        Dim fRect As New Rectangle(CInt((0 - bmp.Width) / 2), CInt((0 - bmp.Height) / 2), bmp.Width, bmp.Height)
        g = Graphics.FromImage(bmp)
        g.TranslateTransform(bmp.Width / 2, bmp.Height / 2)
        g.RotateTransform(rotorAngle)
        g.DrawImage(img, fRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel)
        g.Dispose()
        img = bmp
        g = If(pg, Me.CreateGraphics)
        Select Case mAngle
            Case RotaryValveAngles.Angle0
                ' At 80x84 and Angle0 this gives the rectangle (20, 42, 40, 40), centred across
                ' and starting at mid-height.
                rect = New Rectangle(CInt(Me.Width / 2 - fWidth / 2 / 2), CInt(Me.Height / 2), CInt(fWidth / 2), CInt(fWidth / 2))
            Case RotaryValveAngles.Angle180
                rect = New Rectangle(CInt(Me.Width / 2 - fWidth / 2 / 2), 0, CInt(fWidth / 2), CInt(fWidth / 2))
            Case RotaryValveAngles.Angle90
                rect = New Rectangle(0, CInt(Me.Height / 2 - fWidth / 2 / 2), CInt(fWidth / 2), CInt(fWidth / 2))
            Case RotaryValveAngles.Angle270
                rect = New Rectangle(CInt(Me.Width / 2), CInt(Me.Height / 2 - fWidth / 2 / 2), CInt(fWidth / 2), CInt(fWidth / 2))
        End Select

        Dim fColor As Color = Me.lRotorColor
        myAttributes.SetColorMatrix(Translate(fColor.R, fColor.G, fColor.B))
        g.DrawImage(img, rect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, myAttributes)
        If pg Is Nothing Then g.Dispose()
        bmp.Dispose()
        myAttributes.Dispose()
    End Sub

    ''' <summary>
    ''' Builds a matrix that keeps each channel's scale and adds (value − 128) / 255 to it. For Lime
    ''' a mid-grey source pixel (128/255 ≈ 0.502) becomes red 0.502 − 0.502 = 0, green 0.502 + 0.498
    ''' = 1 and blue 0, so grey areas of the images take the target colour. Alpha is offset by alpha
    ''' / 255, which is nothing by default.
    ''' </summary>
    Public Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As ColorMatrix
        Dim nRed As Single
        Dim nGreen As Single
        Dim nBlue As Single
        Dim nAlpha As Single
        nRed = (red - 128) / 255
        nGreen = (green - 128) / 255
        nBlue = (blue - 128) / 255
        nAlpha = alpha / 255
        Dim m_ColorMatrixElements As Single()() = { _
                                                   New Single() {1, 0, 0, 0, 0}, _
                                                   New Single() {0, 1, 0, 0, 0}, _
                                                   New Single() {0, 0, 1, 0, 0}, _
                                                   New Single() {0, 0, 0, 1, 0}, _
                                                   New Single() {nRed, nGreen, nBlue, nAlpha, 1} _
                                               }
        Translate = New ColorMatrix(m_ColorMatrixElements)
    End Function

    Private Sub RotaryValve_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Paints through the buffered Graphics that Paint supplies.
        PaintBackground(e.Graphics)
    End Sub
    Private Sub RotaryValve_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        PaintBackground()
    End Sub

    Private Sub RotaryValve_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set before the design-mode exit, so the valve is drawn in the designer too, but without
        ' a licence or a form hook.
        bLoaded = True
        myTimer.Interval = 125
        If Me.DesignMode Then Exit Sub

        myLicense = New License
        AddHandler Me.ParentForm.Closed, AddressOf Me.ParentForm_Closed
    End Sub
    Private Sub myTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles myTimer.Tick
        ' While hidden the tick returns before the Try, so the timer stays on but the angle does
        ' not advance.
        If Not Me.Visible Then Exit Sub
        Try
            myTimer.Enabled = False
            ' From 330, (330 + 30) Mod 360 = 0; at 125 ms per tick, one turn takes 12 ticks, at
            ' least 1.5 s.
            rotorAngle = (rotorAngle + 30) Mod 360
            If Not bExpired Then DrawRotor()
        Catch
        Finally
            ' Runs even when drawing throws (the Catch swallows it), so animation continues only
            ' while Active and not disposed.
            If bOn And Not bDisposed Then myTimer.Enabled = True
        End Try
    End Sub

    Private Sub RotaryValve_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
        ' Dispose the license
        Try
            ' In design mode myLicense is never created, so this throws NullReferenceException and
            ' is ignored.
            myLicense.Dispose()
        Catch ex As Exception
            Exit Try
        End Try

        bDisposed = True
    End Sub
    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Only a licence type of DEMO, compared trimmed and upper-cased, marks the control
        ' expired, and never in the designer.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    ''' <summary>
    ''' This and the overrides below are hidden from the property grid. Their getters return the
    ''' type's default, and their setters discard the value without reaching the base member.
    ''' </summary>
    <Browsable(False)> _
    Public Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    <Browsable(False)> _
    Public Overrides Property RightToLeft() As RightToLeft
        Get
        End Get
        Set(ByVal value As RightToLeft)
        End Set
    End Property
    <Browsable(False)> _
    Public Overrides Property Anchor() As AnchorStyles
        Get

        End Get
        Set(ByVal value As AnchorStyles)

        End Set
    End Property
    <Browsable(False)> _
    Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Left empty, so the base scrollbar handling is never run.
    ''' </summary>
    <Browsable(False)> _
    Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub
    ''' <summary>
    ''' Shadows hides the inherited members rather than overriding them, so code that reaches the
    ''' control through a base-class reference still gets the original properties.
    ''' </summary>
    <Browsable(False)> _
    Public Shadows Property AutoScrollMargin As Size
        Get

        End Get
        Set(ByVal value As Size)

        End Set
    End Property
    <Browsable(False)> _
    Public Shadows Property AutoScrollMinSize As Size
        Get

        End Get
        Set(ByVal value As Size)

        End Set
    End Property

    ''' <summary>
    ''' Stops the timer and sets bDisposed once the form has closed, before it is torn down, so no
    ''' tick draws on a closed form; a cancelled close leaves the valve running.
    ''' </summary>
    Private Sub ParentForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            myTimer.Enabled = False
            bDisposed = True
        Catch
        End Try
    End Sub

End Class
