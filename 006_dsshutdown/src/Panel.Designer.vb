Partial Public Class Panel
    Inherits System.Windows.Forms.UserControl

    Private components As System.ComponentModel.IContainer
    Friend WithEvents Tip As System.Windows.Forms.ToolTip

    'Panel overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose( disposing As Boolean )
        if disposing then
            If (Not components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose( disposing )
    End Sub

    'Required by the Windows Form Designer
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.Tip = New System.Windows.Forms.ToolTip(Me.components)
        '
        'Panel
        '
        Me.Name = "Panel"
        Me.Size = New System.Drawing.Size(232, 40)

    End Sub

End Class
