' Hosts a wrapping strip of up to seven skinned buttons inside a sidebar panel. After an optional
' Yes/No prompt the buttons log off, shut down, restart, hibernate, suspend or lock the
' workstation, and switch user also locks it. The sidebar calls Create first, which re-parents the
' window, builds every button and loads the saved show and confirm flags. The first Tick after
' that applies visibility and lays the buttons out, ShowProperties edits the same flags through a
' dialog and lays out again, Save writes them back as yes/no attributes, and Close releases the
' buttons. The show flags and the visible-button count are shared state that must agree, because
' ArrangeButtons makes exactly one slot per counted button.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports DesktopSidebar
Imports System.Threading
Imports dsshutdown.Org.Mentalis.Utilities


''' <summary>
''' Summary of Panel.
''' </summary>
Partial Public Class Panel
    Implements IPanel, IPanelWindow, IPanelProperties, ISkinButtonParent

    ''' <summary>
    ''' Host sidebar that supplies the skin manager, the control factory, the translator for the
    ''' properties dialog and the graphics wrapper used in painting; it is set in Create, and every
    ''' later method that draws or builds relies on it.
    ''' </summary>
    Private m_sidebar As ISidebar
    Private m_panelParent As IPanelParent
    Private m_panelConfig As IPanelConfig
    ''' <summary>
    ''' Passed back on every call into m_panelParent so the parent can tell which panel is asking.
    ''' </summary>
    Private m_panelCookie As Integer
    ''' <summary>
    ''' Records where one button was placed and which command it carries; ArrangeButtons fills
    ''' m_arlButtons with one of these per placed button each time it runs.
    ''' </summary>
    Private Structure ButtonLocation
        Public region As Rectangle
        Public type As ButtonType
    End Structure
    ''' <summary>
    ''' Each value is the command id its button's Init gets in Create.
    ''' </summary>
    Private enum ButtonType
        LOGOFF = 100
        SHUTDOWN = 101
        RESTART = 102
        LOCK = 103
        HIBERNATE = 104
        SUSPEND = 105
        SWITCHUSER = 106
    End Enum

    ''' <summary>
    ''' Stays False until the first Tick after Create has built the buttons; Panel_Resize skips
    ''' layout while it is False.
    ''' </summary>
    Private m_bInitialized As Boolean = false
    ''' <summary>
    ''' Count of show flags that are True. ArrangeButtons computes exactly this many slots and stops
    ''' handing them out once it reaches this count, so the value must be recounted whenever a flag
    ''' changes.
    ''' </summary>
    Private m_intNumButtonsVisible As Integer
    ''' <summary>
    ''' Height reported by GetFitHeight; it is 24 until the first ArrangeButtons replaces it with
    ''' the height of the laid-out rows.
    ''' </summary>
    Private m_intGetFitHeight As Integer = 24
    Private m_bAskConfirm As Boolean = true

    ''' <summary>
    ''' Defaults that apply only until InitializeConfigSettings overwrites them from the saved
    ''' settings or from its fallback values.
    ''' </summary>
    Private m_bShowLogOff As Boolean = true
    Private m_bShowShutdown As Boolean = true
    Private m_bShowRestart As Boolean = true
    Private m_bShowLock As Boolean = true
    Private m_bShowHibernate As Boolean = false
    Private m_bShowSuspend As Boolean = false
    Private m_bShowSwitchUser As Boolean = false

    Private m_btnLogOff As ISkinButton
    Private m_btnShutdown As ISkinButton
    Private m_btnRestart As ISkinButton
    Private m_btnLock As ISkinButton
    Private m_btnHibernate As ISkinButton
    Private m_btnSuspend As ISkinButton
    Private m_btnSwitchUser As ISkinButton

    ''' <summary>
    ''' Every button shares one size, read in Create from the image of the shutdown skin element,
    ''' whatever the other buttons' images measure.
    ''' </summary>
    Private m_intButtonWidth As Integer
    Private m_intButtonHeight As Integer
    ''' <summary>
    ''' Horizontal gap in pixels between buttons on a row; ArrangeButtons also adds it once below
    ''' the last row when it computes the fit height.
    ''' </summary>
    Private m_intWidthPadding As Integer = 2

    Private m_arlButtons As New ArrayList()

    Public sub New()
        MyBase.New
    End Sub

    ''' <summary>
    ''' Window handles are passed here as 32-bit integers, which is why Create converts Handle with
    ''' ToInt32.
    ''' </summary>
    Public Declare Function SetParent Lib "user32.dll" (ByVal hwndChild As Int32, ByVal hwndNewParent As Int32) As Int32

    Public Declare Function LockWorkStation Lib "user32.dll" () As Long

    ''' <summary>
    ''' Called once by the sidebar. It stores the host references, sets the caption, embeds this
    ''' control's window under hwndParent, switches to user-drawn double-buffered painting, builds
    ''' all seven buttons and then reads the settings. Visibility and positions are not applied
    ''' here; the first Tick does that once m_btnLogOff exists.
    ''' </summary>
    public Sub Create (hwndParent As Integer, _
                Sidebar As Sidebar, _
                parent As IPanelParent, _
                config As IPanelConfig, _
                canvas As ICanvas, _
                configRoot As IXmlNode, _
                panelConfig As IXmlNode, _
                settingsRoot As IXmlNode, _
                panelSettings As IXmlNode, _
                cookie As Integer) Implements IPanel.Create

        m_sidebar = Sidebar
        m_panelParent = parent
        m_panelCookie = cookie
        m_panelConfig = config


        ' The parent and the cookie must be stored before this call because it uses both.
        m_panelParent.SetCaption( m_panelCookie, "System ShutDown")

        ' Makes this control's window a child of the window the sidebar supplied, so it shows
        ' inside the panel area.
        SetParent(Handle.ToInt32, hwndParent)

        ' With UserPaint and Opaque set the control skips its own background erase, which leaves
        ' Panel_Paint to have the parent draw the skinned background; DoubleBuffer together with
        ' AllPaintingInWmPaint avoids flicker while this happens.
        Me.SetStyle( ControlStyles.AllPaintingInWmPaint OR ControlStyles.UserPaint OR ControlStyles.DoubleBuffer OR ControlStyles.Opaque, True)


        'Initialize Theme
        Try
            ' The size of this one image sets m_intButtonWidth and m_intButtonHeight, which
            ' ArrangeButtons then applies to every button.
            Dim mgr As ISkinManager = m_sidebar.GetSkinManager
            Dim img As ISkinElement = mgr.GetCustom("dsshutdown.shutdown", ESkinState.normal)
            Dim sz As tagSIZE = img.GetImageSize
            m_intButtonHeight = sz.cy
            m_intButtonWidth = sz.cx

            ' Each button goes through the same three steps: it is obtained from the sidebar's
            ' control factory, Init gives it the skin manager, this panel as its parent and the
            ' same skin id twice, and Create builds its window under this control. Passing Me as
            ' the parent routes its OnClick and OnDrawBackground to this class.
            m_btnLogOff = m_sidebar.GetControlFactory.CreateSkinButton
            ' Each button's command id is its ButtonType, which OnClick switches on.
            m_btnLogOff.Init(mgr, Me, mgr.Name2Id("dsshutdown.logoff"), mgr.Name2Id("dsshutdown.logoff"), ButtonType.LOGOFF)
            m_btnLogOff.Create(Me.Handle.ToInt32, True)

            m_btnShutdown = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnShutdown.Init(mgr, Me, mgr.Name2Id("dsshutdown.shutdown"), mgr.Name2Id("dsshutdown.shutdown"), ButtonType.SHUTDOWN)
            m_btnShutdown.Create(Me.Handle.ToInt32, True)

            m_btnRestart = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnRestart.Init(mgr, Me, mgr.Name2Id("dsshutdown.reboot"), mgr.Name2Id("dsshutdown.reboot"), ButtonType.RESTART)
            m_btnRestart.Create(Me.Handle.ToInt32, True)

            m_btnLock = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnLock.Init(mgr, Me, mgr.Name2Id("dsshutdown.lock"), mgr.Name2Id("dsshutdown.lock"), ButtonType.LOCK)
            m_btnLock.Create(Me.Handle.ToInt32, True)

            m_btnHibernate = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnHibernate.Init(mgr, Me, mgr.Name2Id("dsshutdown.hibernate"), mgr.Name2Id("dsshutdown.hibernate"), ButtonType.HIBERNATE)
            m_btnHibernate.Create(Me.Handle.ToInt32, True)

            m_btnSuspend = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnSuspend.Init(mgr, Me, mgr.Name2Id("dsshutdown.suspend"), mgr.Name2Id("dsshutdown.suspend"), ButtonType.SUSPEND)
            m_btnSuspend.Create(Me.Handle.ToInt32, True)

            m_btnSwitchUser = m_sidebar.GetControlFactory.CreateSkinButton()
            m_btnSwitchUser.Init(mgr, Me, mgr.Name2Id("dsshutdown.switchuser"), mgr.Name2Id("dsshutdown.switchuser"), ButtonType.SWITCHUSER)
            m_btnSwitchUser.Create(Me.Handle.ToInt32, True)

        Catch ex As Exception
            ' Any failure while building the buttons is rethrown, so Create stops before the
            ' settings are read and the sidebar receives the error.
            Throw ex
        End Try


        'Intit config Settings
        InitializeConfigSettings(panelSettings)

        InitializeComponent


    End Sub

    ''' <summary>
    ''' Writes each flag as a child element named after the setting, with a value attribute of yes
    ''' or no. These element names must match the ones InitializeConfigSettings looks up, or the
    ''' saved value will not be read back.
    ''' </summary>
    public sub Save(panelSettings As IXmlBuilder, settingsRoot As IXmlBuilder) Implements IPanel.Save
        Try

            Dim nodeSetting As IXmlBuilder

            nodeSetting = panelSettings.AddChild("AskConfirm")
            nodeSetting.AddAttribute("value", iif(m_bAskConfirm, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowLogOff")
            nodeSetting.AddAttribute("value", iif(m_bShowLogOff, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowShutdown")
            nodeSetting.AddAttribute("value", iif(m_bShowShutdown, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowRestart")
            nodeSetting.AddAttribute("value", iif(m_bShowRestart, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowLock")
            nodeSetting.AddAttribute("value", iif(m_bShowLock, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowHibernate")
            nodeSetting.AddAttribute("value", iif(m_bShowHibernate, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowSuspend")
            nodeSetting.AddAttribute("value", iif(m_bShowSuspend, "yes", "no"))

            nodeSetting = panelSettings.AddChild("ShowSwitchUser")
            nodeSetting.AddAttribute("value", iif(m_bShowSwitchUser, "yes", "no"))

        Catch ex As Exception
            ' The full exception text is shown in a ZenrodorSucks dialog and the panel carries on
            ' without rethrowing; the other handlers in this class follow the same pattern.
            Dim frmError As New ZenrodorSucks
            frmError.Report = ex.ToString
            frmError.ShowDialog
            frmError = Nothing
        End Try

    end sub

    ''' <summary>
    ''' Releases each button; this needs Create to have built all seven, because none of the fields
    ''' is checked for Nothing.
    ''' </summary>
    public sub Close() Implements IPanel.Close
        m_btnHibernate.Close

        m_btnLogOff.Close
        m_btnLock.Close
        m_btnShutdown.Close
        m_btnRestart.Close
        m_btnSuspend.Close
        m_btnSwitchUser.Close

    end sub

    ''' <summary>
    ''' Receives the command id each button was given at Init, which equals its ButtonType value.
    ''' Each case asks for Yes/No confirmation only when m_bAskConfirm is set, and answering No
    ''' cancels the action. Any exception from the action is shown in the error dialog instead of
    ''' reaching the button.
    ''' </summary>
    public sub OnClick(button As ISkinButton, commandId As Integer) Implements ISkinButtonParent.OnClick

        Select Case commandId

            Case ButtonType.LOGOFF
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to log off this session. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If
                    End If

                    If ok Then
                        ' Every WindowsController case passes True as the second argument; only
                        ' the RestartOptions value differs between the cases.
                        WindowsController.ExitWindows(RestartOptions.LogOff, True)
                    End If

                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try


            Case ButtonType.SHUTDOWN
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to shutdown your computer. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If
                    End If

                    If ok Then
                        WindowsController.ExitWindows(RestartOptions.ShutDown, True)
                    End If

                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try


            Case ButtonType.RESTART
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to restart your computer. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If

                    End If

                    If ok Then
                        WindowsController.ExitWindows(RestartOptions.Reboot, True)
                    End If
                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try

            Case ButtonType.LOCK
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to lock your workstation. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If
                    End If

                    If ok Then
                        ' Locks through the user32 function declared above, not through
                        ' WindowsController, and its return value is ignored.
                        LockWorkStation
                    End If
                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try

            Case ButtonType.HIBERNATE
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to hibernate your computer. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If
                    End If

                    If ok Then
                        WindowsController.ExitWindows(RestartOptions.Hibernate, True)
                    End If
                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try

            Case ButtonType.SUSPEND
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to suspend your computer. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If
                    End If

                    If ok Then
                        WindowsController.ExitWindows(RestartOptions.Suspend, True)
                    End If

                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try

            Case ButtonType.SWITCHUSER
                Try
                    Dim ok As Boolean = true
                    If m_bAskConfirm Then
                        If MsgBox("You are about to switch users. Continue?", _
                                MsgBoxStyle.YesNo, _
                                "Contine?") = MsgBoxResult.No Then
                            ok = False
                        End If

                    End If

                    If ok Then
                        ' Switch user makes the same LockWorkStation call as the lock button.
                        LockWorkStation
                    End If
                Catch ex As Exception
                    Dim frmError As New ZenrodorSucks
                    frmError.Report = ex.ToString
                    frmError.ShowDialog
                    frmError = Nothing
                End Try
        End Select


    end sub

    ''' <summary>
    ''' Has the panel parent paint behind a skin button so it matches the panel background,
    ''' identifying the button by its window handle together with this panel's cookie.
    ''' </summary>
    public sub OnDrawBackground(button As ISkinButton, graphics As IGraphics) Implements ISkinButtonParent.OnDrawBackground
        m_panelParent.DrawControlBackground(graphics, m_panelCookie, button.GetHwnd)
    end sub

    ''' <summary>
    ''' Does the layout once. The first Tick that finds m_btnLogOff set marks the panel initialized,
    ''' applies visibility, arranges the buttons and returns False; every other call returns True
    ''' and does nothing. Until this runs, resizes do not trigger layout.
    ''' </summary>
    public function Tick(minute As Boolean) As Boolean Implements IPanel.Tick
        If m_bInitialized = False And Not (m_btnLogOff Is Nothing) Then
            m_bInitialized = True
            ShowHideButtons
            ArrangeButtons
            Return False
        End If
        Return True
    end function

    public function GetHwnd() As IntPtr Implements IPanelWindow.GetHwnd
        Return Handle
    end function

    ''' <summary>
    ''' Ignores the width argument and returns the height from the last ArrangeButtons run, which
    ''' was computed for the panel width at that moment.
    ''' </summary>
    public function GetFitHeight(width As Integer) As Integer Implements IPanelWindow.GetFitHeight
        Return m_intGetFitHeight
    end function

    ''' <summary>
    ''' Seeds the dialog with the current flags and copies them back only on OK, so Cancel changes
    ''' nothing. After OK the visible count is rebuilt from zero, because ArrangeButtons depends on
    ''' it matching the flags, and then visibility and layout are redone at once, even if Tick has
    ''' not yet run.
    ''' </summary>
    public Sub ShowProperties( hwnd As Integer ) Implements IPanelProperties.ShowProperties
        Dim dlg As New PropertiesDlg(m_sidebar.GetTranslator)

        dlg.SetAskConfirm(m_bAskConfirm)

        dlg.SetShowHibernate( m_bShowHibernate )
        dlg.SetShowLock( m_bShowLock )
        dlg.SetShowRestart( m_bShowRestart )
        dlg.SetShowShutdown( m_bShowShutdown )
        dlg.SetShowSuspend( m_bShowSuspend )

        dlg.SetShowLogoff( m_bShowLogOff )
        dlg.SetShowSwitchUser( m_bShowSwitchUser )
        

        If (dlg.ShowDialog( Me ) = DialogResult.OK) Then
            m_bShowHibernate = dlg.GetShowHibernate
            m_bShowLock = dlg.GetShowLock
            m_bShowRestart = dlg.GetShowRestart
            m_bShowShutdown = dlg.GetShowShutdown
            m_bShowSuspend = dlg.GetShowSuspend

            m_bShowLogOff = dlg.GetShowLogoff
            m_bAskConfirm = dlg.GetAskConfirm
            m_bShowSwitchUser = dlg.GetShowSwitchUser

            m_intNumButtonsVisible = 0
            m_intNumButtonsVisible += IIf( m_bShowLogOff, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowShutdown, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowRestart, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowLock, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowHibernate, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowSuspend, 1, 0 )
            m_intNumButtonsVisible += IIf( m_bShowSwitchUser, 1, 0 )

            ShowHideButtons
            ArrangeButtons
        End If
    end sub

    ''' <summary>
    ''' Lays the buttons out again on every resize once Tick has initialized the panel; earlier
    ''' resizes are ignored because the first Tick arranges them anyway.
    ''' </summary>
    private sub Panel_Resize( sender As Object, e As EventArgs ) Handles MyBase.Resize
        If m_bInitialized = True Then
            ArrangeButtons
        End If
    end sub

    ''' <summary>
    ''' Takes the raw device context from the GDI+ Graphics, wraps it in the sidebar's graphics
    ''' object and has the parent paint the skinned panel background. ReleaseHdc must follow so that
    ''' the GDI+ Graphics can be used again.
    ''' </summary>
    private sub Panel_Paint( sender As Object, e As PaintEventArgs ) Handles MyBase.Paint
        Dim hdc As IntPtr = e.Graphics.GetHdc
        Dim graphics As IGraphics = m_sidebar.CreateGraphics( hdc.ToInt32 )
        m_panelParent.DrawPanelBackground( graphics, m_panelCookie )
        e.Graphics.ReleaseHdc(hdc)
    end sub

    ''' <summary>
    ''' Reads each flag from a child node's value attribute: exactly "yes" gives True and any other
    ''' text gives False. The counts are added onto m_intNumButtonsVisible, which relies on it still
    ''' being zero, and Create is the only caller.
    ''' </summary>
    Private Sub InitializeConfigSettings(root As IXmlNode)
        Dim ConfigError As Boolean = False

        If Not root Is Nothing Then
            Try
                Dim node As IXmlNode
                node = root.GetNode("AskConfirm/")
                m_bAskConfirm = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowLogOff/")
                m_bShowLogOff = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowShutdown/")
                m_bShowShutdown = IIf((node.GetAttribute("value") = "yes"), True, False)

                node = root.GetNode("ShowRestart/")
                m_bShowRestart = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowLock/")
                m_bShowLock = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowHibernate/")
                m_bShowHibernate = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowSuspend/")
                m_bShowSuspend = IIf( (node.GetAttribute("value") = "yes" ), true, false )

                node = root.GetNode("ShowSwitchUser/")
                m_bShowSwitchUser = IIf((node.GetAttribute("value") = "yes"), True, False)

                ' Counting happens only after every node has been read, so a failure part way
                ' through leaves the count untouched for the fallback below.
                m_intNumButtonsVisible += IIf( m_bShowLogOff, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowShutdown, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowRestart, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowLock, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowHibernate, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowSuspend, 1, 0 )
                m_intNumButtonsVisible += IIf( m_bShowSwitchUser, 1, 0 )

            Catch ex As Exception
                ConfigError = True
            End Try

        Else
            ConfigError = True
        End If

        ' Applies on a missing root or on any read error, and overwrites any flags already read.
        ' Confirmation is turned on, log off, shutdown and restart are shown, lock, hibernate and
        ' suspend are hidden, and the count is set to 3 to match the three shown flags.
        If ConfigError Then
            m_bAskConfirm = True
            m_bShowLogOff = True
            m_bShowShutdown = True
            m_bShowRestart = True
            m_bShowLock = False
            m_bShowHibernate = False
            m_bShowSuspend = False

            m_intNumButtonsVisible = 3
        End If
    End Sub

    ''' <summary>
    ''' Shows or hides each button window according to its flag. Only m_btnLogOff is tested for
    ''' Nothing, since Create builds all seven in one block, so the method does nothing before
    ''' Create.
    ''' </summary>
    Private Sub ShowHideButtons()
        Try
            If Not (m_btnLogOff Is Nothing) Then

                m_btnHibernate.ShowWindow(m_bShowHibernate)
                m_btnLogOff.ShowWindow(m_bShowLogOff)
                m_btnShutdown.ShowWindow(m_bShowShutdown)
                m_btnSuspend.ShowWindow(m_bShowSuspend)
                m_btnLock.ShowWindow(m_bShowLock)
                m_btnRestart.ShowWindow(m_bShowRestart)
                m_btnSwitchUser.ShowWindow(m_bShowSwitchUser)
            End If

        Catch ex As Exception
            Dim frmError As New ZenrodorSucks
            frmError.Report = ex.ToString
            frmError.ShowDialog
            frmError = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Lays the visible buttons out in rows. It first computes one slot per visible button, left to
    ''' right with m_intWidthPadding between them, and wraps to a new row when the next button would
    ''' not end before the right edge. Each finished row is centred, the slots are then handed to
    ''' the shown buttons in a fixed order, and the fit height is updated.
    ''' </summary>
    Private Sub ArrangeButtons()
        Dim i As Integer
        Try
            If m_intNumButtonsVisible > 0 Then
                Dim arlButtonLocations As New ArrayList()

                Dim width As Integer = Me.Width
                ' A panel narrower than one button's height skips layout entirely, which keeps the
                ' previous positions and fit height.
                If width < m_intButtonHeight Then Exit Sub

                Dim offsetX As Integer = 0
                Dim offsetY As Integer = 0

                ' Layout is suspended while the buttons move and is resumed without forcing a
                ' layout pass once the fit height is set.
                Me.SuspendLayout()

                Dim rowStart As Integer = 1
                Dim iNumButtonsThatFitInRow As Integer = 0
                Dim og_offsetX As Integer = 0
                Dim iStartIndex As Integer = 0
                Dim rowWidthFromButtons As Integer = 0
                Dim rowWidthPaddingOnly As Integer = 0
                Dim totalRowWidth As Integer = 0
                Dim buttonCount As Integer

                For buttonCount = 0 To m_intNumButtonsVisible - 1
                    ' The strict less-than sends a button that would end exactly on the right edge
                    ' to the next row. The zero-count test always places at least one button per
                    ' row, even one wider than the panel. Example: with width 100, button width 30
                    ' and padding 2, slots fall at x 0, 32 and 64, and the fourth button fails 96
                    ' + 30 < 100 and wraps.
                    If ((offsetX + m_intButtonWidth) < width) Or iNumButtonsThatFitInRow = 0 Then
                        arlButtonLocations.Add(New Point(offsetX, offsetY))
                        offsetX += m_intButtonWidth + m_intWidthPadding
                        iNumButtonsThatFitInRow += 1
                    Else
                        ' Centres the row that has just closed. In the example, three 30-pixel
                        ' buttons with 2-pixel gaps span 94, so og_offsetX = CInt(6 / 2) = 3 and
                        ' Offset is called on each point from iStartIndex onward. CInt rounds
                        ' halves to even, so a 7-pixel surplus gives 4 and a 5-pixel surplus gives
                        ' 2.
                        rowWidthFromButtons = iNumButtonsThatFitInRow * m_intButtonWidth
                        rowWidthPaddingOnly = (iNumButtonsThatFitInRow - 1) * m_intWidthPadding
                        totalRowWidth = rowWidthFromButtons + rowWidthPaddingOnly

                        og_offsetX = CInt((width - totalRowWidth) / 2)
                        If og_offsetX > 0 Then
                            For i = iStartIndex To arlButtonLocations.Count - 1
                                arlButtonLocations.Item(i).Offset(og_offsetX, 0)
                            Next
                        End If

                        ' The new row starts at this button's index, because exactly one slot has
                        ' been added for each earlier button.
                        iStartIndex = buttonCount
                        iNumButtonsThatFitInRow = 0
                        rowStart += 1
                        offsetX = 0
                        ' Rows are stacked with a fixed 2-pixel vertical gap, unlike the
                        ' horizontal gap, which comes from m_intWidthPadding.
                        offsetY += m_intButtonHeight + 2

                        arlButtonLocations.Add(New Point(offsetX, offsetY))

                        offsetX += m_intButtonWidth + m_intWidthPadding
                        iNumButtonsThatFitInRow += 1
                    End If
                Next

                ' The last row is never closed inside the loop, so it is centred here. In the
                ' example the fourth button sits alone: 30 pixels wide, with an offset of CInt(70
                ' / 2) = 35.
                rowWidthFromButtons = iNumButtonsThatFitInRow * m_intButtonWidth
                rowWidthPaddingOnly = (iNumButtonsThatFitInRow - 1) * m_intWidthPadding
                totalRowWidth = rowWidthFromButtons + rowWidthPaddingOnly

                og_offsetX = CInt((width - totalRowWidth) / 2)
                If og_offsetX > 0 Then
                    For i = iStartIndex To arlButtonLocations.Count - 1
                        arlButtonLocations.Item(i).Offset(og_offsetX, 0)
                    Next
                End If

                ' Slots go to buttons in a fixed order: log off, shutdown, restart, lock,
                ' hibernate, suspend, switch user. A hidden button uses no slot. Adding
                ' placedButton to the list boxes a copy, so reusing the one structure for every
                ' button is fine.
                Dim placedButton As ButtonLocation
                ' The placement list is rebuilt from scratch on every layout.
                m_arlButtons.Clear()
                buttonCount = 0

                ' Each of these guards stops assigning once buttonCount reaches the visible count,
                ' so a shown flag with no counted slot cannot index past the end of the slot list.
                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowLogOff Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnLogOff.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.LOGOFF

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowShutdown Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnShutdown.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.SHUTDOWN

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowRestart Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnRestart.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.RESTART

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowLock Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnLock.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.LOCK

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowHibernate Then
                    'moves the window to the desired location and repositions it at the bottom of the Z-Order
                    m_btnHibernate.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                            CType(arlButtonLocations(buttonCount), Point).Y, _
                                            m_intButtonWidth, _
                                            m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.HIBERNATE

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowSuspend Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnSuspend.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.SUSPEND

                        m_arlButtons.Add(placedButton)
                        buttonCount += 1
                    End If
                End If

                If Not ( buttonCount >= m_intNumButtonsVisible ) Then
                    If m_bShowSwitchUser Then
                        'moves the window to the desired location and repositions it at the bottom of the Z-Order
                        m_btnSwitchUser.MoveWindow( CType(arlButtonLocations(buttonCount), Point).X, _
                                                CType(arlButtonLocations(buttonCount), Point).Y, _
                                                m_intButtonWidth, _
                                                m_intButtonHeight )

                        placedButton.region.X = CType(arlButtonLocations(buttonCount), Point).X
                        placedButton.region.Y = CType(arlButtonLocations(buttonCount), Point).Y
                        placedButton.region.Width = m_intButtonWidth
                        placedButton.region.Height = m_intButtonHeight
                        placedButton.type = ButtonType.SWITCHUSER

                        m_arlButtons.Add(placedButton)
                    End If
                End If

                arlButtonLocations.Clear
                arlButtonLocations = Nothing
                ' The fit height is the top of the last row plus one button height plus the
                ' padding; two rows of 24-pixel buttons give 26 + 24 + 2 = 52.
                m_intGetFitHeight = offsetY + m_intButtonHeight + m_intWidthPadding
                Me.ResumeLayout(False)
            End If


        Catch ex As Exception
            Dim frmError As New ZenrodorSucks
            frmError.Report = ex.ToString
            frmError.ShowDialog
            frmError = Nothing
        End Try
    End Sub
End Class
