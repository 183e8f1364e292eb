' A user control that draws a pipe elbow image, rotated by Angle and tinted by JointColor, and
' that snaps itself against an overlapping pipe control when it is moved. All drawing goes through
' PaintBackground. Paint hands it the buffered Graphics, while the property setters, Resize and
' the license event have it draw at once through CreateGraphics. Style chooses which of two
' designer picture boxes supplies the image, and Angle both rotates that image and picks the
' placement rules used when snapping. A License created at run time can raise LicenseExpired; for
' type DEMO this switches every later draw to a black panel with red text.
Imports System.ComponentModel
Imports System.Drawing

Public Class PipeJoint
    Inherits System.Windows.Forms.UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' With UserPaint, DoubleBuffer makes Paint draw into an off-screen buffer first, and
        ' ResizeRedraw makes every resize invalidate the whole control.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    ''' <summary>
    ''' WithEvents routes the license's LicenseExpired event to its handler. The field stays Nothing
    ''' in design mode because Load returns before creating it.
    ''' </summary>
    Private WithEvents myLicense As License

    ''' <summary>
    ''' The stored integer is passed straight to RotateTransform as degrees. It is also compared
    ''' against the PipeJointAngles members and the literal 360.
    ''' </summary>
    Private mAngle As Int32
    ''' <summary>
    ''' A value matching neither PipeJointStyles.Tight nor Large leaves PaintBackground with no
    ''' image to draw.
    ''' </summary>
    Private mStyle As Int32
    ''' <summary>
    ''' Snapping starts switched on, so a new joint moves itself onto pipes until Magnet is set
    ''' False.
    ''' </summary>
    Private bMagnet As Boolean = True
    ''' <summary>
    ''' Color.Gray is 128,128,128, which Translate turns into zero offsets, so the default tint
    ''' leaves the image's colors unchanged.
    ''' </summary>
    Private tColor As System.Drawing.Color = Color.Gray
    ''' <summary>
    ''' Only the license handler sets this, and nothing clears it, so the expired panel remains for
    ''' the control's lifetime.
    ''' </summary>
    Private bExpired As Boolean

    <Browsable(True), _
     Category("Appearance"), _
     Description("")> _
    Public Property Magnet() As Boolean
        Get
            Return bMagnet
        End Get
        Set(ByVal Value As Boolean)
            bMagnet = Value
        End Set
    End Property

    <Browsable(True), _
     Category("Appearance"), _
     Description("")> _
    Public Property JointColor() As Color
        Get
            Return tColor
        End Get
        Set(ByVal Value As Color)
            tColor = Value
            PaintBackground()
        End Set
    End Property

    <Browsable(True), _
     Category("Appearance"), _
     Description("")> _
    Public Property Angle() As PipeJointAngles
        Get
            Return mAngle
        End Get
        Set(ByVal Value As PipeJointAngles)
            mAngle = Value
            PaintBackground()
            Dim r As New Rectangle(0, 0, Me.Width, Me.Height)
            Me.Invalidate(r)
        End Set
    End Property

    <Browsable(True), _
     Category("Appearance"), _
     Description("")> _
    Public Property Style() As PipeJointStyles
        Get
            Return mStyle
        End Get
        Set(ByVal Value As PipeJointStyles)
            mStyle = Value
            Dim r As New Rectangle(0, 0, Me.Width, Me.Height)
            Me.Invalidate(r)
            PaintBackground()
        End Set
    End Property

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen. Setters and events draw
    ''' straight onto the control through CreateGraphics. Any exception, such as a style that
    ''' selects no image, is swallowed, so drawing never raises.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        Dim objImage As Image
        Dim gDraw As Graphics = Nothing
        Try
            Select Case mStyle
                Case PipeJointStyles.Tight
                    objImage = PictureBox1.Image
                Case PipeJointStyles.Large
                    objImage = PictureBox2.Image
            End Select
            gDraw = If(pg, Me.CreateGraphics)
            With gDraw
                If Not bExpired Then
                    ' Moving the origin to the centre makes the rotation pivot about the control's
                    ' middle, which is why the destination rectangles below start at minus half
                    ' the size.
                    .TranslateTransform(Me.Width / 2, Me.Height / 2)
                    .RotateTransform(mAngle)
                    Dim imgAttr As New Imaging.ImageAttributes()
                    imgAttr.SetColorMatrix(Translate(tColor.R, tColor.G, tColor.B))
                    ' Angles other than 0, 90, 180, 270 or 360 match no case, so only the
                    ' transform is applied and nothing is drawn.
                    Select Case mAngle
                        Case PipeJointAngles.Angle0, PipeJointAngles.Angle180, 360
                            ' For a 40x20 control this is (-21,-11,42,21), one pixel beyond each
                            ' side around the centre, which leaves no gap at the edges.
                            Dim destRect As Rectangle = New Rectangle(0 - CInt(Me.Width / 2) - 1, 0 - CInt(Me.Height / 2) - 1, Me.Width + 2, Me.Height + 1)
                            .DrawImage(objImage, destRect, 0, 0, objImage.Width, objImage.Height, GraphicsUnit.Pixel, imgAttr)
                        Case PipeJointAngles.Angle90, PipeJointAngles.Angle270
                            ' Width and height are swapped because a quarter turn lays the
                            ' rectangle on its side. For a 40x20 control this is (-11,-21,22,41),
                            ' which after rotating 90 degrees spans about 41 across and 22 down.
                            Dim destRect As Rectangle = New Rectangle(0 - CInt(Me.Height / 2) - 1, 0 - CInt(Me.Width / 2) - 1, Me.Height + 2, Me.Width + 1)
                            .DrawImage(objImage, destRect, 0, 0, objImage.Width, objImage.Height, GraphicsUnit.Pixel, imgAttr)
                    End Select
                    imgAttr.Dispose()
                Else
                    ' The expired panel is drawn without any transform, filling the full client
                    ' area from the top-left corner.
                    Dim brshBackground As New SolidBrush(Color.Black)
                    Dim brshForeground As New SolidBrush(Color.Red)
                    .FillRectangle(brshBackground, New RectangleF(0, 0, Me.Width, Me.Height))
                    .DrawString("DEMO EXPIRED", Me.Font, brshForeground, 0, 0)
                    brshBackground.Dispose()
                    brshForeground.Dispose()
                End If
            End With
        Catch
        Finally
            ' Releases the Graphics made by CreateGraphics, even after a failed draw; Paint's own
            ' stays with Paint.
            If pg Is Nothing And gDraw IsNot Nothing Then gDraw.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' The result is an identity 5x5 GDI+ matrix whose last row adds a fixed offset to each
    ''' normalized channel. Each colour channel is offset by (value - 128) / 255: red 255 adds about
    ''' 0.498, red 0 subtracts about 0.502. Alpha defaults to 0, which leaves transparency
    ''' unchanged.
    ''' </summary>
    Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As Imaging.ColorMatrix
        Dim Matrix As Imaging.ColorMatrix
        Dim r, g, b, a As Single
        r = (red - 128) / 255.0F
        g = (green - 128) / 255.0F
        b = (blue - 128) / 255.0F
        a = alpha / 255.0F
        Matrix = New Imaging.ColorMatrix(New Single()() _
            {New Single() {1, 0, 0, 0, 0}, _
             New Single() {0, 1, 0, 0, 0}, _
             New Single() {0, 0, 1, 0, 0}, _
             New Single() {0, 0, 0, 1, 0}, _
             New Single() {r, g, b, a, 1}})
        Return Matrix
    End Function

    Private Sub PipeJoint_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Passing e.Graphics keeps PaintBackground from disposing it and makes the drawing land in
        ' the double buffer.
        Me.PaintBackground(e.Graphics)
    End Sub

    Private Sub PipeJoint_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' This draws immediately, and ResizeRedraw also queues a full Paint after the size change.
        PaintBackground()
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Trim and UCase make " demo " match as well. Design mode is excluded so the designer
        ' never shows the expired panel.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    Private Sub PipeJoint_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.LocationChanged
        Try
            If bMagnet Then
                ' ParentForm is Nothing when the control is not on a form, and the resulting
                ' exception ends in the empty Catch, so no snapping happens.
                For Each ctrl As Control In Me.ParentForm.Controls
                    ' The match is on the text of ctrl.ToString in any letter case. Any matching
                    ' control that is not a PipeControl fails the conversion below, and that
                    ' exception stops the loop for all remaining controls.
                    If InStr(UCase(ctrl.ToString), "PIPECONTROL") > 0 Then
                        ' The bounds are re-read for every control, so once one pipe has resized
                        ' and moved the joint, later pipes are tested against the new position.
                        Dim r1 As New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
                        Dim r2 As New Rectangle(ctrl.Left, ctrl.Top, ctrl.Width, ctrl.Height)
                        If r1.IntersectsWith(r2) Then
                            Dim pipe As PipeControl = ctrl
                            ' Each assignment to Left or Top moves the control and raises this
                            ' handler again, which repeats the placement for the pipe it now
                            ' overlaps. A Style that is not Large falls into the Else branches.
                            Select Case Me.Angle
                                Case PipeJointAngles.Angle0
                                    ' A horizontal pipe takes its thickness from Height and a
                                    ' vertical one from Width. For a horizontal pipe 20 high,
                                    ' Large makes the elbow 44x44 (20 * 2.22) and Tight makes it
                                    ' 30x30 (20 * 1.5).
                                    If pipe.Angle = PipeAngles.Angle0 Or pipe.Angle = PipeAngles.Angle180 Then
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Height * 2.22)
                                            Me.Width = CInt(pipe.Height * 2.22)
                                            Me.Left = pipe.Left + pipe.Width - 1
                                            Me.Top = CInt(pipe.Top - pipe.Height - (pipe.Height * 0.2))
                                        Else
                                            Me.Height = CInt(pipe.Height * 1.5)
                                            Me.Width = CInt(pipe.Height * 1.5)
                                            Me.Left = pipe.Left + pipe.Width - 1
                                            Me.Top = CInt(pipe.Top - (pipe.Height * 0.4))
                                        End If
                                    Else
                                        ' For a vertical pipe the elbow sits under the pipe's
                                        ' bottom end. A pipe 20 wide gives a 42x42 Large joint
                                        ' whose Left is the pipe's Left minus 21.
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Width * 2.1)
                                            Me.Width = CInt(pipe.Width * 2.1)
                                            Me.Left = CInt(pipe.Left - (pipe.Width * 1.05))
                                            Me.Top = pipe.Top + pipe.Height
                                        Else
                                            Me.Height = CInt(pipe.Width * 1.4)
                                            Me.Width = CInt(pipe.Width * 1.4)
                                            Me.Left = CInt(pipe.Left - (pipe.Width * 0.35))
                                            Me.Top = pipe.Top + pipe.Height
                                        End If
                                    End If
                                ' For a horizontal pipe the joint sits against the pipe's left
                                ' end.
                                Case PipeJointAngles.Angle90
                                    If pipe.Angle = PipeAngles.Angle0 Or pipe.Angle = PipeAngles.Angle180 Then
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Height * 2.22)
                                            Me.Width = CInt(pipe.Height * 2.22)
                                            ' This relies on Width having been assigned just
                                            ' above. Swapping the order would place the joint
                                            ' using its old width.
                                            Me.Left = pipe.Left - Me.Width
                                            Me.Top = CInt(pipe.Top - pipe.Height - (pipe.Height * 0.2))
                                        Else
                                            Me.Height = CInt(pipe.Height * 1.5)
                                            Me.Width = CInt(pipe.Height * 1.5)
                                            Me.Left = pipe.Left - Me.Width
                                            Me.Top = CInt(pipe.Top - (pipe.Height * 0.4))
                                        End If
                                    Else
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Width * 2.15)
                                            Me.Width = CInt(pipe.Width * 2.15)
                                            Me.Left = pipe.Left - 1
                                            Me.Top = pipe.Top + pipe.Height
                                        Else
                                            Me.Height = CInt(pipe.Width * 1.4)
                                            Me.Width = CInt(pipe.Width * 1.4)
                                            ' For a pipe 20 wide, Width becomes 28 and Left
                                            ' becomes the pipe's Left minus CInt(1.4), which is 1.
                                            Me.Left = CInt(pipe.Left - (Me.Width * 0.05))
                                            Me.Top = pipe.Top + pipe.Height
                                        End If
                                    End If
                                ' For a horizontal pipe the joint sits left of the pipe,
                                ' top-aligned less one pixel. A vertical pipe puts it above the
                                ' pipe's top. Tight uses 1.4 here rather than the 1.5 used at 0
                                ' and 90 degrees.
                                Case PipeJointAngles.Angle180
                                    If pipe.Angle = PipeAngles.Angle0 Or pipe.Angle = PipeAngles.Angle180 Then
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Height * 2.22)
                                            Me.Width = CInt(pipe.Height * 2.22)
                                            Me.Left = pipe.Left - Me.Width
                                            Me.Top = pipe.Top - 1
                                        Else
                                            Me.Height = CInt(pipe.Height * 1.4)
                                            Me.Width = CInt(pipe.Height * 1.4)
                                            Me.Left = pipe.Left - Me.Width
                                            Me.Top = pipe.Top - 1
                                        End If
                                    Else
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Width * 2.15)
                                            Me.Width = CInt(pipe.Width * 2.15)
                                            Me.Left = pipe.Left - 1
                                            Me.Top = pipe.Top - Me.Height
                                        Else
                                            Me.Height = CInt(pipe.Width * 1.4)
                                            Me.Width = CInt(pipe.Width * 1.4)
                                            Me.Left = CInt(pipe.Left - (Me.Width * 0.05))
                                            Me.Top = pipe.Top - Me.Height
                                        End If
                                    End If
                                ' For a horizontal pipe the joint sits past the pipe's right end;
                                ' for a vertical pipe it sits above the pipe's top.
                                Case PipeJointAngles.Angle270
                                    If pipe.Angle = PipeAngles.Angle0 Or pipe.Angle = PipeAngles.Angle180 Then
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Height * 2.22)
                                            Me.Width = CInt(pipe.Height * 2.22)
                                            Me.Left = pipe.Left + pipe.Width - 1
                                            Me.Top = pipe.Top - 1
                                        Else
                                            Me.Height = CInt(pipe.Height * 1.4)
                                            Me.Width = CInt(pipe.Height * 1.4)
                                            Me.Left = pipe.Left + pipe.Width - 1
                                            Me.Top = pipe.Top - 1
                                        End If
                                    Else
                                        If mStyle = PipeJointStyles.Large Then
                                            Me.Height = CInt(pipe.Width * 2.15)
                                            Me.Width = CInt(pipe.Width * 2.15)
                                            ' The Double result is converted implicitly to Integer
                                            ' with the same rounding as CInt. For a pipe at Left
                                            ' 100 and 20 wide this gives 100 - 23 = 77.
                                            Me.Left = pipe.Left - (pipe.Width * 1.15)
                                            Me.Top = pipe.Top - Me.Height
                                        Else
                                            Me.Height = CInt(pipe.Width * 1.4)
                                            Me.Width = CInt(pipe.Width * 1.4)
                                            ' For a pipe at Left 100 and 20 wide this gives 100 -
                                            ' 7 = 93.
                                            Me.Left = pipe.Left - (pipe.Width * 0.35)
                                            Me.Top = pipe.Top - Me.Height
                                        End If
                                    End If
                            End Select
                        End If
                    End If
                Next
            End If
        Catch
        End Try
    End Sub

    Private Sub PipeJoint_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' No license exists in the designer, so LicenseExpired can only fire at run time.
        If Me.DesignMode Then Return
        myLicense = New License
    End Sub

    ''' <summary>
    ''' Like the overrides and shadows below, this is hidden from the property grid. The empty Get
    ''' returns the type's default, and the Set discards the value.
    ''' </summary>
    <Browsable(False)> Public Overrides Property AutoScroll() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    <Browsable(False)> Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)

        End Set
    End Property

    ''' <summary>
    ''' Reads return AnchorStyles.None and writes are dropped, so the base anchoring value is never
    ''' set through this property.
    ''' </summary>
    <Browsable(False)> Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)

        End Set
    End Property

    <Browsable(False)> Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' The empty body means the base scrollbar adjustment never runs for this control.
    ''' </summary>
    <Browsable(False)> Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub

    <Browsable(False)> Public Shadows Property AutoScrollMargin() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property

    <Browsable(False)> Public Shadows Property AutoScrollMinSize() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property

    Private Sub PipeJoint_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' In design mode myLicense is Nothing, and the exception from calling Dispose on it is
            ' swallowed here.
            myLicense.Dispose()
        Catch
        End Try
    End Sub

End Class
