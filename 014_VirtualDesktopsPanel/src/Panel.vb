' Sidebar panel that shows four virtual desktops as clickable picture boxes plus a preview button,
' and switches desktops through a VirtualDesktopsManager. The sidebar host calls Create, which
' loads saved settings into fields, builds the manager, then lays out and fills the boxes. Save
' writes the same fields back as attributes of one XML node. Hovering arms a counter that the
' host's Tick calls advance until a details window is created; that window's interior and 100 ms
' hide timer are built in OnCreateDetailsWnd and torn down in OnCloseDetailsWnd. The properties
' dialog rewrites the settings, pushes changes to the manager, then re-runs layout and picture
' loading.
Imports DesktopSidebar
Imports System.Drawing
Imports System.IO

Public Class Panel
    Inherits UserControl
    Implements IPanel, IPanelWindow, ITextOutputParent, IListOutputParent, IPanelProperties, IDetailsWndParent

    ''' <summary>
    ''' Win32 SetParent declared with Integer handles, so callers convert IntPtr handles with
    ''' ToInt32. It reparents this control into the host's window and the details interior into the
    ''' details window.
    ''' </summary>
    Public Declare Ansi Function SetParent Lib "user32.dll" (ByVal hwndChild As Integer, ByVal hwndNewParent As Integer) As Integer

    ''' <summary>
    ''' Read by ArrangeChildren in thumbnail mode: the first layout there skips SetHeight and clears
    ''' the flag, and every later one sets the height.
    ''' </summary>
    Private isFirstResize As Boolean = True

    ''' <summary>
    ''' Details window created by Tick, and Nothing when none is open. OnCloseDetailsWnd sets it
    ''' back to Nothing so the next hover timeout creates a fresh one.
    ''' </summary>
    Dim m_details As IDetailsWnd
    ''' <summary>
    ''' Content control reparented into the details window; it is created in OnCreateDetailsWnd and
    ''' closed and disposed in OnCloseDetailsWnd.
    ''' </summary>
    Private interior As Details

    '' panelSettings variables
    Dim wallpaper1Path As String
    Dim wallpaper2Path As String
    Dim wallpaper3Path As String
    Dim wallpaper4Path As String
    ''' <summary>
    ''' The wallpaperNPath fields hold the paths shown in the dialog and are checked with
    ''' File.Exists on load. The actualWallpaperNPath fields are read only when that check passes,
    ''' and they are what the manager and the thumbnails receive.
    ''' </summary>
    Dim actualWallpaper1Path As String
    Dim actualWallpaper2Path As String
    Dim actualWallpaper3Path As String
    Dim actualWallpaper4Path As String
    ''' <summary>
    ''' Stretch is both the initial mode and the fallback when a saved mode attribute can't be read.
    ''' </summary>
    Dim positioningMode1 As String = "Stretch"
    Dim positioningMode2 As String = "Stretch"
    Dim positioningMode3 As String = "Stretch"
    Dim positioningMode4 As String = "Stretch"
    ''' <summary>
    ''' Changing this in the dialog either re-initializes the manager (off to on) or asks it to show
    ''' all windows (on to off).
    ''' </summary>
    Dim isolate As Boolean
    Dim showTitles As Boolean
    Dim takeDesktopScreenshots As Boolean
    Dim useHighQualityScreenshots As Boolean = False
    ''' <summary>
    ''' Picks between two layouts. False gives five small icon boxes with embedded bitmaps; True
    ''' gives a 2x2 grid of wallpaper thumbnails plus a small preview box.
    ''' </summary>
    Dim showWallpaperButtons As Boolean = False

    '' Titles
    Dim title1 As String = "Virtual Desktop 1"
    Dim title2 As String = "Virtual Desktop 2"
    Dim title3 As String = "Virtual Desktop 3"
    Dim title4 As String = "Virtual Desktop 4"

    '' Manager
    Dim myDesktopHandler As VirtualDesktopsManager

    ' Frame
    Dim m_sidebar As DesktopSidebar.ISidebar
    Dim m_panelParent As IPanelParent
    Dim m_panelConfig As IPanelConfig
    ''' <summary>
    ''' Identifies this panel to the host and is passed back on every caption and background call.
    ''' </summary>
    Dim m_panelCookie As Integer

    '' Coloured Desktop References
    Dim bmp1 As Bitmap = New Bitmap(Me.GetType(), "Desktop1.bmp")
    ''' <summary>
    ''' SetDesktopPictures replaces these fields with freshly loaded copies in icon mode, because
    ''' the images previously shown are disposed there.
    ''' </summary>
    Dim bmp2 As Bitmap = New Bitmap(Me.GetType(), "Desktop2.bmp")
    Dim bmp3 As Bitmap = New Bitmap(Me.GetType(), "Desktop3.bmp")
    Dim bmp4 As Bitmap = New Bitmap(Me.GetType(), "Desktop4.bmp")

    '' Greyscale Desktop References
    Dim bmpBlur1 As Bitmap = New Bitmap(Me.GetType(), "Desktop1Blur.bmp")
    Dim bmpBlur2 As Bitmap = New Bitmap(Me.GetType(), "Desktop2Blur.bmp")
    Dim bmpBlur3 As Bitmap = New Bitmap(Me.GetType(), "Desktop3Blur.bmp")
    Dim bmpBlur4 As Bitmap = New Bitmap(Me.GetType(), "Desktop4Blur.bmp")

    'Screenshot preview
    Dim myDrawer As DesktopDrawer

    'Timer variables
    Dim elapsedSeconds As Integer = 0
    ''' <summary>
    ''' isMouseStand is set by MouseHover and cleared by leave, click or the dialog. While it is
    ''' set, each Tick call adds one to elapsedSeconds, so the counter counts Tick calls rather than
    ''' measured time.
    ''' </summary>
    Dim isMouseStand As Boolean = False

    Dim isMouseInPanel As Boolean = False

#Region "IPanel implementation"

    ''' <summary>
    ''' Host entry point, and the order matters. InitializeDesktops must run before setButtonTitles
    ''' and SetDesktopPictures, since those read the titles and call the manager it creates.
    ''' InitializeComponent must also run before them, because it creates the picture boxes and
    ''' tooltips they use.
    ''' </summary>
    Public Sub Create(ByVal hwndParent As Integer, ByVal Sidebar As DesktopSidebar.Sidebar, ByVal parent As DesktopSidebar.IPanelParent, ByVal config As DesktopSidebar.IPanelConfig, ByVal canvas As DesktopSidebar.ICanvas, ByVal configRoot As DesktopSidebar.IXmlNode, ByVal panelConfig As DesktopSidebar.IXmlNode, ByVal settingsRoot As DesktopSidebar.IXmlNode, ByVal panelSettings As DesktopSidebar.IXmlNode, ByVal cookie As Integer) Implements DesktopSidebar.IPanel.Create

        ' With UserPaint, AllPaintingInWmPaint and Opaque set, the control never erases its own
        ' background; Panel_Paint has the host paint it instead.
        SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Opaque, True)

        ' Save data
        m_sidebar = Sidebar
        m_panelParent = parent
        m_panelCookie = cookie
        m_panelConfig = config

        m_panelParent.SetCaption(m_panelCookie, "Virtual Desktops")

        ' Make us child of the panel
        SetParent(Me.Handle.ToInt32(), hwndParent)

        InitializeDesktops(panelSettings)

        ' Now create our window!
        InitializeComponent()


        setButtonTitles()

        SetDesktopPictures()

    End Sub
   
    ''' <summary>
    ''' Asks the manager to show all windows when the host closes the panel.
    ''' </summary>
    Public Sub Close() Implements DesktopSidebar.IPanel.Close

        myDesktopHandler.showAllWindows()

    End Sub

    Public Function GetHwnd() As IntPtr Implements DesktopSidebar.IPanelWindow.GetHwnd

        Return Me.Handle

    End Function

    ''' <summary>
    ''' Ignores the width and returns the height stored in the panel config, which ArrangeChildren
    ''' keeps updated through SetHeight.
    ''' </summary>
    Public Function GetFitHeight(ByVal width As Integer) As Integer Implements DesktopSidebar.IPanel.GetFitHeight

        Return m_panelConfig.GetHeight()

    End Function

    ''' <summary>
    ''' Writes every setting as a string attribute of one child node. Booleans go through CStr,
    ''' giving the True/False text that CBool parses back in InitializeDesktops, so attribute names
    ''' here must match the ones read there.
    ''' </summary>
    Public Sub Save(ByVal panelSettings As DesktopSidebar.IXmlBuilder, ByVal settingsRoot As DesktopSidebar.IXmlBuilder) Implements DesktopSidebar.IPanel.Save

        ' Save our settings
        Dim myNode As IXmlBuilder = panelSettings.AddChild("myVirtualDesktopSettings")
        myNode.AddAttribute("path1", wallpaper1Path)
        myNode.AddAttribute("path2", wallpaper2Path)
        myNode.AddAttribute("path3", wallpaper3Path)
        myNode.AddAttribute("path4", wallpaper4Path)
        myNode.AddAttribute("actualpath1", actualWallpaper1Path)
        myNode.AddAttribute("actualpath2", actualWallpaper2Path)
        myNode.AddAttribute("actualpath3", actualWallpaper3Path)
        myNode.AddAttribute("actualpath4", actualWallpaper4Path)
        myNode.AddAttribute("mode1", positioningMode1)
        myNode.AddAttribute("mode2", positioningMode2)
        myNode.AddAttribute("mode3", positioningMode3)
        myNode.AddAttribute("mode4", positioningMode4)
        myNode.AddAttribute("showWallpaperButtons", CStr(showWallpaperButtons))
        myNode.AddAttribute("title1", title1)
        myNode.AddAttribute("title2", title2)
        myNode.AddAttribute("title3", title3)
        myNode.AddAttribute("title4", title4)
        myNode.AddAttribute("isolate", CStr(isolate))
        myNode.AddAttribute("showTitles", CStr(showTitles))
        myNode.AddAttribute("takeDesktopScreenshots", CStr(takeDesktopScreenshots))
        myNode.AddAttribute("useHighQualityScreenshots", CStr(useHighQualityScreenshots))

    End Sub

    ''' <summary>
    ''' Counts host ticks while the mouse hovers. Once the count reaches the details show delay
    ''' divided by 1100, it clears the hover state and either creates the details window or hides an
    ''' existing one. Example: a delay of 2200 gives a threshold of 2; the first two ticks raise the
    ''' count to 1 and 2, and the third acts. Always returns False.
    ''' </summary>
    Public Function Tick(ByVal minute As Boolean) As Boolean Implements DesktopSidebar.IPanel.Tick

        If isMouseStand = True Then
            If elapsedSeconds >= (m_sidebar.GetGlobalSettings().GetInt(EGlobalParam.DETAILS_SHOW_DELAY) / 1100) Then

                isMouseStand = False
                elapsedSeconds = 0

                If m_details Is Nothing Then
                    m_details = m_sidebar.GetControlFactory.CreateDetailsWnd()

                    ' Me is passed as parent, tying the window to the IDetailsWndParent methods
                    ' below. title1 is only the initial caption, since OnCreateDetailsWnd replaces
                    ' it with the current desktop's title.
                    m_details.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, Me, Me.title1)

                    Dim pt As tagPOINT
                    pt.x = 0
                    pt.y = 0

                    Dim sz As tagSIZE
                    sz.cx = 453
                    sz.cy = 409

                    ' Fixed 453x409 size at origin 0,0, created under this control's handle.
                    m_details.Create(Me.Handle.ToInt32(), 3, pt, sz)
                Else
                    ' A window that is already open is hidden rather than created again.
                    m_details.Hide()
                End If
            Else
                elapsedSeconds += 1
            End If
        End If

        Return False

    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Reads settings from the host's XML. Each attribute has its own Try, so one unreadable value
    ''' falls back to its default without losing the rest. A null root skips all reading and keeps
    ''' the field initializers. After the reading block, creates the manager and passes it the
    ''' resulting paths, modes and flags in one call.
    ''' </summary>
    Private Sub InitializeDesktops(ByVal root As IXmlNode)

        If Not root Is Nothing Then
            Dim myNode As IXmlNode
            Try
                ' If the settings node can't be fetched, every field is reset to its default and
                ' the method returns at once.
                myNode = root.GetNode("myVirtualDesktopSettings/")
            Catch ex As Exception
                wallpaper1Path = ""
                wallpaper2Path = ""
                wallpaper3Path = ""
                wallpaper4Path = ""
                actualWallpaper1Path = ""
                actualWallpaper2Path = ""
                actualWallpaper3Path = ""
                actualWallpaper4Path = ""
                positioningMode1 = "Stretch"
                positioningMode2 = "Stretch"
                positioningMode3 = "Stretch"
                positioningMode4 = "Stretch"
                showWallpaperButtons = False
                isolate = False
                showTitles = False
                takeDesktopScreenshots = False
                useHighQualityScreenshots = False
                title1 = "Virtual Desktop 1"
                title2 = "Virtual Desktop 2"
                title3 = "Virtual Desktop 3"
                title4 = "Virtual Desktop 4"
                Exit Sub
            End Try
            Try
                wallpaper1Path = myNode.GetAttribute("path1")
            Catch ex As Exception
                wallpaper1Path = ""
            End Try
            Try
                wallpaper2Path = myNode.GetAttribute("path2")
            Catch ex As Exception
                wallpaper2Path = ""
            End Try
            Try
                wallpaper3Path = myNode.GetAttribute("path3")
            Catch ex As Exception
                wallpaper3Path = ""
            End Try
            Try
                wallpaper4Path = myNode.GetAttribute("path4")
            Catch ex As Exception
                wallpaper4Path = ""
            End Try
            ' Actual Paths

            If File.Exists(wallpaper1Path) Then
                ' The actual path is read only when the stored path still names an existing file;
                ' otherwise both are cleared, so a deleted wallpaper leaves that desktop with
                ' empty paths. File.Exists returns False for an empty or null path, so missing
                ' entries also end up empty.
                Try
                    actualWallpaper1Path = myNode.GetAttribute("actualpath1")
                Catch ex As Exception
                    actualWallpaper1Path = ""
                End Try
            Else
                wallpaper1Path = ""
                actualWallpaper1Path = ""
            End If
            If File.Exists(wallpaper2Path) Then
                Try
                    actualWallpaper2Path = myNode.GetAttribute("actualpath2")
                Catch ex As Exception
                    actualWallpaper2Path = ""
                End Try
            Else
                wallpaper2Path = ""
                actualWallpaper2Path = ""
            End If
            If File.Exists(wallpaper3Path) Then
                Try
                    actualWallpaper3Path = myNode.GetAttribute("actualpath3")
                Catch ex As Exception
                    actualWallpaper3Path = ""
                End Try
            Else
                wallpaper3Path = ""
                actualWallpaper3Path = ""
            End If
            If File.Exists(wallpaper4Path) Then
                Try
                    actualWallpaper4Path = myNode.GetAttribute("actualpath4")
                Catch ex As Exception
                    actualWallpaper4Path = ""
                End Try
            Else
                wallpaper4Path = ""
                actualWallpaper4Path = ""
            End If

            ' Wallpaper positioning
            Try
                positioningMode1 = myNode.GetAttribute("mode1")
            Catch ex As Exception
                positioningMode1 = "Stretch"
            End Try
            Try
                positioningMode2 = myNode.GetAttribute("mode2")
            Catch ex As Exception
                positioningMode2 = "Stretch"
            End Try
            Try
                positioningMode3 = myNode.GetAttribute("mode3")
            Catch ex As Exception
                positioningMode3 = "Stretch"
            End Try
            Try
                positioningMode4 = myNode.GetAttribute("mode4")
            Catch ex As Exception
                positioningMode4 = "Stretch"
            End Try
            Try
                ' CBool accepts the True/False text that Save writes. Text it can't parse throws
                ' and falls back to False.
                showWallpaperButtons = CBool(myNode.GetAttribute("showWallpaperButtons"))
            Catch ex As Exception
                showWallpaperButtons = False
            End Try
            Try
                isolate = CBool(myNode.GetAttribute("isolate"))
            Catch ex As Exception
                isolate = False
            End Try
            Try
                showTitles = CBool(myNode.GetAttribute("showTitles"))
            Catch ex As Exception
                showTitles = False
            End Try
            Try
                takeDesktopScreenshots = CBool(myNode.GetAttribute("takeDesktopScreenshots"))
            Catch ex As Exception
                takeDesktopScreenshots = False
            End Try
            Try
                useHighQualityScreenshots = CBool(myNode.GetAttribute("useHighQualityScreenshots"))
            Catch ex As Exception
                useHighQualityScreenshots = False
            End Try


            ' Titles
            Try
                title1 = myNode.GetAttribute("title1")
            Catch ex As Exception
                title1 = "Virtual Desktop 1"
            End Try
            Try
                title2 = myNode.GetAttribute("title2")
            Catch ex As Exception
                title2 = "Virtual Desktop 2"
            End Try
            Try
                title3 = myNode.GetAttribute("title3")
            Catch ex As Exception
                title3 = "Virtual Desktop 3"
            End Try
            Try
                title4 = myNode.GetAttribute("title4")
            Catch ex As Exception
                title4 = "Virtual Desktop 4"
            End Try

        End If

        ' Created only after the settings are final, since initializeManager receives them all at
        ' once.
        myDesktopHandler = New VirtualDesktopsManager()
        myDesktopHandler.initializeManager(actualWallpaper1Path, actualWallpaper2Path, actualWallpaper3Path, actualWallpaper4Path, isolate, takeDesktopScreenshots, positioningMode1, positioningMode2, positioningMode3, positioningMode4, useHighQualityScreenshots)


    End Sub

#End Region

#Region "ITextOutputParent"

    Public Sub OnClick(ByVal textOutput As DesktopSidebar.ITextOutput, ByVal dblclk As Boolean) Implements DesktopSidebar.ITextOutputParent.OnClick
    End Sub

    Public Sub OnDrawBackground(ByVal textOutput As DesktopSidebar.ITextOutput, ByVal graphics As DesktopSidebar.IGraphics) Implements DesktopSidebar.ITextOutputParent.OnDrawBackground
        ' The host paints behind the text output, identified by this panel's cookie and the
        ' control's handle.
        m_panelParent.DrawControlBackground(graphics, m_panelCookie, textOutput.GetHwnd())
    End Sub

    Public Sub OnMouseLeave(ByVal textOutput As DesktopSidebar.ITextOutput) Implements DesktopSidebar.ITextOutputParent.OnMouseLeave
    End Sub

    Public Sub OnShowDetails(ByVal textOutput As DesktopSidebar.ITextOutput) Implements DesktopSidebar.ITextOutputParent.OnShowDetails
    End Sub

    Public Sub OnMouseHover(ByVal textOutput As ITextOutput) Implements ITextOutputParent.OnMouseHover

    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Lays out the boxes for the current mode and updates the panel height. Icon mode places five
    ''' 26x26 boxes at x 0, 25, 50, 75 and 100, each overlapping its neighbour by one pixel, with
    ''' height 42. Thumbnail mode builds a 2x2 grid: cell width is half of (width minus 6), cell
    ''' height keeps the primary screen's aspect ratio, and the preview box becomes a 16x16 icon at
    ''' the top right.
    ''' </summary>
    Private Sub ArrangeChildren()
        If showWallpaperButtons = False Then
            PictureBox1.Location = New Point(0, 8)
            PictureBox1.Size = New Size(26, 26)
            PictureBox1.BorderStyle = BorderStyle.None
            PictureBox2.Location = New Point(25, 8)
            PictureBox2.Size = New Size(26, 26)
            PictureBox2.BorderStyle = BorderStyle.None
            PictureBox3.Location = New Point(50, 8)
            PictureBox3.Size = New Size(26, 26)
            PictureBox3.BorderStyle = BorderStyle.None
            PictureBox4.Location = New Point(75, 8)
            PictureBox4.Size = New Size(26, 26)
            PictureBox4.BorderStyle = BorderStyle.None
            PictureBox5.Location = New Point(100, 8)
            PictureBox5.Size = New Size(26, 26)
            PictureBox5.BorderStyle = BorderStyle.None

            m_panelConfig.SetHeight(42)
        ElseIf showWallpaperButtons = True Then
            Dim width As Integer
            Dim height As Integer
            ' Example: panel width 200 on a 1920x1080 screen gives width CInt(194/2) = 97 and
            ' height CInt(97*1080/1920) = CInt(54.5625) = 55. CInt rounds halves to even, so panel
            ' width 201 gives CInt(97.5) = 98.
            width = CInt((Me.Size.Width - 6) / 2)
            height = CInt((width * Screen.PrimaryScreen.Bounds.Size.Height) / Screen.PrimaryScreen.Bounds.Size.Width)

            PictureBox1.Size = New Size(width, height)
            PictureBox2.Size = New Size(width, height)
            PictureBox3.Size = New Size(width, height)
            PictureBox4.Size = New Size(width, height)

            ' Rows start at y 17 and 21 + height (76 in the example); columns start at x 2 and
            ' width + 6 (103).
            PictureBox1.Location = New Point(2, 17)
            PictureBox2.Location = New Point(width + 6, 17)
            PictureBox3.Location = New Point(2, 21 + height)
            PictureBox4.Location = New Point(width + 6, 21 + height)

            PictureBox5.Size = New Size(16, 16)
            ' Right-aligns the preview box: 2 + 97 + 6 + 97 - 20 = 182 in the example.
            PictureBox5.Location = New Point(2 + width + 6 + width - 20, 0)

            If isFirstResize = False Then
                ' Height covers two rows plus margins: 55*2 + 28 = 138 in the example.
                m_panelConfig.SetHeight(height * 2 + 16 + 8 + 4)
            Else
                isFirstResize = False
            End If


        End If


    End Sub

    Private Sub Panel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Every resize re-runs the layout, so thumbnail sizes follow the panel width.
        ArrangeChildren()

    End Sub

    Private Sub Panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint

        ' GetHdc locks e.Graphics until ReleaseHdc, so only the host's graphics object draws into
        ' the device context in between.
        Dim hdc As IntPtr = e.Graphics.GetHdc()
        Dim graphics As IGraphics = m_sidebar.CreateGraphics(hdc.ToInt32())

        m_panelParent.DrawPanelBackground(graphics, m_panelCookie)

        e.Graphics.ReleaseHdc(hdc)

    End Sub

