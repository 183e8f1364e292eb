''' <summary>
''' Draws a level gauge: the image in PictureBox1, tinted by TankColor, with a two-tone fill bar
''' that rises in proportion to Value between Min and Max, and lblHigh/lblLow shown when Value
''' reaches High or Low. All drawing goes through PaintBackground, which copies the tinted picture
''' and then calls DrawGraph to overlay the bar and, when DisplayMinMax is set, the Max and Min
''' captions. Paint hands in its own Graphics, while property setters, Resize and FontChanged draw
''' at once through CreateGraphics. Nothing is drawn until Load has stored the size and set bLoaded.
''' Once the license object raises a DEMO expiry outside design mode, each later draw shows a black
''' panel with a red notice instead.
''' </summary>
Public Class Tank
    Inherits System.Windows.Forms.UserControl
    ''' <summary>
    ''' Ends of the bar's horizontal gradients: the wide bar runs from ContentColor1 to
    ''' ContentColor2, and the narrow strip runs the other way.
    ''' </summary>
    Private mColor1 As System.Drawing.Color = System.Drawing.Color.LightBlue
    Private mColor2 As System.Drawing.Color = System.Drawing.Color.Blue
    ''' <summary>
    ''' Fill of the backing rectangle behind the bar, which shows as the empty part of the scale.
    ''' </summary>
    Private mCCColor As System.Drawing.Color = System.Drawing.Color.Black
    ''' <summary>
    ''' Current reading, stored only by the Value setter, which rejects anything outside Min to Max.
    ''' </summary>
    Private iVal As Double
    Private mMax As Double = 100
    Private mMin As Double = 0
    Private bDisplayMinMax As Boolean
    ''' <summary>
    ''' Alarm thresholds. A reading at or above mHigh shows lblHigh, and one at or below mLow shows
    ''' lblLow; both tests are inclusive.
    ''' </summary>
    Private mHigh As Double = 90
    Private mLow As Double = 10

    ''' <summary>
    ''' Cached by Load and Resize: the full height and 90% of the width. The picture and bar
    ''' therefore use the left nine tenths, and both labels are centred on the right edge of that
    ''' area.
    ''' </summary>
    Private myHeight As Integer
    Private myWidth As Integer
    ''' <summary>
    ''' The default Gray is 128,128,128, which Translate turns into zero offsets, so the picture is
    ''' drawn untinted.
    ''' </summary>
    Private tColor As System.Drawing.Color = System.Drawing.Color.Gray

    ''' <summary>
    ''' Stays Nothing until Load runs outside design mode.
    ''' </summary>
    Private WithEvents myLicense As License
    ''' <summary>
    ''' Set only by a DEMO expiry and never cleared here, so from then on every draw takes the
    ''' expired branch.
    ''' </summary>
    Private bExpired As Boolean
    Private bLoaded As Boolean

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()


        ' With UserPaint and DoubleBuffer, Paint draws into an off-screen buffer that reaches the
        ' screen in one step. ResizeRedraw invalidates the whole control on each resize.
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.ResizeRedraw, True)

    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        ' The type string is trimmed and upper-cased before the test, so " demo " also matches. In
        ' design mode the gauge keeps drawing.
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode = True Then
            bExpired = True
            PaintBackground()
        End If
    End Sub
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.Description("")> _
<System.ComponentModel.BrowsableAttribute(True)> _
    Public Property TankColor() As System.Drawing.Color
        Get
            Return tColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            tColor = value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property High() As Double
        Get
            Return mHigh
        End Get
        Set(ByVal value As Double)
            ' Stores the threshold, then, outside design mode, re-tests both labels against the
            ' current reading, because moving a threshold can cross it. With Value 85, lowering
            ' High from 90 to 80 shows lblHigh. Any error is swallowed.
            Try
                mHigh = value
                If Not DesignMode Then

                    If iVal <= mLow Then
                        lblLow.Visible = True
                    Else
                        lblLow.Visible = False

                    End If

                    If iVal >= mHigh Then
                        lblHigh.Visible = True
                    Else
                        lblHigh.Visible = False

                    End If
                    PaintBackground()

                End If
            Catch
            End Try
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property Low() As Double
        Get
            Return mLow
        End Get
        Set(ByVal value As Double)
            ' Mirrors High: the threshold is stored, and the labels are re-tested only outside
            ' design mode.
            Try
                mLow = value
                If Not DesignMode Then
                    If iVal <= mLow Then
                        lblLow.Visible = True
                    Else
                        lblLow.Visible = False

                    End If

                    If iVal >= mHigh Then
                        lblHigh.Visible = True
                    Else
                        lblHigh.Visible = False

                    End If
                    PaintBackground()

                End If
            Catch
            End Try
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property DisplayMinMax() As Boolean
        Get
            Return bDisplayMinMax
        End Get
        Set(ByVal value As Boolean)
            bDisplayMinMax = value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property Min() As Double
        Get
            Return mMin
        End Get
        Set(ByVal value As Double)
            ' Min and Max are not checked against each other. When Max - Min is zero or negative,
            ' DrawGraph draws an empty bar.
            mMin = value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property Max() As Double
        Get
            Return mMax
        End Get
        Set(ByVal value As Double)
            mMax = value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property ContentColor1() As System.Drawing.Color
        Get
            Return mColor1
        End Get
        Set(ByVal value As System.Drawing.Color)
            mColor1 = value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
