' Steps a Double value up or down with two child buttons, cmdInc and cmdDec. Each click moves it
' by IncrementAmount or DecrementAmount, but only when the result stays within Minimum and
' Maximum. The Value setter stores the number and raises ValueChanged whenever it differs from the
' old one, so listeners hear each accepted step. Colour and caption properties pass straight to
' the buttons, and Resize splits the control's width between them. At run time Load creates a
' License, and a DEMO expiry hides both buttons and paints a black banner once.
Option Strict Off
Option Explicit On

Public Class FineTune

	Public Sub New()
        MyBase.New()

		'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Allows a transparent BackColor behind the two buttons.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Private bExpired As Boolean
    ''' <summary>
    ''' Created only at run time in Load; its expiry event hides the buttons and paints the banner.
    ''' </summary>
    Private WithEvents myLicense As License
    ''' <summary>
    ''' Range and step sizes default to 0 to 100 in steps of 1, starting at 0.
    ''' </summary>
    Private myMin As Double = 0
    Private myMax As Double = 100
    Private myInc As Double = 1
    Private myDec As Double = 1
    Private myVal As Double = 0

    ''' <summary>
    ''' Colour properties are mirrored here and also set directly on the buttons.
    ''' </summary>
    Private myIncBackColor As Color
    Private myIncForeColor As Color
    Private myDecBackColor As Color
    Private myDecForeColor As Color

    ''' <summary>
    ''' False until Load, so PaintBackground draws nothing before then.
    ''' </summary>
    Private bLoaded As Boolean
    <System.ComponentModel.Category("Appearance"), _
 System.ComponentModel.DescriptionAttribute(""), _
       System.ComponentModel.Browsable(True)> Public Property DecrementBackcolor() As Color
        Get
            Return myDecBackColor
        End Get
        Set(ByVal Value As Color)
            myDecBackColor = Value
            cmdDec.BackColor = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
