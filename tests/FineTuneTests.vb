''' <summary>
''' With Maximum 10, plus steps of 3 from 0 give 3, 6, 9, and the fourth press, to 12, is refused.
''' Minus steps of 4 give 5, then 1, and stop short of −3. ValueChanged must report exactly those
''' five values.
''' </summary>
Public Class FineTuneTests
    <Fact>
    Sub ButtonsStepValueOnlyWithinMinimumMaximum()
        Dim t As New FineTune With {.Maximum = 10.0, .IncrementAmount = 3, .DecrementAmount = 4}
        Dim seen As New List(Of Double)
        AddHandler t.ValueChanged, Sub(v As Double) seen.Add(v)
        Using f As Form = Show(t)
            Dim plus As Button = t.Controls.OfType(Of Button)().Single(Function(b) b.Text = t.IncrementText)
            Dim minus As Button = t.Controls.OfType(Of Button)().Single(Function(b) b.Text = t.DecrementText)
            For i As Integer = 1 To 4
                plus.PerformClick()
            Next
            Assert.Equal(9.0, t.Value)
            For i As Integer = 1 To 3
                minus.PerformClick()
            Next
            Assert.Equal(1.0, t.Value)
            t.Value = 1
            Assert.Equal(New Double() {3, 6, 9, 5, 1}, seen)
        End Using
    End Sub
End Class
