''' <summary>
''' Shows the stored preview bitmap for the manager's current desktop and a list of windows, and
''' activates a window when the user presses the mouse on its entry. setInitialData must be called
''' first, because it fills the fields that the list binding and the preview rely on. Desktop
''' numbers 1 to 4 each select a bitmap and a window array. Any other number leaves the preview
''' empty, and in isolated mode it also leaves the list empty. Without isolation the list shows the
''' open windows that the Windows class enumerates instead.
''' </summary>
Public Class Details

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Dim m_Local_DesktopHandler As VirtualDesktopsManager
    Dim picture As Bitmap
    Dim m_currentDesktop As Integer

    Public Sub setInitialData(ByVal vDesktopManager As VirtualDesktopsManager)

        m_Local_DesktopHandler = vDesktopManager
        ' The desktop number is copied once, so later changes in the manager do not update this
        ' form.
        m_currentDesktop = vDesktopManager.myCurrentDesktop

        'Sets the small image for the desktop...
        Select Case m_currentDesktop
            Case 1
                picture = vDesktopManager.myBitmap1
            Case 2
                picture = vDesktopManager.myBitmap2
            Case 3
                picture = vDesktopManager.myBitmap3
            Case 4
                picture = vDesktopManager.myBitmap4
        End Select

        Me.picPreview.Image = picture

        ' Isolated desktops list only the windows recorded for this desktop; otherwise every open
        ' window is shown.
        If m_Local_DesktopHandler.isolateDesktops = True Then
            Me.bindListboxToWindows()
        Else
            bindListboxToOpenWindows()
        End If


    End Sub

    Private Sub bindListboxToWindows()

        Select Case m_currentDesktop
            Case 1
                For Each win As Window In m_Local_DesktopHandler.myWindowsArray1
                    ListBox1.Items.Add(win)
                Next
            Case 2
                For Each win As Window In m_Local_DesktopHandler.myWindowsArray2
                    ListBox1.Items.Add(win)
                Next
            Case 3
                For Each win As Window In m_Local_DesktopHandler.myWindowsArray3
                    ListBox1.Items.Add(win)
                Next
            Case 4
                For Each win As Window In m_Local_DesktopHandler.myWindowsArray4
                    ListBox1.Items.Add(win)
                Next
        End Select

    End Sub

    Private Sub bindListboxToOpenWindows()
        ' The "Program Manager" window is skipped, so the desktop shell itself is never offered
        ' for activation.
        Dim lWindows As New Windows(False, False)

        For Each win As Window In lWindows
            If win.Title <> "Program Manager" Then
                ListBox1.Items.Add(win)
            End If
        Next


    End Sub


    Private Sub ListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListBox1.MouseDown

        Dim newXY As New System.Drawing.Point(e.X, e.Y)
        Dim myIndex As Integer
        ' The item under the pointer is selected on mouse down, so a single press both selects and
        ' activates.
        myIndex = CType(sender, System.Windows.Forms.ListBox).IndexFromPoint(newXY)
        ' Off the items, IndexFromPoint gives -1. SetSelected then throws, and the selection is
        ' cleared, so no window is activated.
        Try
            CType(sender, System.Windows.Forms.ListBox).SetSelected(myIndex, True)
        Catch ex As Exception
            CType(sender, System.Windows.Forms.ListBox).ClearSelected()
        End Try

        ' After ClearSelected the index is -1, so this check keeps Activate from running on an
        ' empty selection.
        If CType(sender, System.Windows.Forms.ListBox).SelectedIndex >= 0 Then

            CType(Me.ListBox1.SelectedItem, Window).Activate()

        End If


    End Sub


End Class
