''' <summary>
''' Shows an about dialog whose caption, labels and button text are all read from the translator
''' given to the constructor, and which displays the running assembly's version. On load it tries to
''' sit beside the first process named "sidebar" by reading that window's screen rectangle through
''' GetWindowRect. Any exception during placement is swallowed, so the form then keeps its default
''' location. The link label builds a comments email through OpenEmail and closes the dialog.
''' </summary>
Public Class About
    Inherits System.Windows.Forms.Form

#Region "Class Declarations"
    'class member variables
    Private m_objTranslator As DesktopSidebar.ITranslator

    'win32 declaration to get window dimensions
    Public Declare Function GetWindowRect Lib "user32" (ByVal hwnd As Integer, ByRef lpRect As RECT) As Integer
    ''' <summary>
    ''' Field order follows the Win32 RECT layout (left, top, right, bottom in screen coordinates),
    ''' because GetWindowRect fills this structure ByRef, so reordering the fields would mix up the
    ''' values.
    ''' </summary>
    Public Structure RECT
        Public Left As Integer
        Public Top As Integer
        Public Right As Integer
        Public Bottom As Integer
    End Structure

#End Region

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' The translator is only stored here and is first used in About_Load, so it must not be
    ''' Nothing or loading the form throws.
    ''' </summary>
    Public Sub New(ByVal translator As DesktopSidebar.ITranslator)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
        m_objTranslator = translator
    End Sub

#End Region

#Region "Form Events"
    Private Sub About_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = m_objTranslator.GetDialogCaption("DSSystemUptime_About")
        lblAuthor.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Author")
        lblCompany.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Company")
        lblVersion.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Version")
        LinkLabel1.Text = m_objTranslator.TranslateCommand("DSSystemUptime_Comments")
        btnOK.Text = m_objTranslator.TranslateCommand("DSSystemUptime_OK")

        'get assembly version
        Dim curr_assembly As Reflection.Assembly = Me.GetType().Assembly
        ' The version is shown in four parts, for example 1.2.0.0.
        Dim myVersion As System.Version = curr_assembly.GetName.Version
        lblRetrievedVersion.Text = myVersion.ToString()

        'try to place the form in a decent location beside the sidebar
        Try
            ' If several processes share this name only the first is used, and with none the form
            ' stays where it is.
            Dim procDockableSidebar As System.Diagnostics.Process() = System.Diagnostics.Process.GetProcessesByName("sidebar")
            If procDockableSidebar.Length > 0 Then
                'just use first element
                Dim proc As System.Diagnostics.Process = procDockableSidebar(0)
                Dim handle = proc.MainWindowHandle
                Dim oDims As New RECT
                'get the window dimensions
                If (GetWindowRect(handle.ToInt32, oDims) > 0) Then
                    'determine to put on left or right
                    If Not oDims.Left < 500 Then
                        Me.Location = New Point(oDims.Left - Me.Width, oDims.Top)
                    Else
                        Me.Location = New Point(oDims.Right, oDims.Top)
                    End If
                End If
            End If
        Catch ex As Exception
            'purposely ignore all exceptions
        End Try
    End Sub
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The dialog closes whether or not a mail client could be started.
    ''' </summary>
    Private Sub LinkLabel1_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabel1.LinkClicked
        Me.OpenEmail("jordan@mail.example", "Comments - DSSystemUptime Plugin", "")
        Me.Close()
    End Sub
#End Region

#Region "Email Method"
    ''' <summary>
    ''' Builds a mailto URI from the address, subject and body, hands it to the shell's default
    ''' handler, and returns False only when Process.Start throws.
    ''' </summary>
    Public Function OpenEmail(ByVal EmailAddress As String, Optional ByVal Subject As String = "", Optional ByVal Body As String = "") As Boolean

        Dim retVal As Boolean = True
        Dim strEmail As String = EmailAddress

        ' Strings.Left returns the whole string when it is shorter than 7 characters, and the
        ' check ignores case, so an existing "MAILTO:" prefix is not doubled.
        If LCase(Strings.Left(strEmail, 7)) <> "mailto:" Then
            strEmail = "mailto:" & strEmail
        End If
        If Subject <> "" Then
            strEmail = strEmail & "?subject=" & Uri.EscapeDataString(Subject)
        End If
        If Body <> "" Then
            ' The body joins with "?" when there is no subject, otherwise with "&"; for example,
            ' subject "Hi there" and body "a&b" give "?subject=Hi%20there&body=a%26b".
            strEmail = strEmail & IIf(Subject = "", "?", "&") & "body=" & Uri.EscapeDataString(Body)
        End If

        Try
            System.Diagnostics.Process.Start(strEmail)
        Catch
            ' do nothing right now if we can't fire an email from here
            retVal = False
        End Try
        Return retVal
    End Function
#End Region

End Class
