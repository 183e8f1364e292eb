''' <summary>
''' A vertical slider control that maps a Double between Min and Max onto the vertical position of a
''' thumb, and maps the pointer's position back to a value. Clicks, and mouse moves while the button
''' is held, turn the pointer's Y into a value through the Value setter. That setter clamps the
''' value, stores it in iVal, places the thumb and raises ValueChanged. All drawing goes through
''' PaintBackground, which renders the scale, labels, tick bars and thumb into an off-screen bitmap
''' and does nothing until Load has set bLoaded. A License object created at run time can switch the
''' control into an expired state that draws only a black panel with a red notice.
''' </summary>
Public Class Slider

    ''' <summary>
    ''' Created only at run time in Slider_Load, so it stays Nothing in the designer; WithEvents
    ''' lets myLicense_LicenseExpired receive its LicenseExpired event.
    ''' </summary>
    Private WithEvents myLicense As License
    Public Event ValueChanged(ByVal Value As Double)
    ''' <summary>
    ''' The last pointer position, recorded on every MouseMove; Slider_Click reads Y from here
    ''' because a Click carries no coordinates.
    ''' </summary>
    Private X As Integer, Y As Integer
    ''' <summary>
    ''' True from MouseDown until MouseUp or MouseLeave; only while it is set do mouse moves change
    ''' the value.
    ''' </summary>
    Private bDown As Boolean

    ''' <summary>
    ''' The unrounded value; the Value getter rounds it to mSD decimal places, but ValueChanged
    ''' reports it as stored.
    ''' </summary>
    Private iVal As Double
    Private mMax As Double = 100
    Private mMin As Double = 0
    ''' <summary>
    ''' Thumb height in pixels, also used as the top and bottom margin, so the thumb's top edge
    ''' travels between SliderHeight and Height − 2×SliderHeight.
    ''' </summary>
    Private mSliderHeight As Integer = 10

    ''' <summary>
    ''' Decimal places used both for the scale labels and for rounding the Value getter.
    ''' </summary>
    Private mSD As Integer = 1
    Private mSliderColor As Color = Color.Lime

    Private myWidth As Integer, myHeight As Integer

    ''' <summary>
    ''' Count of evenly spaced scale labels, running from Max at the top down to Min at the bottom.
    ''' </summary>
    Private mNumbers As Integer = 5
    Private mBars As Integer = 20

    'Slider
    Private mX As Integer
    ''' <summary>
    ''' The thumb's top edge, kept consistent with iVal by the Value setter and by PaintBackground.
    ''' </summary>
    Private mY As Integer
    ''' <summary>
    ''' Thumb width; Slider_Resize sets it, and the thumb's left edge mX, from the control's width.
    ''' </summary>
    Private mW As Integer

    Private bExpired, bLoaded As Boolean

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property Numbers() As Integer
        Get
            Numbers = mNumbers
        End Get

        Set(ByVal Value As Integer)
            ' Each Appearance setter repaints at once; before Load, PaintBackground returns
            ' without drawing.
            mNumbers = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property Bars() As Integer
        Get
            Bars = mBars
        End Get

        Set(ByVal Value As Integer)
            mBars = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property SliderColor() As System.Drawing.Color
        Get
            SliderColor = mSliderColor
        End Get

        Set(ByVal Value As System.Drawing.Color)
            mSliderColor = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property SliderHeight() As Integer
        Get
            SliderHeight = mSliderHeight
        End Get

        Set(ByVal Value As Integer)
            mSliderHeight = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property DecimalPlaces() As Integer
        Get
            DecimalPlaces = mSD
        End Get

        Set(ByVal Value As Integer)
            mSD = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property Min() As Double
        Get
            Min = mMin
        End Get

        Set(ByVal Value As Double)
            mMin = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property Max() As Double
        Get
            Max = mMax
        End Get

        Set(ByVal Value As Double)
            mMax = Value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.Browsable(True), System.ComponentModel.Category("Appearance"), System.ComponentModel.Description("")> _
    Public Property Value() As Double
        Get
            Try
                ' Rounds by formatting with a fixed number of decimals and parsing back, e.g. iVal
                ' 42.367 with mSD 1 gives "42.4" and then 42.4; if that fails the result keeps its
                ' default of 0.
                Value = CDbl(SigDigits(iVal, mSD))
            Catch
            End Try

            ' Clamped again because rounding can step past a bound, e.g. Max 10.06 with one
            ' decimal rounds to 10.1, which is cut back to 10.06.
            If Value > mMax Then
                Value = mMax
            ElseIf Value < mMin Then
                Value = mMin
            End If
        End Get

        Set(ByVal Value As Double)
            Try
                If Value > mMax Then Value = mMax
                If Value < mMin Then Value = mMin

                iVal = Value

                'slider
                mY = Me.Height - (mSliderHeight * 2) - ((iVal - mMin) / (mMax - mMin)) * (Me.Height - (mSliderHeight * 3))

                PaintBackground()
                RaiseEvent ValueChanged(iVal)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        ' With ResizeRedraw, a resize raises Paint, which redraws the scale at the new size.
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
    End Sub

    Private Sub Slider_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Click
        If Y > mSliderHeight And Y < Me.Height - mSliderHeight * 2 Then
            mY = Y
            Dim trackLength As Double
            trackLength = Me.Height - (mSliderHeight * 3)
            ' Value = Min + (Max − Min) × (1 − (mY − SliderHeight) / trackLength); with Height 130
            ' and SliderHeight 10, Y 60 gives (60 − 10) / 100 = 0.5, the midpoint. Because the
            ' setter recomputes mY by the reverse formula, the thumb's top edge lands back on Y.
            Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
        ElseIf Y < mSliderHeight Then
            mY = mSliderHeight
            Dim trackLength As Double
            trackLength = Me.Height - (mSliderHeight * 3)
            Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
        ElseIf Y > Me.Height - mSliderHeight * 2 Then
            mY = Me.Height - mSliderHeight * 2
            Dim trackLength As Double
            trackLength = Me.Height - (mSliderHeight * 3)
            Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
        End If
        PaintBackground()
    End Sub

    Private Sub Slider_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        bDown = True
    End Sub

    Private Sub Slider_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove
        X = e.X : Y = e.Y

        If bDown = True Then

            If Y > mSliderHeight And Y < Me.Height - mSliderHeight * 2 Then
                mY = Y
                Dim trackLength As Double
                trackLength = Me.Height - (mSliderHeight * 3)
                Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
            ElseIf Y < mSliderHeight Then
                mY = mSliderHeight
                Dim trackLength As Double
                trackLength = Me.Height - (mSliderHeight * 3)
                Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
            ElseIf Y > Me.Height - mSliderHeight * 2 Then
                mY = Me.Height - mSliderHeight * 2
                Dim trackLength As Double
                trackLength = Me.Height - (mSliderHeight * 3)
                Value = mMax - mMin - ((mMax - mMin) * ((mY - mSliderHeight) / trackLength)) + mMin
            End If
        End If
        ' Repaints on every move, even when no button is down.
        PaintBackground()
    End Sub

    Private Sub Slider_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseUp
        bDown = False
    End Sub

    Private Sub Slider_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave
        bDown = False
    End Sub

    Private Sub Slider_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Gives mX and mW a thumb that spans the left half of the control with a 2-pixel inset on
        ' each side.
        myWidth = Me.Width / 2
        myHeight = myWidth

        mW = myWidth - 4
        mX = 2
    End Sub

    Private Function SigDigits(ByVal inVal As Double, ByVal i As Integer) As String
        ' A fixed-point format string such as "F2", so the text always shows i decimals in the
        ' current culture.
        SigDigits = inVal.ToString("F" & i)
    End Function

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; the other callers draw
    ''' through CreateGraphics.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        ' Property setters can run during initialisation, before the control is loaded; this guard
        ' keeps them from drawing then.
        If Not bLoaded Then Exit Sub
        ' Everything is drawn to this bitmap first and copied to the target in a single DrawImage,
        ' so the partial drawing is never seen.
        Dim b As New Bitmap(Me.Width, Me.Height)
        Dim g As Graphics = Graphics.FromImage(b)
        myWidth = Me.Width / 2
        myHeight = Me.Height

        Dim ge As Graphics = If(pg, Me.CreateGraphics)
        Dim iVStep As Double, bText As SolidBrush, bLine As Pen, i As Integer

        Dim bSlider As SolidBrush, rectSlider As Rectangle

        'Alternative to licensing.dll
        If bExpired = False Then
            bText = New SolidBrush(Me.ForeColor)
            g.Clear(Me.BackColor)

            'Background & Line
            g.FillRectangle(bText, New RectangleF(myWidth / 4, mSliderHeight, myWidth - ((myWidth / 4) * 2), Me.Height - (mSliderHeight * 2)))

            iVStep = (mMax - mMin) / (mNumbers - 1)
            For i = 0 To mNumbers - 1
                ' Labels sit just right of the left half, spaced evenly from SliderHeight down to
                ' Height − SliderHeight − font size and raised by half the font size; Min 0, Max
                ' 100 and Numbers 5 give 100, 75, 50, 25, 0.
                g.DrawString(SigDigits(mMax - (iVStep * i), mSD), Me.Font, bText, myWidth, ((mSliderHeight + (((myHeight - (mSliderHeight * 2) - Me.Font.Size) / (mNumbers - 1)) * i) - (Me.Font.Size / 2))))
            Next

            bLine = New Pen(Color.Black)
            ' mBars short tick marks, each 5 pixels wide at the right edge of the left half, are
            ' spaced (Height − 2×SliderHeight) / mBars apart and offset by half the thumb height.
            iVStep = (Me.Height - (mSliderHeight * 2)) / mBars
            For i = 1 To mBars
                g.DrawLine(bLine, myWidth - 5, CSng((iVStep * i) + (mSliderHeight / 2)), myWidth, CSng((iVStep * i) + (mSliderHeight / 2)))
            Next i

            ' The thumb's top edge follows the value, as in the Value setter, so it also moves
            ' when Min, Max, SliderHeight or the height change.
            If mMax <> mMin Then mY = Me.Height - (mSliderHeight * 2) - ((iVal - mMin) / (mMax - mMin)) * (Me.Height - (mSliderHeight * 3))
            rectSlider = New Rectangle(mX, mY, mW, mSliderHeight)
            bSlider = New SolidBrush(mSliderColor)
            g.FillRectangle(bSlider, rectSlider)
            g.DrawRectangle(bLine, rectSlider)
            bText.Dispose()
            bLine.Dispose()
            bSlider.Dispose()

        Else
            Dim bBlack As New SolidBrush(Color.Black), bRed As New SolidBrush(Color.Red)

            g.FillRectangle(bBlack, New RectangleF(0, 0, Me.Width, Me.Height))
            g.DrawString("DEMO EXPIRED", Me.Font, bRed, 0, 0)
            bBlack.Dispose()
            bRed.Dispose()
        End If

        g.Dispose()
        ge.DrawImage(b, 0, 0, Me.Width, Me.Height)
        ' Only a Graphics that this method created through CreateGraphics is disposed; one passed
        ' in by Paint belongs to the caller.
        If pg Is Nothing Then ge.Dispose()
        b.Dispose()
    End Sub

    Private Sub Slider_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        PaintBackground(e.Graphics)
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' Only a "DEMO" licence type triggers the expired state, matched regardless of case and
        ' surrounding spaces, and never while the control is in the designer.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    Private Sub Slider_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before the design-mode check, so the control also paints in the designer.
        bLoaded = True

        If Me.DesignMode = True Then Exit Sub
        myLicense = New License()
    End Sub

#Region "Unwanted inherited properties"

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property AutoScroll() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.RightToLeft)
        End Set
    End Property

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get
        End Get
        Set(ByVal Value As System.Windows.Forms.AnchorStyles)
        End Set
    End Property

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Overrides Property AllowDrop() As Boolean
        Get
        End Get
        Set(ByVal Value As Boolean)
        End Set
    End Property

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Property AutoScrollMargin() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

    ' Overloading so it won't display a nasty warning.
    ' Has no other use.
    <System.ComponentModel.Browsable(False)> _
    Public Property AutoScrollMinSize() As System.Drawing.Size
        Get
        End Get
        Set(ByVal Value As System.Drawing.Size)
        End Set
    End Property

#End Region

    Private Sub Slider_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed
        Try
            ' In the designer, or if Load never ran, myLicense is Nothing and this call throws;
            ' the Catch absorbs that.
            myLicense.Dispose()
        Catch ex As Exception

        End Try
    End Sub
End Class
