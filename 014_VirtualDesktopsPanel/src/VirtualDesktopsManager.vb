' Manages four virtual desktops on a single screen by changing which top-level windows are
' visible, which wallpaper is applied and which preview image is kept for each desktop. Each
' desktop number from 1 to 4 owns a window list, a wallpaper path with a size mode string, and a
' preview bitmap, and myCurrentDesktop selects which set is live. initializeManager must run
' before anything else, because it creates the WallpaperChanger and builds the first previews.
' switchToDesktop then works in a fixed order: capture the desktop being left, record and hide its
' windows, show the target's windows, apply the target's wallpaper, and only then update
' myCurrentDesktop. showAllWindows undoes isolation, and the remaining methods refresh wallpapers,
' previews or the recorded window list of the current desktop.
Imports System.Drawing.Image
''' <summary>
''' Derives from Component so that a designer container can hold an instance and dispose it along
''' with the container.
''' </summary>
Public Class VirtualDesktopsManager
    Inherits System.ComponentModel.Component


#Region " Component Designer generated code "

    ''' <summary>
    ''' Created only in initializeManager, so every method that changes the wallpaper depends on
    ''' that call having run first.
    ''' </summary>
    Private myWallpaperChanger As WallpaperChanger

    ''' <summary>
    ''' Chains to the parameterless constructor first, then registers with the container so the
    ''' container's disposal reaches this component.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The component list is disposed only on an explicit Dispose call, not when disposing is
        ' False.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' The 1-based number of the live desktop. Every If chain in the class handles only 1 to 4, so
    ''' any other value makes those chains do nothing.
    ''' </summary>
    Public myCurrentDesktop As Integer
    ''' <summary>
    ''' Each list holds the windows that were visible when its desktop was last left.
    ''' switchToDesktop hides those windows, and showDesktopWindows or showAllWindows makes them
    ''' visible again.
    ''' </summary>
    Public myWindowsArray1 As New System.Collections.ArrayList
    Public myWindowsArray2 As New System.Collections.ArrayList
    Public myWindowsArray3 As New System.Collections.ArrayList
    Public myWindowsArray4 As New System.Collections.ArrayList
    ''' <summary>
    ''' An empty path means the desktop has no wallpaper image, so its preview starts as a blank
    ''' bitmap.
    ''' </summary>
    Dim wallpaper1Path As String
    Dim wallpaper2Path As String
    Dim wallpaper3Path As String
    Dim wallpaper4Path As String
    ''' <summary>
    ''' Public, and turned off by showAllWindows. While it is False, switching changes only the
    ''' wallpaper and the preview, and no windows are hidden or shown.
    ''' </summary>
    Public isolateDesktops As Boolean
    Dim takeScreenshots As Boolean
    ''' <summary>
    ''' Decides whether previews stay at full screen size or are reduced to a quarter of the primary
    ''' screen's width and height.
    ''' </summary>
    Dim useHighQualityScreenshots As Boolean
    Dim myScreenshotTaker As New ScreenshotTaker

    ''' <summary>
    ''' Preview images, one per desktop. Each one holds either the wallpaper picture or a screenshot
    ''' captured when that desktop was left.
    ''' </summary>
    Public myBitmap1 As System.Drawing.Bitmap
    Public myBitmap2 As System.Drawing.Bitmap
    Public myBitmap3 As System.Drawing.Bitmap
    Public myBitmap4 As System.Drawing.Bitmap

    ''' <summary>
    ''' Passed to setWallpaper together with the matching wallpaper path each time that desktop's
    ''' wallpaper is applied.
    ''' </summary>
    Public m_SizeMode1 As String
    Public m_SizeMode2 As String
    Public m_SizeMode3 As String
    Public m_SizeMode4 As String

    Declare Function ShowWindow Lib "user32.dll" (ByVal hwnd As Int32, ByVal nCmdShow As Int32) As Int32
    Public Declare Function IsWindowVisible Lib "user32" (ByVal hWnd As Int32) As Boolean

    ''' <summary>
    ''' Stores every setting and sets desktop 1 as current, so only desktop 1's wallpaper is
    ''' applied. It then builds all four previews the same way setBitmapsasWallpapers does.
    ''' </summary>
    Sub initializeManager(ByVal wallpaper1 As String, ByVal wallpaper2 As String, ByVal wallpaper3 As String, ByVal wallpaper4 As String, ByVal IsolateDesktopsBool As Boolean, ByVal takeScreenshotsBool As Boolean, ByVal myMode1 As String, ByVal myMode2 As String, ByVal myMode3 As String, ByVal myMode4 As String, ByVal m_useHighQualityScreenshots As Boolean)
        myWallpaperChanger = New WallpaperChanger
        myCurrentDesktop = 1
        wallpaper1Path = wallpaper1
        wallpaper2Path = wallpaper2
        wallpaper3Path = wallpaper3
        wallpaper4Path = wallpaper4
        isolateDesktops = IsolateDesktopsBool
        takeScreenshots = takeScreenshotsBool
        useHighQualityScreenshots = m_useHighQualityScreenshots
        m_SizeMode1 = myMode1
        m_SizeMode2 = myMode2
        m_SizeMode3 = myMode3
        m_SizeMode4 = myMode4

        myWallpaperChanger.setWallpaper(wallpaper1, m_SizeMode1)

        If wallpaper1Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap1 = Image.FromFile(wallpaper1Path)
            Else
                ' Width / 4 is floating-point division, and the result is rounded when converted
                ' to Integer. On a 1366-pixel-wide screen, 341.5 rounds to 342, while the blank
                ' bitmap below uses integer division, 1366 \ 4, which gives 341.
                myBitmap1 = Image.FromFile(wallpaper1Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                ' With no wallpaper file, the preview is an empty bitmap. On a 1920x1080 screen it
                ' is 1920x1080 in high quality, or 480x270 otherwise.
                myBitmap1 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap1 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper2Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap2 = Image.FromFile(wallpaper2Path)
            Else
                myBitmap2 = Image.FromFile(wallpaper2Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap2 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap2 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper3Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap3 = Image.FromFile(wallpaper3Path)
            Else
                myBitmap3 = Image.FromFile(wallpaper3Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap3 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap3 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper4Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap4 = Image.FromFile(wallpaper4Path)
            Else
                myBitmap4 = Image.FromFile(wallpaper4Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap4 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap4 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        ' Forces a collection so that the images replaced by the new previews, which are not
        ' disposed here, can be reclaimed.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' GetThumbnailImage requires an abort delegate. This function has no body, so it returns the
    ''' default value False.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean

    End Function

    ''' <summary>
    ''' Updates all stored paths and modes but applies the wallpaper only for the current desktop.
    ''' The other desktops pick up their new wallpaper when they are switched to. Previews are not
    ''' rebuilt here; setBitmapsasWallpapers does that.
    ''' </summary>
    Sub refreshWallpaper(ByVal wallpaper1 As String, ByVal wallpaper2 As String, ByVal wallpaper3 As String, ByVal wallpaper4 As String, ByVal myMode1 As String, ByVal myMode2 As String, ByVal myMode3 As String, ByVal myMode4 As String)
        wallpaper1Path = wallpaper1
        wallpaper2Path = wallpaper2
        wallpaper3Path = wallpaper3
        wallpaper4Path = wallpaper4
        m_SizeMode1 = myMode1
        m_SizeMode2 = myMode2
        m_SizeMode3 = myMode3
        m_SizeMode4 = myMode4
        If myCurrentDesktop = 1 Then
            myWallpaperChanger.setWallpaper(wallpaper1Path, m_SizeMode1)
        ElseIf myCurrentDesktop = 2 Then
            myWallpaperChanger.setWallpaper(wallpaper2Path, m_SizeMode2)
        ElseIf myCurrentDesktop = 3 Then
            myWallpaperChanger.setWallpaper(wallpaper3Path, m_SizeMode3)
        ElseIf myCurrentDesktop = 4 Then
            myWallpaperChanger.setWallpaper(wallpaper4Path, m_SizeMode4)
        End If
    End Sub

    ''' <summary>
    ''' Moves from myCurrentDesktop to newDesktop. A call that does not come from the preview form
    ''' and targets the current desktop does nothing except collect garbage.
    ''' </summary>
    Sub switchToDesktop(ByVal newDesktop As Integer, ByVal firedByPreviewForm As Boolean)
        If firedByPreviewForm = False Then
            If myCurrentDesktop <> newDesktop Then
                ' The capture runs before any window is hidden or the wallpaper changes, so the
                ' preview shows the desktop being left as it looked. Moving it later would capture
                ' the incoming desktop instead.
                If takeScreenshots Then
                    If myCurrentDesktop = 1 Then
                        If useHighQualityScreenshots Then
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap1)
                        Else
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap1)
                            ' In low-quality mode the full capture is replaced by a quarter-size
                            ' thumbnail. On a 1920x1080 screen that gives 480x270.
                            myBitmap1 = myBitmap1.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                        End If
                    ElseIf myCurrentDesktop = 2 Then
                        If useHighQualityScreenshots Then
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap2)
                        Else
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap2)
                            myBitmap2 = myBitmap2.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                        End If
                    ElseIf myCurrentDesktop = 3 Then
                        If useHighQualityScreenshots Then
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap3)
                        Else
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap3)
                            myBitmap3 = myBitmap3.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                        End If
                    ElseIf myCurrentDesktop = 4 Then
                        If useHighQualityScreenshots Then
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap4)
                        Else
                            myScreenshotTaker.GetDesktopScreenshot(myBitmap4)
                            myBitmap4 = myBitmap4.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                        End If
                    End If
                End If

                If isolateDesktops Then
                    ' Enumerates the current top-level windows through Windows, with both of its
                    ' flags passed as False.
                    Dim wins As New Windows(False, False)
                    ' The list of the desktop being left is cleared and rebuilt, so windows closed
                    ' while on that desktop are dropped and only the windows present now are
                    ' restored later.
                    If myCurrentDesktop = 1 Then
                        myWindowsArray1.Clear()
                        For Each win As Window In wins
                            ' The desktop shell window is titled Program Manager. Skipping it
                            ' keeps the desktop itself visible and out of every list.
                            If win.Title <> "Program Manager" Then
                                myWindowsArray1.Add(win)
                                win.Visible = False
                            End If
                        Next
                    ElseIf myCurrentDesktop = 2 Then
                        myWindowsArray2.Clear()
                        For Each win As Window In wins
                            If win.Title <> "Program Manager" Then
                                myWindowsArray2.Add(win)
                                win.Visible = False
                            End If
                        Next
                    ElseIf myCurrentDesktop = 3 Then
                        myWindowsArray3.Clear()
                        For Each win As Window In wins
                            If win.Title <> "Program Manager" Then
                                myWindowsArray3.Add(win)
                                win.Visible = False
                            End If
                        Next
                    ElseIf myCurrentDesktop = 4 Then
                        myWindowsArray4.Clear()
                        For Each win As Window In wins
                            If win.Title <> "Program Manager" Then
                                myWindowsArray4.Add(win)
                                win.Visible = False
                            End If
                        Next
                    End If

                    ' Runs after the old windows are hidden, so the target desktop's windows end
                    ' up as the only visible ones.
                    showDesktopWindows(newDesktop)
                End If

                If newDesktop = 1 Then
                    myWallpaperChanger.setWallpaper(wallpaper1Path, m_SizeMode1)
                ElseIf newDesktop = 2 Then
                    myWallpaperChanger.setWallpaper(wallpaper2Path, m_SizeMode2)
                ElseIf newDesktop = 3 Then
                    myWallpaperChanger.setWallpaper(wallpaper3Path, m_SizeMode3)
                ElseIf newDesktop = 4 Then
                    myWallpaperChanger.setWallpaper(wallpaper4Path, m_SizeMode4)
                End If

                ' Updated last because the capture and the window recording above both key on the
                ' old desktop number.
                myCurrentDesktop = newDesktop
            End If
        Else
            ' Preview-form path. It hides every enumerated window except Program Manager without
            ' recording any of them, so the windows of the desktop being left come back later only
            ' if they were recorded earlier, for example by getCurrentDesktopWindows. No
            ' screenshot is taken here.
            If firedByPreviewForm = True Then
                If isolateDesktops Then
                    Dim wins As New Windows(False, False)
                    For Each win As Window In wins
                        If win.Title <> "Program Manager" Then
                            win.Visible = False
                        End If
                    Next

                    ' This runs even when newDesktop equals the current desktop, so its recorded
                    ' windows are shown again after the blanket hide.
                    showDesktopWindows(newDesktop)
                End If

                ' The wallpaper is re-applied only when the desktop actually changes.
                If myCurrentDesktop <> newDesktop Then
                    If newDesktop = 1 Then
                        myWallpaperChanger.setWallpaper(wallpaper1Path, m_SizeMode1)
                    ElseIf newDesktop = 2 Then
                        myWallpaperChanger.setWallpaper(wallpaper2Path, m_SizeMode2)
                    ElseIf newDesktop = 3 Then
                        myWallpaperChanger.setWallpaper(wallpaper3Path, m_SizeMode3)
                    ElseIf newDesktop = 4 Then
                        myWallpaperChanger.setWallpaper(wallpaper4Path, m_SizeMode4)
                    End If
                End If
                myCurrentDesktop = newDesktop
            End If
        End If

        ' Lets the previous preview images and temporary window collections be reclaimed after a
        ' switch.
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Makes the recorded windows of one desktop visible. The list is left intact, so it is kept
    ''' until that desktop is left again or showAllWindows runs.
    ''' </summary>
    Private Sub showDesktopWindows(ByVal desktop As Integer)
        If desktop = 1 Then
            For Each win As Window In myWindowsArray1
                win.Visible = True
            Next
        ElseIf desktop = 2 Then
            For Each win As Window In myWindowsArray2
                win.Visible = True
            Next
        ElseIf desktop = 3 Then
            For Each win As Window In myWindowsArray3
                win.Visible = True
            Next
        ElseIf desktop = 4 Then
            For Each win As Window In myWindowsArray4
                win.Visible = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Restores every recorded window across all four desktops and empties each list, so a later
    ''' switch cannot show them again.
    ''' </summary>
    Public Sub showAllWindows() ' SHOWS ALL WINDOWS AND DEACTIVATES THE ISOLATION MODE
        For Each win As Window In myWindowsArray1
            win.Visible = True
        Next
        myWindowsArray1.Clear()

        For Each win As Window In myWindowsArray2
            win.Visible = True
        Next
        myWindowsArray2.Clear()

        For Each win As Window In myWindowsArray3
            win.Visible = True
        Next
        myWindowsArray3.Clear()

        For Each win As Window In myWindowsArray4
            win.Visible = True
        Next
        myWindowsArray4.Clear()

        ' Switches after this point leave windows alone until isolateDesktops is set to True again
        ' through the public field.
        isolateDesktops = False
    End Sub

    ''' <summary>
    ''' Returns True only when desktopNumber equals myCurrentDesktop.
    ''' </summary>
    Function isActiveDesktop(ByVal desktopNumber As Integer) As Boolean
        If myCurrentDesktop = desktopNumber Then
            Return True
        Else
            Return False
        End If
    End Function

    Function getActiveDesktopNumber() As Integer
        Return myCurrentDesktop
    End Function

    ''' <summary>
    ''' Refreshes the current desktop's preview without switching, using the same capture and
    ''' quarter-size reduction as switchToDesktop. It does nothing when takeScreenshots is False.
    ''' </summary>
    Public Sub GetCurrentDesktopScreenshot()
        If takeScreenshots Then
            If myCurrentDesktop = 1 Then
                If useHighQualityScreenshots Then
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap1)
                Else
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap1)
                    myBitmap1 = myBitmap1.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                End If
            ElseIf myCurrentDesktop = 2 Then
                If useHighQualityScreenshots Then
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap2)
                Else
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap2)
                    myBitmap2 = myBitmap2.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                End If
            ElseIf myCurrentDesktop = 3 Then
                If useHighQualityScreenshots Then
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap3)
                Else
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap3)
                    myBitmap3 = myBitmap3.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                End If
            ElseIf myCurrentDesktop = 4 Then
                If useHighQualityScreenshots Then
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap4)
                Else
                    myScreenshotTaker.GetDesktopScreenshot(myBitmap4)
                    myBitmap4 = myBitmap4.GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
                End If
            End If
        End If
        GC.Collect()
    End Sub

    ''' <summary>
    ''' Rebuilds all four previews from the stored wallpaper paths, which overwrites any
    ''' screenshots. A missing file makes Image.FromFile throw before later desktops are rebuilt.
    ''' </summary>
    Sub setBitmapsasWallpapers()
        If wallpaper1Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap1 = Image.FromFile(wallpaper1Path)
            Else
                myBitmap1 = Image.FromFile(wallpaper1Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap1 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap1 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper2Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap2 = Image.FromFile(wallpaper2Path)
            Else
                myBitmap2 = Image.FromFile(wallpaper2Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap2 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap2 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper3Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap3 = Image.FromFile(wallpaper3Path)
            Else
                myBitmap3 = Image.FromFile(wallpaper3Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap3 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap3 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        If wallpaper4Path <> "" Then
            If useHighQualityScreenshots Then
                myBitmap4 = Image.FromFile(wallpaper4Path)
            Else
                myBitmap4 = Image.FromFile(wallpaper4Path).GetThumbnailImage(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width / 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height / 4, AddressOf ThumbnailCallback, Nothing)
            End If
        Else
            If useHighQualityScreenshots Then
                myBitmap4 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
            Else
                myBitmap4 = New Drawing.Bitmap(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width \ 4, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height \ 4)
            End If
        End If

        GC.Collect()
    End Sub

    ''' <summary>
    ''' Only changes the flag. Previews already captured are kept until the next switch or capture.
    ''' </summary>
    Sub settakeScreenshots(ByVal newtakeScreenshotsBool As Boolean)
        takeScreenshots = newtakeScreenshotsBool
    End Sub

    ''' <summary>
    ''' Existing previews keep their current size until they are next captured or until
    ''' setBitmapsasWallpapers rebuilds them.
    ''' </summary>
    Sub setuseHighQualityScreenshots(ByVal useHighQualityScreenshotsBool As Boolean)
        useHighQualityScreenshots = useHighQualityScreenshotsBool
    End Sub

    ''' <summary>
    ''' In isolation mode, records the windows open right now into the current desktop's list
    ''' without hiding them. This lets a later switch from the preview form restore them.
    ''' </summary>
    Sub getCurrentDesktopWindows()
        If isolateDesktops Then
            Dim myWindows As System.Collections.ArrayList
            If myCurrentDesktop = 1 Then
                myWindows = myWindowsArray1
            ElseIf myCurrentDesktop = 2 Then
                myWindows = myWindowsArray2
            ElseIf myCurrentDesktop = 3 Then
                myWindows = myWindowsArray3
            ElseIf myCurrentDesktop = 4 Then
                myWindows = myWindowsArray4
            End If

            Dim wins As New Windows(False, False)
            ' The current desktop's list is replaced rather than merged, so the recorded windows
            ' always match the latest enumeration.
            myWindows.Clear()
            For Each win As Window In wins
                If win.Title <> "Program Manager" Then
                    myWindows.Add(win)
                End If
            Next
        End If
        ' Collects garbage on every call, including when isolation is off and nothing was
        ' enumerated.
        GC.Collect()
    End Sub
End Class
