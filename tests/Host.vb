Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Hosts controls on a shown form, as a program does, and reads back what reached the screen.
''' </summary>
Module Host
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

    Function Pixel(ByVal c As Control, ByVal x As Integer, ByVal y As Integer) As Color
        Dim bmp As New Bitmap(1, 1)
        Using g As Graphics = Graphics.FromImage(bmp)
            g.CopyFromScreen(c.PointToScreen(New Point(x, y)), Point.Empty, New Size(1, 1))
        End Using
        Return bmp.GetPixel(0, 0)
    End Function

    Sub AssertColor(ByVal expected As Color, ByVal actual As Color)
        Assert.True(Math.Abs(CInt(expected.R) - actual.R) <= 2 AndAlso Math.Abs(CInt(expected.G) - actual.G) <= 2 AndAlso Math.Abs(CInt(expected.B) - actual.B) <= 2, "expected " & expected.ToString() & ", got " & actual.ToString())
    End Sub
End Module
