' Draws a dial gauge control with three colored ranges, tick marks, a needle and optional scale
' labels, on a sweep chosen from GaugeAngles. The Appearance setters store a field and, when the
' change is accepted, call PaintScreen. PaintScreen renders the whole dial into an off-screen
' bitmap and copies it to the control, through either the Graphics handed to the Paint handler or
' CreateGraphics. ResizeGauge runs on every Resize and on Angle changes; it forces the control's
' aspect ratio and recomputes the ellipse box (myWidth, myHeight) and ring thickness (mWidth) that
' PaintScreen reads. Nothing is drawn until Load sets bLoaded, and once a DEMO expiry event
' arrives every later paint shows an expired panel instead of the dial.
Option Explicit On 

Public Class Gauge

    ''' <summary>
    ''' Created only at run time in Gauge_Load; its LicenseExpired event is handled in the License
    ''' Checking region.
    ''' </summary>
    WithEvents myLicense As License

    ''' <summary>
    ''' Start angle in GDI+ degrees, measured clockwise from the positive X axis, so -180 is the
    ''' left edge and -90 the top; PaintScreen overwrites it on every paint.
    ''' </summary>
    Private mStartAngle As Integer = -180
    ''' <summary>
    ''' The enum value is used directly as a sweep in degrees by DrawArc, the tick loop and the
    ''' needle math, and PaintScreen widens it for a moment while drawing the arcs.
    ''' </summary>
    Private mAngle As GaugeAngles = GaugeAngles.Angle180 '180

    ''' <summary>
    ''' Scale range: Value accepts only numbers from Min to Max inclusive, and the needle and labels
    ''' are interpolated between these two bounds.
    ''' </summary>
    Private mMax As Double = 100
    Private mMin As Double = 0
    Private iVal As Double ' .Value
    ''' <summary>
    ''' Size of the ellipse box the ring is drawn in, measured from the control's top-left corner.
    ''' For 90 and 180 dials it is larger than the control, so only the upper part of the ellipse
    ''' falls inside; ResizeGauge and Angle recompute it.
    ''' </summary>
    Private myHeight As Long = Me.Height
    Private myWidth As Long = Me.Width
    ''' <summary>
    ''' Decimal places for the labels, used as the precision of the F format in SigDigits.
    ''' </summary>
    Private mSD As Integer = 0
    Private gBackColor As System.Drawing.Color = System.Drawing.Color.White
    ''' <summary>
    ''' Colors of the three ranges in sweep order; PaintScreen also derives a darker edge shade from
    ''' each one.
    ''' </summary>
    Private gColor1 As System.Drawing.Color = System.Drawing.Color.Green
    Private gColor2 As System.Drawing.Color = System.Drawing.Color.Yellow
    Private gColor3 As System.Drawing.Color = System.Drawing.Color.Red
    ''' <summary>
    ''' Share of the sweep, in percent, for ranges 1 and 2; range 3 gets whatever is left, so 50 and
    ''' 25 leave 25 percent.
    ''' </summary>
    Private gP1 As Integer = 50
    Private gP2 As Integer = 25

    Private bDisplayText As Boolean = True

    Public Sub New()
        MyBase.New()


        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        ' DoubleBuffer with UserPaint routes the Paint pass through an off-screen buffer, and
        ' ResizeRedraw makes every resize invalidate the whole control so Gauge_Paint runs again.
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Display number")> Public Property DisplayText() As Boolean
        Get
            Return bDisplayText
        End Get
        Set(ByVal Value As Boolean)
            bDisplayText = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Size of range 1")> Public Property ColorRange1Percent() As Integer
        Get
            Return gP1
        End Get
        Set(ByVal Value As Integer)

            ' Only the combined size is checked. A value that would push ranges 1 and 2 past 100
            ' percent is ignored without a repaint; with range 2 at 25, 80 is rejected and 75 is
            ' accepted.
            If Value + gP2 <= 100 Then
                gP1 = Value
                PaintScreen()
            End If

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Size of range 2")> Public Property ColorRange2Percent() As Integer
        Get
            Return gP2
        End Get
        Set(ByVal Value As Integer)

            ' Same rule as ColorRange1Percent: with range 1 at 50, a value of 60 is ignored and 50
            ' is accepted.
            If gP1 + Value <= 100 Then
                gP2 = Value

                PaintScreen()
            End If

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Color of range 1")> Public Property ColorRange1() As System.Drawing.Color
        Get
            Return gColor1
        End Get
        Set(ByVal Value As System.Drawing.Color)

            gColor1 = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Color of range 2")> Public Property ColorRange2() As System.Drawing.Color
        Get
            Return gColor2
        End Get
        Set(ByVal Value As System.Drawing.Color)

            gColor2 = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Color of range 3")> Public Property ColorRange3() As System.Drawing.Color
        Get
            Return gColor3
        End Get
        Set(ByVal Value As System.Drawing.Color)

            gColor3 = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Backcolor of the gauge")> Public Property GaugeBackColor() As System.Drawing.Color
        Get
            Return gBackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)

            gBackColor = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Number of decimal places to show")> Public Property DecimalPlaces() As Integer
        Get
            Return mSD
        End Get
        Set(ByVal Value As Integer)

            ' Applied to every label through SigDigits on the next paint.
            mSD = Value

            PaintScreen()

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Angle (size) of the gauge")> Public Property Angle() As GaugeAngles
        Get
            Return mAngle
        End Get
        Set(ByVal Value As GaugeAngles)

            mAngle = Value

            ' Provisional box sizes; ResizeGauge below recomputes the same quantities after
            ' forcing the control's width to suit the new sweep.
            If mAngle = GaugeAngles.Angle90 Then
                myHeight = Me.Height * 1.8
                myWidth = Me.Width * 1.8
            ElseIf mAngle = GaugeAngles.Angle180 Then
                myHeight = Me.Height * 1.8
                myWidth = Me.Width
            Else
                myHeight = Me.Height
                myWidth = Me.Width
            End If

            ResizeGauge()
            PaintScreen()

            Dim r As New System.Drawing.Rectangle(0, 0, Me.Width, Me.Height)
            ' Invalidating the full client area queues a Paint, so the double-buffered path
            ' redraws as well as the direct CreateGraphics draw above.
            Me.Invalidate(r)

            ' Ring thickness is 5 percent of the box height; a 180 dial 100 pixels tall has
            ' myHeight 180 and mWidth 9.
            mWidth = myHeight * 0.05

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Actual value")> Public Property Value() As Double

        Get
            Try
                Return iVal
            Catch
            End Try

        End Get
        Set(ByVal Value As Double)
            Try
                ' Out-of-range values are dropped without error or repaint, so the needle keeps
                ' its last position; with Max 100, setting 120 leaves the value unchanged.
                If Value >= mMin And Value <= mMax Then
                    iVal = Value
                    PaintScreen()
                End If
            Catch ex As Exception

            End Try

        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Minimum Value")> Public Property Min() As Double
        Get
            Return mMin
        End Get
        Set(ByVal Value As Double)
            ' Changing a bound does not touch the stored value; the next paint re-interpolates the
            ' needle and labels with the new bounds.
            mMin = Value
            PaintScreen()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), System.ComponentModel.Browsable(True), System.ComponentModel.Description("Maximum Value")> Public Property Max() As Double
        Get
            Return mMax
        End Get
        Set(ByVal Value As Double)
            mMax = Value
            PaintScreen()
        End Set
    End Property
    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; setters draw through
    ''' CreateGraphics.
    ''' </summary>
    Private Sub PaintScreen(Optional ByVal pg As Graphics = Nothing)
        ' Setters run during InitializeComponent, before Load; nothing is drawn until bLoaded is
        ' set.
        If Not bLoaded Then Exit Sub

        ' Everything is drawn into this bitmap first and then copied to gg in one DrawImage at the
        ' end, so the screen receives one finished image per call.
        Dim bmp As Bitmap = New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(bmp)

        Dim sweepOverrun As Integer = 0

        Dim i As Integer
        Dim ang1, ang2 As Integer
        Dim gg As Graphics
        ' The Paint handler's Graphics is used when one is given; otherwise a temporary one is
        ' created here and disposed at the end.
        gg = If(pg, Me.CreateGraphics)
        Dim mypen1, mypen2, mypen3, darkPen1, darkPen2, darkPen3 As System.Drawing.Pen
        Dim rect1 As Rectangle
        Dim darkColor1, darkColor2, darkColor3 As Color, bw As Integer
        Dim aBrush, bBrush, cBrush, daBrush As System.Drawing.Brush
        Dim blackPen As System.Drawing.Pen
        Dim hubSize, needleAngle As Integer
        Dim ps(2) As PointF

        If Not bExpired Then


            ' For 90 and 180 dials the arcs start 3 degrees early and sweep 6 more, so they
            ' overrun each end by 3 degrees. For example, a 180 dial draws from -183 with a sweep
            ' of 186. 270 and 360 dials start at -180.
            If mAngle < GaugeAngles.Angle270 Then
                mStartAngle = -183
                sweepOverrun = 6
            Else
                mStartAngle = -180
            End If
            ' The bright range pens are half the ring thickness. They are drawn over full-width
            ' dark pens of the same range and a wider black pen, so each colored band gets a
            ' darker edge and a black rim.
            mypen1 = New Pen(gColor1, mWidth - (mWidth / 2))
            mypen2 = New Pen(gColor2, mWidth - (mWidth / 2))
            mypen3 = New Pen(gColor3, mWidth - (mWidth / 2))

            '**********************************************************************
            darkColor1 = Color.FromArgb(gColor1.R * 0.7, gColor1.G * 0.7, gColor1.B * 0.7)
            darkColor2 = Color.FromArgb(gColor2.R * 0.7, gColor2.G * 0.7, gColor2.B * 0.7)
            darkColor3 = Color.FromArgb(gColor3.R * 0.7, gColor3.G * 0.7, gColor3.B * 0.7)

            ' Dark pens use the full ring thickness. The shades above keep 70 percent of each RGB
            ' channel and are opaque, so Green (0,128,0) becomes (0,90,0).
            darkPen1 = New Pen(darkColor1, mWidth)
            darkPen2 = New Pen(darkColor2, mWidth)
            darkPen3 = New Pen(darkColor3, mWidth)

            ' The outline pen is 2 pixels wider than the dark pens, so a thin black rim shows
            ' around the whole sweep.
            blackPen = New Pen(Color.Black, mWidth + 2)

            '**********************************************************************
            rect1 = New Rectangle(0, 0, Me.Width - (mWidth / 2), Me.Height - (mWidth / 2))
            ' The background fill is clipped to the control minus half the ring width on the right
            ' and bottom; the clip is reset to the full control before the ring is drawn.
            g.SetClip(rect1)

            ' The same background ellipse is filled for every sweep; only the brush variable
            ' differs, and the Finally block disposes whichever brush was created.
            If mAngle = GaugeAngles.Angle360 Or mAngle = GaugeAngles.Angle270 Then
                bBrush = New SolidBrush(gBackColor)
                g.FillEllipse(bBrush, mWidth, mWidth, myWidth - 2 * mWidth, myHeight - 2 * mWidth)
            ElseIf mAngle = GaugeAngles.Angle90 Then
                daBrush = New SolidBrush(gBackColor)
                g.FillEllipse(daBrush, mWidth, mWidth, myWidth - 2 * mWidth, myHeight - 2 * mWidth)
            ElseIf mAngle = GaugeAngles.Angle180 Then
                cBrush = New SolidBrush(gBackColor)
                g.FillEllipse(cBrush, mWidth, mWidth, myWidth - 2 * mWidth, myHeight - 2 * mWidth)
            End If

            rect1 = New Rectangle(0, 0, Me.Width, Me.Height)
            g.SetClip(rect1)

            ' The sweep is widened by sweepOverrun only while the arcs are drawn. It must be
            ' restored before the tick loop and the label branches, which compare mAngle against
            ' the GaugeAngles values.
            mAngle = mAngle + sweepOverrun

            g.DrawArc(blackPen, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), mStartAngle, mAngle)

            ' Range 1 starts at mStartAngle and covers gP1 percent of the sweep, range 2 starts
            ' where range 1 ends, and range 3 takes the remainder. A 360 dial with 50 and 25 gives
            ' -180 with sweep 180, then 0 with sweep 90, then 90 with sweep 90.
            ang1 = mAngle * (gP1 / 100)
            g.DrawArc(darkPen1, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), mStartAngle, ang1)
            ang1 = mAngle * (gP2 / 100)
            g.DrawArc(darkPen2, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), CInt(mStartAngle + (mAngle * (gP1 / 100))), ang1)
            ' Fractional degrees are converted to Integer when stored in ang1 and ang2, so a band
            ' edge can land up to a degree away from its exact share.
            ang1 = mAngle - ((mAngle * (gP1 / 100)) + (mAngle * (gP2 / 100)))
            ang2 = mStartAngle + (mAngle * (gP1 / 100)) + (mAngle * (gP2 / 100))

            g.DrawArc(darkPen3, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), ang2, ang1)

            ang1 = mAngle * (gP1 / 100)
            g.DrawArc(mypen1, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), mStartAngle, ang1)

            ang1 = (mAngle * (gP2 / 100))
            g.DrawArc(mypen2, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), mStartAngle + CInt(mAngle * (gP1 / 100)), ang1)

            ang1 = mAngle - ((mAngle * (gP1 / 100)) + (mAngle * (gP2 / 100)))
            ang2 = mStartAngle + (mAngle * (gP1 / 100)) + (mAngle * (gP2 / 100))

            g.DrawArc(mypen3, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), ang2, ang1)

            mAngle = mAngle - sweepOverrun
            '*to stop white line with odd screens
            blackPen.Dispose()
            mypen3.Dispose()
            ' Thin pen for minor ticks; the heavier mypen3 below is reused for major ticks after
            ' the range pen is disposed.
            blackPen = New Pen(Color.Black, mWidth * 0.3)

            mypen3 = New Pen(Color.Black, mWidth * 0.6)
            ' Ticks are 1-degree arcs every 5 degrees from mStartAngle. Since 5 and 4 share no
            ' factor, every fourth tick passes the Mod 4 test and is drawn heavier; on a 360 dial
            ' the heavy ticks fall at -180, -160, -140 and so on.
            For i = mStartAngle To mStartAngle + mAngle Step 5
                ' The exact end angle is skipped, so a 360 dial does not draw a second tick at 180
                ' on top of the one at -180.
                If i >= mStartAngle + mAngle Then Exit For
                If i Mod 4 = 0 Then
                    g.DrawArc(mypen3, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), i, 1)
                Else
                    g.DrawArc(blackPen, mWidth, mWidth, myWidth - (mWidth * 2), myHeight - (mWidth * 2), i, 1)
                End If
            Next

            '****Now add NEEDLE
            Try
                ' The range-2 pen and the background brush are swapped for ForeColor ones; daBrush
                ' then draws the needle, hub and label text.
                mypen2.Dispose()
                If daBrush IsNot Nothing Then daBrush.Dispose()
                mypen2 = New Pen(Me.ForeColor, mWidth - (mWidth / 2))
                daBrush = New SolidBrush(Me.ForeColor)
                ' The origin moves to the centre of the ellipse box, so the needle and labels are
                ' placed relative to the dial's centre rather than the control's corner.
                g.TranslateTransform(myWidth / 2, myHeight / 2)

                ' The needle angle is the value's share of the sweep. For example, Min 0, Max 100
                ' and value 25 on a 180 dial give 45 degrees clockwise from the start. If Max
                ' equals Min, the Integer conversion throws and the Catch below skips the needle
                ' and the labels; Finally still copies the dial to the screen.
                needleAngle = ((iVal - mMin) / (mMax - mMin)) * mAngle
                g.RotateTransform(needleAngle)

                ' The needle is a triangle pointing along negative X, the -180 start direction
                ' before rotation. Its length is a quarter of myHeight and its base extends
                ' myHeight/35 either side; myHeight 180 gives a tip at -45 and a base from about
                ' -5.1 to 5.1.
                ps(0).X = (0 - myHeight) / 4
                ps(0).Y = 0
                ps(1).X = 0
                ps(1).Y = myHeight / 35
                ps(2).X = 0
                ps(2).Y = (0 - myHeight) / 35

                g.FillPolygon(daBrush, ps)

                ' The hub circle has diameter myHeight/15, centred on the origin over the needle's
                ' base; myHeight 180 gives 12 pixels.
                hubSize = myHeight / 15
                g.FillEllipse(daBrush, CSng((0 - hubSize) / 2), CSng((0 - hubSize) / 2), hubSize, hubSize)

                ' Disposing g discards the rotation; when labels are wanted, a fresh Graphics on
                ' the same bitmap is created with only the translation.
                g.Dispose()
                If bDisplayText Then

                    g = Graphics.FromImage(bmp)
                    g.TranslateTransform(myWidth / 2, myHeight / 2)
                    bw = mMax - mMin
                    ' Labels are formatted with SigDigits, and intermediate ones average the
                    ' parsed text of neighbouring labels, so they inherit its rounding. With Min
                    ' 0, Max 100 and 0 places on a 180 dial: left 0, right 100, top 50, upper
                    ' diagonals 25 and 75.
                    If mAngle = GaugeAngles.Angle180 Then
                        Dim l, r, mid As String
                        l = SigDigits(mMin, mSD)
                        r = SigDigits(mMax, mSD)
                        mid = SigDigits((mMin + mMax) / 2, mSD)

                        g.DrawString(l, Me.Font, daBrush, -(myWidth / 2 - (mWidth * 2)), -Me.Font.Size)
                        ' Text width is estimated as Font.Size per character, which right-aligns
                        ' labels against the ring.
                        g.DrawString(r, Me.Font, daBrush, myWidth / 2 - (mWidth * 2) - (Me.Font.Size * Len(CStr(mMax))), -Me.Font.Size)
                        g.DrawString(mid, Me.Font, daBrush, -Font.Size * Len(CStr((mMin + mMax) / 2)) / 2, -(myHeight / 2 - (mWidth * 2)))

                        Dim bottomleft As String = SigDigits((Val(l) + Val(mid)) / 2, mSD)
                        Dim bottomright As String = SigDigits((Val(r) + Val(mid)) / 2, mSD)
                        Dim ph, pw As Integer

                        pw = -((myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2))
                        g.DrawString(bottomleft, Me.Font, daBrush, pw, ph)

                        pw = (myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) - (Font.Size * Len(bottomright))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2))

                        g.DrawString(bottomright, Me.Font, daBrush, pw, ph)

                    ElseIf mAngle = GaugeAngles.Angle90 Then
                        ' Min sits at the left end, Max at the top, and their average on the
                        ' diagonal between them.
                        Dim l, r As String
                        l = SigDigits(mMin, mSD)
                        r = SigDigits(mMax, mSD)
                        g.DrawString(l, Me.Font, daBrush, -(myWidth / 2 - (mWidth * 2)), -Me.Font.Size)
                        g.DrawString(r, Me.Font, daBrush, -(Me.Font.Size * (Len(r) - 1)), -(myHeight / 2 - (mWidth * 2)))

                        Dim middle As String = SigDigits((Val(l) + Val(r)) / 2, mSD)
                        Dim pw, ph As Integer
                        pw = -((myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) + Font.Size)

                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - Font.Size)
                        g.DrawString(middle, Me.Font, daBrush, pw, ph)

                    ElseIf mAngle = GaugeAngles.Angle360 Then
                        ' Going clockwise from -180: Min at the left, the quarter point at the
                        ' top, the midpoint at the right and the three-quarter point at the
                        ' bottom. Eighth points go on the diagonals; 0 to 100 gives 12.5
                        ' upper-left, 37.5 upper-right, 62.5 lower-right and 87.5 lower-left
                        ' before formatting.
                        Dim l, m, lm, hm As String
                        Dim ph, pw As Integer

                        l = SigDigits(mMin, mSD)
                        m = SigDigits((mMin + mMax) / 2, mSD)
                        lm = SigDigits(mMin + (mMax - mMin) / 4, mSD)
                        hm = SigDigits(mMin + 3 * (mMax - mMin) / 4, mSD)
                        g.DrawString(l, Me.Font, daBrush, -(myWidth / 2 - (mWidth * 2)), -Font.Size / 2)
                        g.DrawString(m, Me.Font, daBrush, (myWidth / 2 - (mWidth * 2)) - (Font.Size * (Len(m) - 0)), -Font.Size / 2)

                        g.DrawString(lm, Me.Font, daBrush, -(Font.Size / 2 * Len(lm)), -(myHeight / 2 - (mWidth * 2)))
                        g.DrawString(hm, Me.Font, daBrush, -(Font.Size / 2 * Len(hm)), (myHeight / 2 - (mWidth * 2)) - (Font.Size * 1.5))

                        Dim bottomleft As String = SigDigits((Val(m) + Val(hm)) / 2, mSD)
                        Dim bottomright As String = SigDigits((Val(l) + Val(lm)) / 2, mSD)

                        Dim topleft As String = SigDigits((Val(hm) + Val(mMax)) / 2, mSD)
                        Dim topright As String = SigDigits((Val(m) + Val(lm)) / 2, mSD)

                        pw = (myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) - (Font.Size * Len(bottomleft))
                        ph = (myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size * 2)
                        g.DrawString(bottomleft, Me.Font, daBrush, pw, ph)
                        pw = -((myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) + (Font.Size * 0.5))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size))
                        g.DrawString(bottomright, Me.Font, daBrush, pw, ph)
                        pw = -((myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) + (Font.Size * 0.5))
                        ph = (myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size * 2)
                        g.DrawString(topleft, Me.Font, daBrush, pw, ph)
                        pw = (myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) - (Font.Size * Len(topright))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size))
                        g.DrawString(topright, Me.Font, daBrush, pw, ph)

                    ElseIf mAngle = GaugeAngles.Angle270 Then

                        ' Each quarter turn is a third of a 270 sweep, so left, top, right and
                        ' bottom mark Min, one third, two thirds and Max; three diagonals get the
                        ' averages of their neighbours.
                        Dim ph, pw As Integer
                        Dim l, m, lm, hm As String
                        l = SigDigits(mMin, mSD)
                        m = SigDigits(mMin + 2 * (mMax - mMin) / 3, mSD)
                        lm = SigDigits(mMin + (mMax - mMin) / 3, mSD)
                        hm = SigDigits(mMax, mSD)

                        g.DrawString(l, Me.Font, daBrush, -(myWidth / 2 - (mWidth * 2)), -Me.Font.Size)
                        g.DrawString(m, Me.Font, daBrush, (myWidth / 2 - (mWidth * 2)) - (Me.Font.Size * Len(m)), -Me.Font.Size)
                        g.DrawString(lm, Me.Font, daBrush, -(Font.Size / 2) - (Font.Size / 2 * Len(lm)), -(myHeight / 2 - (mWidth * 2)))
                        g.DrawString(hm, Me.Font, daBrush, -Font.Size / 2 - (Font.Size / 2 * Len(hm)), (myHeight / 2 - (mWidth * 2)) - (Font.Size * 2))

                        Dim bottomleft As String = SigDigits((Val(m) + Val(hm)) / 2, mSD)
                        Dim bottomright As String = SigDigits((Val(l) + Val(lm)) / 2, mSD)

                        Dim topleft As String = SigDigits((Val(hm) + Val(mMax)) / 2, mSD)
                        Dim topright As String = SigDigits((Val(m) + Val(lm)) / 2, mSD)

                        pw = (myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) - (Font.Size * Len(bottomleft))
                        ph = (myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size * 2)
                        g.DrawString(bottomleft, Me.Font, daBrush, pw, ph)
                        pw = -((myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) + (Font.Size * 0.5))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size))
                        g.DrawString(bottomright, Me.Font, daBrush, pw, ph)
                        pw = (myWidth / 2 + mWidth) - ((myWidth / 2 + mWidth) / 2) - (Font.Size * Len(topright))
                        ph = -((myHeight / 2 + (mWidth * 2)) - ((myHeight / 2 + (mWidth * 2)) / 2) - (Font.Size))
                        g.DrawString(topright, Me.Font, daBrush, pw, ph)

                    End If

                End If

            Catch ex As Exception
            Finally
                ' Runs even when the needle or labels threw, so the dial drawn so far still
                ' reaches the screen and the pens, brushes and bitmap are released; entries never
                ' created are Nothing and are skipped.
                g.Dispose()
                gg.DrawImage(bmp, 0, 0, Me.Width, Me.Height)
                ' A Graphics passed in by Paint belongs to the caller and is left open.
                If pg Is Nothing Then gg.Dispose()
                For Each d As IDisposable In New IDisposable() {mypen1, mypen2, mypen3, darkPen1, darkPen2, darkPen3, blackPen, bBrush, cBrush, daBrush, bmp}
                    If d IsNot Nothing Then d.Dispose()
                Next
            End Try

        Else
            Dim blackBrush, redBrush As System.Drawing.SolidBrush
            blackBrush = New SolidBrush(Color.Black)
            redBrush = New SolidBrush(Color.Red)
            ' The expired state replaces the dial with a black panel and red text, using the same
            ' bitmap-then-copy path.
            g.FillRectangle(blackBrush, New RectangleF(0, 0, Width, Height))
            g.DrawString("DEMO EXPIRED", Font, redBrush, 0, 0)


            g.Dispose()
            gg.DrawImage(bmp, 0, 0, Me.Width, Me.Height)
            If pg Is Nothing Then gg.Dispose()
            blackBrush.Dispose()
            redBrush.Dispose()
            bmp.Dispose()
        End If


    End Sub

    ''' <summary>
    ''' Fills the ellipse box area with the control's BackColor through a temporary Graphics; any
    ''' drawing error is swallowed.
    ''' </summary>
    Private Sub ClearScreen()

        Try

            Dim bBrush As System.Drawing.SolidBrush
            bBrush = New SolidBrush(Me.BackColor)
            Dim gg As Graphics

            gg = Me.CreateGraphics

            gg.FillRectangle(bBrush, New RectangleF(0, 0, myWidth, myHeight))
            gg.Dispose()
        Catch
        End Try


    End Sub

    ''' <summary>
    ''' Keeps the control's shape matched to the sweep, twice as wide as tall for 180 and square for
    ''' every other sweep, then sizes the ellipse box. Errors are swallowed.
    ''' </summary>
    Private Sub ResizeGauge()
        Try
            If mAngle = GaugeAngles.Angle90 Then

                ' Assigning Width can raise Resize, which re-enters this method; the nested pass
                ' computes the same sizes.
                Me.Width = Me.Height
                ' For 90 the box is 1.8 times the control in both directions, so its centre is at
                ' 0.9 of the control size and the quarter from left to top fills the control;
                ' height 100 gives a 180-pixel box centred at (90,90).
                myHeight = Me.Height * 1.8
                myWidth = Me.Width * 1.8
            ElseIf mAngle = GaugeAngles.Angle180 Then
                ' For 180 the box is as wide as the control and 1.8 times its height, so the
                ' centre sits at 0.9 of the height and the upper half of the ellipse fills the
                ' control.
                Me.Width = Me.Height * 2
                myHeight = Me.Height * 1.8
                myWidth = Me.Width
            Else
                Me.Width = Me.Height
                myHeight = Me.Height
                myWidth = Me.Width
            End If


            PaintScreen()
            ' Ring thickness follows the new box height. The PaintScreen call above still used the
            ' previous value; the Paint queued by ResizeRedraw picks up the new one.
            mWidth = myHeight * 0.05
        Catch

        End Try

    End Sub
    Private Sub Gauge_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ResizeGauge()

    End Sub

    Private Sub Gauge_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        PaintScreen(e.Graphics)

    End Sub

    Private Function SigDigits(ByVal inVal As Double, ByVal i As Integer) As String
        ' Fixed-point text, e.g. 12.345 with 1 place gives "12.3".
        Return inVal.ToString("F" & i)
    End Function
