Imports System.IO

''' <summary>
''' Settings of the four desktops: title, wallpaper (chosen from a list of PictureInList items or
''' browsed for) and positioning mode each, and the panel's options. The "actual" wallpaper is the
''' file a desktop shows: the chosen one when it is a bitmap, else a bitmap copy of it.
''' </summary>
Public Class PropertiesDlg

    ''' <summary>
    ''' Desktop 1 is at index 0. btnBrowse_Click and SetWallpapers pick a list by position in this
    ''' array, so its order must match their button array and parameter order. Each call builds a
    ''' new array.
    ''' </summary>
    Private Function Wallpapers() As ComboBox()
        Return New ComboBox() {cboWallpaper1, cboWallpaper2, cboWallpaper3, cboWallpaper4}
    End Function

    ''' <summary>
    ''' Same desktop order as Wallpapers, so setPositioningModes gives mode1 to cboMode1, and so on.
    ''' </summary>
    Private Function Modes() As ComboBox()
        Return New ComboBox() {cboMode1, cboMode2, cboMode3, cboMode4}
    End Function

    Private Function Titles() As TextBox()
        Return New TextBox() {txtTitle1, txtTitle2, txtTitle3, txtTitle4}
    End Function

    ''' <summary>Puts path in the desktop's wallpaper list and selects it.</summary>
    Private Sub ChooseWallpaper(ByVal list As ComboBox, ByVal path As String)
        ' A Nothing or empty path leaves the list and its selection as they were. A desktop with
        ' nothing stored then keeps no selection, which ChosenWallpaper reads back as "".
        If path Is Nothing OrElse path = "" Then Return
        ' Each item is cast to PictureInList as the loop runs, so the wallpaper lists must hold
        ' only PictureInList items.
        For Each item As PictureInList In list.Items
            ' A path already in the list is selected rather than added again, so browsing twice to
            ' the same file gives one entry.
            If item.fullname = path Then
                list.SelectedItem = item
                Return
            End If
        Next
        ' Items.Add returns the new item's index, so one line both adds and selects it. For
        ' example, a list holding 3 items gets the new one at index 3, and SelectedIndex becomes
        ' 3.
        list.SelectedIndex = list.Items.Add(New PictureInList(path))
    End Sub

    Private Function ChosenWallpaper(ByVal list As ComboBox) As String
        ' With no selection the desktop gets "" as its chosen path, and ActualWallpaper passes ""
        ' straight through.
        If list.SelectedItem Is Nothing Then Return ""
        Return CType(list.SelectedItem, PictureInList).fullname
    End Function

    ''' <summary>
    ''' The bitmap the desktop shows for the chosen file; none ("") for a file that is no picture,
    ''' as for a wallpaper that does not exist.
    ''' </summary>
    Private Function ActualWallpaper(ByVal path As String, ByVal desktop As Integer) As String
        ' An empty path, or any path ending in .bmp in any letter case (e.g. "Sea.BMP"), is
        ' returned unchanged and nothing is written to disk.
        If path = "" OrElse path.ToLower().EndsWith(".bmp") Then Return path
        Dim folder As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "VirtualDesktopsPanel")
        ' CreateDirectory does nothing when the folder already exists, so this is safe to run on
        ' every call.
        Directory.CreateDirectory(folder)
        ' The name depends only on the desktop number. Desktop 2 always writes Desktop2.bmp,
        ' replacing the copy made the last time, so each desktop has at most one converted file.
        Dim actual As String = System.IO.Path.Combine(folder, "Desktop" & desktop & ".bmp")
        Try
            ' The Using block disposes the image after the save, which releases the lock GDI+
            ' keeps on the source file.
            Using picture As Image = Image.FromFile(path)
                picture.Save(actual, Imaging.ImageFormat.Bmp)
            End Using
        Catch ex As OutOfMemoryException
            Return ""
        End Try
        Return actual
    End Function

    ''' <summary>
    ''' One handler serves all four Browse buttons. The sender's position in this array is the
    ''' desktop index used for Wallpapers().
    ''' </summary>
    Private Sub btnBrowse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBrowse1.Click, btnBrowse2.Click, btnBrowse3.Click, btnBrowse4.Click
        Dim index As Integer = Array.IndexOf(New Button() {btnBrowse1, btnBrowse2, btnBrowse3, btnBrowse4}, sender)
        Using dialog As New OpenFileDialog
            ' The "All files" entry lets any file be picked, which is how a file that is no
            ' picture reaches ActualWallpaper.
            dialog.Filter = "Pictures|*.bmp;*.jpg;*.jpeg;*.gif;*.png|All files|*.*"
            ' Cancelling the dialog leaves the list and its selection unchanged.
            If dialog.ShowDialog(Me) = DialogResult.OK Then ChooseWallpaper(Wallpapers()(index), dialog.FileName)
        End Using
    End Sub

    ''' <summary>
    ''' Call this before the dialog is shown. Each path goes through ChooseWallpaper, so Nothing or
    ''' "" leaves that desktop's list untouched.
    ''' </summary>
    Public Sub SetWallpapers(ByVal path1 As String, ByVal path2 As String, ByVal path3 As String, ByVal path4 As String)
        Dim paths As String() = {path1, path2, path3, path4}
        For i As Integer = 0 To 3
            ChooseWallpaper(Wallpapers()(i), paths(i))
        Next
    End Sub

    ''' <summary>
    ''' Every call converts each chosen non-bitmap file and writes it to disk. The chosen paths are
    ''' read first, and each actual path is then derived from its own chosen path.
    ''' </summary>
    Public Sub GetWallpapers(ByRef path1 As String, ByRef path2 As String, ByRef path3 As String, ByRef path4 As String, ByRef actual1 As String, ByRef actual2 As String, ByRef actual3 As String, ByRef actual4 As String)
        path1 = ChosenWallpaper(cboWallpaper1)
        path2 = ChosenWallpaper(cboWallpaper2)
        path3 = ChosenWallpaper(cboWallpaper3)
        path4 = ChosenWallpaper(cboWallpaper4)
        actual1 = ActualWallpaper(path1, 1)
        actual2 = ActualWallpaper(path2, 2)
        actual3 = ActualWallpaper(path3, 3)
        actual4 = ActualWallpaper(path4, 4)
    End Sub

    Public Sub setPositioningModes(ByVal mode1 As String, ByVal mode2 As String, ByVal mode3 As String, ByVal mode4 As String)
        Dim values As String() = {mode1, mode2, mode3, mode4}
        For i As Integer = 0 To 3
            ' A Nothing mode falls back to "Stretch".
            Modes()(i).SelectedItem = If(values(i), "Stretch")
            ' A mode that is not among the list's items leaves no selection, so the first item is
            ' chosen. Each mode list therefore needs at least one item, or setting index 0 throws.
            If Modes()(i).SelectedIndex < 0 Then Modes()(i).SelectedIndex = 0
        Next
    End Sub

    Public Sub getPositioningModes(ByRef mode1 As String, ByRef mode2 As String, ByRef mode3 As String, ByRef mode4 As String)
        ' The Text of each list is read, which is the shown text of its selection.
        mode1 = cboMode1.Text
        mode2 = cboMode2.Text
        mode3 = cboMode3.Text
        mode4 = cboMode4.Text
    End Sub

    Public Sub setTitles(ByVal title1 As String, ByVal title2 As String, ByVal title3 As String, ByVal title4 As String)
        txtTitle1.Text = title1
        txtTitle2.Text = title2
        txtTitle3.Text = title3
        txtTitle4.Text = title4
    End Sub

    Public Sub getTitles(ByRef title1 As String, ByRef title2 As String, ByRef title3 As String, ByRef title4 As String)
        title1 = txtTitle1.Text
        title2 = txtTitle2.Text
        title3 = txtTitle3.Text
        title4 = txtTitle4.Text
    End Sub

    Public Sub setUseThumbs(ByVal value As Boolean)
        chkUseThumbs.Checked = value
    End Sub

    Public Sub getUseThumbs(ByRef value As Boolean)
        value = chkUseThumbs.Checked
    End Sub

    Public Sub setIsolate(ByVal value As Boolean)
        chkIsolate.Checked = value
    End Sub

    Public Sub getIsolate(ByRef value As Boolean)
        value = chkIsolate.Checked
    End Sub

    Public Sub setShowTitles(ByVal value As Boolean)
        chkShowTitles.Checked = value
    End Sub

    Public Sub getShowTitles(ByRef value As Boolean)
        value = chkShowTitles.Checked
    End Sub

    Public Sub settakeDesktopScreenshots(ByVal value As Boolean)
        chkTakeScreenshots.Checked = value
    End Sub

    Public Sub gettakeDesktopScreenshots(ByRef value As Boolean)
        value = chkTakeScreenshots.Checked
    End Sub

    Public Sub setuseHighQualityScreenshots(ByVal value As Boolean)
        chkHighQuality.Checked = value
    End Sub

    Public Sub getuseHighQualityScreenshots(ByRef value As Boolean)
        value = chkHighQuality.Checked
    End Sub

End Class
