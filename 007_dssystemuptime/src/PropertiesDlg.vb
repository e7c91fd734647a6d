' Shows and edits the settings of an uptime counter display. The host calls the Set methods before
' showing the dialog and reads the choices back through the Get methods afterwards. All state
' lives in the check boxes and combos. Event handlers keep dependent controls consistent:
' milliseconds are disabled without seconds, and the enhanced group is disabled in simple mode. On
' load, every caption is translated and the dialog is placed beside the window of a running
' "sidebar" process. Picking a theme previews a GIF embedded in CounterLib.dll.
Imports DesktopSidebar

Public Class PropertiesDlg
    Inherits System.Windows.Forms.Form

#Region "API"
    ''' <summary>
    ''' Fills the RECT with the window's screen coordinates and returns nonzero on success, which is
    ''' the only case Load acts on.
    ''' </summary>
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    ''' <summary>
    ''' Field order must stay Left, Top, Right, Bottom to match the Win32 layout that GetWindowRect
    ''' writes into.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
#End Region

#Region " Windows Form Designer generated code "

    'This call is required by the Windows Form Designer.
    Public Sub New(ByVal objTranslator As ITranslator)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Load dereferences this translator for every caption, so passing Nothing makes loading
        ' the form fail.
        m_objTranslator = objTranslator

    End Sub

#End Region

    Private m_objTranslator As ITranslator

    Public Function GetShowSeconds() As Boolean
        Return chkShowSeconds.Checked
    End Function

    Public Sub SetShowSeconds(ByVal bShow As Boolean)
        chkShowSeconds.Checked = bShow
        ' Setting Checked also raises chkShowSeconds_CheckedChanged when the value changes, which
        ' clears milliseconds if seconds are turned off.
        chkShowMilliSeconds.Enabled = bShow
    End Sub

    Public Function GetShowMilliSeconds() As Boolean
        Return chkShowMilliSeconds.Checked
    End Function

    Public Sub SetShowMilliSeconds(ByVal bShow As Boolean)
        ' This reads the current seconds box, so call SetShowSeconds first. Otherwise a true value
        ' may be dropped and milliseconds stay unchecked.
        chkShowMilliSeconds.Checked = IIf(chkShowSeconds.Checked, bShow, False)
        chkShowMilliSeconds.Enabled = chkShowSeconds.Checked
    End Sub

    Public Function GetTheme() As CounterLib.CounterNumbersTheme
        ' Theme values are one higher than combo positions: index 0 gives theme 1. With nothing
        ' selected, -1 + 1 gives 0.
        Return cboThemes.SelectedIndex + 1
    End Function

    Public Sub SetTheme(ByVal intTheme As CounterLib.CounterNumbersTheme)
        ' This is the inverse of GetTheme, so theme 3 selects item 2.
        cboThemes.SelectedIndex = intTheme - 1
    End Sub

    Public Function GetAnimationSpeed() As CounterLib.CounterAnimationSpeed
        ' With no selection (-1), no case matches and the function returns the enum's default zero
        ' value.
        Select Case cboAnimate.SelectedIndex
            Case 0 : Return CounterLib.CounterAnimationSpeed.NoAnimation
            Case 1 : Return CounterLib.CounterAnimationSpeed.Slow
            Case 2 : Return CounterLib.CounterAnimationSpeed.Normal
            Case 3 : Return CounterLib.CounterAnimationSpeed.Fast
        End Select
    End Function

    Public Sub SetAnimationSpeed(ByVal speed As CounterLib.CounterAnimationSpeed)
        Select Case speed
            Case CounterLib.CounterAnimationSpeed.NoAnimation : cboAnimate.SelectedIndex = 0
            Case CounterLib.CounterAnimationSpeed.Slow : cboAnimate.SelectedIndex = 1
            Case CounterLib.CounterAnimationSpeed.Normal : cboAnimate.SelectedIndex = 2
            Case CounterLib.CounterAnimationSpeed.Fast : cboAnimate.SelectedIndex = 3
        End Select
    End Sub

    Public Function GetKeepItSimple() As Boolean
        Return chkSimple.Checked
    End Function

    Public Sub SetKeepitSimple(ByVal bShow As Boolean)
        chkSimple.Checked = bShow
        ' Simple mode disables the enhanced group, and chkSimple_CheckedChanged does the same when
        ' the user toggles it.
        grpEnhanced.Enabled = IIf(bShow, False, True)
    End Sub

    Private Sub PropertiesDlg_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' do translations
        Text = m_objTranslator.GetDialogCaption("DSSystemUptime_Properties")
        btnAbout.Text = m_objTranslator.TranslateCommand("DSSystemUptime_About")

        m_ppGeneral.Text = m_objTranslator.TranslateCommand("DSSystemUptime_General")
        chkShowSeconds.Text = m_objTranslator.TranslateCommand("DSSystemUptime_ShowSeconds")
        chkShowMilliSeconds.Text = m_objTranslator.TranslateCommand("DSSystemUptime_ShowMilliSeconds")
        chkSimple.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Simple")
        grpEnhanced.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Enhancements")
        lblTheme.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Theme")
        lblSpeed.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Speed")
        ' Translate combo
        Dim idx As Integer = cboAnimate.SelectedIndex
        ' Clearing the items resets the selection, so the index saved just above is restored once
        ' the translated texts are added.
        cboAnimate.Items.Clear()
        cboAnimate.Items.Add(m_objTranslator.TranslateCommand("DSSystemUptime_NoAnimation"))
        cboAnimate.Items.Add(m_objTranslator.TranslateCommand("DSSystemUptime_SlowAnimation"))
        cboAnimate.Items.Add(m_objTranslator.TranslateCommand("DSSystemUptime_NormalAnimation"))
        cboAnimate.Items.Add(m_objTranslator.TranslateCommand("DSSystemUptime_FastAnimation"))
        If (idx > -1) Then cboAnimate.SelectedIndex = idx

        m_btnOK.Text = m_objTranslator.TranslateCommand("DSSystemUptime_OK")
        m_btnCancel.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Cancel")

        Try
            Dim listSidebar() As Process
            Dim objSideBar As Process
            Dim intPtrID As IntPtr
            Dim rectBar As New RECT
            ' Only the first matching process is used to place the dialog.
            listSidebar = Process.GetProcessesByName("sidebar")
            If listSidebar.Length > 0 Then		' there should not be more than 1 
                objSideBar = listSidebar(0)
                intPtrID = objSideBar.MainWindowHandle
                If GetWindowRect(intPtrID.ToInt32, rectBar) > 0 Then
                    ' A left edge under 500 is treated as the bar being on the left of the screen,
                    ' so the dialog opens to its right. For example, a bar at Left 1200 with a
                    ' 300-wide form puts the dialog at X 900, flush against the bar's left edge.
                    If rectBar.Left < 500 Then
                        Me.Location = New Point(rectBar.Right, rectBar.Top)
                    Else
                        Me.Location = New Point(rectBar.Left - Me.Width, rectBar.Top)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Errors while locating the sidebar are not handled here; they propagate out of Load.
            Throw ex
        End Try

    End Sub

    Private Sub btnAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAbout.Click
        Try
            ' Any failure while building or showing About is reported in a dialog instead of
            ' propagating to the caller.
            Dim dlgAbout As New About(m_objTranslator)
            dlgAbout.ShowDialog()
        Catch ex As Exception
            Dim dlg As New ZenrodorSucks
            dlg.Report = ex.ToString
            dlg.ShowDialog()
            dlg = Nothing
        End Try
    End Sub

    Private Sub chkSimple_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSimple.CheckedChanged
        ' The enhanced options (theme and animation speed) are usable only when simple mode is
        ' off.
        grpEnhanced.Enabled = IIf(chkSimple.Checked, False, True)
    End Sub

    Private Sub chkShowSeconds_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkShowSeconds.CheckedChanged
        ' The milliseconds box keeps its state while seconds stay on, and is forced off and
        ' disabled when seconds are off.
        chkShowMilliSeconds.Checked = IIf(chkShowSeconds.Checked, chkShowMilliSeconds.Checked, False)
        chkShowMilliSeconds.Enabled = chkShowSeconds.Checked
    End Sub

    Private Sub cboThemes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboThemes.SelectedIndexChanged
        Dim idx As Integer = cboThemes.SelectedIndex
        If (idx > -1) Then
            Dim str As String = cboThemes.Items(idx)
            Dim ImagesPath As String = System.IO.Path.GetDirectoryName(Me.GetType().Assembly.Location)
            ' The trailing backslash is added so that the DLL name can be appended directly.
            If Not ImagesPath.EndsWith("\") Then ImagesPath = ImagesPath & "\"
            ' The library is loaded from the folder of this dialog's own assembly on every
            ' selection change.
            Dim asm As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(ImagesPath & "CounterLib.dll")
            ' The resource name is built from the item text, so "n03" reads "CounterLib.n03.gif".
            ' A missing resource keeps the previous preview. The bitmap reads its stream for as long
            ' as it is shown, so the stream stays open; the preview before it is disposed.
            Dim strm As System.IO.Stream = asm.GetManifestResourceStream("CounterLib." & str & ".gif")
            If strm IsNot Nothing Then
                Try
                    Dim previous As Image = picView.Image
                    picView.Image = New Bitmap(strm)
                    If previous IsNot Nothing Then previous.Dispose()
                Catch ex As Exception
                    ' The stream is closed only on failure, because a successful bitmap still
                    ' needs it open. The error text is then shown in a report dialog.
                    strm.Close()
                    Dim dlg As New ZenrodorSucks
                    dlg.Report = ex.ToString
                    dlg.ShowDialog()
                    dlg = Nothing
                End Try
            End If
        End If
    End Sub

    Private Sub PropertiesDlg_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Escape closes the dialog with Cancel, the same result as the Cancel button.
        If e.KeyCode = Keys.Escape Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        End If
    End Sub

End Class
