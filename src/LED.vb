' Draws a single LED by tinting the image in PictureBox1 with OnColor or OffColor, depending on
' Active, and stretching it over the whole control. All drawing goes through PaintScreen. The
' Paint event calls it with the buffered Graphics. The property setters, Resize and license expiry
' call it with a Graphics made on the spot. Nothing is drawn until Load has set bLoaded. At run
' time Load creates a License, and its LicenseExpired event turns the control into a black panel
' with red text for good.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

Public Class LED
    Inherits System.Windows.Forms.UserControl
#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' With UserPaint and DoubleBuffer, Paint output goes to an off-screen buffer first.
        ' ResizeRedraw raises a full Paint on every size change.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " Properties "
    ''' <summary>
    ''' Stays Nothing in design mode, because Load returns before creating it.
    ''' </summary>
    Private WithEvents myLicense As License
    ''' <summary>
    ''' Scratch field that PaintScreen writes just before each use. It carries no meaning between
    ''' calls.
    ''' </summary>
    Dim tColor As Color
    Dim bOn As Boolean
    Dim myOffColor As Color = Color.DarkRed
    Dim myOnColor As Color = Color.Red
    ''' <summary>
    ''' Set only by the license handler and never cleared, so the expired panel replaces the LED
    ''' from then on.
    ''' </summary>
    Dim bExpired As Boolean
    Dim bInvert As Boolean
    Dim bLoaded As Boolean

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

    <System.ComponentModel.Category("Appearance"), _
     System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.Description("")> _
     Public Property Active() As Boolean
        Get
            Return bOn
        End Get
        Set(ByVal Value As Boolean)
            bOn = Value
            ' Draws at once instead of waiting for the next Paint, so a toggle shows immediately.
            PaintScreen()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.Description("")> _
    Public Property OffColor() As Color
        Get
            Return myOffColor
        End Get
        Set(ByVal Value As Color)
            myOffColor = Value
            PaintScreen()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.BrowsableAttribute(True), System.ComponentModel.Description("")> _
    Public Property OnColor() As Color
        Get
            Return myOnColor
        End Get
        Set(ByVal Value As Color)
            myOnColor = Value
            PaintScreen()
        End Set
    End Property
#End Region

#End Region

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; setters draw through
    ''' CreateGraphics.
    ''' </summary>
    Private Sub PaintScreen(Optional ByVal pg As Graphics = Nothing)

        ' Returns without drawing until Load has run, so setters called during initialisation only
        ' store their values. The first Paint after Load draws them.
        If bLoaded = False Then Exit Sub
        ' A Graphics object created here must be disposed at the end of the method on both
        ' branches.
        Dim g As Graphics = If(pg, Me.CreateGraphics)

        If bExpired = False Then
            Dim LEDImage As Image = PictureBox1.Image
            If bOn = True Then
                tColor = myOnColor
            Else
                tColor = myOffColor
            End If

            Dim imgAttr As New ImageAttributes()
            ' The alpha argument of 0 makes the alpha offset zero, so transparency in the image is
            ' left as it is.
            imgAttr.SetColorMatrix(Translate(tColor.R, tColor.G, tColor.B, 0))

            ' The source is the whole image and the target is the whole client area, so the image
            ' is stretched to Width by Height whatever its aspect ratio.
            g.DrawImage(LEDImage, New Rectangle(0, 0, Me.Width, Me.Height), _
                        0, 0, LEDImage.Width, LEDImage.Height, _
                        GraphicsUnit.Pixel, imgAttr)
            imgAttr.Dispose()

        Else
            Dim mySB As New SolidBrush(Color.Black)
            Dim myGB As New SolidBrush(Color.Red)
            g.FillRectangle(mySB, New RectangleF(0, 0, Me.Width, Me.Height))
            g.DrawString("DEMO EXPIRED", Me.Font, myGB, 0, 0)
            mySB.Dispose()
            myGB.Dispose()

        End If

        If pg Is Nothing Then g.Dispose()
    End Sub

    Private Sub LED_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        PaintScreen(e.Graphics)
    End Sub

    'Tinting colors
    Public Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As ColorMatrix
        ' Builds an identity ColorMatrix whose last row adds an offset to each normalised channel,
        ' so pixels are shifted rather than replaced. An input of 128 gives no shift, 255 gives
        ' 127/255 (about +0.498), and 0 gives about -0.502. For Color.Red (255,0,0) the row is
        ' roughly {0.498, -0.502, -0.502, 0, 1}, so red rises while green and blue fall. DarkRed
        ' (139,0,0) gives a red offset of only 11/255, about 0.043.
        Dim x As Single = (red - 128) / 255
        Dim y As Single = (green - 128) / 255
        Dim z As Single = (blue - 128) / 255
        Dim w As Single = alpha / 255
        Return New ColorMatrix(New Single()() {New Single() {1, 0, 0, 0, 0}, _
                                                New Single() {0, 1, 0, 0, 0}, _
                                                New Single() {0, 0, 1, 0, 0}, _
                                                New Single() {0, 0, 0, 1, 0}, _
                                                New Single() {x, y, z, w, 1}})
    End Function

    Private Sub LED_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Draws straight away at the new size. ResizeRedraw also queues a Paint, so each resize
        ' draws twice.
        PaintScreen()
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Trim and UCase let padded or lower-case type names match. Expiry is ignored in design
        ' mode.
        If UCase(Trim(lType)) = "DEMO" And Me.DesignMode = False Then
            bExpired = True
            PaintScreen()
        End If
    End Sub

    Private Sub LED_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        bLoaded = True
        If Me.DesignMode = True Then Exit Sub
        myLicense = New License()
    End Sub

    Private Sub LED_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' Throws when myLicense is Nothing, which it stays in design mode. The empty Catch
            ' absorbs that.
            myLicense.Dispose()
        Catch ex As Exception

        End Try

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


End Class
