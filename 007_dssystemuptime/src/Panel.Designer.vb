Partial Public Class Panel
    Inherits System.Windows.Forms.UserControl

    Friend WithEvents PictureBox4 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents Tip As System.Windows.Forms.ToolTip
    Friend WithEvents Counter1 As CounterLib.Counter
    Friend WithEvents Counter2 As CounterLib.Counter
    Friend WithEvents Counter3 As CounterLib.Counter
    Friend WithEvents Counter4 As CounterLib.Counter
    Friend WithEvents Counter5 As CounterLib.Counter
    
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Panel))
        Me.PictureBox4 = New System.Windows.Forms.PictureBox
        Me.PictureBox3 = New System.Windows.Forms.PictureBox
        Me.PictureBox2 = New System.Windows.Forms.PictureBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.Tip = New System.Windows.Forms.ToolTip(Me.components)
        Me.Counter1 = New CounterLib.Counter
        Me.Counter2 = New CounterLib.Counter
        Me.Counter3 = New CounterLib.Counter
        Me.Counter4 = New CounterLib.Counter
        Me.Counter5 = New CounterLib.Counter
        Me.SuspendLayout()
        '
        'PictureBox4
        '
        Me.PictureBox4.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox4.Image = CType(resources.GetObject("PictureBox4.Image"), System.Drawing.Image)
        Me.PictureBox4.Location = New System.Drawing.Point(144, 16)
        Me.PictureBox4.Name = "PictureBox4"
        Me.PictureBox4.Size = New System.Drawing.Size(8, 19)
        Me.PictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox4.TabIndex = 17
        Me.PictureBox4.TabStop = False
        Me.PictureBox4.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(104, 16)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(8, 19)
        Me.PictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox3.TabIndex = 15
        Me.PictureBox3.TabStop = False
        Me.PictureBox3.Visible = False
        '
        'PictureBox2
        '
        Me.PictureBox2.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(64, 16)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(8, 19)
        Me.PictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox2.TabIndex = 13
        Me.PictureBox2.TabStop = False
        Me.PictureBox2.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(24, 16)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(7, 24)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        Me.PictureBox1.Visible = False
        '
        'Counter1
        '
        Me.Counter1.DigitCount = 1
        Me.Counter1.Location = New System.Drawing.Point(8, 16)
        Me.Counter1.Name = "Counter1"
        Me.Counter1.Size = New System.Drawing.Size(15, 20)
        Me.Counter1.TabIndex = 18
        Me.Counter1.ToValue = CType(0, Long)
        Me.Counter1.Value = CType(0, Long)
        Me.Counter1.Visible = False
        '
        'Counter2
        '
        Me.Counter2.DigitCount = 2
        Me.Counter2.Location = New System.Drawing.Point(32, 16)
        Me.Counter2.Name = "Counter2"
        Me.Counter2.Size = New System.Drawing.Size(30, 20)
        Me.Counter2.TabIndex = 19
        Me.Counter2.ToValue = CType(0, Long)
        Me.Counter2.Value = CType(0, Long)
        Me.Counter2.Visible = False
        '
        'Counter3
        '
        Me.Counter3.DigitCount = 2
        Me.Counter3.Location = New System.Drawing.Point(72, 16)
        Me.Counter3.Name = "Counter3"
        Me.Counter3.Size = New System.Drawing.Size(30, 20)
        Me.Counter3.TabIndex = 20
        Me.Counter3.ToValue = CType(0, Long)
        Me.Counter3.Value = CType(0, Long)
        Me.Counter3.Visible = False
        '
        'Counter4
        '
        Me.Counter4.DigitCount = 2
        Me.Counter4.Location = New System.Drawing.Point(112, 16)
        Me.Counter4.Name = "Counter4"
        Me.Counter4.Size = New System.Drawing.Size(30, 20)
        Me.Counter4.TabIndex = 21
        Me.Counter4.ToValue = CType(0, Long)
        Me.Counter4.Value = CType(0, Long)
        Me.Counter4.Visible = False
        '
        'Counter5
        '
        Me.Counter5.DigitCount = 3
        Me.Counter5.Location = New System.Drawing.Point(152, 16)
        Me.Counter5.Name = "Counter5"
        Me.Counter5.Size = New System.Drawing.Size(45, 20)
        Me.Counter5.TabIndex = 22
        Me.Counter5.ToValue = CType(0, Long)
        Me.Counter5.Value = CType(0, Long)
        Me.Counter5.Visible = False
        '
        'Panel
        '
        Me.Controls.Add(Me.Counter5)
        Me.Controls.Add(Me.Counter4)
        Me.Controls.Add(Me.Counter3)
        Me.Controls.Add(Me.Counter2)
        Me.Controls.Add(Me.Counter1)
        Me.Controls.Add(Me.PictureBox4)
        Me.Controls.Add(Me.PictureBox3)
        Me.Controls.Add(Me.PictureBox2)
        Me.Controls.Add(Me.PictureBox1)
        Me.Name = "Panel"
        Me.Size = New System.Drawing.Size(208, 104)
        Me.ResumeLayout(False)

    End Sub


End Class
