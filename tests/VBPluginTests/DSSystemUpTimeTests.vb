Imports System.IO
Imports CounterLib
Imports PluginTests
Imports SidebarHost
Imports Xunit

''' <summary>
''' The counters are named Counter1 to Counter5. The tests show Counter1 holds days, Counter2 hours,
''' Counter3 minutes, Counter4 follows chkShowSeconds and Counter5 follows chkShowMilliSeconds.
''' </summary>
Public Class DSSystemUpTimeTests

    ''' <summary>Starts the host and ticks twice: the counters are laid out on the second tick.</summary>
    Private Shared Function Start(Optional ByVal settings As String = Nothing) As Host
        Dim host As Host = Sidebar.Start(If(settings, Sidebar.NewSettings()), GetType(dssystemuptime.Plugin))
        host.Tick()
        host.Tick()
        Return host
    End Function

    Private Shared Function Counter(ByVal host As Host, ByVal n As Integer) As Counter
        Return Sidebar.Named(Of Counter)(host.Panels(0).Window, "Counter" & n)
    End Function

    Private Shared Function UpTime() As TimeSpan
        ' The first field of /proc/uptime is the seconds since boot. It is parsed with the
        ' invariant culture so its decimal point reads the same in any locale.
        Return TimeSpan.FromSeconds(Double.Parse(File.ReadAllText("/proc/uptime").Split(" "c)(0), Globalization.CultureInfo.InvariantCulture))
    End Function

    <Fact>
    Public Sub RegistersThePanel()
        Dim host As Host = Start()
        Assert.Equal("DSSystemUpTime", host.Registered(0).PanelClass)
        host.Close()
    End Sub

    <Fact>
    Public Sub EachTickShowsTheUpTimeAsCountersWithTooltips()
        Dim host As Host = Start()
        Dim now As TimeSpan = UpTime()
        Assert.Equal(CLng(now.Days), Counter(host, 1).Value)
        Assert.Equal(CLng(now.Hours), Counter(host, 2).Value)
        ' The minute may roll over between the tick and this read. For example, a tick at 12:59.9
        ' shows 12 while the read at 13:00.1 gives 13, so one minute less is accepted.
        Assert.InRange(Counter(host, 3).Value, CLng(now.Minutes) - 1, CLng(now.Minutes))
        Assert.True(Counter(host, 4).Visible)
        Assert.False(Counter(host, 5).Visible)
        ' The holder is two pixels taller than a counter.
        Assert.Equal(Counter(host, 1).Height + 2, host.Panels(0).Holder.Height)

        Sidebar.Raise(Counter(host, 2), "OnMouseEnter", EventArgs.Empty)
        ' Tip is a non-public property, so it is read by reflection after the mouse enters counter
        ' 2.
        Dim tip As ToolTip = host.Panels(0).Window.GetType().GetProperty("Tip", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(host.Panels(0).Window)
        Assert.Equal("DSSystemUptime_Hours", tip.GetToolTip(Counter(host, 2)))

        Sidebar.Properties(Of dssystemuptime.PropertiesDlg)(host, "m_btnOK", Sub(dialog) Sidebar.Named(Of CheckBox)(dialog, "chkSimple").Checked = True)
        ' One more tick is needed before the simple text line replaces the counters.
        host.Tick()
        Dim line As TextOutput = Sidebar.Find(Of TextOutput)(host.Panels(0).Window)
        Assert.True(line.Visible)
        Assert.False(Counter(host, 1).Visible)
        now = UpTime()
        ' Only the start is checked: days, a dot and hours padded to two digits. The minutes and
        ' seconds may have moved on since the tick.
        Assert.StartsWith(now.Days & "." & now.Hours.ToString("00") & ":", line.Text)
        Assert.Matches("^\d+\.\d\d:\d\d:\d\d$", line.Text)
        host.Close()
    End Sub

    <Fact>
    Public Sub ADayCountGainingADigitLaysTheRowOutAgain()
        Dim host As Host = Start()
        ' The counter is opened writable (readOnly False) so the test can set the uptime itself.
        Dim upTime As New Diagnostics.PerformanceCounter("System", "System Up Time", False)
        For Each days As Integer In {9, 10}
            ' The raw value is in seconds: 9 days is 777600 and 10 days is 864000. The day count
            ' thus grows from one digit to two.
            upTime.RawValue = days * 86400L
            host.Panels(0).Panel.Tick(False)
        Next
        Assert.Equal(2, Counter(host, 1).DigitCount)
        ' After the relayout, PictureBox1 starts exactly at counter 1's new right edge.
        Assert.Equal(Counter(host, 1).Right, Sidebar.Named(Of PictureBox)(host.Panels(0).Window, "PictureBox1").Left)
        host.Close()
    End Sub

    <Fact>
    Public Sub PropertiesApplyThemeSpeedAndDigitsAndShowAbout()
        Dim host As Host = Start()
        Dim preview As Drawing.Image = Nothing
        Dim aboutShown As Boolean = False
        Sidebar.Properties(Of dssystemuptime.PropertiesDlg)(host, "m_btnOK", Sub(dialog)
                                                                                 Sidebar.Named(Of CheckBox)(dialog, "chkShowMilliSeconds").Checked = True
                                                                                 ' Theme index 2 is Theme03, since the enum starts at
                                                                                 ' Summer = 1. Animation index 3 gives Fast, as
                                                                                 ' checked below.
                                                                                 Sidebar.Named(Of ComboBox)(dialog, "cboThemes").SelectedIndex = 2
                                                                                 Sidebar.Named(Of ComboBox)(dialog, "cboAnimate").SelectedIndex = 3
                                                                                 ' The preview is read while the dialog is still
                                                                                 ' open.
                                                                                 preview = Sidebar.Named(Of PictureBox)(dialog, "picView").Image
                                                                                 ' The callback is registered before btnAbout is
                                                                                 ' clicked, so it runs when About appears. The About
                                                                                 ' form must be closed by the end, as checked below.
                                                                                 Sidebar.WhenShown(Of dssystemuptime.About)(Sub(about)
                                                                                                                                aboutShown = True
                                                                                                                                Sidebar.Raise(Sidebar.Named(Of LinkLabel)(about, "LinkLabel1"), "OnLinkClicked", New LinkLabelLinkClickedEventArgs(Nothing))
                                                                                                                            End Sub)
                                                                                 Sidebar.Click(dialog, "btnAbout")
                                                                             End Sub)
        Assert.NotNull(preview)
        Assert.True(aboutShown)
        ' The theme applies to every counter, not only to the one whose speed is checked.
        Assert.Equal(CounterNumbersTheme.Theme03, Counter(host, 1).NumbersTheme)
        Assert.Equal(CounterAnimationSpeed.Fast, Counter(host, 5).AnimationSpeed)
        Assert.True(Counter(host, 5).Visible)
        Assert.Empty(Application.OpenForms.OfType(Of dssystemuptime.About)())
        host.Close()
    End Sub

    <Fact>
    Public Sub TheErrorFormSendsItsReportAndCloses()
        ' The report text is set before the form is shown. The btnEmail click must close the form
        ' so that ShowDialog returns.
        Dim report As New dssystemuptime.ZenrodorSucks
        report.Report = "something failed"
        Sidebar.WhenShown(Of dssystemuptime.ZenrodorSucks)(Sub(form) Sidebar.Click(form, "btnEmail"))
        report.ShowDialog()
        Assert.False(report.Visible)
    End Sub

    <Fact>
    Public Sub TheFiveSettingsAreSavedAndReadBack()
        Dim host As Host = Start()
        Sidebar.Properties(Of dssystemuptime.PropertiesDlg)(host, "m_btnOK", Sub(dialog)
                                                                                 Sidebar.Named(Of CheckBox)(dialog, "chkShowSeconds").Checked = False
                                                                                 Sidebar.Named(Of ComboBox)(dialog, "cboThemes").SelectedIndex = 4
                                                                                 Sidebar.Named(Of ComboBox)(dialog, "cboAnimate").SelectedIndex = 1
                                                                             End Sub)
        host.Close()
        host.Window.Dispose()
        ' The speed is saved as its number: index 1 is Slow, which is 40.
        Assert.Contains("<AnimationSpeed value=""40"" />", File.ReadAllText(host.SettingsPath))
        host = Start(host.SettingsPath)
        Assert.Equal(CounterNumbersTheme.Theme05, Counter(host, 2).NumbersTheme)
        Assert.Equal(CounterAnimationSpeed.Slow, Counter(host, 2).AnimationSpeed)
        ' chkShowSeconds was saved as off, so Counter4 stays hidden after the reload.
        Assert.False(Counter(host, 4).Visible)
        host.Close()
    End Sub

End Class
