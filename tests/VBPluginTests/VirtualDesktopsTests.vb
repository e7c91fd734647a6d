Imports System.Drawing
Imports System.IO
Imports System.Runtime.InteropServices
Imports PluginTests
Imports SidebarHost
Imports Xunit

''' <summary>Other programs' windows here are xlogo's (Debian's x11-apps).</summary>
Public Class VirtualDesktopsTests

    Private Declare Function FindWindow Lib "user32" (ByVal className As String, ByVal windowName As String) As IntPtr
    Private Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As IntPtr) As Boolean
    ''' <summary>
    ''' XOpenDisplay with a null name opens the display named by the DISPLAY environment variable.
    ''' </summary>
    Private Declare Function XOpenDisplay Lib "libX11.so.6" (ByVal name As IntPtr) As IntPtr
    Private Declare Function XCloseDisplay Lib "libX11.so.6" (ByVal display As IntPtr) As Integer
    Private Declare Function XTestFakeMotionEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal screen As Integer, ByVal x As Integer, ByVal y As Integer, ByVal delay As IntPtr) As Integer
    Private Declare Function XTestFakeButtonEvent Lib "libXtst.so.6" (ByVal display As IntPtr, ByVal button As Integer, ByVal press As Boolean, ByVal delay As IntPtr) As Integer

    ''' <summary>The mouse moved to the control's middle and clicked there by the X server, so the click lands on whatever window is on top.</summary>
    Private Shared Sub ClickAt(ByVal control As Control)
        ' The middle is turned into screen coordinates, using integer division for odd sizes.
        Dim at As Drawing.Point = control.PointToScreen(New Drawing.Point(control.Width \ 2, control.Height \ 2))
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        ' Screen -1 tells XTest to use the screen the pointer is on.
        XTestFakeMotionEvent(display, -1, at.X, at.Y, IntPtr.Zero)
        ' Button 1 is the left button. A press followed by a release makes one click.
        XTestFakeButtonEvent(display, 1, True, IntPtr.Zero)
        XTestFakeButtonEvent(display, 1, False, IntPtr.Zero)
        ' XCloseDisplay flushes the queued fake events to the server before the connection closes.
        XCloseDisplay(display)
        ' The wait lets the form handle the click before the test goes on.
        Sidebar.Pump(300)
    End Sub

    Private Shared Function Field(Of T)(ByVal owner As Object, ByVal name As String) As T
        ' Public and non-public instance fields are both found. A missing field makes GetField
        ' return Nothing, and the GetValue call then throws.
        Return CType(owner.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public).GetValue(owner), T)
    End Function

    Private Shared Function Picture(ByVal host As Host, ByVal n As Integer) As PictureBox
        Return Sidebar.Named(Of PictureBox)(host.Panels(0).Window, "PictureBox" & n)
    End Function

    Private Shared Function CurrentDesktop(ByVal host As Host) As Integer
        ' myCurrentDesktop is read late-bound and is 1-based, as the start-up test expects 1.
        Return Field(Of Object)(host.Panels(0).Window, "myDesktopHandler").myCurrentDesktop
    End Function

    Private Shared Function Logo() As Process
        ' Leftover xlogo processes are ended and awaited so that FindWindow("XLogo", "xlogo")
        ' finds only the new window.
        For Each running As Process In Process.GetProcessesByName("xlogo")
            running.Kill()
            running.WaitForExit()
        Next
        Return StartLogo("-geometry 80x80+20+20", "xlogo")
    End Function

    ''' <summary>Starts an xlogo with the arguments and waits for its window, titled title.</summary>
    Private Shared Function StartLogo(ByVal arguments As String, ByVal title As String) As Process
        Dim started As Process = Process.Start("xlogo", arguments)
        ' The loop polls up to 101 times, 50 ms apart, about five seconds in all. The process is
        ' returned even if its window never appears.
        For i As Integer = 0 To 100
            If FindWindow("XLogo", title) <> IntPtr.Zero Then Exit For
            Sidebar.Pump(50)
        Next
        Return started
    End Function

    ''' <summary>Settings with isolation on and the given titles shown or not.</summary>
    Private Shared Function Isolated(Optional ByVal showTitles As Boolean = False) As String
        Dim file As String = Sidebar.NewSettings()
        ' Boolean.ToString writes showTitles as "True" or "False". mode2 is Tile, which is checked
        ' later through TileWallpaper.
        IO.File.WriteAllText(file, "<sidebar><panel class=""VirtualDesktopsPanel""><myVirtualDesktopSettings path1="""" path2="""" path3="""" path4="""" " &
            "actualpath1="""" actualpath2="""" actualpath3="""" actualpath4="""" mode1=""Stretch"" mode2=""Tile"" mode3=""Stretch"" mode4=""Stretch"" " &
            "showWallpaperButtons=""False"" title1=""One"" title2=""Two"" title3=""Three"" title4=""Four"" isolate=""True"" showTitles=""" & showTitles & """ " &
            "takeDesktopScreenshots=""True"" useHighQualityScreenshots=""False"" /></panel></sidebar>")
        Return file
    End Function

    <Fact>
    Public Sub RegistersAndShowsTheFourDesktopsAndThePreviewButton()
        Dim host As Host = Sidebar.Start(Sidebar.NewSettings(), GetType(VirtualDesktopsPanel.Plugin))
        Assert.Equal("VirtualDesktopsPanel", host.Registered(0).PanelClass)
        ' Boxes 1 to 4 are the desktops and box 5 is the preview button, which opens the overview
        ' in a later test.
        For n As Integer = 1 To 5
            Assert.True(Picture(host, n).Visible)
        Next
        Assert.Equal(1, CurrentDesktop(host))
        host.Close()
    End Sub

    ''' <summary>The red pixels at the screen's top left.</summary>
    Private Shared Function RedPixels() As Integer
        ' The area is 200 by 50 pixels. Only exact matches of Color.Red are counted, so blended
        ' edge pixels are not, and the function's own name holds the count, starting at 0.
        Using screen As Bitmap = Sidebar.FromScreen(New Rectangle(0, 0, 200, 50))
            For x As Integer = 0 To 199
                For y As Integer = 0 To 49
                    If screen.GetPixel(x, y).ToArgb() = Color.Red.ToArgb() Then RedPixels += 1
                Next
            Next
        End Using
    End Function

    <Fact>
    Public Sub AScreenshotIsReturnedInTheScreenSizedBufferItFills()
        Dim buffer As New Bitmap(1, 1)
        ' The taker must return the very bitmap it was given, now the size of the primary screen.
        Dim shot As Bitmap = New VirtualDesktopsPanel.ScreenshotTaker().GetDesktopScreenshot(buffer)
        Assert.Same(buffer, shot)
        Assert.Equal(Screen.PrimaryScreen.Bounds.Size, shot.Size)
    End Sub

    <Fact>
    Public Sub SwitchingDesktopsHidesAndShowsTheirWindows()
        ' xlogo is started before the panel, so its window already exists when the panel starts.
        Dim other As Process = Logo()
        Dim window As IntPtr = FindWindow("XLogo", "xlogo")
        Dim host As Host = Sidebar.Start(Isolated(True), GetType(VirtualDesktopsPanel.Plugin))
        ' Desktop 1's preview is taken before the switch so the test can see it replaced
        ' afterwards.
        Dim preview As Object = Field(Of Object)(host.Panels(0).Window, "myDesktopHandler").myBitmap1
        Sidebar.ClickOn(Picture(host, 2))
        Assert.Equal(2, CurrentDesktop(host))
        Assert.NotSame(preview, Field(Of Object)(host.Panels(0).Window, "myDesktopHandler").myBitmap1) ' the screen left is kept as desktop 1's preview
        Assert.Equal("1", Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Control Panel\Desktop").GetValue("TileWallpaper")) ' its positioning mode
        Assert.False(IsWindowVisible(window))
        Assert.True(IsWindowVisible(host.Window.Handle)) ' the sidebar itself stays
        Sidebar.Pump(400) ' the title is drawn in red at the screen's top left
        Assert.True(RedPixels() > 0)
        Sidebar.ClickOn(Picture(host, 1))
        Assert.Equal(1, CurrentDesktop(host))
        Assert.True(IsWindowVisible(window))

        Sidebar.ClickOn(Picture(host, 3))
        Assert.False(IsWindowVisible(window))
        Sidebar.Pump(2600)
        Assert.Equal(0, RedPixels()) ' the title is gone after two seconds
        host.Close() ' closing shows every hidden window again
        Assert.True(IsWindowVisible(window))
        ' xlogo is ended here because the host is already closed and its window shown again.
        other.Kill()
    End Sub

    Private Shared Function Titles(ByVal list As ListBox) As String()
        ' ToString of a Window gives its title.
        Return list.Items.Cast(Of Object)().Select(Function(w) w.ToString()).ToArray()
    End Function

    ''' <summary>A press on the list's item with the given title, as the user makes it.</summary>
    Private Shared Sub PressOn(ByVal list As ListBox, ByVal title As String)
        ' A missing title gives index -1, which GetItemRectangle rejects. The offset of 2 puts the
        ' press inside the item.
        Dim at As Rectangle = list.GetItemRectangle(Array.IndexOf(Titles(list), title))
        Sidebar.Raise(list, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, at.X + 2, at.Y + 2, 0))
    End Sub

    Private Shared Function Topmost() As String
        ' Only visible, titled windows of other processes are listed, topmost first. First throws
        ' when there are none.
        Return New VirtualDesktopsPanel.Windows(False, False).Cast(Of Object)().First().ToString()
    End Function

    ''' <summary>The details popup, once the mouse has rested on the panel.</summary>
    Private Shared Function DetailsPopup(ByVal host As Host) As DetailsWnd
        ' The loop waits up to 61 times 100 ms, about six seconds, for the popup.
        For i As Integer = 0 To 60
            If host.Factory.OpenDetails.Count > 0 Then Exit For
            Sidebar.Pump(100) ' the hover is counted in the host's ticks against the show delay
        Next
        ' Single fails on no popup and on more than one.
        Return Assert.Single(host.Factory.OpenDetails)
    End Function

    <Fact>
    Public Sub HoveringShowsTheDesktopsWindowsAndClickingOneBringsItToTheFront()
        Dim other As Process = Logo()
        ' The cover window at 30,30 overlaps xlogo at 20,20, so xlogo is not topmost until it is
        ' pressed in the list.
        Dim cover As Process = StartLogo("-geometry 80x80+30+30 -title cover", "cover") ' another program's window over xlogo
        Dim host As Host = Sidebar.Start(Sidebar.NewSettings(), GetType(VirtualDesktopsPanel.Plugin))
        ' A real click through the X server leaves the pointer resting on the box, which the hover
        ' needs. A raised event would not move the pointer.
        ClickAt(Picture(host, 2)) ' the mouse then rests on desktop 2's box
        Assert.Equal(2, CurrentDesktop(host))
        Dim popup As DetailsWnd = DetailsPopup(host)
        Assert.False(popup.Bounds.IntersectsWith(host.Window.Bounds)) ' beside the sidebar, not over it
        ClickAt(Picture(host, 1))
        Assert.Equal(1, CurrentDesktop(host))
        ' Switching desktops closes the popup that was open.
        Assert.Empty(host.Factory.OpenDetails)
        popup = DetailsPopup(host) ' the mouse still rests on the panel
        Dim windows As ListBox = Sidebar.Named(Of ListBox)(popup, "ListBox1")
        Assert.Contains("xlogo", Titles(windows))
        Assert.DoesNotContain("Sidebar", Titles(windows)) ' only other programs' windows
        ' The cover window was started later, so it starts on top.
        Assert.NotEqual("xlogo", Topmost())
        PressOn(windows, "xlogo")
        Assert.Equal("xlogo", Topmost())

        Sidebar.Pump(2600) ' past the hide delay (1000) and the fade, the cursor still on the panel
        Assert.Single(host.Factory.OpenDetails)
        ' The cursor is moved to a point off the sidebar, which starts the hide delay.
        Cursor.Position = New Drawing.Point(1000, 740)
        Sidebar.Pump(2600) ' the hide delay, then the fade
        Assert.Empty(host.Factory.OpenDetails)
        host.Close()
        cover.Kill()
        other.Kill()
    End Sub

    <Fact>
    Public Sub TheOverviewMovesWindowsBetweenDesktopsSwitchesAndCloses()
        Dim other As Process = Logo()
        Dim window As IntPtr = FindWindow("XLogo", "xlogo")
        Dim host As Host = Sidebar.Start(Isolated(), GetType(VirtualDesktopsPanel.Plugin))
        ' Box 5 opens the overview, and exactly one ScreenshotPreviews form must be open.
        Sidebar.ClickOn(Picture(host, 5))
        Dim overview As VirtualDesktopsPanel.ScreenshotPreviews = Application.OpenForms.OfType(Of VirtualDesktopsPanel.ScreenshotPreviews)().Single()
        Dim first As ListBox = Sidebar.Named(Of ListBox)(overview, "ListBox1")
        Dim second As ListBox = Sidebar.Named(Of ListBox)(overview, "ListBox2")
        Assert.Contains("xlogo", Titles(first))
        ' the drag as the list starts it: a press on the item, then its window dropped on desktop 2's list
        PressOn(first, "xlogo")
        ' The selected Window is packed under the "Window" format, as the list would pack it when
        ' it starts the drag.
        Dim dragged As New DataObject("Window", first.SelectedItem)
        ' Enter and drop both allow Move. Only the drop reports Move as the chosen effect.
        Sidebar.Raise(second, "OnDragEnter", New DragEventArgs(dragged, 0, 0, 0, DragDropEffects.Move, DragDropEffects.None))
        Sidebar.Raise(second, "OnDragDrop", New DragEventArgs(dragged, 0, 0, 0, DragDropEffects.Move, DragDropEffects.Move))
        Assert.DoesNotContain("xlogo", Titles(first))
        Assert.Contains("xlogo", Titles(second))

        Sidebar.ClickOn(Sidebar.Named(Of PictureBox)(overview, "picPreview2"))
        Assert.Equal(2, CurrentDesktop(host))
        ' The window was moved to desktop 2, so it is shown there.
        Assert.True(IsWindowVisible(window))
        Sidebar.ClickOn(Picture(host, 1))
        ' Back on desktop 1, the moved window is hidden.
        Assert.False(IsWindowVisible(window))

        Sidebar.ClickOn(Picture(host, 5))
        ' The earlier overview may still be in OpenForms, so the newest one is taken.
        overview = Application.OpenForms.OfType(Of VirtualDesktopsPanel.ScreenshotPreviews)().Last()
        Sidebar.Click(overview, "Button3")
        ' The form passes whether it was disposed or only hidden.
        Assert.True(overview.IsDisposed OrElse Not overview.Visible)
        host.Close()
        other.Kill()
    End Sub

    <Fact>
    Public Sub PropertiesApplyAndTheSettingsAreSavedAndReadBack()
        ' A fresh GUID gives each run its own file name, with no hyphens in the "N" form.
        Dim blue As String = Path.Combine(Path.GetTempPath(), "blue-" & Guid.NewGuid().ToString("N") & ".png")
        ' The picture is a PNG, not a .bmp, so applying it makes the panel convert it to a bitmap
        ' copy for desktop 2.
        Using wallpaper As New Bitmap(64, 48)
            Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(wallpaper)
                g.Clear(Color.Blue)
            End Using
            wallpaper.Save(blue, Imaging.ImageFormat.Png)
        End Using
        Dim notes As String = Path.Combine(Path.GetTempPath(), "notes-" & Guid.NewGuid().ToString("N") & ".txt")
        ' Loading a text file as an image fails, so desktop 1 ends up with no wallpaper.
        IO.File.WriteAllText(notes, "no picture")
        Dim host As Host = Sidebar.Start(Sidebar.NewSettings(), GetType(VirtualDesktopsPanel.Plugin))
        ' In this panel the OK button is named btnOK.
        Sidebar.Properties(Of VirtualDesktopsPanel.PropertiesDlg)(host, "btnOK", Sub(dialog)
                                                                                     Dim first As ComboBox = Sidebar.Named(Of ComboBox)(dialog, "cboWallpaper1")
                                                                                     ' Items are added straight to the lists, without the
                                                                                     ' file dialog.
                                                                                     first.SelectedIndex = first.Items.Add(New VirtualDesktopsPanel.PictureInList(notes))
                                                                                     Dim wallpapers As ComboBox = Sidebar.Named(Of ComboBox)(dialog, "cboWallpaper2")
                                                                                     wallpapers.SelectedIndex = wallpapers.Items.Add(New VirtualDesktopsPanel.PictureInList(blue))
                                                                                     Sidebar.Named(Of TextBox)(dialog, "txtTitle2").Text = "Work"
                                                                                     ' "Tile" must already be one of cboMode2's items for
                                                                                     ' the selection to take.
                                                                                     Sidebar.Named(Of ComboBox)(dialog, "cboMode2").SelectedItem = "Tile"
                                                                                     ' The thumbnail option is saved as
                                                                                     ' showWallpaperButtons, as checked after the
                                                                                     ' restart.
                                                                                     Sidebar.Named(Of CheckBox)(dialog, "chkUseThumbs").Checked = True
                                                                                 End Sub)
        Assert.Equal("Work", Field(Of String)(host.Panels(0).Window, "title2"))
        Assert.Equal("", Field(Of String)(host.Panels(0).Window, "actualWallpaper1Path")) ' a file that is no picture: no wallpaper
        Assert.Null(Picture(host, 1).Image)
        Assert.Equal(Picture(host, 2).Size, Picture(host, 2).Image.Size) ' the thumbnail made for the box as laid out
        Sidebar.ClickOn(Picture(host, 2)) ' its wallpaper, as a bitmap, on the screen's background
        ' The wallpaper is solid blue, so one background pixel is enough to check it whether the
        ' picture is tiled or stretched.
        Using corner As Bitmap = Sidebar.FromScreen(New Rectangle(1020, 760, 1, 1))
            Assert.Equal(Color.Blue.ToArgb(), corner.GetPixel(0, 0).ToArgb())
        End Using
        ' Restart closes the host and starts it again with the same settings file.
        host = Sidebar.Restart(host, GetType(VirtualDesktopsPanel.Plugin))
        Dim saved As String = IO.File.ReadAllText(host.SettingsPath)
        Assert.Contains("title2=""Work""", saved)
        Assert.Contains("mode2=""Tile""", saved)
        Assert.Contains("showWallpaperButtons=""True""", saved)
        Assert.Equal("Work", Field(Of String)(host.Panels(0).Window, "title2"))
        Assert.True(Field(Of Boolean)(host.Panels(0).Window, "showWallpaperButtons"))
        host.Close()
    End Sub

End Class