System.ComponentModel.DescriptionAttribute(""), _
    System.ComponentModel.Browsable(True)> Public Property DecrementForecolor() As Color
        Get
            Return myDecForeColor
        End Get
        Set(ByVal Value As Color)
            myDecForeColor = Value
            cmdDec.ForeColor = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Browsable(True), _
    System.ComponentModel.DescriptionAttribute("")> Public Property IncrementBackcolor() As Color

        Get
            Return myIncBackColor
        End Get
        Set(ByVal Value As Color)
            myIncBackColor = Value
            cmdInc.BackColor = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.DescriptionAttribute(""), _
   System.ComponentModel.Browsable(True)> Public Property IncrementForecolor() As Color
        Get
            Return myIncForeColor
        End Get
        Set(ByVal Value As Color)
            myIncForeColor = Value
            cmdInc.ForeColor = Value
        End Set
    End Property

    Private Sub cmdInc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdInc.Click

        ' A step is taken only if the result stays within Minimum to Maximum. Both ends are
        ' checked, so a negative amount is bounded too. With Value 99.5, step 1 and Maximum 100,
        ' the click does nothing rather than clamping to 100.
        If Value + myInc <= myMax And Value + myInc >= myMin Then
            Me.Value = Me.Value + myInc
        End If
    End Sub

    Private Sub cmdDec_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdDec.Click
        ' The same rule applies downward: with Value 0.5, step 1 and Minimum 0, the click is
        ' ignored.
        If Me.Value - myDec <= myMax And Me.Value - myDec >= myMin Then
            Me.Value = Me.Value - myDec
        End If
    End Sub

    Private Sub FineTune_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Splits the width into two halves with a 4-pixel gap. At width 100 the increment button
        ' is 48 wide, and the decrement button starts at 52, also 48 wide; odd widths are rounded
        ' to whole pixels.
        Me.cmdInc.Width = Me.Width / 2 - 2
        Me.cmdInc.Height = Me.Height
        Me.cmdDec.Left = Me.Width / 2 + 2
        Me.cmdDec.Width = Me.Width / 2 - 2
        Me.cmdDec.Height = Me.Height
    End Sub

    Private Sub PaintBackground()
        Dim bm As Bitmap
        Dim bmGr As Graphics
        Dim bmGrImg As Graphics

        Dim blackBrush As SolidBrush
        Dim redBrush As SolidBrush

        If Not bLoaded Then Exit Sub

        ' Called only from the expiry handler, not from Paint. It draws the banner into a bitmap
        ' and copies it in one call onto a Graphics made for the control.
        bm = New Bitmap(Me.Width, Me.Height)
        bmGr = Graphics.FromImage(bm)
        bmGrImg = Me.CreateGraphics()

        blackBrush = New SolidBrush(Color.Black)
        redBrush = New SolidBrush(Color.Red)

        bmGr.FillRectangle(blackBrush, New RectangleF(0, 0, Me.Width, Me.Height))
        bmGr.DrawString("DEMO EXPIRED", Me.Font, redBrush, 0, 0)
        bmGr.Dispose()
        bmGrImg.DrawImage(bm, 0, 0, Me.Width, Me.Height)
        bmGrImg.Dispose()

    End Sub
    ''' <summary>
    ''' Only a "DEMO" licence type, ignoring case and surrounding spaces, and only at run time,
    ''' disables the control. Hiding the buttons stops any further stepping; the banner is painted
    ''' after, so it is not hidden behind them.
    ''' </summary>
    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        If UCase(Trim(lType)) = "DEMO" And Not Me.DesignMode Then
            bExpired = True
            cmdInc.Visible = False
            cmdDec.Visible = False
            PaintBackground()
        End If
    End Sub
    <System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Browsable(True), _
    System.ComponentModel.DescriptionAttribute("")> Public Property Maximum() As Double
        Get
            Return myMax
        End Get
        Set(ByVal Value As Double)
            ' Changing Maximum or Minimum leaves the current Value as is, even when it falls
            ' outside the new range.
            myMax = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.DescriptionAttribute(""), _
   System.ComponentModel.Browsable(True)> Public Property Minimum()
        Get
            Return myMin
        End Get
        Set(ByVal Value)
            ' Minimum is declared without a type, so it reads and writes an Object, and Option
            ' Strict Off lets the Double field take it.
            myMin = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DescriptionAttribute(""), _
    System.ComponentModel.Browsable(True)> Public Property DecrementText() As String
        Get
            Return cmdDec.Text
        End Get
        Set(ByVal Value As String)
            ' Captions live on the buttons themselves, with no field of their own.
            cmdDec.Text = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
  System.ComponentModel.DescriptionAttribute(""), _
  System.ComponentModel.Browsable(True)> Public Property IncrementText() As String
        Get
            Return cmdInc.Text
        End Get
        Set(ByVal Value As String)
            cmdInc.Text = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.DescriptionAttribute(""), _
    System.ComponentModel.Browsable(True)> Public Property DecrementAmount() As Double
        Get
            Return myDec
        End Get
        Set(ByVal Value As Double)
            myDec = Value
        End Set
    End Property
    <System.ComponentModel.Category("Appearance"), _
  System.ComponentModel.DescriptionAttribute(""), _
  System.ComponentModel.Browsable(True)> Public Property IncrementAmount() As Double
        Get
            Return myInc
        End Get
        Set(ByVal Value As Double)
            ' Amounts are not validated; a step of zero makes a click assign the same value, which
            ' raises no event.
            myInc = Value
        End Set
    End Property

    ''' <summary>
    ''' Raised by the Value setter with the new value, once per actual change.
    ''' </summary>
    Public Event ValueChanged(ByVal Value As Double)
    <System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.DescriptionAttribute(""), _
   System.ComponentModel.Browsable(True)> Public Property Value() As Double
        Get
            Try
                Return myVal
            Catch

            End Try
        End Get
        Set(ByVal Value As Double)
            Try
                ' Skipping equal values means a no-op assignment raises no ValueChanged. The
                ' setter does no range check, so code that sets Value directly can go past Minimum
                ' or Maximum; only the buttons enforce the range.
                If myVal <> Value Then
                    myVal = Value
                    'raiseevent for the change
                    RaiseEvent ValueChanged(myVal)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    Private Sub FineTune_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Set before the design-mode exit; the License is created only at run time, so the
        ' designer never sees an expiry.
        bLoaded = True
        If Me.DesignMode Then Exit Sub
        myLicense = New License
    End Sub

    Private Sub FineTune_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try
            ' myLicense is Nothing in the designer, and the Try swallows the exception Dispose
            ' then throws.
            myLicense.Dispose()
        Catch ex As Exception

        End Try
    End Sub

#Region "Supressed properties"

    ''' <summary>
    ''' Hidden from the property grid; the empty bodies return the type's default and discard
    ''' assignments.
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
    ''' Empty, so the base class adjusts no scrollbars.
    ''' </summary>
    <System.ComponentModel.Browsable(False)> Protected Overrides Sub AdjustFormScrollbars(ByVal displayScrollbars As Boolean)

    End Sub

    ''' <summary>
    ''' Shadows hides this non-overridable member only when it is reached through a FineTune
    ''' reference.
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
