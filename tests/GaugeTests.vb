Public Class GaugeTests
    <Fact>
    Sub ValueOutsideMinMaxIsIgnored()
        Dim g As New Gauge
        Using f As Form = Show(g)
            g.Value = 40
            g.Value = 101
            g.Value = -1
            Assert.Equal(40.0, g.Value)
        End Using
    End Sub
End Class
