Partial Class PipeControl
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer

    'Required by the Windows Form Designer
    'Do not modify the following procedure
    'using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.tmrUpdate.Enabled = True
        '
        'PipeControl
        '
        Me.Name = "PipeControl"
        Me.Size = New System.Drawing.Size(150, 16)

    End Sub

End Class
