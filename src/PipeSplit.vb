' A Windows Forms user control that draws a tinted, rotated pipe-fitting image and, when dragged
' onto an overlapping pipe control on the same form, resizes and moves itself to join that pipe.
' Style picks one of four images (PictureBox1 to PictureBox4) and one of four snap routines. Angle
' rotates the drawing and selects the snap geometry, and SplitColor tints the image through the
' colour matrix built by Translate. Drawing goes through PaintBackground from Paint, Resize and
' the property setters, but only after Load has set bLoaded. Snapping starts in LocationChanged,
' which dispatches on Style; each routine sets size and then position, and those moves raise
' LocationChanged again, bounded by snapCount and the 500 ms side holds.
Imports System.Drawing.Imaging

Public Class PipeSplit

    ''' <summary>
    ''' Declared WithEvents so that the assignment in Load hooks myLicense_LicenseExpired. It stays
    ''' Nothing in design mode because Load exits before creating it.
    ''' </summary>
    Private WithEvents myLicense As License

    ''' <summary>
    ''' After InitializeComponent, UserPaint with DoubleBuffer makes Paint draw into an off-screen
    ''' buffer. ResizeRedraw invalidates the whole control on each resize, and
    ''' SupportsTransparentBackColor lets BackColor carry an alpha value.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    ''' <summary>
    ''' Holds the Angle and Style enum values as plain Integers. PaintBackground passes mAngle
    ''' straight to RotateTransform, which takes degrees. An mAngle outside the listed cases draws
    ''' no image, and an mStyle outside the four styles leaves no image to draw.
    ''' </summary>
    Private mAngle As Integer
    Private mStyle As Integer
    ''' <summary>
    ''' Color.Gray is (128,128,128), which Translate turns into zero offsets, so the default colour
    ''' draws the images unchanged.
    ''' </summary>
    Private tColor As Color = Color.Gray
    ''' <summary>
    ''' Defaults to on, so a new piece snaps as soon as it is moved onto a pipe.
    ''' </summary>
    Private bMagnet As Boolean = True
    ''' <summary>
    ''' Set only by the license handler and never cleared. From then on, every draw shows the black
    ''' banner in place of the fitting.
    ''' </summary>
    Private bExpired As Boolean
    ''' <summary>
    ''' Set in Load. Until then PaintBackground returns at once, so nothing draws while the control
    ''' is still being built.
    ''' </summary>
    Private bLoaded As Boolean

    ''' <summary>
    ''' The setter draws the new tint at once through CreateGraphics but does not call Invalidate,
    ''' so the buffered Paint image only shows the colour at its next repaint.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description(""), System.ComponentModel.Browsable(True)> _
    Public Property SplitColor() As Color
        Get
            SplitColor = tColor
        End Get
        Set(ByVal Value As Color)
            tColor = Value
            PaintBackground()
        End Set
    End Property

    ''' <summary>
    ''' Read by LocationChanged on every move. It changes no appearance, so the setter does not
    ''' redraw.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description(""), System.ComponentModel.Browsable(True)> _
    Public Property Magnet() As Boolean
        Get
            Magnet = bMagnet
        End Get
        Set(ByVal Value As Boolean)
            ' False stops all snapping, though moves are still counted in snapCount.
            bMagnet = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter converts the stored Integer back to the enum. The setter draws the rotated image
    ''' at once, then invalidates the whole client area so the next buffered Paint also uses the new
    ''' angle.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description(""), System.ComponentModel.Browsable(True)> _
    Public Property Angle() As PipeSplitAngles
        Get
            Angle = mAngle
        End Get
        Set(ByVal Value As PipeSplitAngles)
            mAngle = Value
            PaintBackground()
            Dim cR As New Rectangle(0, 0, Me.Width, Me.Height)
            Me.Invalidate(cR)
        End Set

    End Property

    ''' <summary>
    ''' Invalidate only queues a Paint for later, so calling it before the immediate PaintBackground
    ''' makes no difference to the frame that finally shows.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Description(""), System.ComponentModel.Browsable(True)> _
    Public Property Style() As PipeSplitStyles
        Get
            Style = mStyle
        End Get
        Set(ByVal Value As PipeSplitStyles)
            mStyle = Value
            Dim cR As New Rectangle(0, 0, Me.Width, Me.Height)
            Me.Invalidate(cR)
            PaintBackground()
        End Set
    End Property
    ''' <summary>
    ''' This also fires when the snap routines assign Height and Width, so each snap redraws at the
    ''' new size straight away, before the Paint that ResizeRedraw queues.
    ''' </summary>
    Private Sub PipeSplit_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        PaintBackground()
    End Sub
    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen. Resize and the property
    ''' setters draw straight onto the control through CreateGraphics. Before Load nothing is drawn,
    ''' so properties set while the host form is still being built do not paint.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        ' Returning before any Graphics exists means there is nothing to dispose on this path.
        If Not bLoaded Then Exit Sub
        Dim splitImage As Image
        Dim g2 As Graphics = Nothing

        Try
            ' Each style picks its image, TwoWay PictureBox1 through TJunction PictureBox4. Any
            ' other value leaves splitImage Nothing; DrawImage then throws, and the empty Catch
            ' skips the frame.
            Select Case mStyle
                Case PipeSplitStyles.TwoWay
                    splitImage = PictureBox1.Image
                Case PipeSplitStyles.ThreeWay
                    splitImage = PictureBox2.Image
                Case PipeSplitStyles.DiverterValve
                    splitImage = PictureBox3.Image
                Case PipeSplitStyles.TJunction
                    splitImage = PictureBox4.Image
            End Select

            ' With no Graphics passed, CreateGraphics draws straight to the window and bypasses
            ' the double buffer, so the next Paint replaces whatever is drawn here.
            g2 = If(pg, Me.CreateGraphics)

            If Not bExpired Then
                ' Moves the origin to the control's centre and rotates about it, so the image
                ' turns in place and the destination rectangles below are centred on (0,0).
                ' Example: a 100x60 control puts the origin at (50,30).
                g2.TranslateTransform(Me.Width / 2, Me.Height / 2)
                g2.RotateTransform(mAngle)

                Dim ia As New ImageAttributes
                ' Builds the tint from the current SplitColor. See Translate for how each channel
                ' becomes an offset.
                ia.SetColorMatrix(Translate(tColor.R, tColor.G, tColor.B))
                Select Case mAngle
                    ' At 0 and 180 degrees the image keeps the control's own proportions. Example:
                    ' a 100x60 control gives destRect (-52,-31,102,61), which reaches two pixels
                    ' past the left edge and one past the top. The Double halves are converted to
                    ' Integer by the Rectangle constructor.
                    Case PipeSplitAngles.Angle0, PipeSplitAngles.Angle180, 360
                        Dim destRect As New Rectangle(-Me.Width / 2 - 2, -Me.Height / 2 - 1, Me.Width + 2, Me.Height + 1)
                        ' The whole source image is scaled into destRect, and ia applies the
                        ' colour matrix to every pixel as it is drawn.
                        g2.DrawImage(splitImage, destRect, 0, 0, splitImage.Width, splitImage.Height, GraphicsUnit.Pixel, ia)
                    Case PipeSplitAngles.Angle90, PipeSplitAngles.Angle270
                        ' A 90 or 270 degree turn swaps the axes, so the rectangle is laid out
                        ' Height by Width in rotated space. Example: a 100x60 control gives
                        ' (-32,-51,62,101), which after the turn covers the 100-wide, 60-high
                        ' client area.
                        Dim destRect As New Rectangle(-Me.Height / 2 - 2, -Me.Width / 2 - 1, Me.Height + 2, Me.Width + 1)
                        g2.DrawImage(splitImage, destRect, 0, 0, splitImage.Width, splitImage.Height, GraphicsUnit.Pixel, ia)
                End Select
                ia.Dispose()
            Else
                ' The banner is drawn without any transform, so it stays upright at the top-left
                ' whatever Angle holds.
                Dim bSolid As New SolidBrush(Color.Black)
                Dim tBrush As New SolidBrush(Color.Red)
                g2.FillRectangle(bSolid, New RectangleF(0, 0, Me.Width, Me.Height))
                g2.DrawString("DEMO EXPIRED", Me.Font, tBrush, 0, 0)
                bSolid.Dispose()
                tBrush.Dispose()
            End If
        Catch
        Finally
            ' Paint's own Graphics stays with Paint.
            If pg Is Nothing And g2 IsNot Nothing Then g2.Dispose()
        End Try
    End Sub

    Private Sub PipeSplit_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' Paint is the only caller that passes a Graphics. Every other caller makes
        ' PaintBackground create and dispose its own.
        PaintBackground(e.Graphics)
    End Sub
    ''' <summary>
    ''' Builds a GDI+ colour matrix whose identity part keeps each pixel and whose fifth row adds a
    ''' constant to every channel. The constant is (channel - 128)/255 on the 0 to 1 scale, and GDI+
    ''' clamps the result. Example: Color.Red (255,0,0) gives offsets of about +0.498, -0.502 and
    ''' -0.502, pushing red up and green and blue down by about half. Gray (128,128,128) gives zero
    ''' offsets.
    ''' </summary>
    Public Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As ColorMatrix
        Dim R As Single = (red - 128) / 255
        Dim G As Single = (green - 128) / 255
        Dim B As Single = (blue - 128) / 255
        ' PaintBackground never passes alpha, so A is 0 and the alpha channel gets no offset.
        Dim A As Single = alpha / 255
        ' Use a nifty matrix to translate the RGB values
        ' Note: an alpha translation wont work here...
        Dim v As Single()() = _
                         {New Single() {1, 0, 0, 0, 0}, _
                          New Single() {0, 1, 0, 0, 0}, _
                          New Single() {0, 0, 1, 0, 0}, _
                          New Single() {0, 0, 0, 1, 0}, _
                          New Single() {R, G, B, A, 1}}
        Return New ColorMatrix(v)
    End Function

    Private Sub PipeSplit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Set before the DesignMode test, so the control also paints in the designer.
        bLoaded = True
        If Me.DesignMode Then Exit Sub
        ' Creating the object here is what hooks the expiry handler, so a LicenseExpired event can
        ' only arrive at run time.
        myLicense = New License
    End Sub

    ''' <summary>
    ''' Only an lType equal to DEMO after trimming and upper-casing sets the flag, so " demo "
    ''' matches too. Not applies to the whole comparison that follows it, so the test means not in
    ''' design mode. On a match the banner is drawn at once through CreateGraphics.
    ''' </summary>
    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode = True Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    ''' <summary>
    ''' Snaps a T-junction against each overlapping pipe. It handles both pipe orientations at every
    ''' Angle and keeps no side hold. The piece is sized 2.1 to 2.22 times the pipe's Height for
    ''' pipes at Angle0 or Angle180, and its Width for any other pipe angle.
    ''' </summary>
    Private Sub TJoint()
        Dim iControl As Control
        Dim iPipe As PipeControl
        Dim r1, r2 As Rectangle
        Try
            ' Only direct children of the parent form are scanned, so pipes inside panels or other
            ' containers are never tested. If ParentForm is Nothing, this line throws and the
            ' empty Catch ends the routine.
            For Each iControl In Me.ParentForm.Controls
                ' Control.ToString starts with the full type name and then adds the control's
                ' Text, and both sides are upper-cased, so the test matches any control whose
                ' string contains PipeControl in any letter case.
                If InStr(UCase(iControl.ToString), "PIPECONTROL") > 0 Then
                    ' r1 is rebuilt on each pass from the current bounds. Once a snap has moved
                    ' the piece, later controls are tested against the new position, and a second
                    ' overlapping pipe can move it again.
                    r1 = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                    r2 = New Rectangle(iControl.Left, iControl.Top, iControl.Width, iControl.Height)
                    If r1.IntersectsWith(r2) Then
                        'Pipe intersection detected
                        iPipe = iControl
                        ' Every branch sets size before position because several Left and Top
                        ' formulas read the new Me.Width or Me.Height. Each Double is converted to
                        ' Integer with banker's rounding, so 20 x 2.22 = 44.4 becomes 44.
                        Select Case Angle
                            Case PipeSplitAngles.Angle0
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    'Add new segment either up or down
                                    Me.Height = iPipe.Height * 2.22
                                    Me.Width = iPipe.Height * 2.22
                                    ' Example: a pipe at Left 100, Top 50, 200x20 gives a 44x44
                                    ' piece at Left 300 and Top 50 - 20 + 7 = 37. The piece's
                                    ' centre row (59) then sits beside the pipe's centre row (60),
                                    ' past its right end.
                                    Me.Left = iPipe.Left + iPipe.Width
                                    Me.Top = iPipe.Top - iPipe.Height + (iPipe.Height * 0.35)
                                Else
                                    ' For a pipe at any other angle, the branch depends on the
                                    ' piece's Top against the pipe's vertical midpoint. Example: a
                                    ' pipe at Left 100, Top 50, 20x200 has midpoint 150. Top 160
                                    ' takes the bottom branch, giving 42x42 at Left 80, Top 250,
                                    ' just below the pipe's end.
                                    If Me.Top > iPipe.Top + (iPipe.Height / 2) Then
                                        'Insert to bottom
                                        Me.Height = iPipe.Width * 2.1
                                        Me.Width = iPipe.Width * 2.1
                                        Me.Left = iPipe.Left - iPipe.Width
                                        Me.Top = iPipe.Top + iPipe.Height
                                    Else
                                        'Insert to top
                                        Me.Height = iPipe.Width * 2.1
                                        Me.Width = iPipe.Width * 2.1
                                        Me.Left = iPipe.Left - iPipe.Width
                                        ' Uses the new Height, so the piece's bottom edge lands
                                        ' exactly on the pipe's top edge, at 50 - 42 = 8 for the
                                        ' pipe above.
                                        Me.Top = iPipe.Top - Me.Height
                                    End If
                                End If
                            Case PipeSplitAngles.Angle90
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' The side depends on the piece's Left against the pipe's
                                    ' centre x. Example: for the 200x20 pipe at (100,50) the
                                    ' centre x is 200, so Left 150 goes left, giving 44x44 at Left
                                    ' 56 and Top 50 - 20 - 4 = 26. The right branch uses Left 300
                                    ' with the same Top.
                                    If Me.Left < iPipe.Left + (iPipe.Width / 2) Then
                                        'Insert left
                                        Me.Height = iPipe.Height * 2.22
                                        Me.Width = iPipe.Height * 2.22
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - iPipe.Height - (iPipe.Height * 0.2)
                                    Else
                                        'Insert right
                                        Me.Height = iPipe.Height * 2.22
                                        Me.Width = iPipe.Height * 2.22
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - iPipe.Height - (iPipe.Height * 0.2)
                                    End If
                                Else
                                    'Add new segment either up or down
                                    Me.Height = iPipe.Width * 2.15
                                    Me.Width = iPipe.Width * 2.15
                                    ' Example: a 20x200 pipe at (100,50) gives a 43x43 piece at
                                    ' Left 100 - 12 = 88, Top 250, below the pipe and shifted left
                                    ' by 0.6 of its width.
                                    Me.Left = iPipe.Left - (iPipe.Width * 0.6)
                                    Me.Top = iPipe.Top + iPipe.Height
                                End If
                            Case PipeSplitAngles.Angle180
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    'Insert segment up or down
                                    Me.Height = iPipe.Height * 2.22
                                    Me.Width = iPipe.Height * 2.22
                                    ' Mirror of the Angle0 case: for the 200x20 pipe at (100,50)
                                    ' the piece goes before the left end at Left 56, Top 37.
                                    Me.Left = iPipe.Left - Me.Width
                                    Me.Top = iPipe.Top - iPipe.Height + (iPipe.Height * 0.35)
                                Else
                                    ' Example: for a 20x200 pipe at (100,50), both branches give
                                    ' 43x43 at Left 100 - 2.15 = 97.85, which rounds to 98. The
                                    ' top branch sets Top 50 - 43 = 7; the bottom branch sets Top
                                    ' 249.
                                    If Me.Top < iPipe.Top + (iPipe.Height / 2) Then
                                        'Insert to top
                                        Me.Height = iPipe.Width * 2.15
                                        Me.Width = iPipe.Width * 2.15
                                        Me.Left = iPipe.Left - (Me.Width * 0.05)
                                        Me.Top = iPipe.Top - Me.Height
                                    Else
                                        'Insert to bottom
                                        Me.Height = iPipe.Width * 2.15
                                        Me.Width = iPipe.Width * 2.15
                                        Me.Left = iPipe.Left - (Me.Width * 0.05)
                                        ' The -1 makes the piece overlap the pipe's bottom end by
                                        ' one pixel.
                                        Me.Top = iPipe.Top + iPipe.Height - 1
                                    End If
                                End If
                            Case PipeSplitAngles.Angle270
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' The side depends on the piece's Left against the pipe's
                                    ' centre x. Both branches set Top one pixel above the pipe's
                                    ' top, so the 44-pixel piece hangs below that line.
                                    If Me.Left > iPipe.Left + (iPipe.Width / 2) Then
                                        'Insert to right
                                        Me.Height = iPipe.Height * 2.22
                                        Me.Width = iPipe.Height * 2.22

                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - 1
                                    Else
                                        'Insert to left
                                        Me.Height = iPipe.Height * 2.22
                                        Me.Width = iPipe.Height * 2.22
                                        Me.Top = iPipe.Top - 1
                                        ' Top is assigned before Left here, which still works
                                        ' because Width was already set above.
                                        Me.Left = iPipe.Left - Me.Width
                                    End If
                                Else
                                    'Add new segment either up or down
                                    Me.Height = iPipe.Width * 2.15
                                    Me.Width = iPipe.Width * 2.15
                                    ' Example: a 20x200 pipe at (100,50) gives 43x43 at Left 100 -
                                    ' 11 = 89 and Top 50 - 43 = 7, ending on the pipe's top edge.
                                    Me.Left = iPipe.Left - (iPipe.Width * 0.55)
                                    Me.Top = iPipe.Top - Me.Height
                                End If
                        End Select
                    End If
                End If
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Snaps a two-way piece four times the pipe thickness and holds the side chosen in twoWaySide
    ''' for 500 ms.
    ''' </summary>
    Private Sub TwoWay()
        Dim iControl As Control
        Dim iPipe As PipeControl
        Dim r1, r2 As Rectangle
        Dim i As Double
        Try
            ' The size factor: the piece becomes i times the pipe's thickness, so a 20-pixel pipe
            ' gives 80x80.
            i = 4
            ' Example: a call at 0 ms opens a window to 500 ms and clears the side. Calls at 100
            ' ms and 400 ms, including re-entrant ones from this routine's own moves, keep the
            ' side chosen earlier. A call at 600 ms clears it again.
            If twoWayUntil < Now Then
                twoWayUntil = Now.AddMilliseconds(500)
                twoWaySide = 0
            End If
            For Each iControl In Me.ParentForm.Controls
                If InStr(UCase(iControl.ToString), "PIPECONTROL") > 0 Then
                    r1 = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                    r2 = New Rectangle(iControl.Left, iControl.Top, iControl.Width, iControl.Height)
                    If r1.IntersectsWith(r2) Then
                        'Pipe intersection detected
                        iPipe = iControl
                        ' Angle0 and Angle180 act only on pipes at Angle0 or Angle180, and Angle90
                        ' and Angle270 only on pipes at other angles. Any other pairing leaves the
                        ' piece where it is.
                        Select Case Angle
                            Case PipeSplitAngles.Angle0
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Compares the piece's centre x with the pipe's. Example: for
                                    ' the 200x20 pipe at (100,50), a centre right of x = 200 puts
                                    ' the piece at Left 300, Top 50 - 40 + 4 = 14. This end sets
                                    ' no side hold.
                                    If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height * 0.2)
                                    Else
                                        ' The lower-left snap is refused while twoWaySide holds 2,
                                        ' and the upper-left branch below is refused while it holds 1.
                                        ' When the held side blocks the only matching branch,
                                        ' nothing moves.
                                        If Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) And twoWaySide <> 2 Then
                                            ' Example: for the same pipe, a centre below row 60
                                            ' gives Left 100 - 80 = 20 and Top 44. The upper
                                            ' branch gives the same Left with Top 50 - 60 = -10.
                                            Me.Height = iPipe.Height * i
                                            Me.Width = iPipe.Height * i
                                            Me.Left = iPipe.Left - Me.Width
                                            Me.Top = iPipe.Top - (iPipe.Height * 0.3)
                                            twoWaySide = 1
                                        Else
                                            If twoWaySide <> 1 Then
                                                Me.Height = iPipe.Height * i
                                                Me.Width = iPipe.Height * i
                                                Me.Left = iPipe.Left - Me.Width
                                                Me.Top = iPipe.Top - (Me.Height * 0.75)
                                                twoWaySide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle90
                                ' Example: for a 20x200 pipe at (100,50), a Top below 150 puts the
                                ' piece below the pipe at Left 100 - 40 + 14 = 74, Top 250. A Top
                                ' above it goes above the pipe, at Left 96 for side 1 or Left 100
                                ' - 55 = 45 for side 2, with Top -30 in both.
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    If Me.Top > iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.7)
                                        Me.Top = iPipe.Top + iPipe.Height
                                    Else
                                        If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) And twoWaySide <> 2 Then
                                            Me.Height = iPipe.Width * i
                                            Me.Width = iPipe.Width * i
                                            Me.Left = iPipe.Left - (iPipe.Width * 0.2)
                                            Me.Top = iPipe.Top - Me.Height
                                            twoWaySide = 1
                                        Else
                                            If twoWaySide <> 1 Then
                                                Me.Height = iPipe.Width * i
                                                Me.Width = iPipe.Width * i
                                                Me.Left = iPipe.Left - (iPipe.Width * 2.75)
                                                Me.Top = iPipe.Top - Me.Height
                                                twoWaySide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle180
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Mirror of Angle0. Example: for the 200x20 pipe at (100,50),
                                    ' a centre left of x = 200 gives Left 20, Top 50 - 40 + 14 =
                                    ' 24. A centre to the right attaches past the right end at
                                    ' Left 300, with Top 46 for side 1 or Top 50 - 56 = -6 for
                                    ' side 2.
                                    If Me.Left + (Me.Width / 2) < iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height * 0.7)
                                    Else
                                        If Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) And twoWaySide <> 2 Then
                                            Me.Height = iPipe.Height * i
                                            Me.Width = iPipe.Height * i
                                            Me.Left = iPipe.Left + iPipe.Width
                                            Me.Top = iPipe.Top - (iPipe.Height * 0.2)
                                            twoWaySide = 1
                                        Else
                                            If twoWaySide <> 1 Then
                                                Me.Height = iPipe.Height * i
                                                Me.Width = iPipe.Height * i
                                                Me.Left = iPipe.Left + iPipe.Width
                                                Me.Top = iPipe.Top - (Me.Height * 0.7)
                                                twoWaySide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle270
                                ' Example: for a 20x200 pipe at (100,50), a Top above 150 puts the
                                ' piece above the pipe at Left 100 - 40 + 4 = 64, Top -30.
                                ' Otherwise it goes below at Top 250, with Left 92 for side 1 or
                                ' Left 100 - 58 = 42 for side 2.
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    If Me.Top < iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.2)
                                        Me.Top = iPipe.Top - Me.Height
                                    Else
                                        If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) And twoWaySide <> 2 Then
                                            Me.Height = iPipe.Width * i
                                            Me.Width = iPipe.Width * i
                                            Me.Left = iPipe.Left - (iPipe.Width * 0.4)
                                            Me.Top = iPipe.Top + iPipe.Height
                                            twoWaySide = 1
                                        Else
                                            If twoWaySide <> 1 Then
                                                Me.Height = iPipe.Width * i
                                                Me.Width = iPipe.Width * i
                                                Me.Left = iPipe.Left - (iPipe.Width * 2.9)
                                                Me.Top = iPipe.Top + iPipe.Height
                                                twoWaySide = 2
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Snaps a diverter 2.5 times the pipe thickness and holds the side chosen in diverterSide for
    ''' 500 ms.
    ''' </summary>
    Private Sub Diverter()
        Dim iControl As Control
        Dim iPipe As PipeControl
        Dim r1, r2 As Rectangle
        Dim i As Double
        Try
            ' A smaller factor than the two-way and three-way pieces: a 20-pixel pipe gives a
            ' 50x50 diverter.
            i = 2.5
            ' Same 500 ms window as TwoWay, but with its own timestamp and side, so the styles
            ' never share a hold.
            If diverterUntil < Now Then
                diverterUntil = Now.AddMilliseconds(500)
                diverterSide = 0
            End If
            For Each iControl In Me.ParentForm.Controls
                If InStr(UCase(iControl.ToString), "PIPECONTROL") > 0 Then
                    r1 = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                    r2 = New Rectangle(iControl.Left, iControl.Top, iControl.Width, iControl.Height)
                    If r1.IntersectsWith(r2) Then
                        'Pipe intersection detected
                        iPipe = iControl
                        Select Case Angle
                            Case PipeSplitAngles.Angle0
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Example: for the 200x20 pipe at (100,50), the right end
                                    ' gives Left 299, overlapping by one pixel, and Top 50 - 50 +
                                    ' 20 = 20, which lines up the piece's bottom with the pipe's
                                    ' bottom at 70.
                                    If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width - 1
                                        Me.Top = iPipe.Top - Me.Height + iPipe.Height
                                    Else
                                        If Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) And diverterSide <> 2 Then
                                            ' Example: on the left end, side 1 gives Left 100 - 50
                                            ' + 1 = 51 and Top 48. Side 2 keeps that Left and
                                            ' aligns bottoms at Top 20.
                                            Me.Height = iPipe.Height * i
                                            Me.Width = iPipe.Height * i
                                            Me.Left = iPipe.Left - Me.Width + 1
                                            Me.Top = iPipe.Top - (iPipe.Height * 0.1)
                                            diverterSide = 1
                                        Else
                                            If diverterSide <> 1 Then
                                                Me.Height = iPipe.Height * i
                                                Me.Width = iPipe.Height * i
                                                Me.Left = iPipe.Left - Me.Width + 1
                                                Me.Top = iPipe.Top - Me.Height + iPipe.Height
                                                diverterSide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle90
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    ' Example: for a 20x200 pipe at (100,50), a Top below 150
                                    ' gives Left 98, Top 249. Otherwise the piece goes above at
                                    ' Top 1, with Left 98 for side 1 or Left 100 - 30 = 70 for
                                    ' side 2.
                                    If Me.Top > iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (iPipe.Width * 0.1)
                                        Me.Top = iPipe.Top + iPipe.Height - 1
                                    Else
                                        If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) And diverterSide <> 2 Then
                                            Me.Height = iPipe.Width * i
                                            Me.Width = iPipe.Width * i
                                            Me.Left = iPipe.Left - (iPipe.Width * 0.1)
                                            Me.Top = iPipe.Top - Me.Height + 1
                                            diverterSide = 1
                                        Else
                                            If diverterSide <> 1 Then
                                                Me.Height = iPipe.Width * i
                                                Me.Width = iPipe.Width * i
                                                Me.Left = iPipe.Left - (iPipe.Width * 1.5)
                                                Me.Top = iPipe.Top - Me.Height + 1
                                                diverterSide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle180
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Example: for the 200x20 pipe at (100,50), a centre left of
                                    ' 200 gives Left 51, Top 48. A centre to the right gives Left
                                    ' 299 with Top 48 for side 1, or Top 50 - 30 = 20 for side 2.
                                    If Me.Left + (Me.Width / 2) < iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width + 1
                                        Me.Top = iPipe.Top - (iPipe.Height * 0.1)
                                    Else
                                        If Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) And diverterSide <> 2 Then
                                            Me.Height = iPipe.Height * i
                                            Me.Width = iPipe.Height * i
                                            Me.Left = iPipe.Left + iPipe.Width - 1
                                            Me.Top = iPipe.Top - (iPipe.Height * 0.1)
                                            diverterSide = 1
                                        Else
                                            If diverterSide <> 1 Then
                                                Me.Height = iPipe.Height * i
                                                Me.Width = iPipe.Height * i
                                                Me.Left = iPipe.Left + iPipe.Width - 1
                                                Me.Top = iPipe.Top - (Me.Height * 0.6)
                                                diverterSide = 2
                                            End If
                                        End If
                                    End If
                                End If
                            Case PipeSplitAngles.Angle270
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    ' Example: for a 20x200 pipe at (100,50), a Top above 150
                                    ' gives Left 100 - 25 - 5 = 70, Top 0. Otherwise the piece
                                    ' goes below at Top 249, with Left 98 for side 1 or Left 70
                                    ' for side 2.
                                    If Me.Top < iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) - (iPipe.Width * 0.25)
                                        Me.Top = iPipe.Top - Me.Height
                                    Else
                                        If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) And diverterSide <> 2 Then
                                            Me.Height = iPipe.Width * i
                                            Me.Width = iPipe.Width * i
                                            Me.Left = iPipe.Left - (iPipe.Width * 0.1)
                                            Me.Top = iPipe.Top + iPipe.Height - 1
                                            diverterSide = 1
                                        Else
                                            If diverterSide <> 1 Then
                                                Me.Height = iPipe.Width * i
                                                Me.Width = iPipe.Width * i
                                                Me.Left = iPipe.Left - (Me.Width / 2) - (iPipe.Width * 0.25)
                                                Me.Top = iPipe.Top + iPipe.Height - 1
                                                diverterSide = 2
                                            End If
                                        End If
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Snaps a three-way piece four times the pipe thickness and holds the side chosen in
    ''' threeWaySide for 500 ms.
    ''' </summary>
    Private Sub ThreeWay()
        Dim iControl As Control
        Dim iPipe As PipeControl
        Dim r1, r2 As Rectangle
        Dim i As Double
        Try
            ' Same factor as TwoWay, so a 20-pixel pipe gives an 80x80 piece.
            i = 4
            ' A three-valued hold: 1 and 2 are the offset positions and 3 is the centred one.
            If threeWayUntil < Now Then
                threeWayUntil = Now.AddMilliseconds(500)
                threeWaySide = 0
            End If
            For Each iControl In Me.ParentForm.Controls
                If InStr(UCase(iControl.ToString), "PIPECONTROL") > 0 Then
                    r1 = New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                    r2 = New Rectangle(iControl.Left, iControl.Top, iControl.Width, iControl.Height)
                    If r1.IntersectsWith(r2) Then
                        'Pipe intersection detected
                        iPipe = iControl
                        Select Case Angle
                            Case PipeSplitAngles.Angle0
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Example: for the 200x20 pipe at (100,50), the right end
                                    ' gives Left 300 and Top 50 - 40 + 10 = 20, which centres the
                                    ' piece on the pipe's row. No hold is set.
                                    If Me.Left + (Me.Width / 2) > iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height * 0.5)
                                    ElseIf Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) + (iPipe.Height / 3) And threeWaySide <> 2 And threeWaySide <> 3 Then
                                        ' The left end is split into three bands around the pipe's
                                        ' centre row, each a third of the pipe height from it. For
                                        ' the pipe above, the centre is 60: a piece centre below
                                        ' 66.67 takes side 1 (Top 48), above 53.33 takes side 2
                                        ' (Top -10), and anything between takes the centred
                                        ' position.
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - (iPipe.Height * 0.1)
                                        threeWaySide = 1
                                    ElseIf Me.Top + (Me.Height / 2) < iPipe.Top + (iPipe.Height / 2) - (iPipe.Height / 3) And threeWaySide <> 1 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - (Me.Height * 0.75)
                                        threeWaySide = 2
                                    Else
                                        ' Reached from the middle band, and also whenever the hold
                                        ' blocks side 1 or 2, so a blocked piece is centred (Top
                                        ' 20 here) and the hold becomes 3. A held 3 then keeps
                                        ' both offset branches closed until the window ends.
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height / 2)
                                        threeWaySide = 3
                                    End If
                                End If
                            Case PipeSplitAngles.Angle90
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    ' For vertical pipes the bands use the piece's current width,
                                    ' before resizing. An 80-wide piece must have its centre more
                                    ' than 26.67 right of the pipe's centre x (110 for a 20x200
                                    ' pipe at (100,50)) for side 1 at Left 98. It must be more
                                    ' than 26.67 left of it for side 2 at Left 40. Otherwise it is
                                    ' centred at Left 68.
                                    If Me.Top > iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.4)
                                        ' Below the pipe's end, without a hold: Left 68, Top 250
                                        ' for the example pipe.
                                        Me.Top = iPipe.Top + iPipe.Height
                                    ElseIf Me.Left + (Me.Width / 2) - (Me.Width / 3) > iPipe.Left + (iPipe.Width / 2) And threeWaySide <> 2 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (iPipe.Width * 0.1)
                                        Me.Top = iPipe.Top - Me.Height
                                        threeWaySide = 1
                                    ElseIf Me.Left + (Me.Width / 2) + (Me.Width / 3) < iPipe.Left + (iPipe.Width / 2) And threeWaySide <> 1 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (iPipe.Width * 3)
                                        Me.Top = iPipe.Top - Me.Height
                                        threeWaySide = 2
                                    Else
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.4)
                                        Me.Top = iPipe.Top - Me.Height
                                        threeWaySide = 3
                                    End If
                                End If
                            Case PipeSplitAngles.Angle180
                                If iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180 Then
                                    ' Example: for the 200x20 pipe at (100,50), a centre left of
                                    ' 200 gives Left 20, Top 50 - 40 + 8 = 18. On the right end,
                                    ' the same three bands give Top 46, -10 or 18 at Left 300.
                                    If Me.Left + (Me.Width / 2) < iPipe.Left + (iPipe.Width / 2) Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left - Me.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height * 0.4)
                                    ElseIf Me.Top + (Me.Height / 2) > iPipe.Top + (iPipe.Height / 2) + (iPipe.Height / 3) And threeWaySide <> 2 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - (iPipe.Height * 0.2)
                                        threeWaySide = 1
                                    ElseIf Me.Top + (Me.Height / 2) < iPipe.Top + (iPipe.Height / 2) - (iPipe.Height / 3) And threeWaySide <> 1 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - (Me.Height * 0.75)
                                        threeWaySide = 2
                                    Else
                                        Me.Height = iPipe.Height * i
                                        Me.Width = iPipe.Height * i
                                        Me.Left = iPipe.Left + iPipe.Width
                                        Me.Top = iPipe.Top - (Me.Height / 2) + (iPipe.Height * 0.4)
                                        threeWaySide = 3
                                    End If
                                End If
                            Case PipeSplitAngles.Angle270
                                If Not (iPipe.Angle = PipeAngles.Angle0 Or iPipe.Angle = PipeAngles.Angle180) Then
                                    ' Example: for a 20x200 pipe at (100,50), a Top above 150
                                    ' gives Left 70, Top -30. Otherwise the piece goes below at
                                    ' Top 249 and the width bands choose Left 98, 40 or 70.
                                    If Me.Top < iPipe.Top + (iPipe.Height / 2) Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.5)
                                        Me.Top = iPipe.Top - Me.Height
                                    ElseIf Me.Left + (Me.Width / 2) - (Me.Width / 3) > iPipe.Left + (iPipe.Width / 2) And threeWaySide <> 2 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (iPipe.Width * 0.1)
                                        Me.Top = iPipe.Top + iPipe.Height - 1
                                        threeWaySide = 1
                                    ElseIf Me.Left + (Me.Width / 2) + (Me.Width / 3) < iPipe.Left + (iPipe.Width / 2) And threeWaySide <> 1 And threeWaySide <> 3 Then
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (iPipe.Width * 3)
                                        Me.Top = iPipe.Top + iPipe.Height - 1
                                        threeWaySide = 2
                                    Else
                                        Me.Height = iPipe.Width * i
                                        Me.Width = iPipe.Width * i
                                        Me.Left = iPipe.Left - (Me.Width / 2) + (iPipe.Width * 0.5)
                                        Me.Top = iPipe.Top + iPipe.Height - 1
                                        threeWaySide = 3
                                    End If
                                End If
                        End Select
                    End If
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each ...Until marks when its 500 ms window ends, and the matching ...Side or snapCount holds
    ''' state for that window.
    ''' They start at Date.MinValue and zero, so the first call always opens a fresh window.
    ''' </summary>
    Dim twoWayUntil, diverterUntil, threeWayUntil, snapUntil As Date
    ''' <summary>
    ''' In TwoWay, Diverter and ThreeWay the ...Side value records which side the piece last snapped to
    ''' (1, 2 or 3); zero means no side is held. While the window lasts, a branch for a different
    ''' side is skipped. This keeps the moves caused by the snap itself from flipping the piece
    ''' between two positions.
    ''' </summary>
    Dim twoWaySide, diverterSide, threeWaySide, snapCount As Integer

    ''' <summary>
    ''' Setting Left or Top inside the snap routines raises this event again before they return, so
    ''' one drag step can re-enter here several times. snapCount counts entries within a 500 ms
    ''' window, and snapping stops after the fifth, which bounds that recursion. The window restarts
    ''' once snapUntil has passed.
    ''' </summary>
    Private Sub PipeSplit_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' Example: moves at 0, 50 and 120 ms count 1, 2 and 3 in one window, and a move at 600 ms
        ' starts a new window at 1.
        If snapUntil < Now Then
            snapUntil = Now.AddMilliseconds(500)
            snapCount = 0
        End If
        snapCount += 1
        Try
            ' From the sixth entry in a window onward the piece stays where it lands, even with
            ' Magnet on, until snapUntil passes.
            If bMagnet And snapCount <= 5 Then
                ' Style picks one routine. A value outside the four styles matches no Case, so the
                ' piece does not snap.
                Select Case Style
                    Case PipeSplitStyles.TJunction
                        TJoint()
                    Case PipeSplitStyles.TwoWay
                        TwoWay()
                    Case PipeSplitStyles.DiverterValve
                        Diverter()
                    Case PipeSplitStyles.ThreeWay
                        ThreeWay()
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub PipeSplit_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' In design mode, or if Load never ran, myLicense is Nothing. The call then throws a
            ' NullReferenceException, which the empty Catch absorbs.
            myLicense.Dispose()
        Catch
        End Try
    End Sub
End Class