#End Region

#Region "IListOutputParent"

    Public Sub OnClick(ByVal list As DesktopSidebar.IListOutput, ByVal row As DesktopSidebar.IListRow, ByVal dbclk As Boolean) Implements DesktopSidebar.IListOutputParent.OnClick
        ' Any click on a list row hides every details window the control factory has open.
        m_sidebar.GetControlFactory().HideAllDetails()
    End Sub

    Public Sub OnLeave(ByVal list As DesktopSidebar.IListOutput, ByVal row As DesktopSidebar.IListRow) Implements DesktopSidebar.IListOutputParent.OnLeave
    End Sub

    Public Sub OnScrolled(ByVal list As DesktopSidebar.IListOutput) Implements DesktopSidebar.IListOutputParent.OnScrolled
    End Sub

    Public Sub OnHover(ByVal list As DesktopSidebar.IListOutput, ByVal row As DesktopSidebar.IListRow) Implements DesktopSidebar.IListOutputParent.OnHover
    End Sub

    ''' <summary>
    ''' Builds a text details window for a list row, sized 0x0 at the origin, fills it with the row
    ''' text and hands it to the list through TakeoverDetails.
    ''' </summary>
    Public Sub OnShowDetails(ByVal list As DesktopSidebar.IListOutput, ByVal row As DesktopSidebar.IListRow) Implements DesktopSidebar.IListOutputParent.OnShowDetails

        ' Get details window
        Dim wnd As ITextDetailsWnd = m_sidebar.GetControlFactory().CreateTextDetailsWnd()

        CType(wnd, IDetailsWnd).Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, Me, "Note")

        Dim pt As tagPOINT
        pt.x = 0
        pt.y = 0

        Dim sz As tagSIZE
        sz.cx = 0
        sz.cy = 0

        CType(wnd, IDetailsWnd).Create(Me.Handle.ToInt32(), 3, pt, sz)

        ' Load data
        wnd.Set(row.GetText())

        list.TakeoverDetails(wnd, row)

    End Sub

    Public Sub OnDrawBackground(ByVal list As DesktopSidebar.IListOutput, ByVal graphics As DesktopSidebar.IGraphics) Implements DesktopSidebar.IListOutputParent.OnDrawBackground
        m_panelParent.DrawControlBackground(graphics, m_panelCookie, list.GetHwnd())
    End Sub

