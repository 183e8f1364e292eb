' A Windows Forms user control that draws a tinted hopper picture with a setpoint and an actual
' value written over it. Each appearance setter stores its value and redraws at once through
' PaintBackground. PaintBackground stretches PictureBox1's image onto an off-screen bitmap through
' a color matrix from Translate, copies the bitmap to the control, then calls DrawText to draw the
' value boxes on top. Paint passes its own Graphics, while setters and Resize draw through
' CreateGraphics. Nothing is drawn until Load has stored the size, and a DEMO expiry from the
' license object replaces the picture with a banner.
Imports System.ComponentModel

Public Class Hopper

    Private WithEvents myLicense As alveMex.License

    ''' <summary>
    ''' Actual value at full precision. It is rounded only when shown or read back through Value.
    ''' </summary>
    Private mVal As Double
    ''' <summary>
    ''' Copied from the control size in Load and Resize, and used by PaintBackground to place the
    ''' image.
    ''' </summary>
    Private myHeight As Integer
    ''' <summary>
    ''' Decimal places passed to SigDigits. It starts at 0, so values show as whole numbers until
    ''' DecimalPlaces is set.
    ''' </summary>
    Private mSD As Integer
    Private myWidth As Integer
    ''' <summary>
    ''' The tint whose RGB channels become the Translate offsets. The default Gray (128,128,128)
    ''' gives offsets of 0, so the image keeps its own colors.
    ''' </summary>
    Private tColor As System.Drawing.Color = System.Drawing.Color.Gray
    ''' <summary>
    ''' Captions drawn above each value box. No property changes them.
    ''' </summary>
    Private mActualText As String = "Actual"
    Private mSPText As String = "Setpoint"
    Private mSP As Double = 50
    Private mySPSuffix As String = "lbs"
    Private myActualSuffix As String = "lbs"
    Private mTBColor As System.Drawing.Color = System.Drawing.Color.Black
    Private mTColor As System.Drawing.Color = System.Drawing.Color.White
    Private bSetpoint As Boolean = True

    ''' <summary>
    ''' Set only by the LicenseExpired handler, and it switches PaintBackground to the banner
    ''' branch.
    ''' </summary>
    Private bExpired As Boolean
    Private bDisposed As Boolean
    ''' <summary>
    ''' Set in Load. Until then PaintBackground draws nothing.
    ''' </summary>
    Private bLoaded As Boolean

    Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        ' Set up double buffering to try and reduce flicker on resize
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' UserPaint makes the control draw itself in Paint, and ResizeRedraw invalidates the whole
        ' control on every resize.
        SetStyle(ControlStyles.DoubleBuffer, True)
        SetStyle(ControlStyles.UserPaint, True)
        SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

#Region " Properties "

#Region " License Handling "

    ''' <summary>
    ''' When False, DrawText skips the setpoint caption and box, leaving only the actual value.
    ''' </summary>
    <DescriptionAttribute("Display the setpoint"), Browsable(True), _
       Category("Appearance")> Public Property DisplaySetpoint() As Boolean
        Get
            Return bSetpoint
        End Get
        Set(ByVal Value As Boolean)
            bSetpoint = Value
            PaintBackground()
        End Set
    End Property

#Region " License Agreement"

    ' Handle responses to the LicenseExpired event of our License object

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired

        ' Disable method calls and show the expired control.
        If (UCase(Trim(lType)) = "DEMO") And Not DesignMode Then
            ' Only a DEMO license type counts, compared after trimming and upper-casing, and never
            ' in the designer. Other types are ignored.
            bExpired = True
            PaintBackground()
        End If


    End Sub

#End Region

