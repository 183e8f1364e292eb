' Shows an animated motor by drawing frames from imgMotor straight onto the control, rotated about
' its centre by Angle. The tmrUpdate timer is started in Load, even in design mode, and calls
' PaintBackground on each tick. While Active, it cycles through frames 0 to 28; otherwise it shows
' frame 29. At run time Load also creates a License whose expiry replaces the picture with a black
' panel and red text, and it hooks the parent form's Closed event. Closed and Disposed both set
' bDisposed, which stops the timer from restarting.
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D


Public Class Motor
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

#End Region

#Region " Properties "


#Region " Appearance "
    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.Description("")> _
     Public Property Invert() As Boolean
        Get
            Return bInvert
        End Get
        Set(ByVal Value As Boolean)
            bInvert = Value
        End Set
    End Property

    <System.ComponentModel.Description(""), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.BrowsableAttribute(True)> _
     Public Property Active() As Boolean
        Get
            Return mActive
        End Get
        Set(ByVal Value As Boolean)
            ' Takes effect on the next timer tick, since nothing is redrawn here.
            mActive = Value
        End Set
    End Property


    <System.ComponentModel.DescriptionAttribute(""), _
    System.ComponentModel.CategoryAttribute("Appearance"), _
    System.ComponentModel.BrowsableAttribute(True)> _
    Public Property Angle() As MotorAngles
        Get
            Return mAngle
        End Get
        Set(ByVal Value As MotorAngles)
            mAngle = Value
            ' Draws the rotated frame at once, then invalidates the whole client area so a Paint
            ' pass follows.
            PaintBackground()
            Dim myRect As New Rectangle(0, 0, Me.Width, Me.Height)
            Me.Invalidate(myRect)
        End Set
    End Property

#End Region

#End Region

    Private mAngle As MotorAngles = MotorAngles.Angle0
    Private mActive As Boolean = True
    Private bExpired As Boolean
    Private bInvert As Boolean
    Private bLoaded As Boolean

    Private Sub PaintBackground()

        If bLoaded = False Then Exit Sub
        Dim g As Graphics = Me.CreateGraphics
        Dim img As Image
        Dim imgAtt As ImageAttributes
        ' A Static local, so the frame position survives between calls for this instance. It
        ' advances only while Active, so turning Active off and on resumes where the cycle
        ' stopped.
        Static imgIndex As Integer
        If bExpired = False Then
            If mActive Then
                img = imgMotor.Images.Item(imgIndex)
                imgIndex += 1
                ' Once frame 28 has been drawn, the index becomes 29 and wraps to 0, giving a
                ' 29-frame cycle. Frame 29 is kept for the stopped state.
                If imgIndex > 28 Then imgIndex = 0
            Else
                img = imgMotor.Images.Item(29)
            End If
            ' Moves the origin to the centre so the rotation turns the image about the middle of
            ' the control. The rectangles below are therefore centred on 0,0.
            g.TranslateTransform(Me.Width / 2, Me.Height / 2)
            g.RotateTransform(mAngle)
            imgAtt = New ImageAttributes
            Select Case mAngle
                ' Upright and upside-down cases use the control's own size. A value outside the
                ' listed cases matches neither branch, and nothing is drawn.
                Case MotorAngles.Angle0, MotorAngles.Angle180, CType(360, MotorAngles)
                    Dim myTempRect As New Rectangle(-CInt(Me.Width / 2), -CInt(Me.Height / 2), Me.Width, Me.Height)
                    g.DrawImage(img, myTempRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, imgAtt)
                ' For quarter turns, width and height are swapped before rotating so the result
                ' still fills the control. On a 100 by 40 control the rectangle is
                ' (-20,-50,40,100), which a 90 degree turn lays out 100 wide and 40 high.
                Case MotorAngles.Angle90, MotorAngles.Angle270
                    ' Draw if rotated
                    Dim myTempRect As New Rectangle(-CInt(Me.Height / 2), -CInt(Me.Width / 2), Me.Height, Me.Width)
                    g.DrawImage(img, myTempRect, 0, 0, img.Width, img.Height, GraphicsUnit.Pixel, imgAtt)
            End Select
            imgAtt.Dispose()

        Else
            Dim mySB As New SolidBrush(Color.Black)
            Dim myGB As New SolidBrush(Color.Red)
            g.FillRectangle(mySB, New RectangleF(0, 0, Me.Width, Me.Height))
            g.DrawString("DEMO EXPIRED", Me.Font, myGB, 0, 0)
        End If

        g.Dispose()

    End Sub

    Private Sub tmrUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrUpdate.Tick
        ' A hidden control skips the frame and leaves the timer running, so the animation carries
        ' on when it is shown again.
        If Me.Visible = False Then Exit Sub
        ' The timer is stopped during the draw and restarted only while bDisposed is False, which
        ' is how Closed and Disposed end the animation.
        tmrUpdate.Enabled = False
        PaintBackground()
        If bDisposed = False Then tmrUpdate.Enabled = True
    End Sub

    Private Sub Motor_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bLoaded = True
        ' Enabled before the design-mode check, so the motor also animates in the designer.
        tmrUpdate.Enabled = True
        If Me.DesignMode = True Then Exit Sub
        myLicense = New License()
        ' The control must sit on a form at Load, because ParentForm is used here. Closed stops
        ' the timer before the controls are disposed; a cancelled close leaves it running.
        AddHandler Me.ParentForm.Closed, AddressOf ParentForm_Closed

    End Sub

    Private WithEvents myLicense As License

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Trim and UCase let padded or lower-case type names match. Expiry is ignored in design
        ' mode.
        If UCase(Trim(lType)) = "DEMO" And Me.DesignMode = False Then
            bExpired = True
            PaintBackground()
        End If

    End Sub
    Dim bDisposed As Boolean

    Private Sub Motor_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' myLicense is Nothing in design mode, so this call throws there and the empty Catch
            ' absorbs it. bDisposed is still set afterwards.
            myLicense.Dispose()
        Catch ex As Exception

        End Try
        bDisposed = True
    End Sub
    ''' <summary>
    ''' This and the following overrides are hidden from the property browser. Their getters return
    ''' the type's default and their setters discard the value.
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
        Set(ByVal Value As System.Windows.Forms.RightToLeft)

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
    <System.ComponentModel.BrowsableAttribute(False)> _
    Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub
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

    Private Sub ParentForm_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            tmrUpdate.Enabled = False
            bDisposed = True
        Catch
        End Try
    End Sub


End Class
