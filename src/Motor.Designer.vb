Partial Class Motor
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents imgMotor As System.Windows.Forms.ImageList
    Friend WithEvents tmrUpdate As System.Windows.Forms.Timer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Motor))
        Me.imgMotor = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrUpdate = New System.Windows.Forms.Timer(Me.components)
        '
        'imgMotor
        '
        Me.imgMotor.ImageSize = New System.Drawing.Size(74, 200)
        Me.imgMotor.ImageStream = CType(resources.GetObject("imgMotor.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgMotor.TransparentColor = System.Drawing.Color.Transparent
        '
        'tmrUpdate
        '
        Me.tmrUpdate.Interval = 125
        '
        'Motor
        '
        Me.Name = "Motor"
        Me.Size = New System.Drawing.Size(24, 48)

    End Sub

End Class