#Region "License Checking"
    ''' <summary>
    ''' Ring thickness in pixels, the base of the pen widths: outline mWidth+2, dark bands mWidth,
    ''' bright bands mWidth/2, ticks 0.6 and 0.3 of it. It stays 10 until the first resize.
    ''' </summary>
    Private mWidth As Integer = 10


    ''' <summary>
    ''' Set only by the license expiry handler; once set, PaintScreen draws the expired panel.
    ''' </summary>
    Private bExpired As Boolean
    ''' <summary>
    ''' Set in Load; PaintScreen returns at once while it is False.
    ''' </summary>
    Private bLoaded As Boolean

    Private Sub Gauge_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        bLoaded = True

        ' No license object is created in the designer, so no expiry event can reach the control
        ' there.
        If Me.DesignMode Then Exit Sub
        myLicense = New License()
    End Sub


    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired

        ' Only an expiry reported as DEMO, compared after trimming and upper-casing, switches the
        ' control to the expired display, and never in the designer.
        If UCase(Trim(lType)) = "DEMO" And (Not Me.DesignMode) Then
            bExpired = True
            Me.PaintScreen()
        End If

    End Sub

    Private Sub Gauge_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed

        ' In the designer myLicense stays Nothing, and the resulting exception is caught here.
        Try
            myLicense.Dispose()
        Catch

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' These scroll, layout and drag properties are hidden from the property grid; their getters
    ''' return the type's default value and their setters discard the assignment.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property AllowDrop() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ''' <summary>
    ''' This override is empty, so the base class does no scrollbar adjustment for this control.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)


    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides: these hide the base properties from callers typed as Gauge
    ''' and from the designer, but code holding a base-class reference still reaches the originals.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AutoScrollMargin() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    <System.ComponentModel.Browsable(False)> _
    Public Shadows Property AutoScrollMinSize() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property


End Class
