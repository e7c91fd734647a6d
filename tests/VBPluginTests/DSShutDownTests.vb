Imports System.IO
Imports PluginTests
Imports SidebarHost
Imports Xunit
Imports dsshutdown.Org.Mentalis.Utilities

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test reads or clears WindowsController.Requests, a Shared list kept for the whole run. The
''' assembly attribute above runs tests one at a time so they do not mix requests.
''' </summary>
Public Class DSShutDownTests

    ''' <summary>
    ''' Nothing means a fresh settings file. Passing a saved path reopens those settings, as
    ''' TheEightSettingsAreSavedAndReadBack does.
    ''' </summary>
    Private Shared Function Start(Optional ByVal settings As String = Nothing) As Host
        Dim host As Host = Sidebar.Start(If(settings, Sidebar.NewSettings()), GetType(dsshutdown.Plugin))
        host.Tick()
        Return host
    End Function

    ''' <summary>The visible buttons by skin name ("logoff", "shutdown", ...), left to right, top to bottom.</summary>
    Private Shared Function Shown(ByVal host As Host) As List(Of SkinButton)
        ' The sort key puts rows before columns while Left stays below 10000. For example, Top 0
        ' Left 40 gives 40, and Top 26 Left 5 gives 260005, so the second row follows the first.
        Return host.Panels(0).Window.Controls.OfType(Of SkinButton)().Where(Function(b) b.Visible).OrderBy(Function(b) b.Top * 10000 + b.Left).ToList()
    End Function

    Private Shared Function Button(ByVal host As Host, ByVal skin As String) As SkinButton
        ' Hidden buttons are searched too. First throws InvalidOperationException when no button
        ' has the skin name.
        Return host.Panels(0).Window.Controls.OfType(Of SkinButton)().First(Function(b) b.SkinName = skin)
    End Function

    <Fact>
    Public Sub RegistersThePanel()
        Dim host As Host = Start()
        Assert.Equal("DSShutDown", host.Registered(0).PanelClass)
        host.Close()
    End Sub

    <Fact>
    Public Sub ShowsACentredWrappingRowOfTheChosenButtons()
        Dim host As Host = Start()
        Dim row As List(Of SkinButton) = Shown(host)
        Assert.Equal({"logoff", "shutdown", "reboot"}, row.Select(Function(b) b.SkinName).ToArray())
        Dim panel As Control = host.Panels(0).Window
        ' The left margin minus the right margin must be within one pixel, which allows for an odd
        ' pixel of spare width.
        Assert.InRange(row(0).Left - (panel.Width - row(2).Right), -1, 1)

        ' At 60 pixels only two buttons fit in a row, so the third wraps to a second row.
        panel.Width = 60
        row = Shown(host)
        Assert.Equal(row(0).Top, row(1).Top)
        Assert.True(row(2).Top > row(0).Top)
        ' The height asked for the 60-pixel width must match the two-row layout just checked.
        Assert.Equal(52, host.Panels(0).Panel.GetFitHeight(60))
        host.Close()
    End Sub

    <Fact>
    Public Sub EachButtonAsksFirstThenRequestsTheEnd()
        Dim host As Host = Start()
        ' Requests from earlier tests are cleared so only this test's clicks are counted.
        WindowsController.Requests.Clear()
        Sidebar.AnswerMessage("log off", "No")
        Sidebar.ClickOn(Button(host, "logoff"))
        ' The confirmation was answered No, so the click made no request.
        Assert.Empty(WindowsController.Requests)
        Sidebar.AnswerMessage("restart", "Yes")
        Sidebar.ClickOn(Button(host, "reboot"))
        Assert.Equal({RestartOptions.Reboot}, WindowsController.Requests.ToArray())

        Sidebar.Properties(Of dsshutdown.PropertiesDlg)(host, "m_btnOK", Sub(dialog)
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkConfirm").Checked = False
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkHibernate").Checked = True
                                                                         End Sub)
        Sidebar.ClickOn(Button(host, "hibernate"))
        ' The reboot request sits at index 0, so the hibernate request is the second one. With
        ' confirmation turned off, no answer was prepared for this click.
        Assert.Equal(RestartOptions.Hibernate, WindowsController.Requests(1))
        host.Close()
    End Sub

    <Fact>
    Public Sub PropertiesChooseTheButtonsAndRelayThem()
        Dim host As Host = Start()
        Sidebar.Properties(Of dsshutdown.PropertiesDlg)(host, "m_btnOK", Sub(dialog)
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkLogoff").Checked = False
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkLock").Checked = True
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkSwitchUser").Checked = True
                                                                         End Sub)
        Dim row As List(Of SkinButton) = Shown(host)
        Assert.Equal({"shutdown", "reboot", "lock", "switchuser"}, row.Select(Function(b) b.SkinName).ToArray())
        ' With four buttons the last is row(3), and the row is still centred within a pixel.
        Assert.InRange(row(0).Left - (host.Panels(0).Window.Width - row(3).Right), -1, 1)
        host.Close()
    End Sub

    <Fact>
    Public Sub TheEightSettingsAreSavedAndReadBack()
        Dim host As Host = Start()
        Sidebar.Properties(Of dsshutdown.PropertiesDlg)(host, "m_btnOK", Sub(dialog)
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkConfirm").Checked = False
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkShutdown").Checked = False
                                                                             Sidebar.Named(Of CheckBox)(dialog, "chkSuspend").Checked = True
                                                                         End Sub)
        host.Close()
        ' The host is closed and its window disposed before the settings file is read back.
        host.Window.Dispose()
        Assert.Contains("<ShowSuspend value=""yes"" />", File.ReadAllText(host.SettingsPath))
        host = Start(host.SettingsPath)
        ' The shutdown button stays off after the reload, and suspend is now shown.
        Assert.Equal({"logoff", "reboot", "suspend"}, Shown(host).Select(Function(b) b.SkinName).ToArray())
        WindowsController.Requests.Clear()
        ' Confirmation was saved as off, so this click requests suspend with no message answered.
        Sidebar.ClickOn(Button(host, "suspend"))
        Assert.Equal({RestartOptions.Suspend}, WindowsController.Requests.ToArray())
        host.Close()
    End Sub

End Class
