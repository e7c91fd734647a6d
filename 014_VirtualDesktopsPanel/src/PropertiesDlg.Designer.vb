<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PropertiesDlg
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblDesktop1 As System.Windows.Forms.Label
    Friend WithEvents txtTitle1 As System.Windows.Forms.TextBox
    Friend WithEvents cboWallpaper1 As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse1 As System.Windows.Forms.Button
    Friend WithEvents cboMode1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDesktop2 As System.Windows.Forms.Label
    Friend WithEvents txtTitle2 As System.Windows.Forms.TextBox
    Friend WithEvents cboWallpaper2 As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse2 As System.Windows.Forms.Button
    Friend WithEvents cboMode2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDesktop3 As System.Windows.Forms.Label
    Friend WithEvents txtTitle3 As System.Windows.Forms.TextBox
    Friend WithEvents cboWallpaper3 As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse3 As System.Windows.Forms.Button
    Friend WithEvents cboMode3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDesktop4 As System.Windows.Forms.Label
    Friend WithEvents txtTitle4 As System.Windows.Forms.TextBox
    Friend WithEvents cboWallpaper4 As System.Windows.Forms.ComboBox
    Friend WithEvents btnBrowse4 As System.Windows.Forms.Button
    Friend WithEvents cboMode4 As System.Windows.Forms.ComboBox
    Friend WithEvents chkUseThumbs As System.Windows.Forms.CheckBox
    Friend WithEvents chkIsolate As System.Windows.Forms.CheckBox
    Friend WithEvents chkShowTitles As System.Windows.Forms.CheckBox
    Friend WithEvents chkTakeScreenshots As System.Windows.Forms.CheckBox
    Friend WithEvents chkHighQuality As System.Windows.Forms.CheckBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblDesktop1 = New System.Windows.Forms.Label
        Me.txtTitle1 = New System.Windows.Forms.TextBox
        Me.cboWallpaper1 = New System.Windows.Forms.ComboBox
        Me.btnBrowse1 = New System.Windows.Forms.Button
        Me.cboMode1 = New System.Windows.Forms.ComboBox
        Me.lblDesktop2 = New System.Windows.Forms.Label
        Me.txtTitle2 = New System.Windows.Forms.TextBox
        Me.cboWallpaper2 = New System.Windows.Forms.ComboBox
        Me.btnBrowse2 = New System.Windows.Forms.Button
        Me.cboMode2 = New System.Windows.Forms.ComboBox
        Me.lblDesktop3 = New System.Windows.Forms.Label
        Me.txtTitle3 = New System.Windows.Forms.TextBox
        Me.cboWallpaper3 = New System.Windows.Forms.ComboBox
        Me.btnBrowse3 = New System.Windows.Forms.Button
        Me.cboMode3 = New System.Windows.Forms.ComboBox
        Me.lblDesktop4 = New System.Windows.Forms.Label
        Me.txtTitle4 = New System.Windows.Forms.TextBox
        Me.cboWallpaper4 = New System.Windows.Forms.ComboBox
        Me.btnBrowse4 = New System.Windows.Forms.Button
        Me.cboMode4 = New System.Windows.Forms.ComboBox
        Me.chkUseThumbs = New System.Windows.Forms.CheckBox
        Me.chkIsolate = New System.Windows.Forms.CheckBox
        Me.chkShowTitles = New System.Windows.Forms.CheckBox
        Me.chkTakeScreenshots = New System.Windows.Forms.CheckBox
        Me.chkHighQuality = New System.Windows.Forms.CheckBox
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblDesktop1
        '
        Me.lblDesktop1.Location = New System.Drawing.Point(8, 15)
        Me.lblDesktop1.Name = "lblDesktop1"
        Me.lblDesktop1.Size = New System.Drawing.Size(64, 16)
        Me.lblDesktop1.Text = "Desktop 1"
        '
        'txtTitle1
        '
        Me.txtTitle1.Location = New System.Drawing.Point(72, 12)
        Me.txtTitle1.Name = "txtTitle1"
        Me.txtTitle1.Size = New System.Drawing.Size(96, 20)
        '
        'cboWallpaper1
        '
        Me.cboWallpaper1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWallpaper1.Location = New System.Drawing.Point(176, 12)
        Me.cboWallpaper1.Name = "cboWallpaper1"
        Me.cboWallpaper1.Size = New System.Drawing.Size(160, 21)
        '
        'btnBrowse1
        '
        Me.btnBrowse1.Location = New System.Drawing.Point(340, 12)
        Me.btnBrowse1.Name = "btnBrowse1"
        Me.btnBrowse1.Size = New System.Drawing.Size(28, 21)
        Me.btnBrowse1.Text = "..."
        '
        'cboMode1
        '
        Me.cboMode1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode1.Items.AddRange(New Object() {"Stretch", "Center", "Tile"})
        Me.cboMode1.Location = New System.Drawing.Point(376, 12)
        Me.cboMode1.Name = "cboMode1"
        Me.cboMode1.Size = New System.Drawing.Size(80, 21)
        '
        'lblDesktop2
        '
        Me.lblDesktop2.Location = New System.Drawing.Point(8, 43)
        Me.lblDesktop2.Name = "lblDesktop2"
        Me.lblDesktop2.Size = New System.Drawing.Size(64, 16)
        Me.lblDesktop2.Text = "Desktop 2"
        '
        'txtTitle2
        '
        Me.txtTitle2.Location = New System.Drawing.Point(72, 40)
        Me.txtTitle2.Name = "txtTitle2"
        Me.txtTitle2.Size = New System.Drawing.Size(96, 20)
        '
        'cboWallpaper2
        '
        Me.cboWallpaper2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWallpaper2.Location = New System.Drawing.Point(176, 40)
        Me.cboWallpaper2.Name = "cboWallpaper2"
        Me.cboWallpaper2.Size = New System.Drawing.Size(160, 21)
        '
        'btnBrowse2
        '
        Me.btnBrowse2.Location = New System.Drawing.Point(340, 40)
        Me.btnBrowse2.Name = "btnBrowse2"
        Me.btnBrowse2.Size = New System.Drawing.Size(28, 21)
        Me.btnBrowse2.Text = "..."
        '
        'cboMode2
        '
        Me.cboMode2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode2.Items.AddRange(New Object() {"Stretch", "Center", "Tile"})
        Me.cboMode2.Location = New System.Drawing.Point(376, 40)
        Me.cboMode2.Name = "cboMode2"
        Me.cboMode2.Size = New System.Drawing.Size(80, 21)
        '
        'lblDesktop3
        '
        Me.lblDesktop3.Location = New System.Drawing.Point(8, 71)
        Me.lblDesktop3.Name = "lblDesktop3"
        Me.lblDesktop3.Size = New System.Drawing.Size(64, 16)
        Me.lblDesktop3.Text = "Desktop 3"
        '
        'txtTitle3
        '
        Me.txtTitle3.Location = New System.Drawing.Point(72, 68)
        Me.txtTitle3.Name = "txtTitle3"
        Me.txtTitle3.Size = New System.Drawing.Size(96, 20)
        '
        'cboWallpaper3
        '
        Me.cboWallpaper3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWallpaper3.Location = New System.Drawing.Point(176, 68)
        Me.cboWallpaper3.Name = "cboWallpaper3"
        Me.cboWallpaper3.Size = New System.Drawing.Size(160, 21)
        '
        'btnBrowse3
        '
        Me.btnBrowse3.Location = New System.Drawing.Point(340, 68)
        Me.btnBrowse3.Name = "btnBrowse3"
        Me.btnBrowse3.Size = New System.Drawing.Size(28, 21)
        Me.btnBrowse3.Text = "..."
        '
        'cboMode3
        '
        Me.cboMode3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode3.Items.AddRange(New Object() {"Stretch", "Center", "Tile"})
        Me.cboMode3.Location = New System.Drawing.Point(376, 68)
        Me.cboMode3.Name = "cboMode3"
        Me.cboMode3.Size = New System.Drawing.Size(80, 21)
        '
        'lblDesktop4
        '
        Me.lblDesktop4.Location = New System.Drawing.Point(8, 99)
        Me.lblDesktop4.Name = "lblDesktop4"
        Me.lblDesktop4.Size = New System.Drawing.Size(64, 16)
        Me.lblDesktop4.Text = "Desktop 4"
        '
        'txtTitle4
        '
        Me.txtTitle4.Location = New System.Drawing.Point(72, 96)
        Me.txtTitle4.Name = "txtTitle4"
        Me.txtTitle4.Size = New System.Drawing.Size(96, 20)
        '
        'cboWallpaper4
        '
        Me.cboWallpaper4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboWallpaper4.Location = New System.Drawing.Point(176, 96)
        Me.cboWallpaper4.Name = "cboWallpaper4"
        Me.cboWallpaper4.Size = New System.Drawing.Size(160, 21)
        '
        'btnBrowse4
        '
        Me.btnBrowse4.Location = New System.Drawing.Point(340, 96)
        Me.btnBrowse4.Name = "btnBrowse4"
        Me.btnBrowse4.Size = New System.Drawing.Size(28, 21)
        Me.btnBrowse4.Text = "..."
        '
        'cboMode4
        '
        Me.cboMode4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMode4.Items.AddRange(New Object() {"Stretch", "Center", "Tile"})
        Me.cboMode4.Location = New System.Drawing.Point(376, 96)
        Me.cboMode4.Name = "cboMode4"
        Me.cboMode4.Size = New System.Drawing.Size(80, 21)
        '
        'chkUseThumbs
        '
        Me.chkUseThumbs.Location = New System.Drawing.Point(8, 124)
        Me.chkUseThumbs.Name = "chkUseThumbs"
        Me.chkUseThumbs.Size = New System.Drawing.Size(448, 20)
        Me.chkUseThumbs.Text = "Show the desktops as thumbnails"
        '
        'chkIsolate
        '
        Me.chkIsolate.Location = New System.Drawing.Point(8, 146)
        Me.chkIsolate.Name = "chkIsolate"
        Me.chkIsolate.Size = New System.Drawing.Size(448, 20)
        Me.chkIsolate.Text = "Isolate the desktops (each keeps its own windows)"
        '
        'chkShowTitles
        '
        Me.chkShowTitles.Location = New System.Drawing.Point(8, 168)
        Me.chkShowTitles.Name = "chkShowTitles"
        Me.chkShowTitles.Size = New System.Drawing.Size(448, 20)
        Me.chkShowTitles.Text = "Show the desktop title when switching"
        '
        'chkTakeScreenshots
        '
        Me.chkTakeScreenshots.Location = New System.Drawing.Point(8, 190)
        Me.chkTakeScreenshots.Name = "chkTakeScreenshots"
        Me.chkTakeScreenshots.Size = New System.Drawing.Size(448, 20)
        Me.chkTakeScreenshots.Text = "Take desktop screenshots"
        '
        'chkHighQuality
        '
        Me.chkHighQuality.Location = New System.Drawing.Point(8, 212)
        Me.chkHighQuality.Name = "chkHighQuality"
        Me.chkHighQuality.Size = New System.Drawing.Size(448, 20)
        Me.chkHighQuality.Text = "Use high quality screenshots"
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(300, 242)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(381, 242)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Cancel"
        '
        'PropertiesDlg
        '
        Me.AcceptButton = Me.btnOK
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(464, 273)
        Me.Controls.Add(Me.lblDesktop1)
        Me.Controls.Add(Me.txtTitle1)
        Me.Controls.Add(Me.cboWallpaper1)
        Me.Controls.Add(Me.btnBrowse1)
        Me.Controls.Add(Me.cboMode1)
        Me.Controls.Add(Me.lblDesktop2)
        Me.Controls.Add(Me.txtTitle2)
        Me.Controls.Add(Me.cboWallpaper2)
        Me.Controls.Add(Me.btnBrowse2)
        Me.Controls.Add(Me.cboMode2)
        Me.Controls.Add(Me.lblDesktop3)
        Me.Controls.Add(Me.txtTitle3)
        Me.Controls.Add(Me.cboWallpaper3)
        Me.Controls.Add(Me.btnBrowse3)
        Me.Controls.Add(Me.cboMode3)
        Me.Controls.Add(Me.lblDesktop4)
        Me.Controls.Add(Me.txtTitle4)
        Me.Controls.Add(Me.cboWallpaper4)
        Me.Controls.Add(Me.btnBrowse4)
        Me.Controls.Add(Me.cboMode4)
        Me.Controls.Add(Me.chkUseThumbs)
        Me.Controls.Add(Me.chkIsolate)
        Me.Controls.Add(Me.chkShowTitles)
        Me.Controls.Add(Me.chkTakeScreenshots)
        Me.Controls.Add(Me.chkHighQuality)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PropertiesDlg"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Virtual Desktops Properties"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
