Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hosts controls on a shown form, as a program does, and reads back what reached the screen.
''' </summary>
Module Host
    Friend Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Function Show(ByVal ParamArray controls() As Control) As Form
        Dim f As New Form With {.StartPosition = FormStartPosition.Manual, .Location = New Point(0, 0), .Size = New Size(640, 480)}
        f.Controls.AddRange(controls)
        f.Show()
        Wait(300)
        Return f
    End Function

    ''' <summary>Runs the message loop for the given time, so timers and paints happen.</summary>
    Sub Wait(ByVal ms As Integer)
        Dim stopAt As Date = Now.AddMilliseconds(ms)
        Do
            Application.DoEvents()
            Thread.Sleep(10)
        Loop While Now < stopAt
    End Sub

    ''' <summary>What the control shows on screen now.</summary>
    Function Snap(ByVal c As Control) As Bitmap
        Dim bmp As New Bitmap(c.ClientSize.Width, c.ClientSize.Height)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(c.PointToScreen(Point.Empty), Point.Empty, c.ClientSize)
        End Using
        Return bmp
    End Function

    Function Pixel(ByVal c As Control, ByVal x As Integer, ByVal y As Integer) As Color
        Return Snap(c).GetPixel(x, y)
    End Function

    Function Near(ByVal a As Color, ByVal b As Color, Optional ByVal tolerance As Integer = 3) As Boolean
        Return Math.Abs(CInt(a.R) - b.R) <= tolerance AndAlso Math.Abs(CInt(a.G) - b.G) <= tolerance AndAlso Math.Abs(CInt(a.B) - b.B) <= tolerance
    End Function

    Sub AssertColor(ByVal expected As Color, ByVal actual As Color)
        Assert.True(Near(expected, actual), "expected " & expected.ToString() & ", got " & actual.ToString())
    End Sub

    ''' <summary>A designer-made part (Friend) or private field of a control.</summary>
    Function Part(ByVal o As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = o.GetType().GetProperty(name, Hidden)
        If p IsNot Nothing Then Return p.GetValue(o, Nothing)
        Return o.GetType().GetField(name, Hidden).GetValue(o)
    End Function

    ''' <summary>Raises a control's own event the way Windows Forms does, through its On... method.</summary>
    Sub Raise(ByVal c As Control, ByVal method As String, ByVal e As EventArgs)
        GetType(Control).GetMethod(method, Hidden).Invoke(c, New Object() {e})
    End Sub

    ''' <summary>
    ''' Pixels in the region where the screen's ink (text colour) and the text drawn at (x, y) in the
    ''' control's font disagree: the fewer, the better the text matches what is shown.
    ''' </summary>
    Function TextMisses(ByVal shot As Bitmap, ByVal region As Rectangle, ByVal text As String, ByVal font As Font, ByVal x As Single, ByVal y As Single, ByVal ink As Color) As Integer
        Dim mask As New Bitmap(shot.Width, shot.Height)
        Using g As Graphics = Graphics.FromImage(mask)
            g.DrawString(text, font, Brushes.Black, x, y)
        End Using
        Dim misses As Integer
        For i As Integer = Math.Max(region.Left, 0) To Math.Min(region.Right, shot.Width) - 1
            For j As Integer = Math.Max(region.Top, 0) To Math.Min(region.Bottom, shot.Height) - 1
                If (mask.GetPixel(i, j).A > 128) <> Near(shot.GetPixel(i, j), ink, 60) Then misses += 1
            Next
        Next
        Return misses
    End Function
End Module
