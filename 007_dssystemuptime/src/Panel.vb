' Shows how long the system has been up in a sidebar panel, reading the Windows "System Up Time"
' performance counter each time the host calls Tick. There are two display modes: a single text
' line drawn by the host's text output, or five digit counters with picture-box separators between
' them, centred in a row. Settings are loaded from the panel XML in Create, edited in
' ShowProperties and written back in Save. ShowHideCounters sets what is visible, and
' ArrangeDigits positions the parts, hides unused ones and sets the fit height. ArrangeDigits only
' ever hides parts, so ShowHideCounters must run before it whenever options change.
Imports DesktopSidebar
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports CounterLib
Imports Microsoft.Win32

Public Class Panel
    Inherits System.Windows.Forms.UserControl
    Implements IPanel, IPanelWindow, IPanelProperties, ITextOutputParent

    ''' <summary>
    ''' Win32 SetParent, used in Create to move this control's window under the host window; handles
    ''' are passed as 32-bit integers, matching the Integer hwnd parameters of the host interfaces.
    ''' </summary>
    Public Declare Function SetParent Lib "user32" (ByVal hwndChild As Integer, ByVal hwndNewParent As Integer) As Integer

    ' Current instance
    Private m_sidebar As ISidebar
    ' Our parent
    Private m_panelParent As IPanelParent
    ' Our configuration
    Private m_panelConfig As IPanelConfig
    ' our cookie
    Private m_panelCookie As Integer
    ' Our text output
    Private m_Uptime As ITextOutput

    Private m_intTickCount As Integer = 0
    ''' <summary>
    ''' When True, uptime shows as one text line in m_Uptime instead of the digit counters; Tick,
    ''' ArrangeDigits and ShowHideCounters all branch on it.
    ''' </summary>
    Private m_bKeepItSimple As Boolean = False
    ''' <summary>
    ''' Milliseconds are displayed only alongside seconds: Tick and ArrangeDigits test the
    ''' milliseconds flag only inside the seconds branch.
    ''' </summary>
    Private m_bShowSeconds As Boolean = True
    Private m_bShowMilliseconds As Boolean = False
    ''' <summary>
    ''' Theme and speed are kept here and copied onto all five counters in Create and after the
    ''' properties dialog; Save writes them as integers.
    ''' </summary>
    Private m_intTheme As CounterNumbersTheme = CounterNumbersTheme.Summer
    Private m_intAnimationSpeed As CounterAnimationSpeed = CounterAnimationSpeed.None

    ''' <summary>
    ''' Height reported to the host by GetFitHeight; it stays 50 until ArrangeDigits measures the
    ''' counters or the text output and stores that height plus 2.
    ''' </summary>
    Private m_intGetFitHeight As Integer = 50

