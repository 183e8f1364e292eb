' Numeric entry box. KeyPress lets through digits, backspace and, for FloatType, a single decimal
' point, and turns the text to EditColor while typing. KeyUp on Enter accepts a value within
' Min..Max and shows it in SubmittedColor, or puts back the last accepted value. The license
' object is created when the handle is first made outside design mode. A "DEMO" expiry sets
' bExpired, after which PaintBackground covers the box with a black panel and red text.
Imports System.ComponentModel

Public Class Writebox : Inherits TextBox
    Private WithEvents myLicense As License
    ''' <summary>
    ''' New sets the accepted range to 0..100 by default.
    ''' </summary>
    Private mMax As Double, mMin As Double
    ''' <summary>
    ''' sColor is shown after an accepted Enter; eColor is shown while the user is typing.
    ''' </summary>
    Dim sColor As System.Drawing.Color
    Dim eColor As System.Drawing.Color
    Dim myInput As WriteBoxTypes
    Dim bExpired As Boolean
    Public Sub New()
        mMax = 100
        mMin = 0
        sColor = System.Drawing.Color.Black

        eColor = System.Drawing.Color.Red
        ' Required for designer
        InitializeComponent()
    End Sub

    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("")> _
    Public Property EditColor() As Color
        Get
            Return eColor
        End Get
        Set(ByVal value As Color)
            eColor = value
        End Set
    End Property

    <System.ComponentModel.BrowsableAttribute(True), _
   System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Description("")> _
    Public Property SubmittedColor() As Color
        Get
            Return sColor
        End Get
        Set(ByVal value As Color)

            sColor = value
        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("")> _
    Public Property InputType() As WriteBoxTypes
        Get
            Return myInput
        End Get
        Set(ByVal value As WriteBoxTypes)
            Try

                myInput = value
            Catch
            End Try

        End Set
    End Property
    <System.ComponentModel.BrowsableAttribute(True), _
    System.ComponentModel.Category("Appearance"), _
    System.ComponentModel.Description("")> _
    Public Property Min() As Double
        Get
            Return mMin
        End Get
        Set(ByVal Value As Double)
            mMin = Value
            ' PaintBackground returns at once unless the box is expired, so normally this only
            ' stores the value.
            PaintBackground()
        End Set

    End Property
    <System.ComponentModel.BrowsableAttribute(True), _
   System.ComponentModel.Category("Appearance"), _
   System.ComponentModel.Description("")> _
    Public Property Max() As Double
        Get
            Return mMax
        End Get
        Set(ByVal Value As Double)
            mMax = Value
            PaintBackground()
        End Set

    End Property


    Private Sub Writebox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        ' Every key press, even a rejected one, switches to EditColor. This goes through MyBase
        ' because ForeColor is shadowed by an empty property.
        MyBase.ForeColor = eColor
        ' Digits, backspace (code 8) and, for FloatType only, '.' pass through; any other
        ' character, including '-', is dropped by setting Handled.
        If (e.KeyChar >= "0"c And e.KeyChar <= "9"c) Or (e.KeyChar = "."c And myInput = WriteBoxTypes.FloatType) Or Asc(e.KeyChar.ToString) = 8 Then
            ' InStr returns 0 when no '.' is present, so a second point is refused: with "3.1"
            ' InStr gives 2 and the new '.' is dropped.
            If InStr(Me.Text, ".") = 0 And e.KeyChar = "."c Then
                e.Handled = False
            ElseIf e.KeyChar = "."c Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If

    End Sub
    Private Sub PaintBackground()
        ' Only an expired box is drawn here; otherwise the TextBox paints itself.
        If Not bExpired Then Exit Sub

        ' The empty Catch also absorbs failures such as building a bitmap at zero width or height.
        Try
            Dim bmp1 As New Bitmap(Me.Width, Me.Height)
            Dim g1Created As Graphics = Graphics.FromImage(bmp1)
            Dim g1 As Graphics = Me.CreateGraphics

            Dim b1 = New SolidBrush(Color.Black)
            Dim b2 = New SolidBrush(Color.Red)

            g1Created.FillRectangle(b1, New RectangleF(0, 0, Me.Width, Me.Height))
            g1Created.DrawString("DEMO EXPIRED", Me.Font, b2, 0, 0)
            g1Created.Dispose()

            g1.DrawImage(bmp1, 0, 0, Me.Width, Me.Height)
            g1.Dispose()
        Catch
        End Try
    End Sub

    Private Sub myLicense_LicenseExpired(ByVal lType As String) Handles myLicense.LicenseExpired
        If Me.DesignMode Then Exit Sub
        ' Trimmed and upper-cased, so " demo " also counts.
        If UCase(Trim(lType)) = "DEMO" Then
            bExpired = True
            PaintBackground()
        End If
    End Sub

    Private Sub Writebox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        ' Static keeps the last accepted value between key presses, once per instance, starting at
        ' 0.
        Static myVal As Double
        If e.KeyCode = Keys.Enter Then
            Try

                ' Val reads the leading number, so "12abc" gives 12 and empty text gives 0, which
                ' the default 0..100 range accepts. With Max 100, entering "150" puts back the
                ' last accepted value, such as "42".
                If Val(Me.Text) >= mMin And Val(Me.Text) <= mMax Then
                    MyBase.ForeColor = sColor
                    myVal = Val(Me.Text)
                Else

                    Me.Text = myVal
                End If
            Catch
                Me.Text = myVal
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Shadows hides these members only when the box is reached through a Writebox reference, where
    ''' reads return the type's default and writes are ignored; through a TextBox reference the base
    ''' members still apply.
    ''' </summary>
    <BrowsableAttribute(False)> _
    Public Shadows Property ForeColor() As Color
        Get

        End Get
        Set(ByVal value As Color)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property Lines() As String()
        Get

        End Get
        Set(ByVal value As String())

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property Multiline() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property PasswordChar() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property WordWrap() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property CharacterCasing() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property AcceptsReturn() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property AcceptsTab() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property
    <BrowsableAttribute(False)> _
    Public Shadows Property AllowDrop() As Boolean
        Get

        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    Private Sub Writebox_HandleCreated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.HandleCreated
        ' A TextBox has no Load event; this is the first point where DesignMode is known. A
        ' recreated handle keeps the License already made.
        If Me.DesignMode Or Not IsNothing(myLicense) Then Exit Sub
        myLicense = New License
    End Sub

    Private Sub Writebox_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        Try

            ' The Nothing check skips design-time instances, and the Try still absorbs any
            ' exception thrown by Dispose.
            If Not IsNothing(myLicense) Then myLicense.Dispose()

        Catch
        End Try
    End Sub

End Class
