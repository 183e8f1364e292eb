' Draws a valve picture that is rotated to the chosen ValveAngles value and tinted with ForeColor,
' with a band across one end tinted with OnColor when Active is set and OffColor when it is not.
' All drawing goes through PaintBackground. It builds each frame in an off-screen bitmap and
' copies it either to the Paint event's Graphics or to one it creates for the control. Property
' setters, Resize and Paint all call it, but it draws nothing until Load has run. Load creates the
' License at run time only, and a "DEMO" expiry from it switches every later frame to a black
' panel with red text.
Imports System.Math
Imports System.ComponentModel

Public Class Valve
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Holds the angle set through Angle, and PaintBackground passes it straight to RotateTransform
    ''' as degrees. It also chooses which destination rectangles are used, and a value matching none
    ''' of the cases draws no body or band.
    ''' </summary>
    Private mAngle As Integer
    Dim lOnColor As Color = Color.Lime
    Dim lOffColor As Color = Color.Red
    ''' <summary>
    ''' bOn picks the band colour; bExpired is set only by the license handler and replaces the
    ''' valve drawing with the expired panel.
    ''' </summary>
    Private bOn As Boolean, bExpired As Boolean
    Private bInvert As Boolean

    ''' <summary>
    ''' Set in Load; until then PaintBackground exits, so setters run during designer initialization
    ''' draw nothing.
    ''' </summary>
    Private bLoaded As Boolean
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' UserPaint with DoubleBuffer makes Paint draw through a buffer, and ResizeRedraw
        ' invalidates the control whenever its size changes.
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

#Region "LICENSING"
    ''' <summary>
    ''' WithEvents lets myLicense_LicenseExpired receive the event; the object is created only
    ''' outside design mode, so in the designer it stays Nothing.
    ''' </summary>
    Private WithEvents myLicense As License

#End Region

    <System.ComponentModel.BrowsableAttribute(True), _
  System.ComponentModel.Category("Appearance"), _
  System.ComponentModel.Description("")> _
Public Property Invert() As Boolean
        Get
            Return bInvert
        End Get
        Set(ByVal Value As Boolean)
            bInvert = Value

        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), _
   System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Description("")> _
    Public Property Active() As Boolean
        Get
            Return bOn
        End Get
        Set(ByVal Value As Boolean)
            bOn = Value

            ' Redraws at once through CreateGraphics instead of waiting for an invalidate.
            PaintBackground()

        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), _
   System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Description("")> _
    Public Shadows Property OnColor() As Color
        Get
            Return lOnColor
        End Get
        Set(ByVal Value As Color)
            lOnColor = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), _
   System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Description("")> _
Public Shadows Property OffColor() As Color
        Get
            Return lOffColor
        End Get
        Set(ByVal Value As Color)
            lOffColor = Value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("")> _
    Public Shadows Property Angle() As ValveAngles
        Get
            Return mAngle

        End Get
        Set(ByVal Value As ValveAngles)
            mAngle = Value
            PaintBackground()
            ' Besides the immediate draw, the whole client area is invalidated so the next Paint
            ' repaints with the new angle as well.
            Dim rcControl As New Rectangle(0, 0, Me.Width, Me.Height)
            Invalidate(rcControl)
        End Set
    End Property

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; setters draw through
    ''' CreateGraphics.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        ' Nothing is drawn until Load has set bLoaded, nor at zero width or height, where no
        ' bitmap can be made.
        If Not bLoaded Or Me.Width = 0 Or Me.Height = 0 Then Exit Sub
        ' The same source image is drawn twice: once whole, tinted with ForeColor, and once
        ' clipped to the band, tinted with the on/off colour.
        Dim myImage As Image = PictureBox1.Image
        Dim newBitmap As New Bitmap(Me.Width, Me.Height)
        Dim bmpGraphics As Graphics = Graphics.FromImage(newBitmap)
        ' Uses the Paint event's Graphics when given, otherwise creates one; only a created one is
        ' disposed at the end.
        Dim g1 As Graphics = If(pg, Me.CreateGraphics)
        Dim rFill As Rectangle
        Dim bandColor As Color
        If Not bExpired Then
            ' Moves the origin to the control's centre so the rotation turns the image about it;
            ' the destination rectangles below are therefore centred on the origin.
            bmpGraphics.TranslateTransform(Me.Width / 2, Me.Height / 2)
            bmpGraphics.RotateTransform(mAngle)
            Dim imgAttrib As New System.Drawing.Imaging.ImageAttributes
            imgAttrib.SetColorMatrix(Translate(Me.ForeColor.R, Me.ForeColor.G, Me.ForeColor.B))

            Select Case mAngle
                Case ValveAngles.Angle0, ValveAngles.Angle180, 360
                    ' The body overlaps the edges by a pixel; for a 40x100 control CInt(20) and
                    ' CInt(50) give the rectangle (-21, -51, 42, 101).
                    Dim rDest As New Rectangle(0 - CInt(Me.Width / 2) - 1, 0 - CInt(Me.Height / 2) - 1, Me.Width + 2, Me.Height + 1)
                    bmpGraphics.DrawImage(myImage, rDest, 0, 0, myImage.Width, myImage.Height, GraphicsUnit.Pixel, imgAttrib)

                Case ValveAngles.Angle90, ValveAngles.Angle270
                    ' After a quarter turn the image's width lies along the control's height, so
                    ' width and height are swapped here.
                    Dim rDest As New Rectangle(0 - CInt(Me.Height / 2) - 1, 0 - CInt(Me.Width / 2) - 1, Me.Height + 1, Me.Width + 2)
                    bmpGraphics.DrawImage(myImage, rDest, 0, 0, myImage.Width, myImage.Height, GraphicsUnit.Pixel, imgAttrib)
            End Select

            If bOn Then bandColor = lOnColor Else bandColor = lOffColor

            ' The second pass reuses the same attributes with the band colour's matrix.
            imgAttrib.SetColorMatrix(Translate(bandColor.R, bandColor.G, bandColor.B))
            If mAngle = ValveAngles.Angle90 Or mAngle = ValveAngles.Angle270 Then
                ' For quarter turns the clip lies in rotated coordinates, spanning the rotated
                ' width and 28.07% of the control width plus one; for 40x100 this is (-51, -21,
                ' 101, 12).
                rFill = New Rectangle(0 - CInt(Me.Height / 2) - 1, 0 - CInt(Me.Width / 2) - 1, Me.Height + 1, Me.Width * 0.2807 + 1)
                bmpGraphics.SetClip(rFill)
            Else

                ' For 40x100 the band is 100 * 0.2807 + 1 = 29.07, stored as 29 pixels deep.
                rFill = New Rectangle(0, 0, Me.Width, Me.Height * 0.2807 + 1)

                ' This shift is made after the rotation, so the clip rectangle lies in the image's
                ' own frame and follows it: at 180 the band lands along the control's bottom edge.
                bmpGraphics.TranslateTransform(0 - Me.Width / 2, 0 - Me.Height / 2)

                bmpGraphics.SetClip(rFill)
                ' Re-centres the origin so the band pass can use the same centred rectangles as
                ' the body pass.
                bmpGraphics.TranslateTransform(Me.Width / 2, Me.Height / 2)
            End If
            Select Case mAngle
                Case ValveAngles.Angle0, ValveAngles.Angle180, 360

                    ' Drawn without the one-pixel overlap; only the part inside the band clip is
                    ' shown.
                    Dim rDest As New Rectangle(0 - CInt(Me.Width / 2), 0 - CInt(Me.Height / 2), Me.Width, Me.Height)
                    bmpGraphics.DrawImage(myImage, rDest, 0, 0, myImage.Width, myImage.Height, GraphicsUnit.Pixel, imgAttrib)


                Case ValveAngles.Angle90, ValveAngles.Angle270
                    Dim rDest As New Rectangle(0 - CInt(Me.Height / 2), 0 - CInt(Me.Width / 2), Me.Height, Me.Width)
                    bmpGraphics.DrawImage(myImage, rDest, 0, 0, myImage.Width, myImage.Height, GraphicsUnit.Pixel, imgAttrib)
            End Select
            imgAttrib.Dispose()

        Else


            Dim b1 = New SolidBrush(Color.Black)
            Dim b2 = New SolidBrush(Color.Red)

            bmpGraphics.FillRectangle(b1, New RectangleF(0, 0, Me.Width, Me.Height))

            bmpGraphics.DrawString("DEMO EXPIRED", Me.Font, b2, 0, 0)
            b1.Dispose()
            b2.Dispose()

        End If

        bmpGraphics.Dispose()
        ' The screen receives only the finished frame, in a single DrawImage call.
        g1.DrawImage(newBitmap, 0, 0, Me.Width, Me.Height)
        newBitmap.Dispose()

        If pg Is Nothing Then g1.Dispose()

    End Sub

    ''' <summary>
    ''' Keeps every channel and adds a per-channel offset of (c - 128) / 255. For Lime (0, 255, 0)
    ''' the offsets are about -0.502, +0.498 and -0.502, so a mid-grey pixel of 0.502 becomes
    ''' roughly (0, 1, 0). An alpha of 0 leaves alpha unchanged.
    ''' </summary>
    Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As Drawing.Imaging.ColorMatrix
        Dim newRed As Single = (red - 128) / 255
        Dim newGreen As Single = (green - 128) / 255
        Dim newBlue As Single = (blue - 128) / 255
        Dim newAlpha As Single = alpha / 255
        Translate = New Drawing.Imaging.ColorMatrix(New Single()() _
            {New Single() {1, 0, 0, 0, 0},
             New Single() {0, 1, 0, 0, 0},
             New Single() {0, 0, 1, 0, 0},
             New Single() {0, 0, 0, 1, 0},
             New Single() {newRed, newGreen, newBlue, newAlpha, 1}})
    End Function

    Private Sub Valve_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        PaintBackground(e.Graphics)
    End Sub

    Private Sub Valve_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Draws straight away; ResizeRedraw also invalidates, so Paint draws the frame again.
        PaintBackground()
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' The type is trimmed and upper-cased, so " demo " matches. The colon puts PaintBackground
        ' inside the single-line If, so it runs only when the flag is set.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then bExpired = True : PaintBackground()

    End Sub

    Private Sub Valve_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try

            ' In design mode myLicense is Nothing, and the NullReferenceException from this call
            ' is absorbed by the empty Catch.
            myLicense.Dispose()

        Catch ex As Exception
        End Try

    End Sub

    Private Sub Valve_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before the DesignMode check so the designer still draws the valve.
        bLoaded = True
        If Me.DesignMode Then Exit Sub
        myLicense = New License

    End Sub


    ''' <summary>
    ''' These overrides hide the members from the Properties window; the empty Get returns the
    ''' type's default value and Set discards what it is given.
    ''' </summary>
    <BrowsableAttribute(False)> _
    Public Overrides Property AutoScroll() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Overrides Property RightToLeft() As Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal value As System.Windows.Forms.RightToLeft)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Overrides Property Anchor() As AnchorStyles
        Get

        End Get
        Set(ByVal value As AnchorStyles)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' Empty, so the base scrollbar adjustment never runs.
    ''' </summary>
    <BrowsableAttribute(False)> _
    Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)


    End Sub
    ''' <summary>
    ''' Same hiding pattern: the default value is read back and writes are ignored.
    ''' </summary>
    <BrowsableAttribute(False)> _
    Public Property AutoScrollMargin() As System.Drawing.Size
        Get

        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Property AutoScrollMinSize() As System.Drawing.Size
        Get

        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property

End Class
