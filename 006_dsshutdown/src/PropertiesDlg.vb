' Settings dialog for a sidebar shutdown plugin. The caller passes a translator to the
' constructor, seeds each checkbox through the Set methods, shows the form, and reads the user's
' choices back through the Get methods once OK or Cancel closes it. On load, the captions are
' fetched from the translator by key, the assembly version is displayed, and the form is placed
' beside the main window of a process named dsidebar. The link label builds a mailto request and
' hands it to the shell.
Imports DesktopSidebar
Partial Public Class PropertiesDlg
    ''' <summary>
    ''' Used only by the Load handler, which calls it without a null check, so the constructor must
    ''' receive a real translator.
    ''' </summary>
    Private m_objTranslator As ITranslator

    Public Sub New(ByVal objTranslator As ITranslator)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_objTranslator = objTranslator

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Each Get/Set pair maps to one checkbox's Checked state. Values set before the form is shown
    ''' appear as the initial ticks, and the Get calls report the user's edits.
    ''' </summary>
    Public Function GetAskConfirm() As Boolean
        Return Me.chkConfirm.Checked
    End Function

    Public Sub SetAskConfirm(ByVal bShow As Boolean)
        Me.chkConfirm.Checked = bShow
    End Sub

    Public Function GetShowShutdown() As Boolean
        Return Me.chkShutdown.Checked
    End Function

    Public Sub SetShowShutdown(ByVal bShow As Boolean)
        Me.chkShutdown.Checked = bShow
    End Sub

    Public Function GetShowRestart() As Boolean
        Return Me.chkRestart.Checked
    End Function

    Public Sub SetShowRestart(ByVal bShow As Boolean)
        Me.chkRestart.Checked = bShow
    End Sub

    Public Function GetShowLock() As Boolean
        Return Me.chkLock.Checked
    End Function

    Public Sub SetShowLock(ByVal bShow As Boolean)
        Me.chkLock.Checked = bShow
    End Sub

    Public Function GetShowHibernate() As Boolean
        Return Me.chkHibernate.Checked
    End Function

    Public Sub SetShowHibernate(ByVal bShow As Boolean)
        Me.chkHibernate.Checked = bShow
    End Sub

    Public Function GetShowSuspend() As Boolean
        Return Me.chkSuspend.Checked
    End Function

    Public Sub SetShowSuspend(ByVal bShow As Boolean)
        Me.chkSuspend.Checked = bShow
    End Sub

    Public Function GetShowLogoff() As Boolean
        Return Me.chkLogoff.Checked
    End Function

    Public Sub SetShowLogoff(ByVal bShow As Boolean)
        Me.chkLogoff.Checked = bShow
    End Sub

    Public Function GetShowSwitchUser() As Boolean
        Return Me.chkSwitchUser.Checked
    End Function

    Public Sub SetShowSwitchUser(ByVal bShow As Boolean)
        Me.chkSwitchUser.Checked = bShow
    End Sub

    ''' <summary>
    ''' Fields follow the Win32 RECT layout of four 32-bit screen coordinates, so GetWindowRect can
    ''' fill the structure by reference.
    ''' </summary>
    Public Structure RECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure

    ''' <summary>
    ''' Returns nonzero on success. The window handle is passed as a 32-bit Integer.
    ''' </summary>
    Public Declare Function GetWindowRect Lib "user32" Alias "GetWindowRect" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer

    Private Sub PropertiesDlg_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'language
        Me.Text = m_objTranslator.GetDialogCaption("DSShutDown_Properties")


        Me.tbpAbout.Text = m_objTranslator.TranslateCommand("DSShutDown_About")
        Me.tbpGeneral.Text = m_objTranslator.TranslateCommand("DSShutDown_General")

        Me.GroupBox1.Text = m_objTranslator.TranslateCommand("DSShutDown_Select")
        Me.chkConfirm.Text = m_objTranslator.TranslateCommand("DSShutDown_Confirm")

        Me.chkLogoff.Text = m_objTranslator.TranslateCommand("DSShutDown_Logoff")
        Me.chkShutdown.Text = m_objTranslator.TranslateCommand("DSShutDown_Shutdown")
        Me.chkRestart.Text = m_objTranslator.TranslateCommand("DSShutDown_Restart")
        Me.chkLock.Text = m_objTranslator.TranslateCommand("DSShutDown_Lock")
        Me.chkHibernate.Text = m_objTranslator.TranslateCommand("DSShutDown_Hibernate")
        Me.chkSuspend.Text = m_objTranslator.TranslateCommand("DSShutDown_Suspend")
        Me.chkSwitchUser.Text = m_objTranslator.TranslateCommand("DSShutDown_SwitchUser")

        Me.m_btnOK.Text = m_objTranslator.TranslateCommand("DSShutDown_OK")
        Me.m_btnCancel.Text = m_objTranslator.TranslateCommand("DSShutDown_Cancel")

        Me.lblAuthor.Text = m_objTranslator.TranslateCommand("DSShutDown_Author")
        Me.lblCompany.Text = m_objTranslator.TranslateCommand("DSShutDown_Company")
        Me.lblVersion.Text = m_objTranslator.TranslateCommand("DSShutDown_Version")
        Me.LinkLabel1.Text = m_objTranslator.TranslateCommand("DSShutDown_Comments")

        'get assembly version
        Dim asm As System.Reflection.Assembly = Me.GetType().Assembly
        ' Shown in four-part form, for example 1.2.0.0.
        Dim ver As System.Version = asm.GetName().Version
        Me.lblRetrievedVersion.Text = ver.ToString()

        Dim p As Process()
        Dim sidebar As Process
        Dim ip As IntPtr
        Dim rcWindow As New RECT

        Try
            ' When several processes match, only the first decides placement, but every one of
            ' them is disposed afterwards.
            p = Process.GetProcessesByName("dsidebar")
            If p.Length > 0 Then
                sidebar = p(0)
                ip = sidebar.MainWindowHandle
                ' When the process has no main window, the handle is zero, the call fails, and the
                ' form keeps its default location.
                If GetWindowRect(ip.ToInt32, rcWindow) > 0 Then
                    ' A sidebar near the left of the screen gets the dialog on its right side;
                    ' otherwise the dialog goes on its left. For example, Left=0, Right=150, Top=0
                    ' puts the dialog at (150,0). Left=1130 puts it at x=1130-Width, flush against
                    ' the sidebar's left edge.
                    If rcWindow.Left < 500 Then
                        Me.Location = New Point(rcWindow.Right, rcWindow.Top)
                    Else
                        Me.Location = New Point(rcWindow.Left - Me.Width, rcWindow.Top)
                    End If
                End If
            End If
            For Each sidebarProcess As Process In p
                sidebarProcess.Dispose()
            Next

        Catch ex As Exception
            ' Any failure in the process lookup or window query propagates out of Load.
            Throw ex
        End Try


    End Sub

    Private Sub m_btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnOK.Click
        ' The caller reads DialogResult after the form closes to decide whether to keep the Get
        ' values.
        Me.DialogResult = DialogResult.OK

        Me.Close()
    End Sub

    Private Sub m_btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_btnCancel.Click
        Me.DialogResult = DialogResult.Cancel

        Me.Close()
    End Sub

    ''' <summary>
    ''' Returns False only if Process.Start throws. Subject and body are appended without escaping.
    ''' For example, ("x","Hi","Text") yields "mailto:x?subject=Hi&amp;body=Text", and
    ''' ("x","","Text") yields "mailto:x?body=Text".
    ''' </summary>
    Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", _
                              Optional ByVal Body As String = "") As Boolean
        Dim bSuccess As Boolean
        Dim strParams As String

        ' flag to indicate that the command did not fail 
        bSuccess = True

        strParams = EmailAddress

        ' check to see if mailto: is already included
        ' if it is not prepend it!
        If LCase(Strings.Left(strParams, 7)) <> "mailto:" Then
            strParams = "mailto:" & strParams
        End If

        ' add the subject (if one was passed)
        If Subject <> "" Then
            strParams = strParams & "?subject=" & Subject
        End If

        ' add the body (if one was passed)
        If Body <> "" Then
            ' Body is the first query parameter when there is no subject, so it needs "?" instead
            ' of "&".
            strParams = strParams & IIf(Subject = "", "?", "&")
            strParams = strParams & "body=" & Body
        End If

        ' try running it and catching any errors
        Try
            System.Diagnostics.Process.Start(strParams)
        Catch
            ' generically set failure to true
            bSuccess = False
        End Try

        Return bSuccess
    End Function

    Private Sub LinkLabel1_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        ' The empty body means only the subject parameter is added. The success flag is ignored.
        OpenEmail("feedback@mail.example", _
        "Comments - DSShutdown Plugin", "")

    End Sub
End Class
