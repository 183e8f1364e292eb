Partial Class FineTune
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdInc As System.Windows.Forms.Button
    Friend WithEvents cmdDec As System.Windows.Forms.Button
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.cmdInc = New System.Windows.Forms.Button
        Me.cmdDec = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'cmdInc
        '
        Me.cmdInc.Location = New System.Drawing.Point(0, 0)
        Me.cmdInc.Name = "cmdInc"
        Me.cmdInc.Size = New System.Drawing.Size(60, 40)
        Me.cmdInc.TabIndex = 0
        Me.cmdInc.Text = "+"
        '
        'cmdDec
        '
        Me.cmdDec.Location = New System.Drawing.Point(64, 0)
        Me.cmdDec.Name = "cmdDec"
        Me.cmdDec.Size = New System.Drawing.Size(60, 40)
        Me.cmdDec.TabIndex = 1
        Me.cmdDec.Text = "-"
        '
        'FineTune
        '
        Me.Controls.Add(Me.cmdDec)
        Me.Controls.Add(Me.cmdInc)
        Me.Name = "FineTune"
        Me.Size = New System.Drawing.Size(124, 40)
        Me.ResumeLayout(False)

    End Sub

End Class
