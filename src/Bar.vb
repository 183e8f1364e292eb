''' <summary>
''' Draws a vertical level bar as a Windows Forms control, filling upward from the bottom edge in
''' proportion to Value between Min and Max, in one of the three BarStyles declared here. Each
''' appearance setter stores its field and calls PaintBackground at once. The Paint handler calls
''' the same routine, which renders into an off-screen bitmap and copies it to the control. Nothing
''' draws until Load sets bLoaded, and Load and Resize record the size the geometry uses. At run
''' time, a DEMO expiry from the License object swaps the bar for a black banner.
''' </summary>
Public Enum BarStyles
    Solid = 1
    Darkened = 2
    LED = 3
End Enum

Public Class Bar

    ''' <summary>
    ''' Created only at run time in Load, so it stays Nothing in the designer; its LicenseExpired
    ''' event drives the expired banner.
    ''' </summary>
    Private WithEvents myLicense As License
    ''' <summary>
    ''' Current reading; the default of 50 sits halfway in the default range of 0 to 100.
    ''' </summary>
    Private iVal As Double = 50
    Private mMax As Double = 100
    Private mMin As Double = 0
    ''' <summary>
    ''' Cached control size, zero until Load or Resize fills it in; the bar geometry uses these,
    ''' while the bitmap uses Width and Height directly.
    ''' </summary>
    Private myHeight As Integer
    Private myWidth As Integer
    Private mStopColor As Color = Color.Red
    Private mStartColor As Color = Color.Yellow
    ''' <summary>
    ''' These are recomputed from mStopColor and mStartColor on every paint, so their initial values
    ''' are overwritten.
    ''' </summary>
    Private dStopColor As Color = Color.Red
    Private dStartColor As Color = Color.DarkGoldenrod
    ''' <summary>
    ''' Number of segments in LED style; drawing divides the height by it.
    ''' </summary>
    Private mLEDBars As Integer = 10
    ''' <summary>
    ''' Set by a DEMO expiry and never cleared; it switches PaintBackground to the banner.
    ''' </summary>
    Private bExpired As Boolean
    Private mStyle As BarStyles = BarStyles.Solid
    ''' <summary>
    ''' Stays False until Load, so setter calls made while the designer initialises the control draw
    ''' nothing.
    ''' </summary>
    Private bLoaded As Boolean


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        Me.SuspendLayout()
        InitializeComponent()
        ' SupportsTransparentBackColor lets BackColor be transparent, and UserPaint leaves all
        ' drawing to Paint; DoubleBuffer avoids flicker, and ResizeRedraw forces a full Paint
        ' after each resize.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.ResumeLayout(False)
        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Like every appearance setter below, storing the value repaints immediately; no bounds are
    ''' checked here.
    ''' </summary>
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DescriptionAttribute("The number of Bars for the LED Style"), _
    System.ComponentModel.Browsable(True)> Public Property LEDBars() As Integer
        Get
            Return mLEDBars
        End Get
        Set(ByVal Value As Integer)
            mLEDBars = Value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.DescriptionAttribute("The style of the Bar"), _
   System.ComponentModel.Browsable(True)> Public Property Style() As BarStyles
        Get
            Return mStyle
        End Get
        Set(ByVal Value As BarStyles)
            mStyle = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DescriptionAttribute("Start color for a gradient bar"), _
    System.ComponentModel.Browsable(True)> Public Property StartColor() As Color
        Get
            Return mStartColor
        End Get
        Set(ByVal Value As Color)
            mStartColor = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
  System.ComponentModel.DescriptionAttribute("Ending color for a gradient bar"), _
  System.ComponentModel.Browsable(True)> Public Property StopColor() As Color
        Get
            Return mStopColor
        End Get
        Set(ByVal Value As Color)
            mStopColor = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DescriptionAttribute("Minimum value"), _
    System.ComponentModel.Browsable(True)> Public Property Min() As Double
        Get
            Return mMin
        End Get
        Set(ByVal Value As Double)
            ' Changing Min or Max leaves iVal untouched, even if it now lies outside the new
            ' range.
            mMin = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
System.ComponentModel.DescriptionAttribute("Maximum value"), _
System.ComponentModel.Browsable(True)> Public Property Max() As Double
        Get
            Return mMax
        End Get
        Set(ByVal Value As Double)
            mMax = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance"), _
 System.ComponentModel.DescriptionAttribute("Actual value"), _
 System.ComponentModel.Browsable(True)> Public Property Value() As Double
        Get
            Try
                Return iVal
            Catch

            End Try
        End Get
        Set(ByVal Value As Double)
            Try
                ' Values outside Min to Max inclusive are dropped silently, keeping the old
                ' reading and skipping the repaint; with Max 100, setting 120 changes nothing.
                If Value >= mMin And Value <= mMax Then
                    iVal = Value
                    PaintBackground()
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Also called from every property setter, so changes show at once without waiting for a Paint.
    ''' Paint passes its own Graphics, the buffer that reaches the screen.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        Dim bm As Bitmap
        Dim bmGr As Graphics
        Dim screenGraphics As Graphics
        Dim aPen As Pen
        Dim aRect As Rectangle

        Dim darkBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim brightBrush As System.Drawing.Drawing2D.LinearGradientBrush
        Dim solidBrush As SolidBrush

        Dim blackBrush As SolidBrush
        Dim redBrush As SolidBrush

        Dim useHeight As Integer
        Dim segmentHeight As Double
        Dim c As Integer
        Dim y As Integer
        Dim area As Rectangle

        ' Setters called before Load return here without drawing.
        If Not bLoaded Then Exit Sub

        Try

            ' All drawing goes to this bitmap first, then one DrawImage copies it, so the control
            ' never shows a half-drawn frame.
            bm = New Bitmap(Me.Width, Me.Height)
            bmGr = Graphics.FromImage(bm)
            ' A Paint call supplies its own Graphics; otherwise a temporary one is made for the
            ' control and disposed in Finally.
            screenGraphics = If(pg, Me.CreateGraphics())

            If bExpired = False Then
                ' Darkened colours halve each channel, so Yellow (255,255,0) becomes about
                ' (128,128,0).
                dStopColor = Color.FromArgb(mStopColor.R * 0.5, mStopColor.G * 0.5, mStopColor.B * 0.5)
                dStartColor = Color.FromArgb(mStartColor.R * 0.5, mStartColor.G * 0.5, mStartColor.B * 0.5)

                ' The transform centres, rotates half a turn, then shifts by half the height. A
                ' point (x, y) therefore lands at (Width/2 - x, Height - y), so rectangles drawn
                ' from y = 0 grow upward from the bottom edge while x spans -Width/2 to Width/2.
                bmGr.TranslateTransform(myWidth / 2, myHeight / 2)
                bmGr.RotateTransform(180)
                area = New Rectangle(-myWidth / 2, -myHeight / 2, myWidth, myHeight)

                bmGr.TranslateTransform(0, -myHeight / 2)
                ' The fill height is the share of the range times the height. With Min 0, Max 100,
                ' Value 50 and Height 200 it is 100, so the lower half fills. A range of zero or
                ' less gives an empty bar instead of dividing by zero.
                If mMax - mMin > 0 Then
                    useHeight = ((iVal - mMin) / (mMax - mMin)) * myHeight
                Else
                    useHeight = 0
                End If

                ' Both gradients run at 1 degree, almost horizontally, across a band a quarter of
                ' the width plus 4 pixels wide; the dark one uses the halved colours.
                darkBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New RectangleF(0, 0, (myWidth / 4 + 4), myHeight), dStartColor, dStopColor, 1)
                brightBrush = New System.Drawing.Drawing2D.LinearGradientBrush(New RectangleF(0, 0, (myWidth / 4 + 4), myHeight), mStartColor, mStopColor, 1)
                solidBrush = New SolidBrush(Me.BackColor)

                ' The background depends on the style: Solid uses BackColor, while Darkened and
                ' LED use the dark gradient over the full size.
                If mStyle = BarStyles.Darkened Then
                    bmGr.FillRectangle(darkBrush, New RectangleF(-Me.Width / 2, 0, myWidth, myHeight))
                ElseIf mStyle = BarStyles.Solid Then
                    bmGr.FillRectangle(solidBrush, New RectangleF(-Me.Width / 2, 0, myWidth, myHeight))
                ElseIf mStyle = BarStyles.LED Then
                    bmGr.FillRectangle(darkBrush, New RectangleF(-Me.Width / 2, 0, myWidth, myHeight))
                End If

                ' Height of one LED segment, for example 200 / 10 = 20.
                segmentHeight = myHeight / mLEDBars

                If mStyle = BarStyles.LED Then
                    ' Rounds the lit height down to whole segments: the first c whose
                    ' segmentHeight*c exceeds useHeight gives y = segmentHeight*(c-1). With
                    ' segments of 20, useHeight 95 stops at c = 5 and lights 80; a full bar of 200
                    ' stops at c = 11 and lights all 200.
                    For c = 1 To mLEDBars + 1
                        If useHeight < (segmentHeight * c) Then
                            y = segmentHeight * (c - 1)
                            Exit For
                        End If
                    Next

                    bmGr.FillRectangle(brightBrush, New RectangleF(-Me.Width / 2, 0, myWidth, y))

                    ' Draws segment borders with a 2-pixel black pen over lit and unlit parts, one
                    ' rectangle starting at each segment boundary from the bottom up.
                    For c = 0 To mLEDBars
                        aRect = New Rectangle((-Me.Width / 2) + 1, (segmentHeight * c), (myWidth) - 1, (segmentHeight * (c + 1)))
                        aPen = New Pen(Color.Black, 2)
                        bmGr.DrawRectangle(aPen, aRect)
                        aPen.Dispose()
                    Next
                Else
                    ' Solid and Darkened show the exact proportional height, with no rounding to
                    ' segments.
                    bmGr.FillRectangle(brightBrush, New RectangleF(-Me.Width / 2, 0, myWidth, useHeight))
                End If
                darkBrush.Dispose()
                brightBrush.Dispose()
                solidBrush.Dispose()
            Else
                ' Expired mode ignores style and value and shows only the banner.
                blackBrush = New SolidBrush(Color.Black)
                redBrush = New SolidBrush(Color.Red)

                bmGr.FillRectangle(blackBrush, New RectangleF(0, 0, Me.Width, Me.Height))
                bmGr.DrawString("DEMO EXPIRED", Me.Font, redBrush, 0, 0)
                blackBrush.Dispose()
                redBrush.Dispose()
            End If
            bmGr.Dispose()
            ' Any failure while drawing is swallowed by the Catch below, so neither the setter nor
            ' the Paint caller sees an exception.
            screenGraphics.DrawImage(bm, 0, 0, Me.Width, Me.Height)
        Catch

        Finally
            ' The bitmap and a Graphics made here are released even after a failed draw.
            If bm IsNot Nothing Then bm.Dispose()
            ' Only a Graphics made here is disposed; the one Paint passes in belongs to the
            ' caller.
            If pg Is Nothing And screenGraphics IsNot Nothing Then screenGraphics.Dispose()
        End Try
    End Sub

    Private Sub Bar_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the cached size in step, and ResizeRedraw then triggers the Paint that uses it.
        myHeight = Me.Height
        myWidth = Me.Width
    End Sub


    Private Sub Bar_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Routes every system repaint through the same drawing code the setters use.
        PaintBackground(e.Graphics)
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Only a licence type of DEMO, ignoring case and surrounding spaces, switches to the
        ' banner, and only at run time; the flag is never reset.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    Private Sub Bar_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before the design-mode exit, so the bar still draws in the designer, where no
        ' License is created.
        bLoaded = True
        If Me.DesignMode Then Exit Sub
        myLicense = New License
        myHeight = Me.Height
        myWidth = Me.Width
    End Sub

    Private Sub Bar_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' In the designer myLicense is Nothing, and the Try swallows the exception that
            ' Dispose then throws.
            myLicense.Dispose()
        Catch ex As Exception

        End Try
    End Sub

#Region "Supressed properties"

    ''' <summary>
    ''' These overrides hide base members from the property grid; their empty bodies return the
    ''' type's default and discard any value set.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property AutoScroll() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    <System.ComponentModel.Browsable(False)> Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)

        End Set
    End Property
    ''' <summary>
    ''' Anchor always reads as None and ignores assignments.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get

        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)

        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Left empty, so the base class adjusts no scrollbars.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub

    ''' <summary>
    ''' Shadows rather than Overrides, because these base members are not overridable; the hiding
    ''' applies only through a Bar reference.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Public Shadows Property AutoScrollMargin() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property

    <System.ComponentModel.Browsable(False)> Public Shadows Property AutoScrollMinSize() As System.Drawing.Size
        Get

        End Get
        Set(ByVal Value As System.Drawing.Size)

        End Set
    End Property

#End Region

End Class