#End Region

    <Browsable(True), _
       DescriptionAttribute("Hopper Value"), _
       Category("Appearance")> Public Property SetpointValue() As Double
        Get
            ' Returns the stored setpoint rounded to DecimalPlaces, so 50.456 with 2 places reads
            ' back as 50.46 while mSP keeps 50.456.
            Return CDbl(SigDigits(mSP, mSD))
        End Get
        Set(ByVal Value As Double)
            mSP = Value
            PaintBackground()
        End Set
    End Property

    <Browsable(True), _
     DescriptionAttribute("Hopper Color"), _
     Category("Appearance")> Public Property HopperColor() As System.Drawing.Color
        Get
            Return tColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            tColor = Value
            PaintBackground()
        End Set
    End Property

    <Browsable(True), _
     DescriptionAttribute("Text Back Color"), _
     Category("Appearance")> Public Property TextBackColor() As System.Drawing.Color
        Get
            Return mTBColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTBColor = Value
            PaintBackground()
        End Set
    End Property

    <Browsable(True), _
     DescriptionAttribute("Text Color"), _
     Category("Appearance")> Public Property TextColor() As System.Drawing.Color
        Get
            Return mTColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mTColor = Value
            PaintBackground()
        End Set
    End Property

    ''' <summary>
    ''' Applies to the actual value only. The setpoint has its own SetpointSuffix.
    ''' </summary>
    <Browsable(True), _
     DescriptionAttribute("Actual Suffix"), _
     Category("Appearance")> Public Property Suffix() As String
        Get
            Return myActualSuffix
        End Get
        Set(ByVal Value As String)
            myActualSuffix = Value
            PaintBackground()
        End Set
    End Property

    <Browsable(True), _
     DescriptionAttribute("Setpoint Suffix"), _
     Category("Appearance")> Public Property SetpointSuffix() As String
        Get
            Return mySPSuffix
        End Get
        Set(ByVal Value As String)
            mySPSuffix = Value
            PaintBackground()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; setters draw through
    ''' CreateGraphics. The tinted picture is composed on an off-screen bitmap and then copied over
    ''' the whole control.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        Dim bm As Bitmap
        Dim g As Graphics
        Dim gg As Graphics
        Dim image As System.Drawing.Image
        Dim ia As New System.Drawing.Imaging.ImageAttributes

        ' Nothing is drawn before Load has stored the control size, because myWidth and myHeight
        ' are still 0 until then. At zero width or height no bitmap can be made.
        If Not bLoaded Or Me.Width = 0 Or Me.Height = 0 Then
            Exit Sub
        End If

        ' A control that is not placed on a form is not drawn.
        If Me.ParentForm Is Nothing Then
            Exit Sub
        End If

        ' Save the original picture in image for
        ' future uses in the case of resizing

        image = PictureBox1.Image

        ' 1 Create a new bitmap to draw on
        bm = New Bitmap(Me.Width, Me.Height)
        g = Graphics.FromImage(bm)

        ' Get graphics reference to display to
        gg = If(pg, Me.CreateGraphics())


        ' If Not expired draw the image

        If Not bExpired Then

            ' Set the Origin to the center 
            ' of the control
            g.TranslateTransform(myWidth / 2.0, myHeight / 2.0)

            ' Create a rectangle off the center
            ' of the same size as the control.
            Dim destRect As Rectangle = _
            New Rectangle((-(CInt(myWidth / 2.0))), (-(CInt(myHeight / 2.0))), myWidth, myHeight)

            ' The alpha offset of 0 leaves the image's transparency as it was.
            ia.SetColorMatrix(Translate(tColor.R, tColor.G, tColor.B, 0))

            ' The rectangle starts at minus half the size and the origin moved by plus half, so
            ' the image fills the bitmap from 0,0. For a 200x100 control the origin is (100,50),
            ' the rectangle starts at (-100,-50) and covers 0..200 by 0..100.
            g.DrawImage(image, destRect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, ia)

            g.Dispose()

            ' Copies the composed bitmap to the target in one step, so the picture appears whole
            ' rather than built up.
            gg.DrawImage(bm, 0, 0, Me.Width, Me.Height)

            ' Only a Graphics this method created is disposed. The one from Paint belongs to the
            ' caller.
            If pg Is Nothing Then gg.Dispose()

            ' Drawn after the picture so the text lies on top. Passing pg keeps it on the same
            ' target.
            DrawText(pg)


            ' Draw expired banner

        Else

            ' Expired banner: the whole bitmap is filled black, with red text at the top-left in
            ' the control font.
            g = Graphics.FromImage(bm)
            Dim sb As New SolidBrush(System.Drawing.Color.Black)

            Dim rb As New SolidBrush(System.Drawing.Color.Red)

            g.FillRectangle(sb, New RectangleF(0, 0, Me.Width, Me.Height))

            g.DrawString("DEMO EXPIRED", Me.Font, rb, 0, 0)

            g.Dispose()

            gg.DrawImage(bm, 0, 0, Me.Width, Me.Height)

            If pg Is Nothing Then gg.Dispose()
            sb.Dispose()
            rb.Dispose()

        End If
        ' The bitmap and image attributes are released in both branches.
        bm.Dispose()
        ia.Dispose()

    End Sub

    ''' <summary>
    ''' Draws two boxes, each inset by a fifth of the width on both sides and 1.5 font sizes tall,
    ''' with its caption just above in ForeColor. The setpoint box sits at a fifth of the height and
    ''' the actual box at half. For a 200x150 control with a 9 pt font, the setpoint box is at x 40,
    ''' width 120, y 30, height 13.5.
    ''' </summary>
    Function DrawText(Optional ByVal pg As Graphics = Nothing)
        Dim gg As Graphics = If(pg, Me.CreateGraphics())

        ' Outer Border
        Dim textBackBrush As Brush
        Dim textBrush As Brush
        Dim captionBrush As Brush

        Dim textRect As New RectangleF(Me.Width / 5, Me.Height / 5, Me.Width - ((Me.Width / 5 * 2)), Me.Font.Size * 1.5)
        Dim txt As String = SigDigits(mSP, mSD) & " " & mySPSuffix

        textBackBrush = New SolidBrush(mTBColor)
        textBrush = New SolidBrush(mTColor)
        captionBrush = New SolidBrush(Me.ForeColor)


        If bSetpoint = True Then

            gg.FillRectangle(textBackBrush, textRect)


            ' Centering treats each character as a third of the font size wide. "Setpoint" (8
            ' characters) at 9 pt starts at 100 - 24 = 76 on a 200-wide control.
            gg.DrawString(mSPText, Me.Font, captionBrush, CSng(Me.Width / 2) - (CSng(Me.Font.Size * Len(mSPText) / 3)), CSng(Me.Height / 5) - (Me.Font.Size * 1.5))
            gg.DrawString(txt, Me.Font, textBrush, CSng(Me.Width / 2) - (CSng(Me.Font.Size * Len(txt) / 3)), CSng(Me.Height / 5))

        End If

        ' The same text variable and brushes are reused for the actual value.
        txt = SigDigits(mVal, mSD) & " " & myActualSuffix
        textRect = New RectangleF(Me.Width / 5, Me.Height / 2, Me.Width - ((Me.Width / 5 * 2)), Me.Font.Size * 1.5)

        gg.FillRectangle(textBackBrush, textRect)

        gg.DrawString(mActualText, Me.Font, captionBrush, CSng(Me.Width / 2) - (CSng(Me.Font.Size * Len(mActualText) / 3)), CSng(Me.Height / 2) - (Me.Font.Size * 1.5))
        gg.DrawString(txt, Me.Font, textBrush, CSng(Me.Width / 2) - (CSng(Me.Font.Size * Len(txt) / 3)), CSng(Me.Height / 2))

        If pg Is Nothing Then gg.Dispose()
        textBackBrush.Dispose()
        textBrush.Dispose()
        captionBrush.Dispose()

    End Function

    ''' <summary>
    ''' Builds an identity matrix whose bottom row holds offsets that GDI+ adds to each channel
    ''' after scaling. Channel 128 gives 0, 255 gives about +0.5 and 0 gives about -0.5, so each
    ''' channel shifts toward or away from the tint.
    ''' </summary>
    Public Function Translate(ByVal red As Single, _
                       ByVal green As Single, _
                       ByVal blue As Single, _
                       Optional ByVal alpha As Single = 0.0) _
                       As System.Drawing.Imaging.ColorMatrix

        Dim r, g, b, a As Single

        ' Scale and offset to convert 0 - 255 (0 - FF) values
        ' to -1 - 1 required by ColorMatrix
        r = (red - 128) / 255.0
        g = (green - 128) / 255.0
        b = (blue - 128) / 255.0
        a = alpha / 255.0

        ' Create and initialize a new 
        ' System.Drawing.Imaging.ColorMatrix.
        Dim newColorMatrix As New Imaging.ColorMatrix(New Single()() _
           {New Single() {1, 0, 0, 0, 0}, _
            New Single() {0, 1, 0, 0, 0}, _
            New Single() {0, 0, 1, 0, 0}, _
            New Single() {0, 0, 0, 1, 0}, _
            New Single() {r, g, b, a, 1} _
           })

        Return newColorMatrix

    End Function

    ''' <summary>
    ''' Drawing here uses the Graphics supplied with the event.
    ''' </summary>
    Private Sub Hopper_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        PaintBackground(e.Graphics)
    End Sub

    ''' <summary>
    ''' Records the new size before redrawing. ResizeRedraw also queues a Paint.
    ''' </summary>
    Private Sub Hopper_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        myHeight = Me.Height
        myWidth = Me.Width

        PaintBackground()


    End Sub

    ''' <summary>
    ''' bLoaded is set before the design-mode exit, so the designer draws the control too. The
    ''' license object is created only at run time.
    ''' </summary>
    Private Sub Hopper_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        myHeight = Me.Height
        myWidth = Me.Width

        ' Indicate we are Loaded and can paint
        bLoaded = True

        ' Avoid design time rentry
        If Me.DesignMode Then Exit Sub


        ' Initialize a new alveMex.License object.
        myLicense = New alveMex.License()

    End Sub

    <Browsable(True), _
     DescriptionAttribute("Actual Value"), _
     Category("Appearance")> Public Property Value() As Double
        Get
            ' Reads back the actual value rounded to DecimalPlaces through SigDigits.
            Return CDbl(SigDigits(mVal, mSD))
        End Get
        Set(ByVal Value As Double)
            mVal = Value
            PaintBackground()
        End Set
    End Property

    <DescriptionAttribute("Appearance"), Browsable(True), _
        Category("Appearance")> Public Property DecimalPlaces() As Integer
        Get
            Return (mSD)
        End Get
        Set(ByVal Value As Integer)

            ' Invalidate queues a later Paint, and PaintBackground draws now with the new
            ' rounding.
            mSD = Value
            Me.Invalidate()
            PaintBackground()
        End Set
    End Property

    ''' <summary>
    ''' Uses the "F" format with i decimals in the current culture, rounding the value, so 3.14159
    ''' with i = 2 gives "3.14".
    ''' </summary>
    Private Function SigDigits(ByVal inVal As Double, ByVal i As Integer) As String

        ' Format the number with i decimal places

        Dim f As String = "F" & i
        SigDigits = inVal.ToString(f)
    End Function


    ''' <summary>
    ''' The Try ignores any error from disposing the license, as when Load exited in design mode and
    ''' myLicense is still Nothing.
    ''' </summary>
    Private Sub Hopper_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed

        bDisposed = True
        Try
            myLicense.Dispose()
        Catch
        Finally
        End Try

    End Sub

#Region " Browsable Property Overrides "

    ''' <summary>
    ''' These overrides are hidden from the property grid. The empty getters return the type's
    ''' default, such as False or 0, and the setters discard the value.
    ''' </summary>
    <Browsable(False)> Overrides Property AutoScroll() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property


    <Browsable(False)> Overrides Property RightToLeft() As RightToLeft
        Get

        End Get
        Set(ByVal Value As RightToLeft)

        End Set
    End Property

    <Browsable(False)> Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)

        End Set
    End Property

    <Browsable(False)> Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Left empty so the base class does not adjust scrollbars.
    ''' </summary>
    <Browsable(False)> Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub

#End Region

#Region " Browsable Property Hides "

    ''' <summary>
    ''' Hides the base property from the grid. Reads return an empty Size and writes are discarded.
    ''' </summary>
    <Browsable(False)> Property AutoScrollMargin() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property

    <Browsable(False)> Property AutoScrollMinSize() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property


#End Region


End Class
