<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertiesDlg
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents tabControl1 As System.Windows.Forms.TabControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents m_ppGeneral As System.Windows.Forms.TabPage
    Friend WithEvents m_btnCancel As System.Windows.Forms.Button
    Friend WithEvents m_btnOK As System.Windows.Forms.Button
    Friend WithEvents chkSimple As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(PropertiesDlg))
        Me.tabControl1 = New System.Windows.Forms.TabControl
        Me.m_ppGeneral = New System.Windows.Forms.TabPage
        Me.chkShowMilliSeconds = New System.Windows.Forms.CheckBox
        Me.chkShowSeconds = New System.Windows.Forms.CheckBox
        Me.grpEnhanced = New System.Windows.Forms.GroupBox
        Me.picView = New System.Windows.Forms.PictureBox
        Me.lblSpeed = New System.Windows.Forms.Label
        Me.cboAnimate = New System.Windows.Forms.ComboBox
        Me.lblTheme = New System.Windows.Forms.Label
        Me.cboThemes = New System.Windows.Forms.ComboBox
        Me.chkSimple = New System.Windows.Forms.CheckBox
        Me.m_btnCancel = New System.Windows.Forms.Button
        Me.m_btnOK = New System.Windows.Forms.Button
        Me.btnAbout = New System.Windows.Forms.Button
        Me.tabControl1.SuspendLayout()
        Me.m_ppGeneral.SuspendLayout()
        Me.grpEnhanced.SuspendLayout()
        Me.SuspendLayout()
        '
        'tabControl1
        '
        Me.tabControl1.Controls.Add(Me.m_ppGeneral)
        Me.tabControl1.Location = New System.Drawing.Point(8, 8)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.SelectedIndex = 0
        Me.tabControl1.Size = New System.Drawing.Size(392, 214)
        Me.tabControl1.TabIndex = 7
        '
        'm_ppGeneral
        '
        Me.m_ppGeneral.Controls.Add(Me.chkShowMilliSeconds)
        Me.m_ppGeneral.Controls.Add(Me.chkShowSeconds)
        Me.m_ppGeneral.Controls.Add(Me.grpEnhanced)
        Me.m_ppGeneral.Controls.Add(Me.chkSimple)
        Me.m_ppGeneral.Location = New System.Drawing.Point(4, 22)
        Me.m_ppGeneral.Name = "m_ppGeneral"
        Me.m_ppGeneral.Size = New System.Drawing.Size(384, 188)
        Me.m_ppGeneral.TabIndex = 0
        Me.m_ppGeneral.Text = "General"
        '
        'chkShowMilliSeconds
        '
        Me.chkShowMilliSeconds.Location = New System.Drawing.Point(208, 14)
        Me.chkShowMilliSeconds.Name = "chkShowMilliSeconds"
        Me.chkShowMilliSeconds.Size = New System.Drawing.Size(168, 21)
        Me.chkShowMilliSeconds.TabIndex = 10
        Me.chkShowMilliSeconds.Text = "Show Milliseconds"
        '
        'chkShowSeconds
        '
        Me.chkShowSeconds.Location = New System.Drawing.Point(13, 14)
        Me.chkShowSeconds.Name = "chkShowSeconds"
        Me.chkShowSeconds.Size = New System.Drawing.Size(187, 21)
        Me.chkShowSeconds.TabIndex = 9
        Me.chkShowSeconds.Text = "Show Seconds"
        '
        'grpEnhanced
        '
        Me.grpEnhanced.Controls.Add(Me.picView)
        Me.grpEnhanced.Controls.Add(Me.lblSpeed)
        Me.grpEnhanced.Controls.Add(Me.cboAnimate)
        Me.grpEnhanced.Controls.Add(Me.lblTheme)
        Me.grpEnhanced.Controls.Add(Me.cboThemes)
        Me.grpEnhanced.Location = New System.Drawing.Point(7, 76)
        Me.grpEnhanced.Name = "grpEnhanced"
        Me.grpEnhanced.Size = New System.Drawing.Size(369, 97)
        Me.grpEnhanced.TabIndex = 8
        Me.grpEnhanced.TabStop = False
        Me.grpEnhanced.Text = "Themes and Animation"
        '
        'picView
        '
        Me.picView.Location = New System.Drawing.Point(144, 24)
        Me.picView.Name = "picView"
        Me.picView.Size = New System.Drawing.Size(216, 24)
        Me.picView.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.picView.TabIndex = 13
        Me.picView.TabStop = False
        '
        'lblSpeed
        '
        Me.lblSpeed.Location = New System.Drawing.Point(12, 62)
        Me.lblSpeed.Name = "lblSpeed"
        Me.lblSpeed.Size = New System.Drawing.Size(97, 24)
        Me.lblSpeed.TabIndex = 12
        Me.lblSpeed.Text = "Animation Speed:"
        Me.lblSpeed.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboAnimate
        '
        Me.cboAnimate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboAnimate.Items.AddRange(New Object() {"NoAnimation", "Slow", "Normal", "Fast"})
        Me.cboAnimate.Location = New System.Drawing.Point(109, 62)
        Me.cboAnimate.Name = "cboAnimate"
        Me.cboAnimate.Size = New System.Drawing.Size(251, 21)
        Me.cboAnimate.TabIndex = 11
        '
        'lblTheme
        '
        Me.lblTheme.Location = New System.Drawing.Point(12, 24)
        Me.lblTheme.Name = "lblTheme"
        Me.lblTheme.Size = New System.Drawing.Size(44, 23)
        Me.lblTheme.TabIndex = 10
        Me.lblTheme.Text = "Theme:"
        Me.lblTheme.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cboThemes
        '
        Me.cboThemes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboThemes.Items.AddRange(New Object() {"n01", "n02", "n03", "n04", "n05", "n06", "n07", "n08", "n09", "n10", "n11", "n12", "n13", "n14", "n15"})
        Me.cboThemes.Location = New System.Drawing.Point(64, 24)
        Me.cboThemes.Name = "cboThemes"
        Me.cboThemes.Size = New System.Drawing.Size(67, 21)
        Me.cboThemes.TabIndex = 9
        '
        'chkSimple
        '
        Me.chkSimple.Location = New System.Drawing.Point(13, 42)
        Me.chkSimple.Name = "chkSimple"
        Me.chkSimple.Size = New System.Drawing.Size(187, 21)
        Me.chkSimple.TabIndex = 7
        Me.chkSimple.Text = "Keep it Simple"
        '
        'm_btnCancel
        '
        Me.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.m_btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.m_btnCancel.Location = New System.Drawing.Point(305, 236)
        Me.m_btnCancel.Name = "m_btnCancel"
        Me.m_btnCancel.Size = New System.Drawing.Size(83, 23)
        Me.m_btnCancel.TabIndex = 6
        Me.m_btnCancel.Text = "&Cancel"
        '
        'm_btnOK
        '
        Me.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.m_btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.m_btnOK.Location = New System.Drawing.Point(216, 236)
        Me.m_btnOK.Name = "m_btnOK"
        Me.m_btnOK.Size = New System.Drawing.Size(83, 23)
        Me.m_btnOK.TabIndex = 5
        Me.m_btnOK.Text = "O&K"
        '
        'btnAbout
        '
        Me.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnAbout.Location = New System.Drawing.Point(13, 236)
        Me.btnAbout.Name = "btnAbout"
        Me.btnAbout.Size = New System.Drawing.Size(83, 23)
        Me.btnAbout.TabIndex = 9
        Me.btnAbout.Text = "A&bout"
        '
        'PropertiesDlg
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(410, 264)
        Me.Controls.Add(Me.btnAbout)
        Me.Controls.Add(Me.tabControl1)
        Me.Controls.Add(Me.m_btnCancel)
        Me.Controls.Add(Me.m_btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PropertiesDlg"
        Me.Text = "System UpTime Properties"
        Me.tabControl1.ResumeLayout(False)
        Me.m_ppGeneral.ResumeLayout(False)
        Me.grpEnhanced.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grpEnhanced As System.Windows.Forms.GroupBox
    Friend WithEvents cboAnimate As System.Windows.Forms.ComboBox
    Friend WithEvents cboThemes As System.Windows.Forms.ComboBox
    Friend WithEvents chkShowMilliSeconds As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowSeconds As System.Windows.Forms.CheckBox
    Friend WithEvents btnAbout As System.Windows.Forms.Button
    Friend WithEvents picView As System.Windows.Forms.PictureBox
    Friend WithEvents lblTheme As System.Windows.Forms.Label
    Friend WithEvents lblSpeed As System.Windows.Forms.Label

End Class