#Region "  Create, Save and Close "

    ''' <summary>
    ''' Called by the host to build the panel. The text output is created before settings are read,
    ''' and InitializeComponent runs after that, so the counters exist only once the loaded theme
    ''' and speed can be applied to them; the Nothing check guards that step.
    ''' </summary>
    Public Sub Create(ByVal hwndParent As Integer, ByVal Sidebar As Sidebar, ByVal parent As IPanelParent, ByVal config As IPanelConfig, ByVal canvas As ICanvas, ByVal configRoot As IXmlNode, ByVal panelConfig As IXmlNode, ByVal settingsRoot As IXmlNode, ByVal panelSettings As IXmlNode, ByVal cookie As Integer) Implements IPanel.Create

        Me.m_sidebar = Sidebar
        Me.m_panelParent = parent
        Me.m_panelCookie = cookie
        Me.m_panelConfig = config

        m_panelParent.SetCaption(Me.m_panelCookie, "System UpTime")

        ' Reparents this control's window into the host window passed in hwndParent.
        SetParent(Me.Handle.ToInt32, hwndParent)

        m_Uptime = m_sidebar.GetControlFactory().CreateTextOutput
        ' Passing Me as the parent routes the text output's callbacks, such as background drawing,
        ' to the ITextOutputParent methods below.
        m_Uptime.Init(m_sidebar.GetGlobalSettings, m_sidebar.GetSkinManager, Me, False)
        m_Uptime.Create(Me.Handle.ToInt32, False)

        InitializeConfigSettings(panelSettings)

        ' Required by the Windows Form Designer
        InitializeComponent()

        If Not Counter1 Is Nothing Then
            Counter1.NumbersTheme = m_intTheme
            Counter1.AnimationSpeed = m_intAnimationSpeed
            Counter2.NumbersTheme = m_intTheme
            Counter2.AnimationSpeed = m_intAnimationSpeed
            Counter3.NumbersTheme = m_intTheme
            Counter3.AnimationSpeed = m_intAnimationSpeed
            Counter4.NumbersTheme = m_intTheme
            Counter4.AnimationSpeed = m_intAnimationSpeed
            Counter5.NumbersTheme = m_intTheme
            Counter5.AnimationSpeed = m_intAnimationSpeed
        End If
    End Sub


    ''' <summary>
    ''' Writes the five settings as child nodes, each with a value attribute; booleans become yes or
    ''' no and the enums their integer values. The node names must match the ones
    ''' InitializeConfigSettings reads.
    ''' </summary>
    Public Sub Save(ByVal panelSettings As IXmlBuilder, ByVal settingsRoot As IXmlBuilder) Implements IPanel.Save

        Dim iX As IXmlBuilder

        iX = panelSettings.AddChild("ShowSeconds")
        iX.AddAttribute("value", IIf(m_bShowSeconds, "yes", "no"))

        iX = panelSettings.AddChild("ShowMilliSeconds")
        iX.AddAttribute("value", IIf(m_bShowMilliseconds, "yes", "no"))

        iX = panelSettings.AddChild("SelectedTheme")
        iX.AddAttribute("value", CInt(m_intTheme))

        iX = panelSettings.AddChild("AnimationSpeed")
        iX.AddAttribute("value", CInt(m_intAnimationSpeed))

        iX = panelSettings.AddChild("KeepItSimple")
        iX.AddAttribute("value", IIf(m_bKeepItSimple, "yes", "no"))

    End Sub


    ''' <summary>
    ''' Closes the host text output and drops the reference; Tick and ArrangeDigits use m_Uptime, so
    ''' they must not run after this.
    ''' </summary>
    Public Sub Close() Implements IPanel.Close

        ' Destroy our window
        Me.m_Uptime.Close()

        Me.m_Uptime = Nothing

    End Sub

#End Region

#Region "  Tick "

    ''' <summary>
    ''' Called by the host on its timer. The uptime is read afresh on each call; if the read fails,
    ''' the display keeps its previous values. The result is always True.
    ''' </summary>
    Public Function Tick(ByVal minute As Boolean) As Boolean Implements IPanel.Tick
        Dim strDays, strHours, strMinutes, strSeconds, strMilliSeconds As String


        If GetAndSetUpTime(strDays, strHours, strMinutes, strSeconds, strMilliSeconds) Then
            ' keep it simple
            If m_bKeepItSimple Then
                ' Example: 5 days, 3 h, 7 min and 9 s give 5.03:07:09 with seconds on, and 42 ms
                ' more gives 5.03:07:09:042 with milliseconds on as well.
                Dim strTemp As String
                ' days
                strTemp = strDays & "." & strHours & ":" & strMinutes


                If m_bShowSeconds Then
                    strTemp &= ":" & strSeconds
                    If m_bShowMilliseconds Then
                        strTemp &= ":" & strMilliSeconds
                    End If
                End If
                m_Uptime.SetText(strTemp)

            Else
                If Not Counter1 Is Nothing Then

                    ' Days are not padded, so the day counter gets one digit per digit of the day
                    ' count; going from 9 to 10 days makes it two digits and forces a new layout,
                    ' because the separator widths come from the width of one day digit.
                    If Counter1.DigitCount <> strDays.Length Then
                        Counter1.DigitCount = strDays.Length
                        ArrangeDigits()
                    End If

                    ' Each counter is written only when its parsed value differs, so unchanged
                    ' counters are not reassigned every tick; Long.Parse turns padded strings such
                    ' as 07 into 7.
                    If Counter1.Value <> Long.Parse(strDays) Then
                        Counter1.Value = Long.Parse(strDays)
                    End If

                    If Counter2.Value <> Long.Parse(strHours) Then
                        Counter2.Value = Long.Parse(strHours)
                    End If

                    If Counter3.Value <> Long.Parse(strMinutes) Then
                        Counter3.Value = Long.Parse(strMinutes)
                    End If
                    ' Hidden seconds and milliseconds counters are not updated, so they hold old
                    ' values until they are turned on again and the next tick runs.
                    If m_bShowSeconds Then
                        If Counter4.Value <> Long.Parse(strSeconds) Then
                            Counter4.Value = Long.Parse(strSeconds)
                        End If
                        If m_bShowMilliseconds Then
                            If Counter5.Value <> Long.Parse(strMilliSeconds) Then
                                Counter5.Value = Long.Parse(strMilliSeconds)
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Showing and laying out the counters waits until the second tick, after the first tick
        ' has set Counter1.DigitCount from the day count. The count then stops at 2, so this runs
        ' only once; later layout comes from Resize, ShowProperties and a new day digit.
        If m_intTickCount = 1 Then
            ShowHideCounters()
            ArrangeDigits()
            m_intTickCount += 1
        Else
            If m_intTickCount < 2 Then
                m_intTickCount += 1
            End If
        End If
        Return True

    End Function
