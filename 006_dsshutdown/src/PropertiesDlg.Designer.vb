Partial Class PropertiesDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    Friend WithEvents tabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents m_btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_btnOK As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkLogoff As System.Windows.Forms.CheckBox
    Friend WithEvents chkShutdown As System.Windows.Forms.CheckBox
    Friend WithEvents chkRestart As System.Windows.Forms.CheckBox
    Friend WithEvents chkLock As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuspend As System.Windows.Forms.CheckBox
    Friend WithEvents chkHibernate As System.Windows.Forms.CheckBox
    Friend WithEvents chkConfirm As System.Windows.Forms.CheckBox
    Friend WithEvents chkSwitchUser As System.Windows.Forms.CheckBox
    Friend WithEvents tbpGeneral As System.Windows.Forms.TabPage
    Friend WithEvents tbpAbout As System.Windows.Forms.TabPage
    Friend WithEvents lblRetrievedVersion As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LinkLabel1 As System.Windows.Forms.LinkLabel
    Friend WithEvents lblCompany As System.Windows.Forms.Label
    Friend WithEvents lblVersion As System.Windows.Forms.Label
    Friend WithEvents lblAuthor As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PropertiesDlg))
        Me.tabControl1 = New System.Windows.Forms.TabControl
        Me.tbpGeneral = New System.Windows.Forms.TabPage
        Me.chkConfirm = New System.Windows.Forms.CheckBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkSwitchUser = New System.Windows.Forms.CheckBox
        Me.chkHibernate = New System.Windows.Forms.CheckBox
        Me.chkSuspend = New System.Windows.Forms.CheckBox
        Me.chkLock = New System.Windows.Forms.CheckBox
        Me.chkRestart = New System.Windows.Forms.CheckBox
        Me.chkShutdown = New System.Windows.Forms.CheckBox
        Me.chkLogoff = New System.Windows.Forms.CheckBox
        Me.tbpAbout = New System.Windows.Forms.TabPage
        Me.lblRetrievedVersion = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.LinkLabel1 = New System.Windows.Forms.LinkLabel
        Me.lblCompany = New System.Windows.Forms.Label
        Me.lblVersion = New System.Windows.Forms.Label
        Me.lblAuthor = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.m_btnCancel = New System.Windows.Forms.Button
        Me.m_btnOK = New System.Windows.Forms.Button
        Me.tabControl1.SuspendLayout()
        Me.tbpGeneral.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.tbpAbout.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl1
        '
        Me.tabControl1.Controls.Add(Me.tbpGeneral)
        Me.tabControl1.Controls.Add(Me.tbpAbout)
        Me.tabControl1.Location = New System.Drawing.Point(8, 8)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.SelectedIndex = 0
        Me.tabControl1.Size = New System.Drawing.Size(440, 240)
        Me.tabControl1.TabIndex = 7
        '
        'tbpGeneral
        '
        Me.tbpGeneral.Controls.Add(Me.chkConfirm)
        Me.tbpGeneral.Controls.Add(Me.GroupBox1)
        Me.tbpGeneral.Location = New System.Drawing.Point(4, 22)
        Me.tbpGeneral.Name = "tbpGeneral"
        Me.tbpGeneral.Size = New System.Drawing.Size(432, 214)
        Me.tbpGeneral.TabIndex = 0
        Me.tbpGeneral.Text = "General"
        '
        'chkConfirm
        '
        Me.chkConfirm.Checked = True
        Me.chkConfirm.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkConfirm.Location = New System.Drawing.Point(216, 24)
        Me.chkConfirm.Name = "chkConfirm"
        Me.chkConfirm.Size = New System.Drawing.Size(136, 24)
        Me.chkConfirm.TabIndex = 1
        Me.chkConfirm.Text = "Ask for confirmation?"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkSwitchUser)
        Me.GroupBox1.Controls.Add(Me.chkHibernate)
        Me.GroupBox1.Controls.Add(Me.chkSuspend)
        Me.GroupBox1.Controls.Add(Me.chkLock)
        Me.GroupBox1.Controls.Add(Me.chkRestart)
        Me.GroupBox1.Controls.Add(Me.chkShutdown)
        Me.GroupBox1.Controls.Add(Me.chkLogoff)
        Me.GroupBox1.Location = New System.Drawing.Point(16, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(192, 200)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Select Buttons"
        '
        'chkSwitchUser
        '
        Me.chkSwitchUser.Location = New System.Drawing.Point(16, 168)
        Me.chkSwitchUser.Name = "chkSwitchUser"
        Me.chkSwitchUser.Size = New System.Drawing.Size(168, 24)
        Me.chkSwitchUser.TabIndex = 6
        Me.chkSwitchUser.Text = "Switch User"
        '
        'chkHibernate
        '
        Me.chkHibernate.Location = New System.Drawing.Point(16, 144)
        Me.chkHibernate.Name = "chkHibernate"
        Me.chkHibernate.Size = New System.Drawing.Size(168, 24)
        Me.chkHibernate.TabIndex = 5
        Me.chkHibernate.Text = "Hibernate"
        '
        'chkSuspend
        '
        Me.chkSuspend.Location = New System.Drawing.Point(16, 120)
        Me.chkSuspend.Name = "chkSuspend"
        Me.chkSuspend.Size = New System.Drawing.Size(168, 24)
        Me.chkSuspend.TabIndex = 4
        Me.chkSuspend.Text = "Suspend"
        '
        'chkLock
        '
        Me.chkLock.Checked = True
        Me.chkLock.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLock.Location = New System.Drawing.Point(16, 96)
        Me.chkLock.Name = "chkLock"
        Me.chkLock.Size = New System.Drawing.Size(168, 24)
        Me.chkLock.TabIndex = 3
        Me.chkLock.Text = "Lock Workstation"
        '
        'chkRestart
        '
        Me.chkRestart.Checked = True
        Me.chkRestart.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRestart.Location = New System.Drawing.Point(16, 72)
        Me.chkRestart.Name = "chkRestart"
        Me.chkRestart.Size = New System.Drawing.Size(168, 24)
        Me.chkRestart.TabIndex = 2
        Me.chkRestart.Text = "Restart"
        '
        'chkShutdown
        '
        Me.chkShutdown.Checked = True
        Me.chkShutdown.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkShutdown.Location = New System.Drawing.Point(16, 48)
        Me.chkShutdown.Name = "chkShutdown"
        Me.chkShutdown.Size = New System.Drawing.Size(168, 24)
        Me.chkShutdown.TabIndex = 1
        Me.chkShutdown.Text = "Shutdown"
        '
        'chkLogoff
        '
        Me.chkLogoff.Checked = True
        Me.chkLogoff.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkLogoff.Location = New System.Drawing.Point(16, 24)
        Me.chkLogoff.Name = "chkLogoff"
        Me.chkLogoff.Size = New System.Drawing.Size(168, 24)
        Me.chkLogoff.TabIndex = 0
        Me.chkLogoff.Text = "Logoff"
        '
        'tbpAbout
        '
        Me.tbpAbout.BackColor = System.Drawing.Color.White
        Me.tbpAbout.Controls.Add(Me.lblRetrievedVersion)
        Me.tbpAbout.Controls.Add(Me.Label5)
        Me.tbpAbout.Controls.Add(Me.Label4)
        Me.tbpAbout.Controls.Add(Me.LinkLabel1)
        Me.tbpAbout.Controls.Add(Me.lblCompany)
        Me.tbpAbout.Controls.Add(Me.lblVersion)
        Me.tbpAbout.Controls.Add(Me.lblAuthor)
        Me.tbpAbout.Controls.Add(Me.PictureBox1)
        Me.tbpAbout.Location = New System.Drawing.Point(4, 22)
        Me.tbpAbout.Name = "tbpAbout"
        Me.tbpAbout.Size = New System.Drawing.Size(432, 214)
        Me.tbpAbout.TabIndex = 1
        Me.tbpAbout.Text = "About"
        '
        'lblRetrievedVersion
        '
        Me.lblRetrievedVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblRetrievedVersion.Location = New System.Drawing.Point(296, 83)
        Me.lblRetrievedVersion.Name = "lblRetrievedVersion"
        Me.lblRetrievedVersion.Size = New System.Drawing.Size(128, 23)
        Me.lblRetrievedVersion.TabIndex = 17
        '
        'Label5
        '
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.Location = New System.Drawing.Point(296, 35)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(128, 23)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Jane Doe"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(296, 59)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(128, 23)
        Me.Label4.TabIndex = 15
        Me.Label4.Text = "Example Software"
        '
        'LinkLabel1
        '
        Me.LinkLabel1.Location = New System.Drawing.Point(200, 115)
        Me.LinkLabel1.Name = "LinkLabel1"
        Me.LinkLabel1.Size = New System.Drawing.Size(180, 20)
        Me.LinkLabel1.TabIndex = 14
        Me.LinkLabel1.TabStop = True
        Me.LinkLabel1.Text = "Comments / Suggestions?"
        '
        'lblCompany
        '
        Me.lblCompany.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCompany.Location = New System.Drawing.Point(200, 59)
        Me.lblCompany.Name = "lblCompany"
        Me.lblCompany.Size = New System.Drawing.Size(96, 23)
        Me.lblCompany.TabIndex = 13
        Me.lblCompany.Text = "Company:"
        '
        'lblVersion
        '
        Me.lblVersion.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVersion.Location = New System.Drawing.Point(200, 83)
        Me.lblVersion.Name = "lblVersion"
        Me.lblVersion.Size = New System.Drawing.Size(96, 23)
        Me.lblVersion.TabIndex = 12
        Me.lblVersion.Text = "Version: "
        '
        'lblAuthor
        '
        Me.lblAuthor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAuthor.Location = New System.Drawing.Point(200, 35)
        Me.lblAuthor.Name = "lblAuthor"
        Me.lblAuthor.Size = New System.Drawing.Size(96, 23)
        Me.lblAuthor.TabIndex = 11
        Me.lblAuthor.Text = "Author:"
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 27)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(184, 151)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 9
        Me.PictureBox1.TabStop = False
        '
        'm_btnCancel
        '
        Me.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_btnCancel.Location = New System.Drawing.Point(360, 256)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(88, 23)
        Me.m_btnCancel.TabIndex = 6
        Me.m_btnCancel.Text = "&Cancel"
        '
        'm_btnOK
        '
        Me.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_btnOK.Location = New System.Drawing.Point(256, 256)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(88, 23)
        Me.m_btnOK.TabIndex = 5
        Me.m_btnOK.Text = "O&K"
        '
        'PropertiesDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(458, 287)
        Me.Controls.Add(Me.tabControl1)
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PropertiesDlg"
        Me.Text = "DS Shutdown Plugin Configuration"
        Me.tabControl1.ResumeLayout(False)
        Me.tbpGeneral.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.tbpAbout.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
