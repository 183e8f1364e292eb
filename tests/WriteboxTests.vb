''' <summary>
''' Feeds key presses and Enter key-ups to a Writebox. Its KeyPress filter must let through the
''' right characters for each input type. On Enter, a value within Min..Max is accepted and shown in
''' SubmittedColor, while an out-of-range value is replaced by the last accepted one.
''' </summary>
Public Class WriteboxTests
    Private Shared Function Passes(ByVal w As Writebox, ByVal key As Char) As Boolean
        Dim e As New KeyPressEventArgs(key)
        Raise(w, "OnKeyPress", e)
        ' A key passes when the handler leaves Handled false, so the character would reach the
        ' text.
        Return Not e.Handled
    End Function

    Private Shared Sub Enter(ByVal w As Writebox, ByVal text As String)
        ' Text is set directly, bypassing the key filter, before Enter is raised.
        w.Text = text
        Raise(w, "OnKeyUp", New KeyEventArgs(Keys.Enter))
    End Sub

    <Fact>
    Sub KeyPressLetsThroughDigitsBackspaceAndOnePointInFloatType()
        Dim w As New Writebox
        Using f As Form = Show(w)
            Assert.True(Passes(w, "7"c))
            Assert.True(Passes(w, ChrW(8)))
            Assert.False(Passes(w, "a"c))
            ' By default, digits and backspace (character 8) pass, but letters and the decimal
            ' point do not.
            Assert.False(Passes(w, "."c))
            w.InputType = WriteBoxTypes.FloatType
            w.Text = "12"
            Assert.True(Passes(w, "."c))
            w.Text = "12.5"
            ' In FloatType, a point passes only while the text has none.
            Assert.False(Passes(w, "."c))
        End Using
    End Sub

    <Fact>
    Sub EnterAcceptsAValueWithinMinMaxAndOtherwiseRestoresTheLastOne()
        Dim w As New Writebox With {.Min = 10, .Max = 100, .SubmittedColor = Color.Green, .EditColor = Color.Red}
        Using f As Form = Show(w)
            Passes(w, "4"c)
            ' Any typed key turns the text to EditColor until a value is accepted.
            Assert.Equal(Color.Red, CType(w, TextBox).ForeColor)
            Enter(w, "100")
            ' 100 equals Max and is accepted, so the upper limit is inclusive.
            Assert.Equal(Color.Green, CType(w, TextBox).ForeColor)
            Passes(w, "5"c)
            Enter(w, "150")
            Assert.Equal("100", w.Text)
            ' 150 is above Max, so the text reverts to the last accepted 100 and keeps EditColor.
            Assert.Equal(Color.Red, CType(w, TextBox).ForeColor)
            Enter(w, "9")
            Assert.Equal("100", w.Text)
            Enter(w, "10")
            Assert.Equal("10", w.Text)
            ' 10 equals Min and is accepted, while 9 just below it was refused.
            Assert.Equal(Color.Green, CType(w, TextBox).ForeColor)
        End Using
    End Sub
End Class