#End Region

#Region "IPanelProperties"

    ''' <summary>
    ''' Opens the settings dialog modally with the current values; only on OK are the values read
    ''' back and each change applied. For the high-quality and screenshot flags, the old value
    ''' selects the branch and the new value decides whether the manager is told, so only a change
    ''' triggers setBitmapsasWallpapers. hasToUnblur is never changed from True, so its Case is the
    ''' True branch.
    ''' </summary>
    Public Sub ShowProperties(ByVal hwnd As Integer) Implements DesktopSidebar.IPanelProperties.ShowProperties
        Dim hasToUnblur As Boolean = True
        ' Resetting the hover state keeps Tick from opening a details window while the dialog is
        ' up.
        isMouseStand = False
        elapsedSeconds = 0

        Dim myPropertiesDialog As New PropertiesDlg

        myPropertiesDialog.SetWallpapers(wallpaper1Path, wallpaper2Path, wallpaper3Path, wallpaper4Path)
        myPropertiesDialog.setPositioningModes(positioningMode1, positioningMode2, positioningMode3, positioningMode4)
        myPropertiesDialog.setUseThumbs(showWallpaperButtons)
        myPropertiesDialog.setIsolate(isolate)
        myPropertiesDialog.setShowTitles(showTitles)
        myPropertiesDialog.settakeDesktopScreenshots(takeDesktopScreenshots)
        myPropertiesDialog.setuseHighQualityScreenshots(useHighQualityScreenshots)
        myPropertiesDialog.setTitles(title1, title2, title3, title4)

        If (myPropertiesDialog.ShowDialog(Me) = DialogResult.OK) Then
            myPropertiesDialog.getPositioningModes(positioningMode1, positioningMode2, positioningMode3, positioningMode4)
            myPropertiesDialog.GetWallpapers(wallpaper1Path, wallpaper2Path, wallpaper3Path, wallpaper4Path, actualWallpaper1Path, actualWallpaper2Path, actualWallpaper3Path, actualWallpaper4Path)
            myPropertiesDialog.getPositioningModes(positioningMode1, positioningMode2, positioningMode3, positioningMode4)
            myDesktopHandler.refreshWallpaper(actualWallpaper1Path, actualWallpaper2Path, actualWallpaper3Path, actualWallpaper4Path, positioningMode1, positioningMode2, positioningMode3, positioningMode4)
            myPropertiesDialog.getUseThumbs(showWallpaperButtons)
            ' Example: if the old value is False and the dialog returns True, the Case False
            ' branch passes True to the manager and calls setBitmapsasWallpapers. If the old value
            ' is True and the dialog also returns True, the manager is left untouched.
            Select Case useHighQualityScreenshots
                Case False
                    myPropertiesDialog.getuseHighQualityScreenshots(useHighQualityScreenshots)
                    If useHighQualityScreenshots = True Then
                        myDesktopHandler.setuseHighQualityScreenshots(useHighQualityScreenshots)
                        myDesktopHandler.setBitmapsasWallpapers()
                    End If
                Case hasToUnblur
                    myPropertiesDialog.getuseHighQualityScreenshots(useHighQualityScreenshots)
                    If useHighQualityScreenshots = False Then
                        myDesktopHandler.setuseHighQualityScreenshots(useHighQualityScreenshots)
                        myDesktopHandler.setBitmapsasWallpapers()
                    End If
            End Select
            ' Passed again unconditionally, so the manager holds the dialog's value whichever
            ' branch ran.
            myDesktopHandler.setuseHighQualityScreenshots(useHighQualityScreenshots)

            ' SetDesktopPictures needs showWallpaperButtons as read just above, and the boxes laid
            ' out for the chosen mode by ArrangeChildren.
            ArrangeChildren()
            SetDesktopPictures()

            ' Turning isolation off asks the manager to show all windows. Turning it on
            ' re-initializes the manager with the current settings and marks desktop 1 as active,
            ' blurring the others and showing its title.
            If (isolate = True) Then
                myPropertiesDialog.getIsolate(isolate)
                If (isolate = False) Then
                    myDesktopHandler.showAllWindows()
                End If
            Else
                myPropertiesDialog.getIsolate(isolate)
                If (isolate = True) Then
                    myDesktopHandler.initializeManager(actualWallpaper1Path, actualWallpaper2Path, actualWallpaper3Path, actualWallpaper4Path, isolate, takeDesktopScreenshots, positioningMode1, positioningMode2, positioningMode3, positioningMode4, useHighQualityScreenshots)
                    GC.Collect()
                    BlurAllImages()
                    UnBlurImage(1)
                    showTitle(1)
                End If


            End If

            myPropertiesDialog.getTitles(title1, title2, title3, title4)
            ' Turning screenshots on only tells the manager; turning them off also calls
            ' setBitmapsasWallpapers.
            Select Case takeDesktopScreenshots
                Case False
                    myPropertiesDialog.gettakeDesktopScreenshots(takeDesktopScreenshots)
                    If (takeDesktopScreenshots = True) Then
                        myDesktopHandler.settakeScreenshots(takeDesktopScreenshots)
                    End If
                Case hasToUnblur
                    myPropertiesDialog.gettakeDesktopScreenshots(takeDesktopScreenshots)
                    If takeDesktopScreenshots = False Then
                        myDesktopHandler.settakeScreenshots(takeDesktopScreenshots)
                        myDesktopHandler.setBitmapsasWallpapers()
                    End If
            End Select

            myPropertiesDialog.getShowTitles(showTitles)
            ' Reapplied after getTitles so the tooltips carry the new titles.
            setButtonTitles()

            myPropertiesDialog.Dispose()

            ' If the earlier layout call only cleared isFirstResize, this pass is the one that
            ' sets the thumbnail-mode height.
            ArrangeChildren()

        End If

    End Sub

#End Region

#Region "IDetailsWndParent"

    ''' <summary>
    ''' Called back when the details window is created. It suspends the box tooltips and refreshes
    ''' the manager's screenshot and window list, so the new Details interior is built from the
    ''' current desktop. It then reparents the interior into the window, sets the caption from the
    ''' current desktop number (values outside 1 to 4 leave it unchanged) and starts the hide timer.
    ''' </summary>
    Public Sub OnCreateDetailsWnd(ByVal obj As Object) Implements DesktopSidebar.IDetailsWndParent.OnCreateDetailsWnd

        ToolTip1.Active = False
        ToolTip2.Active = False
        ToolTip3.Active = False
        ToolTip4.Active = False
        ToolTip5.Active = False

        myDesktopHandler.GetCurrentDesktopScreenshot()
        myDesktopHandler.getCurrentDesktopWindows()

        Dim myDetails As IDetailsWnd = CType(obj, IDetailsWnd)

        interior = New Details()

        interior.setInitialData(myDesktopHandler)

        SetParent(interior.Handle.ToInt32(), myDetails.GetHwnd())
        myDetails.SetInterior(interior.Handle.ToInt32())
        interior.Show()

        Select Case myDesktopHandler.myCurrentDesktop
            Case 1
                myDetails.SetCaption(title1)
            Case 2
                myDetails.SetCaption(title2)
            Case 3
                myDetails.SetCaption(title3)
            Case 4
                myDetails.SetCaption(title4)
        End Select

        ' A new timer is made for each details window, and OnCloseDetailsWnd stops and disposes
        ' it.
        myTimer = New Timer
        myTimer.Interval = 100
        AddHandler myTimer.Tick, AddressOf myTimer_Tick

        myTimer.Enabled = True
        myTimer.Start()

        ' Shows the window only when it was created through Tick and is held in m_details.
        If Not m_details Is Nothing Then
            m_details.show()
        End If
        
    End Sub

    ''' <summary>
    ''' Undoes OnCreateDetailsWnd: closes the interior, stops the timer, forgets the window so the
    ''' next hover timeout creates a new one, and re-enables the tooltips.
    ''' </summary>
    Public Sub OnCloseDetailsWnd(ByVal details As Object) Implements DesktopSidebar.IDetailsWndParent.OnCloseDetailsWnd

        interior.Close()
        interior.Dispose()

        myTimer.Stop()
        myTimer.Dispose()

        m_details = Nothing
        ToolTip1.Active = True
        ToolTip2.Active = True
        ToolTip3.Active = True
        ToolTip4.Active = True
        ToolTip5.Active = True

    End Sub

#End Region

#Region "My Timer"

    Dim myTimer As Timer
    Dim elapsedDetailsSeconds As Integer = 0

    ''' <summary>
    ''' Each 100 ms tick adds 100 to elapsedDetailsSeconds, so the counter holds milliseconds. Once
    ''' it exceeds the hide delay, the window fades if the cursor is off the panel; otherwise the
    ''' count restarts. Example: a delay of 1000 is exceeded on the twelfth tick (count 1100), about
    ''' 1.2 s after start.
    ''' </summary>
    Private Sub myTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        If (elapsedDetailsSeconds > m_sidebar.GetGlobalSettings().GetInt(EGlobalParam.DETAILS_HIDE_DELAY)) Then


            If (MouseIsOverPanel() = False) Then
                m_details.Fade()
                elapsedDetailsSeconds = 0
                myTimer.Stop()
            Else
                elapsedDetailsSeconds = 0
            End If

        Else
            elapsedDetailsSeconds += 100
        End If
    End Sub

    ''' <summary>
    ''' Converts this control's bounds to screen coordinates and tests the cursor's screen position
    ''' against them.
    ''' </summary>
    Private Function MouseIsOverPanel() As Boolean
        Dim r As New Rectangle(Me.PointToScreen(Point.Empty), Me.Size)
        Dim p As Point = Cursor.Position
        If r.Contains(p) Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "Mouse stuff"


    ''' <summary>
    ''' The Static cursor is loaded from the embedded 2.cur resource once per panel instance, then
    ''' reassigned on every move over the panel or a box.
    ''' </summary>
    Private Sub mouse_isMoving(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseMove, PictureBox1.MouseMove, PictureBox2.MouseMove, PictureBox3.MouseMove, PictureBox4.MouseMove, PictureBox5.MouseMove

        Static myCursor As New Cursor(Me.GetType(), "2.cur")
        Me.Cursor = myCursor

    End Sub

#End Region

#Region "Setting up buttons"

    Private Sub Panel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Tooltips carry the desktop titles, and PictureBox5 always shows Preview. Called again after
    ''' any title change.
    ''' </summary>
    Private Sub setButtonTitles()
        ToolTip1.SetToolTip(PictureBox1, title1)
        ToolTip2.SetToolTip(PictureBox2, title2)
        ToolTip3.SetToolTip(PictureBox3, title3)
        ToolTip4.SetToolTip(PictureBox4, title4)
        ToolTip5.SetToolTip(PictureBox5, "Preview")
    End Sub

    ''' <summary>
    ''' Resets every desktop box to its inactive look: greyscale bitmaps in icon mode, no border in
    ''' thumbnail mode. Callers follow it with UnBlurImage for the active desktop.
    ''' </summary>
    Public Sub BlurAllImages()
        If showWallpaperButtons = False Then
            PictureBox1.Image = bmpBlur1
            PictureBox2.Image = bmpBlur2
            PictureBox3.Image = bmpBlur3
            PictureBox4.Image = bmpBlur4
        ElseIf showWallpaperButtons = True Then
            PictureBox1.BorderStyle = BorderStyle.None
            PictureBox2.BorderStyle = BorderStyle.None
            PictureBox3.BorderStyle = BorderStyle.None
            PictureBox4.BorderStyle = BorderStyle.None
        End If
    End Sub

    ''' <summary>
    ''' Gives one box its active look: the coloured bitmap in icon mode or a Fixed3D border in
    ''' thumbnail mode. Numbers outside 1 to 4 change nothing.
    ''' </summary>
    Public Sub UnBlurImage(ByVal DesktopNumber As Integer)
        If showWallpaperButtons = False Then
            Select Case DesktopNumber
                Case 1
                    PictureBox1.Image = bmp1
                Case 2
                    PictureBox2.Image = bmp2
                Case 3
                    PictureBox3.Image = bmp3
                Case 4
                    PictureBox4.Image = bmp4
            End Select
        ElseIf showWallpaperButtons = True Then
            Select Case DesktopNumber
                Case 1
                    PictureBox1.BorderStyle = BorderStyle.Fixed3D

                Case 2
                    PictureBox2.BorderStyle = BorderStyle.Fixed3D
                Case 3
                    PictureBox3.BorderStyle = BorderStyle.Fixed3D
                Case 4
                    PictureBox4.BorderStyle = BorderStyle.Fixed3D
            End Select
        End If

    End Sub
    ''' <summary>
    ''' Abort callback for GetThumbnailImage; it has no body, so it returns the default False.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean

    End Function
    ''' <summary>
    ''' Fills the boxes for the current mode, then marks the manager's active desktop. In thumbnail
    ''' mode, each non-empty actual path is loaded and scaled to its box's current size, so
    ''' ArrangeChildren must have sized the boxes first; an empty path leaves the box blank. In both
    ''' modes, the image a box held is disposed before it is replaced.
    ''' </summary>
    Private Sub SetDesktopPictures()
        If showWallpaperButtons = True Then
            If actualWallpaper1Path <> "" Then
                If Not PictureBox1.Image Is Nothing Then
                    PictureBox1.Image.Dispose()
                End If
                PictureBox1.Image = New Bitmap(actualWallpaper1Path).GetThumbnailImage(PictureBox1.Width, PictureBox1.Height, AddressOf ThumbnailCallback, Nothing)
            Else
                If Not PictureBox1.Image Is Nothing Then
                    PictureBox1.Image.Dispose()
                End If

                PictureBox1.Image = Nothing
            End If
            If actualWallpaper2Path <> "" Then
                If Not PictureBox2.Image Is Nothing Then
                    PictureBox2.Image.Dispose()
                End If
                PictureBox2.Image = New Bitmap(actualWallpaper2Path).GetThumbnailImage(PictureBox2.Width, PictureBox2.Height, AddressOf ThumbnailCallback, Nothing)
            Else
                If Not PictureBox2.Image Is Nothing Then
                    PictureBox2.Image.Dispose()
                End If
                PictureBox2.Image = Nothing
            End If
            If actualWallpaper3Path <> "" Then
                If Not PictureBox3.Image Is Nothing Then
                    PictureBox3.Image.Dispose()
                End If
                PictureBox3.Image = New Bitmap(actualWallpaper3Path).GetThumbnailImage(PictureBox3.Width, PictureBox3.Height, New System.Drawing.Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback), Nothing)
            Else
                If Not PictureBox3.Image Is Nothing Then
                    PictureBox3.Image.Dispose()
                End If
                PictureBox3.Image = Nothing
            End If
            If actualWallpaper4Path <> "" Then
                If Not PictureBox4.Image Is Nothing Then
                    PictureBox4.Image.Dispose()
                End If
                PictureBox4.Image = New Bitmap(actualWallpaper4Path).GetThumbnailImage(PictureBox4.Width, PictureBox4.Height, AddressOf ThumbnailCallback, Nothing)
            Else
                If Not PictureBox4.Image Is Nothing Then
                    PictureBox4.Image.Dispose()
                End If
                PictureBox4.Image = Nothing
            End If
        Else
            ' Fresh copies are loaded before the shown images are disposed, because in icon mode
            ' those shown images are these same fields and would otherwise stay referenced after
            ' disposal.
            bmp1 = New Bitmap(Me.GetType(), "Desktop1.bmp")
            bmp2 = New Bitmap(Me.GetType(), "Desktop2.bmp")
            bmp3 = New Bitmap(Me.GetType(), "Desktop3.bmp")
            bmp4 = New Bitmap(Me.GetType(), "Desktop4.bmp")

            '' Greyscale Desktop References
            bmpBlur1 = New Bitmap(Me.GetType(), "Desktop1Blur.bmp")
            bmpBlur2 = New Bitmap(Me.GetType(), "Desktop2Blur.bmp")
            bmpBlur3 = New Bitmap(Me.GetType(), "Desktop3Blur.bmp")
            bmpBlur4 = New Bitmap(Me.GetType(), "Desktop4Blur.bmp")
            If Not PictureBox1.Image Is Nothing Then
                PictureBox1.Image.Dispose()
            End If
            If Not PictureBox2.Image Is Nothing Then
                PictureBox2.Image.Dispose()
            End If
            If Not PictureBox3.Image Is Nothing Then
                PictureBox3.Image.Dispose()
            End If
            If Not PictureBox4.Image Is Nothing Then
                PictureBox4.Image.Dispose()
            End If
            
        End If
        ' Runs in both modes after the images are set, so the active desktop is highlighted either
        ' way.
        BlurAllImages()
        UnBlurImage(myDesktopHandler.getActiveDesktopNumber())
        GC.Collect()


    End Sub

    ''' <summary>
    ''' Thumbnail mode only: for the box matching the active desktop, outlines the clip rectangle in
    ''' red and writes the desktop number at the top-left. Boxes are matched by their Name text, so
    ''' renaming a box removes its marker.
    ''' </summary>
    Private Sub picturebox1_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PictureBox2.Paint, PictureBox1.Paint, PictureBox3.Paint, PictureBox4.Paint
        If showWallpaperButtons = True Then

            Dim activeDesktopNumber As Integer

            activeDesktopNumber = myDesktopHandler.getActiveDesktopNumber()
            Dim haveToDraw As Boolean = False
            Dim drawMe As String

            Select Case CType(sender, PictureBox).Name
                Case "PictureBox1"
                    If myDesktopHandler.getActiveDesktopNumber() = 1 Then
                        haveToDraw = True
                        drawMe = CStr(1)
                    End If
                Case "PictureBox2"
                    If myDesktopHandler.getActiveDesktopNumber() = 2 Then
                        haveToDraw = True
                        drawMe = CStr(2)
                    End If
                Case "PictureBox3"
                    If myDesktopHandler.getActiveDesktopNumber() = 3 Then
                        haveToDraw = True
                        drawMe = CStr(3)
                    End If
                Case "PictureBox4"
                    If myDesktopHandler.getActiveDesktopNumber() = 4 Then
                        haveToDraw = True
                        drawMe = CStr(4)
                    End If
            End Select
            If haveToDraw = True Then


                Dim myPen As Pen = New Pen(Color.Red, 2)
                e.Graphics.DrawRectangle(myPen, e.ClipRectangle)

                Dim myFont As Font = New Font("Verdana", 12, FontStyle.Bold)
                Dim myBrush As Drawing2D.HatchBrush = New Drawing2D.HatchBrush(Drawing2D.HatchStyle.LightHorizontal, Color.Red, Color.Red)
                e.Graphics.DrawString(drawMe, myFont, myBrush, 0.0F, 0.0F)
                myBrush.Dispose()
                myFont.Dispose()
                myPen.Dispose()
            End If
        End If


    End Sub

    ''' <summary>
    ''' Each desktop click hides any open details window, cancels the hover countdown, switches the
    ''' manager to that desktop and redraws the highlight, with the box's tooltip off during the
    ''' switch. The other three handlers differ only in the desktop number.
    ''' </summary>
    Private Sub PictureBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox1.Click

        If Not m_details Is Nothing Then
            m_details.Hide()
        End If
        isMouseStand = False
        elapsedSeconds = 0
        ToolTip1.Active = False
        BlurAllImages()
        myDesktopHandler.switchToDesktop(1, False)
        UnBlurImage(1)
        ToolTip1.Active = True
        showTitle(1)
    End Sub

    Private Sub PictureBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox2.Click

        If Not m_details Is Nothing Then
            m_details.Hide()
        End If
        isMouseStand = False
        elapsedSeconds = 0
        ToolTip2.Active = False
        BlurAllImages()
        myDesktopHandler.switchToDesktop(2, False)
        UnBlurImage(2)
        ToolTip2.Active = True
        showTitle(2)
    End Sub

    Private Sub PictureBox3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox3.Click
        If Not m_details Is Nothing Then
            m_details.Hide()
        End If


        isMouseStand = False
        elapsedSeconds = 0
        ToolTip3.Active = False
        BlurAllImages()
        myDesktopHandler.switchToDesktop(3, False)
        UnBlurImage(3)
        ToolTip3.Active = True
        showTitle(3)
    End Sub

    Private Sub PictureBox4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox4.Click
        If Not m_details Is Nothing Then
            m_details.Hide()
        End If
        isMouseStand = False
        elapsedSeconds = 0
        ToolTip4.Active = False
        BlurAllImages()
        myDesktopHandler.switchToDesktop(4, False)
        UnBlurImage(4)
        ToolTip4.Active = True
        showTitle(4)
    End Sub

    ''' <summary>
    ''' Preview button: disposes any title drawer still shown, refreshes the manager's screenshot
    ''' and window list, then opens a ScreenshotPreviews window given the manager and this panel.
    ''' </summary>
    Private Sub PictureBox5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PictureBox5.Click

        If Not m_details Is Nothing Then
            m_details.Hide()
        End If
        isMouseStand = False
        elapsedSeconds = 0

        If Not myDrawer Is Nothing Then
            myDrawer.Dispose()
            GC.Collect()
        End If
        ToolTip5.Active = False

        Dim myPreview As New ScreenshotPreviews()

        myDesktopHandler.GetCurrentDesktopScreenshot()
        myDesktopHandler.getCurrentDesktopWindows()

        ' The preview receives its data before Show, so it is populated when it first lays out.
        myPreview.setInitialData(myDesktopHandler, Me)

        myPreview.Visible = False

        myPreview.SuspendLayout()
        myPreview.Show()

        myPreview.ResumeLayout()

        ToolTip5.Active = True
    End Sub

    ''' <summary>
    ''' Acts only when titles are enabled. Picks the title for 1 to 4 (any other number leaves it
    ''' Nothing), disposes the previous DesktopDrawer and paints the title on screen with a new one.
    ''' </summary>
    Public Sub showTitle(ByVal myNumber As Integer)
        If showTitles = True Then
            Dim title As String
            Select Case myNumber
                Case 1
                    title = title1
                Case 2
                    title = title2
                Case 3
                    title = title3
                Case 4
                    title = title4
            End Select

            If Not myDrawer Is Nothing Then
                myDrawer.Dispose()
                GC.Collect()
            End If

            myDrawer = New DesktopDrawer
            myDrawer.PaintPreviewOnScreen(title)
        End If

    End Sub

    ''' <summary>
    ''' Hovering over the panel or any box starts the Tick countdown from zero.
    ''' </summary>
    Private Sub Panel_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseHover, PictureBox3.MouseHover, PictureBox2.MouseHover, PictureBox1.MouseHover, PictureBox4.MouseHover, PictureBox5.MouseHover
        isMouseStand = True
        elapsedSeconds = 0
    End Sub

    ''' <summary>
    ''' A mouse-down restarts the count but keeps the hover state, so the details window can still
    ''' open afterwards.
    ''' </summary>
    Private Sub Panel_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        elapsedSeconds = 0
    End Sub

    ''' <summary>
    ''' Leaving the panel or any box cancels the countdown.
    ''' </summary>
    Private Sub Pictures_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.MouseLeave, PictureBox1.MouseLeave, PictureBox2.MouseLeave, PictureBox3.MouseLeave, PictureBox4.MouseLeave, PictureBox5.MouseLeave
        isMouseStand = False
        elapsedSeconds = 0
    End Sub

#End Region

End Class
