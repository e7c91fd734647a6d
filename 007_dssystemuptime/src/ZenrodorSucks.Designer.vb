Partial Class ZenrodorSucks
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents btnNoThanks As System.Windows.Forms.Button
    Friend WithEvents btnEmail As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(ZenrodorSucks))
        Me.Label1 = New System.Windows.Forms.Label
        Me.btnNoThanks = New System.Windows.Forms.Button
        Me.btnEmail = New System.Windows.Forms.Button
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(230, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 120)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Oops! Something apparently has gone wrong. If you'd like to let Jordan know, a re" & _
            "port has been generated with the exception information needed to potentially cor" & _
            "rect this problem for next time."
        '
        'btnNoThanks
        '
        Me.btnNoThanks.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnNoThanks.Location = New System.Drawing.Point(346, 138)
        Me.btnNoThanks.Name = "btnNoThanks"
        Me.btnNoThanks.Size = New System.Drawing.Size(90, 27)
        Me.btnNoThanks.TabIndex = 4
        Me.btnNoThanks.Text = "&No Thanks"
        '
        'btnEmail
        '
        Me.btnEmail.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnEmail.Location = New System.Drawing.Point(230, 138)
        Me.btnEmail.Name = "btnEmail"
        Me.btnEmail.Size = New System.Drawing.Size(90, 27)
        Me.btnEmail.TabIndex = 5
        Me.btnEmail.Text = "Send Email"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(221, 166)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'ZenrodorSucks
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(451, 170)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnEmail)
        Me.Controls.Add(Me.btnNoThanks)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ZenrodorSucks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Ooops!"
        Me.ResumeLayout(False)

    End Sub

End Class