#End Region

    '///////////////////////////////////////////////////////////////////////////////////////////////
    ' IPanelWindow implementation
    '///////////////////////////////////////////////////////////////////////////////////////////////

#Region "  Framework "

    Public Function GetHwnd() As IntPtr Implements IPanelWindow.GetHwnd

        Return Me.Handle

    End Function


    ''' <summary>
    ''' Width is not used; the height stored by ArrangeDigits is returned, or 50 before the first
    ''' layout.
    ''' </summary>
    Public Function GetFitHeight(ByVal width As Integer) As Integer Implements IPanelWindow.GetFitHeight

        Return m_intGetFitHeight

    End Function

#End Region

#Region "  Events "

    ''' <summary>
    ''' Clicks, hover and detail requests from the text output are accepted but do nothing.
    ''' </summary>
    Public Sub OnClick(ByVal textOutput As ITextOutput, ByVal dblclk As Boolean) Implements ITextOutputParent.OnClick
    End Sub


    ''' <summary>
    ''' The text output asks for its background here; drawing the panel background under it matches
    ''' what Panel_Paint draws for the control itself.
    ''' </summary>
    Public Sub OnDrawBackground(ByVal textOutput As ITextOutput, ByVal graphics As IGraphics) Implements ITextOutputParent.OnDrawBackground

        ' Draw background
        m_panelParent.DrawPanelBackground(graphics, Me.m_panelCookie)

    End Sub
    Public Sub OnMouseLeave(ByVal textOutput As ITextOutput) Implements ITextOutputParent.OnMouseLeave
    End Sub

    Public Sub OnShowDetails(ByVal textOutput As ITextOutput) Implements ITextOutputParent.OnShowDetails
    End Sub

    Public Sub OnMouseHover(ByVal textOutput As ITextOutput) Implements ITextOutputParent.OnMouseHover
    End Sub

#End Region

    '///////////////////////////////////////////////////////////////////////////////////////////////
    ' IPanelProperties implementation
    '///////////////////////////////////////////////////////////////////////////////////////////////

    Public Sub ShowProperties(ByVal hwnd As Integer) Implements IPanelProperties.ShowProperties

        ' The dialog is filled with the current settings, and only an OK result copies them back,
        ' so Cancel leaves the panel unchanged. After OK, theme and speed are pushed to all
        ' counters, then ShowHideCounters runs before ArrangeDigits so counters turned back on
        ' become visible again. Any exception is shown as its full text in a modal form instead of
        ' reaching the host.
        Try
            ' Init properties dlg
            Dim dlg As PropertiesDlg = New PropertiesDlg(m_sidebar.GetTranslator)
            dlg.SetShowSeconds(m_bShowSeconds)
            dlg.SetShowMilliSeconds(m_bShowMilliseconds)
            dlg.SetTheme(m_intTheme)
            dlg.SetAnimationSpeed(m_intAnimationSpeed)
            dlg.SetKeepitSimple(m_bKeepItSimple)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                m_bShowSeconds = dlg.GetShowSeconds
                m_bShowMilliseconds = dlg.GetShowMilliSeconds
                m_intTheme = dlg.GetTheme
                m_intAnimationSpeed = dlg.GetAnimationSpeed
                m_bKeepItSimple = dlg.GetKeepItSimple
                Counter1.NumbersTheme = m_intTheme
                Counter1.AnimationSpeed = m_intAnimationSpeed
                Counter2.NumbersTheme = m_intTheme
                Counter2.AnimationSpeed = m_intAnimationSpeed
                Counter3.NumbersTheme = m_intTheme
                Counter3.AnimationSpeed = m_intAnimationSpeed
                Counter4.NumbersTheme = m_intTheme
                Counter4.AnimationSpeed = m_intAnimationSpeed
                Counter5.NumbersTheme = m_intTheme
                Counter5.AnimationSpeed = m_intAnimationSpeed
                ShowHideCounters()
                ArrangeDigits()
            End If
        Catch ex As Exception
            Dim frm As New ZenrodorSucks
            frm.Report = ex.ToString
            frm.ShowDialog()
            frm = Nothing
        End Try
    End Sub


    '///////////////////////////////////////////////////////////////////////////////////////////////
    ' Private methods
    '///////////////////////////////////////////////////////////////////////////////////////////////

    Private Sub Panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Re-centres the counters, or stretches the text output, whenever the host resizes the
        ' panel.
        ArrangeDigits()
    End Sub

    Private Sub Panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' GetHdc locks the Graphics object until ReleaseHdc, so the host draws the panel
        ' background straight onto the device context between the two calls.
        Dim hdc As IntPtr = e.Graphics.GetHdc
        Dim iGraphics As IGraphics

        iGraphics = m_sidebar.CreateGraphics(hdc.ToInt32)

        m_panelParent.DrawPanelBackground(iGraphics, Me.m_panelCookie)

        e.Graphics.ReleaseHdc(hdc)
    End Sub

    ''' <summary>
    ''' Fills the five ByRef strings from the performance counter and returns False if anything
    ''' throws; the strings may then be left unset, and Tick skips the update.
    ''' </summary>
    Private Function GetAndSetUpTime(ByRef days As String, ByRef hours As String, ByRef minutes As String, ByRef seconds As String, ByRef milliseconds As String) As Boolean
        Dim r As Boolean = True

        Try
            Dim pc As PerformanceCounter
            Dim ts As TimeSpan

            ' Initialize the performance counter using its category name (System)
            pc = New PerformanceCounter("System", "System Up Time")
            ' The first NextValue primes the counter and its result is discarded; the second read
            ' supplies the uptime in seconds.
            pc.NextValue()

            ' Example: 450061 seconds becomes 5 days, 5 hours, 1 minute and 1 second.
            ts = TimeSpan.FromSeconds(pc.NextValue())
            pc.Dispose()

            days = ts.Days.ToString
            ' The integer parts are converted to strings implicitly and padded below; days stay
            ' unpadded.
            hours = ts.Hours
            minutes = ts.Minutes
            seconds = ts.Seconds
            milliseconds = ts.Milliseconds

            ' safety checks
            If days.Length < 0 Then
                days = "0"
            End If

            ' Hours, minutes and seconds are left-padded to two digits, so 7 becomes 07; an empty
            ' string becomes 00.
            If hours.Length > 0 Then
                If hours.Length < 2 Then
                    hours = "0" & hours
                End If
            Else
                hours = "00"
            End If

            If minutes.Length > 0 Then
                If minutes.Length < 2 Then
                    minutes = "0" & minutes
                End If
            Else
                minutes = "00"
            End If

            If seconds.Length > 0 Then
                If seconds.Length < 2 Then
                    seconds = "0" & seconds
                End If

            Else
                seconds = "00"
            End If

            ' Milliseconds are padded to three digits by prepending 3 minus the length in zeros:
            ' 42 gets one zero to make 042, and 7 gets two to make 007.
            If milliseconds.Length > 0 Then
                If milliseconds.Length < 3 Then
                    Dim strTemp As String
                    strTemp = ""
                    Dim i As Integer
                    For i = 0 To (3 - milliseconds.Length) - 1
                        strTemp &= "0"
                    Next
                    milliseconds = strTemp & milliseconds

                End If

            Else
                milliseconds = "000"
            End If

        Catch ex As Exception
            r = False
        End Try

        Return r

    End Function

    ''' <summary>
    ''' In simple mode, stretches the text output across the panel at its fit height. Otherwise it
    ''' sizes each separator to half the width of one day digit, adds up the widths of the parts in
    ''' use, and lays them out left to right from a centred start. Exceptions are shown in a modal
    ''' form.
    ''' </summary>
    Private Sub ArrangeDigits()
        Try
            Dim lngWidth As Integer
            Dim lngLeft As Integer

            If m_bKeepItSimple Then
                m_Uptime.MoveWindow(0, 0, Me.Width, m_Uptime.GetFitHeight)
                m_intGetFitHeight = m_Uptime.GetFitHeight + 2
            Else
                If Not PictureBox1 Is Nothing Then
                    ' Example: a day counter 60 wide with 3 digits gives 20 per digit, so each
                    ' separator is 10 wide.
                    PictureBox1.Size = New Size((Counter1.Width / Counter1.DigitCount) / 2, Counter1.Height)
                    PictureBox2.Size = New Size((Counter1.Width / Counter1.DigitCount) / 2, Counter1.Height)
                    PictureBox3.Size = New Size(CInt((Counter1.Width / Counter1.DigitCount) / 2), Counter1.Height)
                    PictureBox4.Size = New Size(CInt((Counter1.Width / Counter1.DigitCount) / 2), Counter1.Height)

                    lngWidth = Counter1.Width _
                                + Counter2.Width _
                                + Counter3.Width _
                                + PictureBox1.Width _
                                + PictureBox2.Width

                    If m_bShowSeconds Then

                        lngWidth += Counter4.Width _
                                + PictureBox3.Width

                        If m_bShowMilliseconds Then
                            lngWidth += Counter5.Width _
                            + PictureBox4.Width

                        End If
                    End If

                    ' Centres the row: a 200-wide panel and a 150-wide row start at 25. A row
                    ' wider than the panel gives a negative start, which is clamped to 0 so the
                    ' row overflows only to the right.
                    lngLeft = (Me.Width - lngWidth) / 2

                    Counter1.Left = IIf((lngLeft > 0), lngLeft, 0)
                    Counter1.Top = 0

                    ' Each part starts where the previous one ends, and all sit at top 0.
                    PictureBox1.Location = New Point(Counter1.Left + Counter1.Width, 0)
                    Counter2.Location = New Point(PictureBox1.Left + PictureBox1.Width, 0)
                    PictureBox2.Location = New Point(Counter2.Left + Counter2.Width, 0)
                    Counter3.Location = New Point(PictureBox2.Left + PictureBox2.Width, 0)
                    If m_bShowSeconds Then
                        PictureBox3.Location = New Point(Counter3.Left + Counter3.Width, 0)
                        Counter4.Location = New Point(PictureBox3.Left + PictureBox3.Width, 0)
                        If m_bShowMilliseconds Then
                            PictureBox4.Location = New Point(Counter4.Left + Counter4.Width, 0)
                            Counter5.Location = New Point(PictureBox4.Left + PictureBox4.Width, 0)
                        Else
                            ' Parts for units that are turned off are hidden here, but this method
                            ' never shows them again; ShowHideCounters does that.
                            PictureBox4.Visible = False
                            Counter5.Visible = False
                        End If
                    Else
                        PictureBox3.Visible = False
                        Counter4.Visible = False
                        PictureBox4.Visible = False
                        Counter5.Visible = False
                    End If

                    ' Fit height follows the day counter, plus 2.
                    m_intGetFitHeight = Counter1.Height + 2

                End If
            End If

        Catch ex As Exception
            Dim frm As New ZenrodorSucks
            frm.Report = ex.ToString
            frm.ShowDialog()
            frm = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets visibility and enabled state from the current options: the text output shows only in
    ''' simple mode, and the counters and separators only otherwise, with the seconds and
    ''' milliseconds counters also gated by their own options. All four separators are turned on
    ''' together here, and ArrangeDigits hides the unused ones.
    ''' </summary>
    Private Sub ShowHideCounters()
        If Not PictureBox1 Is Nothing Then
            m_Uptime.ShowWindow(m_bKeepItSimple)
            PictureBox1.Visible = Not m_bKeepItSimple
            PictureBox1.Enabled = Not m_bKeepItSimple
            PictureBox2.Visible = Not m_bKeepItSimple
            PictureBox2.Enabled = Not m_bKeepItSimple
            PictureBox3.Visible = Not m_bKeepItSimple
            PictureBox3.Enabled = Not m_bKeepItSimple
            PictureBox4.Visible = Not m_bKeepItSimple
            PictureBox4.Enabled = Not m_bKeepItSimple
            Counter1.Visible = Not m_bKeepItSimple
            Counter1.Enabled = Not m_bKeepItSimple
            Counter2.Visible = Not m_bKeepItSimple
            Counter2.Enabled = Not m_bKeepItSimple
            Counter3.Visible = Not m_bKeepItSimple
            Counter3.Enabled = Not m_bKeepItSimple
            Counter4.Visible = IIf(Not m_bKeepItSimple, m_bShowSeconds, False)
            Counter4.Enabled = IIf(Not m_bKeepItSimple, m_bShowSeconds, False)
            Counter5.Visible = IIf(Not m_bKeepItSimple, m_bShowMilliseconds, False)
            Counter5.Enabled = IIf(Not m_bKeepItSimple, m_bShowMilliseconds, False)
        End If
    End Sub

    ''' <summary>
    ''' Reads the settings written by Save. If the root is missing, or any exception occurs while
    ''' reading (for example CInt on a non-numeric value), all five settings are reset to their
    ''' defaults, and values already read are discarded.
    ''' </summary>
    Private Sub InitializeConfigSettings(ByVal root As IXmlNode)
        Dim bError As Boolean = False
        If Not root Is Nothing Then
            Dim iX As IXmlNode
            Dim intSpeed As Integer

            ' Get the nodes
            Try

                iX = root.GetNode("ShowSeconds/")
                m_bShowSeconds = CBool(IIf(iX.GetAttribute("value") = "yes", True, False))
                iX = root.GetNode("ShowMilliSeconds/")
                m_bShowMilliseconds = CBool(IIf(iX.GetAttribute("value") = "yes", True, False))
                iX = root.GetNode("SelectedTheme/")
                m_intTheme = CInt(iX.GetAttribute("value"))
                iX = root.GetNode("AnimationSpeed/")
                intSpeed = CInt(iX.GetAttribute("value"))
                ' Only speeds 0, 40, 60 and 100 are recognised; any other number leaves the speed
                ' as it was before this call.
                Select Case intSpeed
                    Case 0
                        m_intAnimationSpeed = CounterAnimationSpeed.None
                    Case 40
                        m_intAnimationSpeed = CounterAnimationSpeed.Slow
                    Case 60
                        m_intAnimationSpeed = CounterAnimationSpeed.Normal
                    Case 100
                        m_intAnimationSpeed = CounterAnimationSpeed.Fast
                End Select
                iX = root.GetNode("KeepItSimple/")
                m_bKeepItSimple = CBool(IIf(iX.GetAttribute("value") = "yes", True, False))
            Catch ex As Exception
                bError = True
            End Try
        Else
            bError = True
        End If
        If bError Then
            m_intAnimationSpeed = CounterAnimationSpeed.None
            m_bShowSeconds = True
            m_bShowMilliseconds = False
            m_intTheme = CounterNumbersTheme.Summer
            m_bKeepItSimple = False
        End If
        ' AnimationSpeed_0_40_60_100
    End Sub

    ''' <summary>
    ''' Tooltips are set on mouse enter with text from the host translator, so each one follows the
    ''' current language; the other counters do the same for their own units.
    ''' </summary>
    Private Sub Counter1_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Counter1.MouseEnter
        Tip.SetToolTip(Counter1, m_sidebar.GetTranslator.TranslateCommand("DSSystemUptime_Days"))
    End Sub

    Private Sub Counter2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Counter2.MouseEnter
        Tip.SetToolTip(Counter2, m_sidebar.GetTranslator.TranslateCommand("DSSystemUptime_Hours"))
    End Sub

    Private Sub Counter3_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Counter3.MouseEnter
        Tip.SetToolTip(Counter3, m_sidebar.GetTranslator.TranslateCommand("DSSystemUptime_Minutes"))
    End Sub

    Private Sub Counter4_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Counter4.MouseEnter
        Tip.SetToolTip(Counter4, m_sidebar.GetTranslator.TranslateCommand("DSSystemUptime_Seconds"))
    End Sub

    Private Sub Counter5_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Counter5.MouseEnter
        Tip.SetToolTip(Counter5, m_sidebar.GetTranslator.TranslateCommand("DSSystemUptime_Milliseconds"))
    End Sub
End Class
