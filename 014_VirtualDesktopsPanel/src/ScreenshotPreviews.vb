' Full-screen form that shows four desktop screenshots in a two-by-two grid, each paired with a
' list box of the windows assigned to that desktop. setInitialData must run before the form is
' used: it takes the screenshots and the manager reference, then fills the list boxes from the
' manager's four window collections. Windows can be dragged between list boxes. Clicking a preview
' writes every list box back into the manager, switches to that desktop, updates the referring
' panel and closes. Closing through a button or by losing focus skips the write-back, so list box
' moves are dropped.
Partial Public Class ScreenshotPreviews

    ''' <summary>
    ''' Assigned only in setInitialData; the previews show these same Bitmap objects, since
    ''' assigning a reference type does not copy it.
    ''' </summary>
    Dim picture1 As Bitmap
    Dim picture2 As Bitmap
    Dim picture3 As Bitmap
    Dim picture4 As Bitmap
    Dim m_currentDesktop As Integer
    Dim m_Local_DesktopHandler As VirtualDesktopsManager
    ''' <summary>
    ''' Panel whose blur and title methods are called after a desktop switch, so the switch is also
    ''' shown outside this form.
    ''' </summary>
    Dim m_Local_Panel As Panel

    ''' <summary>
    ''' Each border is 1/120 of the screen, and the rest goes to the center. For 1920x1080, the side
    ''' panels are 16 wide and the borders 9 high, leaving a 1888x1062 center. Each half is then 531
    ''' high, split 0.8/0.2 into 425 and 106, because Double results round when stored in integer
    ''' sizes.
    ''' </summary>
    Private Sub mainPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles Me.Layout
        ' Initialize panels
        ' SuspendLayout is required to avoid undesired behaviours
        SuspendLayout()

        ' MaximumSize and Size both equal the primary screen bounds, so the form covers that whole
        ' screen.
        Me.MaximumSize = New System.Drawing.Size(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Width, System.Windows.Forms.Screen.PrimaryScreen.Bounds.Size.Height)
        Me.Size = Me.MaximumSize


        LeftPanel.Width = Me.MaximumSize.Width / 120
        RightPanel.Width = Me.MaximumSize.Width / 120


        UpBorder.Height = Me.MaximumSize.Height / 120


        DownBorder.Height = Me.MaximumSize.Height / 120


        ' Uses the border sizes just assigned, so the center fills exactly the space the four
        ' borders leave.
        CenterPanel.Height = Me.MaximumSize.Height - UpBorder.Height - DownBorder.Height
        CenterPanel.Width = Me.MaximumSize.Width - LeftPanel.Width - RightPanel.Width


        CenterPanel.Location = New System.Drawing.Point(LeftPanel.Width, UpBorder.Height)

        ' Util positions and sizes
        UpPanel.Height = CenterPanel.Height / 2
        DownPanel.Height = CenterPanel.Height / 2

        UpUpPanel.Height = 0.8 * UpPanel.Height
        UpDownPanel.Height = 0.2 * UpPanel.Height

        DownUpPanel.Height = 0.2 * DownPanel.Height
        DownDownPanel.Height = 0.8 * DownPanel.Height

        picPreview.Width = UpUpPanel.Width / 2
        picPreview2.Width = UpUpPanel.Width / 2

        picPreview3.Width = DownUpPanel.Width / 2
        picPreview4.Width = DownUpPanel.Width / 2

        ' Only picPreview2 is moved here, to the horizontal middle of the center panel; the other
        ' previews keep the positions they already had.
        picPreview2.Location = New System.Drawing.Point(CenterPanel.Location.X + (CenterPanel.Size.Width / 2), 0)
        ' Util positions and sizes

        ListBox1.Width = UpDownPanel.Width / 2
        ListBox2.Width = UpDownPanel.Width / 2

        ListBox3.Width = DownUpPanel.Width / 2
        ListBox4.Width = DownUpPanel.Width / 2
        ' Invoke ResumeLayout to apply setted controls' size
        ResumeLayout()

    End Sub

    Private Sub ScreenshotPreviews_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' The Cursor(Type, String) constructor loads "Big.cur" as a manifest resource, looked up
        ' relative to this form's type.
        Dim mycursor As New Cursor(Me.GetType(), "Big.cur")
        Me.Cursor = mycursor
    End Sub

    ''' <summary>
    ''' Call once after construction, before showing. vDesktopManager is only read, so passing it
    ''' ByRef changes nothing. Repeated calls append duplicate list box entries, because the list
    ''' boxes are never cleared.
    ''' </summary>
    Public Sub setInitialData(ByRef vDesktopManager As VirtualDesktopsManager, ByVal referrer As Panel)
        SuspendLayout()
        m_Local_DesktopHandler = vDesktopManager
        picture1 = vDesktopManager.myBitmap1
        picture2 = vDesktopManager.myBitmap2
        picture3 = vDesktopManager.myBitmap3
        picture4 = vDesktopManager.myBitmap4
        m_currentDesktop = vDesktopManager.myCurrentDesktop
        m_Local_Panel = referrer

        picPreview.Image = picture1
        picPreview2.Image = picture2
        picPreview3.Image = picture3
        picPreview4.Image = picture4
        ResumeLayout()

        ' Runs after ResumeLayout, so the list boxes are filled with their final widths.
        bindListboxToWindows()

    End Sub

    ''' <summary>
    ''' List box N receives the items of myWindowsArrayN in collection order. The Window objects
    ''' themselves are stored, so a drag moves the same instance between boxes.
    ''' </summary>
    Private Sub bindListboxToWindows()
        For Each win As Window In m_Local_DesktopHandler.myWindowsArray1
            ListBox1.Items.Add(win)
        Next

        For Each win As Window In m_Local_DesktopHandler.myWindowsArray2
            ListBox2.Items.Add(win)
        Next

        For Each win As Window In m_Local_DesktopHandler.myWindowsArray3
            ListBox3.Items.Add(win)
        Next

        For Each win As Window In m_Local_DesktopHandler.myWindowsArray4
            ListBox4.Items.Add(win)
        Next
    End Sub

    ''' <summary>
    ''' All four buttons close without bindWindowsToListbox, so the manager keeps its earlier window
    ''' assignment.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click, Button2.Click, Button3.Click, Button4.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The list boxes are written back before switchToDesktop, so the switch sees any windows
    ''' dragged between desktops. The panel then blurs every image and unblurs and titles only the
    ''' chosen desktop.
    ''' </summary>
    Private Sub picPreview_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview.Click
        'switch to Desktop 1
        bindWindowsToListbox()
        m_Local_DesktopHandler.switchToDesktop(1, True)
        m_Local_Panel.BlurAllImages()
        m_Local_Panel.unBlurImage(1)
        m_Local_Panel.showTitle(1)
        Me.Close()

    End Sub

    ''' <summary>
    ''' The hatch overlay is drawn outside Paint, so the invalidate in the matching MouseLeave
    ''' handler erases it on the next repaint.
    ''' </summary>
    Private Sub picPreview_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview.MouseHover
        MarkActiveDesktop(sender)
    End Sub

    Private Sub picPreview_UnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview.MouseLeave
        sender.invalidate()
    End Sub

    ''' <summary>
    ''' Same sequence as picPreview_Click, with desktop index 2.
    ''' </summary>
    Private Sub picPreview2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview2.Click
        'switch to Desktop 2
        bindWindowsToListbox()
        m_Local_DesktopHandler.switchToDesktop(2, True)
        m_Local_Panel.BlurAllImages()
        m_Local_Panel.unBlurImage(2)
        m_Local_Panel.showTitle(2)
        Me.Close()

    End Sub

    Private Sub picPreview2_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview2.MouseHover
        MarkActiveDesktop(sender)
    End Sub

    Private Sub picPreview2_UnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview2.MouseLeave
        sender.invalidate()
    End Sub

    ''' <summary>
    ''' Same sequence with desktop index 3.
    ''' </summary>
    Private Sub picPreview3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview3.Click
        bindWindowsToListbox()
        m_Local_DesktopHandler.switchToDesktop(3, True)
        m_Local_Panel.BlurAllImages()
        m_Local_Panel.unBlurImage(3)
        m_Local_Panel.showTitle(3)
        Me.Close()
    End Sub

    Private Sub picPreview3_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview3.MouseHover
        MarkActiveDesktop(sender)
    End Sub

    Private Sub picPreview3_UnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview3.MouseLeave
        sender.invalidate()
    End Sub

    ''' <summary>
    ''' Same sequence with desktop index 4.
    ''' </summary>
    Private Sub picPreview4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview4.Click
        bindWindowsToListbox()
        m_Local_DesktopHandler.switchToDesktop(4, True)
        m_Local_Panel.BlurAllImages()
        m_Local_Panel.unBlurImage(4)
        m_Local_Panel.showTitle(4)
        Me.Close()
    End Sub

    Private Sub picPreview4_Hover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview4.MouseHover
        MarkActiveDesktop(sender)
    End Sub

    Private Sub picPreview4_UnHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picPreview4.MouseLeave
        sender.invalidate()
    End Sub


    ''' <summary>
    ''' Arms a drag only when an item ends up selected, and records the source list box that
    ''' ListView_DragDrop later removes from.
    ''' </summary>
    Private Sub ListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown, ListBox2.MouseDown, ListBox3.MouseDown, ListBox4.MouseDown

        Dim ClickPoint As Point = New Point(e.X, e.Y)

        'Make sure the item that we thought was clicked, really was clicked
        Dim MyIndex As Integer = CType(sender, ListBox).IndexFromPoint(ClickPoint)
        ' IndexFromPoint returns -1 when the press lands below the last item, and SetSelected
        ' rejects -1 with an exception: the selection is cleared, so no drag starts.
        Try
            CType(sender, ListBox).SetSelected(MyIndex, True)
        Catch ex As Exception
            CType(sender, ListBox).ClearSelected()
            mouseIsDown = False
        End Try
        'Make sure the item that we thought was clicked, really was clicked
        If CType(sender, ListBox).SelectedIndex >= 0 Then
            'We Are Dragging
            mouseIsDown = True
            ListboxOriginator = CType(sender, ListBox)
        Else
            mouseIsDown = False
        End If
    End Sub

    ''' <summary>
    ''' The first move after an armed press starts the drag. The flag is cleared before DoDragDrop,
    ''' which blocks until the drop ends, so later moves cannot start a second drag. The data uses
    ''' the custom "Window" format checked in ListView_DragEnter.
    ''' </summary>
    Private Sub Mouse_Is_Moving(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseMove, ListBox2.MouseMove, ListBox3.MouseMove, ListBox4.MouseMove
        If mouseIsDown Then
            Dim myWindow As Window = CType(CType(sender, ListBox).SelectedItem, Window)
            mouseIsDown = False
            sender.DoDragDrop(New DataObject("Window", myWindow), DragDropEffects.Move)
        End If
    End Sub


    ''' <summary>
    ''' Only "Window" data gets Move; any other data gets None, so it cannot be dropped. The flag is
    ''' reset here as well, so a pending press cannot start a new drag.
    ''' </summary>
    Private Sub ListView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragEnter, ListBox2.DragEnter, ListBox3.DragEnter, ListBox4.DragEnter
        If e.Data.GetDataPresent("Window") Then
            e.Effect = DragDropEffects.Move
        Else
            e.Effect = DragDropEffects.None
        End If
        mouseIsDown = False
    End Sub

    ''' <summary>
    ''' A drop onto the source box is ignored. Otherwise the window is appended to the target and
    ''' removed from the source at its still-selected index. For example, dragging the second entry
    ''' of ListBox1 onto ListBox3 adds it at the end of ListBox3 and removes index 1 from ListBox1.
    ''' </summary>
    Private Sub ListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles ListBox1.DragDrop, ListBox2.DragDrop, ListBox3.DragDrop, ListBox4.DragDrop
        If ListboxOriginator IsNot sender Then
            Dim win As Window = CType(e.Data.GetData("Window"), Window)
            sender.items.add(win)
            mouseIsDown = False
            ListboxOriginator.Items.RemoveAt(ListboxOriginator.SelectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds each manager collection from its list box, so after this the manager holds exactly
    ''' what the form shows, in list order. Update only repaints the list boxes; it does not change
    ''' their items.
    ''' </summary>
    Private Sub bindWindowsToListbox()
        m_Local_DesktopHandler.myWindowsArray1.Clear()
        m_Local_DesktopHandler.myWindowsArray2.Clear()
        m_Local_DesktopHandler.myWindowsArray3.Clear()
        m_Local_DesktopHandler.myWindowsArray4.Clear()
        ListBox1.Update()
        ListBox2.Update()
        ListBox3.Update()
        ListBox4.Update()
        For Each win As Window In ListBox1.Items
            m_Local_DesktopHandler.myWindowsArray1.Add(win)
        Next

        For Each win As Window In ListBox2.Items
            m_Local_DesktopHandler.myWindowsArray2.Add(win)
        Next

        For Each win As Window In ListBox3.Items
            m_Local_DesktopHandler.myWindowsArray3.Add(win)
        Next

        For Each win As Window In ListBox4.Items
            m_Local_DesktopHandler.myWindowsArray4.Add(win)
        Next

        GC.Collect()

    End Sub

    ''' <summary>
    ''' Clicking outside the form closes it the same way as the buttons, without writing list box
    ''' changes back.
    ''' </summary>
    Private Sub me_lose_focus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        Me.Close()
    End Sub

    ' group of functions to handle drag&drop operation
    ' -----------------------------------------------------------------

    Dim mouseIsDown As Boolean = False
    ''' <summary>
    ''' Set on MouseDown and read on DragDrop. It keeps the last pressed list box until the next
    ''' press.
    ''' </summary>
    Private ListboxOriginator As ListBox

    ''' <summary>
    ''' Paints a white diagonal hatch with a transparent background over the whole preview, straight
    ''' onto the screen. The hatch is not stored anywhere, so any repaint removes it. The brush and
    ''' Graphics are disposed right after drawing.
    ''' </summary>
    Private Sub MarkActiveDesktop(ByVal myBox As PictureBox)
        Dim g As Graphics = myBox.CreateGraphics()
        Dim BrushConfig2 As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LightUpwardDiagonal, Color.White, Color.Transparent)
        g.FillRectangle(BrushConfig2, myBox.ClientRectangle)
        BrushConfig2.Dispose()
        g.Dispose()

    End Sub

End Class
