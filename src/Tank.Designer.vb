<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Tank
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents lblHigh As System.Windows.Forms.Label
    Friend WithEvents lblLow As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Tank))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblHigh = New System.Windows.Forms.Label()
        Me.lblLow = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(12, 20)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(68, 92)
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'lblHigh
        '
        Me.lblHigh.BackColor = System.Drawing.Color.Red
        Me.lblHigh.Location = New System.Drawing.Point(108, 16)
        Me.lblHigh.Name = "lblHigh"
        Me.lblHigh.Size = New System.Drawing.Size(32, 12)
        Me.lblHigh.TabIndex = 1
        Me.lblHigh.Text = "High"
        Me.lblHigh.Visible = False
        '
        'lblLow
        '
        Me.lblLow.BackColor = System.Drawing.Color.Red
        Me.lblLow.Location = New System.Drawing.Point(108, 124)
        Me.lblLow.Name = "lblLow"
        Me.lblLow.Size = New System.Drawing.Size(32, 12)
        Me.lblLow.TabIndex = 2
        Me.lblLow.Text = "Low"
        Me.lblLow.Visible = False
        '
        'Tank
        '
        Me.Controls.Add(Me.lblLow)
        Me.Controls.Add(Me.lblHigh)
        Me.Controls.Add(Me.PictureBox1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.Black
        Me.Name = "Tank"
        Me.Size = New System.Drawing.Size(120, 148)
        Me.ResumeLayout(False)

    End Sub


End Class
