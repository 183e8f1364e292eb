''' <summary>
''' Raises LicenseExpired with "DEMO" once a second after 30 minutes have passed since construction.
''' A one-second timer is switched off while its handler runs and restarts unless Dispose has set
''' the stop flag.
''' </summary>
Public Class License
    Dim WithEvents myTimer As New Timer()
    Public Event LicenseExpired(ByVal lType As String)
    Dim startTime As DateTime = Now
    Dim bDisposed As Boolean

    Public Sub New()
        myTimer.Interval = 1000
        myTimer.Enabled = True

    End Sub

    Public Sub Dispose()
        bDisposed = True
    End Sub
    Private Sub myTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles myTimer.Tick
        myTimer.Enabled = False
        Try
            If startTime.AddMinutes(30) < Now Then	'Expire the demo after 30 minutes of running
                RaiseEvent LicenseExpired("DEMO")
            End If

        Catch
        End Try
        If bDisposed = False Then myTimer.Enabled = True
    End Sub

End Class