<System.ComponentModel.BrowsableAttribute(True)> _
<System.ComponentModel.Description("")> _
    Public Property ContentColor2() As System.Drawing.Color
        Get
            Return mColor2
        End Get
        Set(ByVal value As System.Drawing.Color)
            mColor2 = value
            PaintBackground()
        End Set
    End Property

    <System.ComponentModel.DescriptionAttribute(""), _
     System.ComponentModel.CategoryAttribute("Appearance"), _
     System.ComponentModel.BrowsableAttribute(True)> _
    Public Property CutOutColor() As System.Drawing.Color
        Get
            Return mCCColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            mCCColor = Value
            PaintBackground()
        End Set
    End Property
    <System.ComponentModel.Category("Appearance")> _
        <System.ComponentModel.BrowsableAttribute(True)> _
        <System.ComponentModel.Description("")> _
    Public Property Value() As Double
        Get
            Try
                Return iVal
            Catch
            End Try
        End Get
        Set(ByVal value As Double)
            Try
                ' Out-of-range input is dropped silently and the old reading kept. With Min 0 and
                ' Max 100, setting 150 changes nothing, while 0 and 100 are accepted.
                If value >= mMin And value <= mMax Then
                    iVal = value
                    If iVal <= mLow Then
                        lblLow.Visible = True
                    Else
                        lblLow.Visible = False

                    End If

                    If iVal >= mHigh Then
                        lblHigh.Visible = True
                    Else
                        lblHigh.Visible = False

                    End If
                    PaintBackground()
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Paint passes its own Graphics, the buffer that reaches the screen; setters draw through
    ''' CreateGraphics.
    ''' </summary>
    Private Sub PaintBackground(Optional ByVal pg As Graphics = Nothing)
        ' Load sets bLoaded, so property setters run during InitializeComponent draw nothing. At
        ' zero width or height no bitmap can be made.
        If Not bLoaded Or Me.Width = 0 Or Me.Height = 0 Then Exit Sub
        Dim src As Rectangle
        Dim iA As New Imaging.ImageAttributes
        Dim mBmp As Bitmap
        Dim mGDI As Graphics

        ' Both labels are sized from lblHigh's font. At size 8 each is 14 px high (14.4 rounded)
        ' and 35 px wide.
        lblHigh.Height = lblHigh.Font.Size * 1.8
        lblLow.Height = lblHigh.Font.Size * 1.8
        lblHigh.Width = lblHigh.Font.Size * 4 * 1.1
        lblLow.Width = lblHigh.Font.Size * 4 * 1.1
        lblHigh.Top = 20
        lblHigh.Left = myWidth - lblHigh.Width / 2
        ' lblHigh sits 20 px from the top and lblLow 25 px above the bottom edge.
        lblLow.Top = Me.Height - 25
        lblLow.Left = myWidth - lblLow.Width / 2

        Dim tmpImage As Image = PictureBox1.Image
        ' The picture is composed on a temporary bitmap the size of the control, then copied in a
        ' single DrawImage call.
        mBmp = New Bitmap(Me.Width, Me.Height)
        mGDI = Graphics.FromImage(mBmp)
        ' Uses Paint's Graphics when one is given. Otherwise it makes a new one that this method
        ' must dispose itself.
        Dim g As Graphics = If(pg, Me.CreateGraphics)

        If Not bExpired = True Then
            ' Translating by half the area and drawing into a rectangle that starts at minus half
            ' places the whole source image, stretched, at 0,0 to myWidth,myHeight.
            mGDI.TranslateTransform(myWidth / 2, myHeight / 2)
            src = New Rectangle(0 - myWidth / 2, 0 - (myHeight / 2), myWidth, myHeight)
            ' Each colour channel of the picture is shifted by TankColor's distance from mid-grey.
            iA.SetColorMatrix(Translate(tColor.R, tColor.G, tColor.B))
            mGDI.DrawImage(tmpImage, src, 0, 0, tmpImage.Width, tmpImage.Height, GraphicsUnit.Pixel, iA)
            mGDI.Dispose()
            g.DrawImage(mBmp, 0, 0, Me.Width, Me.Height)

            ' Only a Graphics made here is disposed. The one from Paint belongs to the caller.
            If pg Is Nothing Then g.Dispose()
            ' pg is passed on so that the bar lands on the same surface as the picture.
            DrawGraph(pg)
        Else
            ' The whole control becomes a black panel with "DEMO EXPIRED" in red at the top left;
            ' the label controls are not touched.
            mGDI = Graphics.FromImage(mBmp)
            Dim mBrush As New SolidBrush(Color.Black)
            Dim mBrushExpired As New SolidBrush(Color.Red)
            mGDI.FillRectangle(mBrush, New RectangleF(0, 0, Me.Width, Me.Height))
            mGDI.DrawString("DEMO EXPIRED", Me.Font, mBrushExpired, 0, 0)
            mGDI.Dispose()
            g.DrawImage(mBmp, 0, 0, Me.Width, Me.Height)
            mBrush.Dispose()
            mBrushExpired.Dispose()

            If pg Is Nothing Then g.Dispose()
        End If
        mBmp.Dispose()
        iA.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the fill bar over the tank picture already on screen, so it must run after the picture
    ''' is copied, on Paint's Graphics when it is given.
    ''' </summary>
    Private Sub DrawGraph(Optional ByVal pg As Graphics = Nothing)
        Dim g As Graphics = If(pg, Me.CreateGraphics)
        ' The transforms act on points in reverse order, which puts the origin at (myWidth/2,
        ' myHeight) and flips both axes. A point (0, y) lands at (myWidth/2, myHeight - y), so
        ' bars grow upward and negative x lies right of centre.
        g.TranslateTransform(myWidth / 2, myHeight / 2)
        g.RotateTransform(180)
        g.TranslateTransform(0, 0 - myHeight / 2)
        Dim mTotalH As Integer

        If mMax - mMin > 0 Then
            ' Full scale is 80% of the height. With Min 0, Max 100, Value 25 and myHeight 200, the
            ' bar is (25/100)*160 = 40 px.
            mTotalH = ((iVal - mMin) / ((mMax - mMin))) * (myHeight * 0.8)
        Else
            mTotalH = 0
        End If

        ' Each gradient rectangle is a little wider than the bar it fills, so the colour ends fall
        ' at or beyond the bar's edges.
        Dim mBr As New Drawing2D.LinearGradientBrush(New RectangleF((0 - myWidth) / 4 - 2, 0, myWidth / 4 + 4, myHeight), mColor1, mColor2, Drawing2D.LinearGradientMode.Horizontal)
        Dim mBrLight As New Drawing2D.LinearGradientBrush(New RectangleF(-2, 0, myWidth / 4 + 4, myHeight), mColor2, mColor1, Drawing2D.LinearGradientMode.Horizontal)
        Dim mBrCtrCut As New SolidBrush(mCCColor)
        Dim mBrText As New SolidBrush(Me.ForeColor)

        ' The cut-out spans from myWidth/4 right of centre to myWidth/5 left of it, over 80% of
        ' the height. The bars cover the same width up to mTotalH, so the remainder reads as
        ' empty.
        g.FillRectangle(mBrCtrCut, New RectangleF((0 - myWidth) / 4, 0, myWidth / 4 + myWidth / 5, myHeight * 0.8))
        g.FillRectangle(mBr, New RectangleF((0 - myWidth) / 4, 0, myWidth / 4, mTotalH))
        g.FillRectangle(mBrLight, New RectangleF(0, 0, myWidth / 5, mTotalH))
        ' Paint's Graphics is kept because the caller still uses it, but its transform is cleared
        ' for the upright captions.
        If pg Is Nothing Then g.Dispose() Else g.ResetTransform()
        If bDisplayMinMax Then
            ' A fresh Graphics, or Paint's with its transform reset, so the labels are drawn
            ' upright.
            If pg Is Nothing Then g = Me.CreateGraphics
            ' Max sits just above the top of the scale and Min near the bottom. Each is shifted
            ' left by one font size per character, less half a size; with font size 8 and "100", x
            ' = myWidth/4 - 20.
            g.DrawString(CStr(mMax), Me.Font, mBrText, (myWidth / 4 - (Me.Font.Size * Len(CStr(mMax)) - (Me.Font.Size / 2))), (myHeight - myHeight * 0.8) - (Me.Font.Size))
            g.DrawString(CStr(mMin), Me.Font, mBrText, (myWidth / 4 - (Me.Font.Size * Len(CStr(mMin)) - (Me.Font.Size / 2))), (myHeight) - Me.Font.Size * 1.5)
            If pg Is Nothing Then g.Dispose()
        End If
        mBr.Dispose()
        mBrLight.Dispose()
        mBrCtrCut.Dispose()
        mBrText.Dispose()

    End Sub

    ''' <summary>
    ''' Returns an identity matrix whose last row adds (c - 128)/255 to each channel. Red 255 adds
    ''' about 0.498, 0 subtracts about 0.502, and 128 leaves the channel alone. Alpha defaults to 0,
    ''' so opacity is unchanged.
    ''' </summary>
    Public Function Translate(ByVal red As Single, ByVal green As Single, ByVal blue As Single, Optional ByVal alpha As Single = 0) As Imaging.ColorMatrix
        Dim newRed As Single = (red - 128) / 255
        Dim newGreen As Single = (green - 128) / 255
        Dim newBlue As Single = (blue - 128) / 255
        Dim newAlpha As Single = alpha / 255
        Dim cmArray()() As Single = { _
         New Single() {1, 0, 0, 0, 0}, _
         New Single() {0, 1, 0, 0, 0}, _
         New Single() {0, 0, 1, 0, 0}, _
         New Single() {0, 0, 0, 1, 0}, _
         New Single() {newRed, newGreen, newBlue, newAlpha, 1}}
        Return New Imaging.ColorMatrix(cmArray)

    End Function

    Private Sub Tank_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        myHeight = Me.Height
        myWidth = Me.Width * 0.9
        ' bLoaded is set only after the size is stored, so the first draw sees valid dimensions.
        bLoaded = True
        If Me.DesignMode Then Exit Sub
        myLicense = New License
    End Sub

    ''' <summary>
    ''' If Resize fires before Load, PaintBackground returns early, but the cached size is already
    ''' current for later draws.
    ''' </summary>
    Private Sub Tank_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        myHeight = Me.Height
        myWidth = Me.Width * 0.9
        PaintBackground()
    End Sub

    Private Sub Tank_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Passing e.Graphics sends the picture and bar into the double buffer rather than straight
        ' to the screen.
        PaintBackground(e.Graphics)
    End Sub

    Private Sub Tank_FontChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.FontChanged
        ' The caption positions and the expired notice use Me.Font, so a font change redraws.
        PaintBackground()
    End Sub

    Private Sub Tank_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' In design mode myLicense is never created, so calling Dispose on Nothing throws; the
        ' empty Catch absorbs that.
        Try
            myLicense.Dispose()
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' These overrides have empty bodies. Getters return the type's default (False, zero, or None),
    ''' setters discard the value, and Browsable False hides them from the Properties window.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Overrides Property AutoScroll() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Overrides Property RightToLeft() As System.Windows.Forms.RightToLeft
        Get

        End Get
        Set(ByVal value As System.Windows.Forms.RightToLeft)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Overrides Property Anchor() As System.Windows.Forms.AnchorStyles
        Get

        End Get
        Set(ByVal value As System.Windows.Forms.AnchorStyles)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Overrides Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    ''' <summary>
    ''' The base class's scrollbar adjustment does not run, because this override does not call
    ''' MyBase.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
      Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)
    End Sub
    ''' <summary>
    ''' Declared without Overrides, this and the next property hide the base members by name. Reads
    ''' return Size.Empty and writes are dropped.
    ''' </summary>
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property AutoScrollMargin() As System.Drawing.Size
        Get

        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(False)> _
    Public Property AutoScrollMinSize() As System.Drawing.Size
        Get

        End Get
        Set(ByVal value As System.Drawing.Size)

        End Set
    End Property

End Class
