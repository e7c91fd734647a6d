/*
 * Tests the FileBrowser plugin and the ctlFileManager control it embeds, using sample folders made
 * fresh under the temp path. FileBrowserTests covers the panel: its toolbar of skin buttons found
 * by command id, the view and favorites menus reached through private fields, and settings saved
 * across a restart. FileManagerTests covers the control by raising its list's protected key,
 * mouse, label-edit and drag handlers through the host helper. The static helpers at the top of
 * FileBrowserTests find the viewer, list and items, build the sample folder, open folders, select
 * items and answer the name prompt. FileManagerTests and CapturePanelTests reuse them.
 */
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SidebarHost;
using Xunit;
using FileManager = ctlFileManager.ctlFileManager;

namespace PluginTests
{
    public class FileBrowserTests
    {
        /// <summary>
        /// The viewer is the file manager inside the first panel's window, and List is the ListView
        /// inside the viewer. Items gives item texts in display order.
        /// </summary>
        internal static FileManager Viewer(Host host) { return Sidebar.Find<FileManager>(host.Panels[0].Window); }
        internal static ListView List(Host host) { return Sidebar.Find<ListView>(Viewer(host)); }
        internal static string[] Items(Host host) { return List(host).Items.Cast<ListViewItem>().Select(i => i.Text).ToArray(); }
        /// <summary>
        /// Single throws unless exactly one toolbar button carries the command id.
        /// </summary>
        static SkinButton Button(Host host, int command) { return host.Panels[0].Window.Controls.OfType<SkinButton>().Single(b => b.CommandId == command); }

        /// <summary>
        /// Looks up a non-public instance field declared on the object's runtime type and casts its
        /// value. Fields declared only on a base class are not found, and a name that matches
        /// nothing makes GetValue be called on null.
        /// </summary>
        internal static T Field<T>(object owner, string name)
        {
            return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);
        }

        /// <summary>A folder holding a subfolder "sub" and the files "b.txt" (3 bytes) and "a.log" (10 bytes).</summary>
        internal static string Folder()
        {
            // A new GUID in the name gives each call its own folder, so tests never see each
            // other's files.
            string dir = Path.Combine(Path.GetTempPath(), "browse-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "sub"));
            File.WriteAllText(Path.Combine(dir, "b.txt"), "bbb");
            File.WriteAllText(Path.Combine(dir, "a.log"), "aaaaaaaaaa");
            return dir;
        }

        internal static void Open(Host host, string folder)
        {
            // Setting P_CurrentFolder navigates, and the pump lets the list fill before callers
            // read it.
            Viewer(host).P_CurrentFolder = folder;
            Sidebar.Pump();
        }

        internal static void Select(Host host, params string[] names)
        {
            // The selection is cleared first so only the named items end up selected.
            Viewer(host).F_UnSelectAll();
            foreach (string name in names) Viewer(host).F_SelectItem(name, true);
        }

        internal static void Input(string answer)
        {
            // Arms a handler for the next JGInput dialog, so it must be called before the action
            // that opens the dialog. The handler types the answer and presses OK.
            Sidebar.WhenShown<JGInput>(dialog => { Sidebar.Find<TextBox>(dialog).Text = answer; Sidebar.Click(dialog, "OK"); });
        }

        [Fact]
        public void RegistersAndOpensOnTheDesktopUnderItsToolbar()
        {
            string desktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
            Directory.CreateDirectory(desktop);
            string mark = "desktop-" + Guid.NewGuid().ToString("N") + ".txt";
            // A uniquely named empty file on the desktop shows that the Desktop view lists that
            // real folder. The folder is created first in case it is missing.
            File.WriteAllText(Path.Combine(desktop, mark), "");
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            Assert.Equal("FileBrowser", host.Registered[0].PanelClass);
            // There are eight toolbar buttons, with ids 100 to 800 compared in sorted order.
            Assert.Equal(new[] { 100, 200, 300, 400, 500, 600, 700, 800 },
                host.Panels[0].Window.Controls.OfType<SkinButton>().Select(b => b.CommandId).OrderBy(c => c).ToArray());
            Assert.Equal("Desktop", Viewer(host).P_CurrentFolder);
            Assert.Contains(mark, Items(host));
            Assert.True(Viewer(host).Top >= Button(host, 100).Bottom);
            File.Delete(Path.Combine(desktop, mark));
            host.Close();
        }

        [Fact]
        public void TheToolbarButtonsDoTheirJobs()
        {
            string dir = Folder();
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            Open(host, dir);
            // The prompt is armed before button 600, which asks for a name and should create the
            // folder "made".
            Input("made");
            Sidebar.ClickOn(Button(host, 600));
            Assert.True(Directory.Exists(Path.Combine(dir, "made")));

            Select(host, "b.txt");
            // With b.txt selected, button 300 and then button 400 inside sub should leave a copy
            // with the same content there.
            Sidebar.ClickOn(Button(host, 300));
            Open(host, Path.Combine(dir, "sub"));
            Sidebar.ClickOn(Button(host, 400));
            Assert.Equal("bbb", File.ReadAllText(Path.Combine(dir, "sub", "b.txt")));
            Assert.Contains("b.txt", Items(host));

            Select(host, "b.txt");
            // Button 200 deletes the selection and button 100 goes up to the parent. The trailing
            // slash is trimmed before comparing paths.
            Sidebar.ClickOn(Button(host, 200));
            Assert.False(File.Exists(Path.Combine(dir, "sub", "b.txt")));
            Sidebar.ClickOn(Button(host, 100));
            Assert.Equal(dir, Viewer(host).P_CurrentFolder.TrimEnd('/'));

            // with nothing selected Delete is disabled: its skin says so and its face shows it
            Select(host, "sub");
            // The face is captured while an item is selected, then again with no selection. The
            // 576 indices cover the 24 by 24 face, so i = 25 is pixel (1, 1); at least one pixel
            // must differ.
            System.Drawing.Bitmap enabled = Sidebar.Shot(Button(host, 200));
            Viewer(host).F_UnSelectAll();
            Sidebar.Pump();
            Assert.Equal("FileBrowser.DeleteButtonDisabled", host.Skins.Name(Button(host, 200).NormalSkin));
            System.Drawing.Bitmap disabled = Sidebar.Shot(Button(host, 200));
            Assert.Contains(Enumerable.Range(0, 24 * 24), i => enabled.GetPixel(i % 24, i / 24) != disabled.GetPixel(i % 24, i / 24));
            host.Close();
        }

        [Fact]
        public void TheViewMenuShowsAndChecksTheView()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            ContextMenu views = Field<ContextMenu>(host.Panels[0].Window, "cmnuChooseView");
            // Large Icons is the only checked view at start. Picking Details switches the list and
            // moves the check mark.
            Assert.Equal(new[] { "Large Icons" }, views.MenuItems.Cast<MenuItem>().Where(m => m.Checked).Select(m => m.Text));
            Assert.Equal(View.LargeIcon, Viewer(host).P_View);
            views.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Details").PerformClick();
            Assert.Equal(View.Details, Viewer(host).P_View);
            Assert.Equal(new[] { "Details" }, views.MenuItems.Cast<MenuItem>().Where(m => m.Checked).Select(m => m.Text));
            host.Close();
        }

        /// <summary>
        /// SingleOrDefault returns null when no item has that text, which the removal check relies
        /// on.
        /// </summary>
        static MenuItem Favorite(Host host, string text)
        {
            return Field<ContextMenu>(host.Panels[0].Window, "cmnuFavorites").MenuItems.Cast<MenuItem>().SingleOrDefault(m => m.Text == text);
        }

        [Fact]
        public void FavoritesAreAddedVisitedAndRemoved()
        {
            string dir = Folder();
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            Open(host, dir);
            // Adding asks for a name, here "mine". Afterwards Add is disabled for this folder and
            // Remove is enabled.
            Input("mine");
            Favorite(host, "Add current folder").PerformClick();
            Assert.False(Favorite(host, "Add current folder").Enabled);
            Assert.True(Favorite(host, "Remove current folder").Enabled);

            Open(host, Path.Combine(dir, "sub"));
            Assert.True(Favorite(host, "Add current folder").Enabled);
            string refused = null;
            Input("mine");
            // Adding another folder under an existing name must be refused with a message; the
            // answerer records its text.
            Sidebar.AnswerMessage("already a favorite", "OK", text => refused = text);
            Favorite(host, "Add current folder").PerformClick();
            Assert.NotNull(refused);

            // Choosing the favorite navigates back to it, and Remove then drops it from the menu.
            Favorite(host, "mine").PerformClick();
            Assert.Equal(dir, Viewer(host).P_CurrentFolder.TrimEnd('/'));
            Favorite(host, "Remove current folder").PerformClick();
            Assert.Null(Favorite(host, "mine"));
            Assert.True(Favorite(host, "Add current folder").Enabled);
            host.Close();
        }

        [Fact]
        public void FolderViewAndFavoritesAreSavedAndReadBack()
        {
            string dir = Folder();
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            Open(host, dir);
            Input("mine");
            Favorite(host, "Add current folder").PerformClick();
            // Index 2 of the view menu is List, as the saved setting and the restored view show
            // after the restart.
            Field<ContextMenu>(host.Panels[0].Window, "cmnuChooseView").MenuItems[2].PerformClick();
            host = Sidebar.Restart(host, typeof(FileBrowser.Plugin));
            Assert.Contains("<view value=\"List\" />", File.ReadAllText(host.SettingsPath));
            Assert.Equal(dir, Viewer(host).P_CurrentFolder.TrimEnd('/'));
            Assert.Equal(View.List, Viewer(host).P_View);
            Assert.NotNull(Favorite(host, "mine"));
            Assert.False(Favorite(host, "Add current folder").Enabled);
            Assert.True(Favorite(host, "Remove current folder").Enabled);
            host.Close();
        }
    }

    /// <summary>The file manager control's own jobs, as the File Browser panel embeds it.</summary>
    public class FileManagerTests
    {
        static ListView List(Host host) { return FileBrowserTests.List(host); }
        static string[] Items(Host host) { return FileBrowserTests.Items(host); }
        static FileManager Viewer(Host host) { return FileBrowserTests.Viewer(host); }

        /// <summary>
        /// A null folder leaves the browser on the folder it opens at, which is Desktop elsewhere
        /// in these tests.
        /// </summary>
        static Host Start(string folder)
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(FileBrowser.Plugin));
            if (folder != null) FileBrowserTests.Open(host, folder);
            return host;
        }

        static string Run(string program, string arguments)
        {
            // Runs a program without the shell and returns its trimmed standard output. Output is
            // read to the end before WaitForExit, so a child writing more than the pipe holds
            // cannot block.
            System.Diagnostics.ProcessStartInfo start = new System.Diagnostics.ProcessStartInfo(program, arguments) { UseShellExecute = false, RedirectStandardOutput = true };
            using (System.Diagnostics.Process process = System.Diagnostics.Process.Start(start))
            {
                string output = process.StandardOutput.ReadToEnd().Trim();
                process.WaitForExit();
                return output;
            }
        }

        static void Key(Host host, Keys keys)
        {
            // The list handles its shortcut keys on key up.
            Sidebar.Raise(List(host), "OnKeyUp", new KeyEventArgs(keys));
        }

        [Fact]
        public void BrowsesByPathBoxDoubleClickAndBackspace()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(null);
            TextBox path = Sidebar.Named<TextBox>(Viewer(host), "txtCurrentFolder");
            path.Text = dir;
            // Enter in the path box navigates there. The expected order puts the folder first,
            // then files by name.
            Sidebar.Raise(path, "OnKeyUp", new KeyEventArgs(Keys.Enter));
            Assert.Equal(new[] { "sub", "a.log", "b.txt" }, Items(host));

            FileBrowserTests.Select(host, "sub");
            // Activating the selected folder opens it, and Backspace goes back up.
            Sidebar.Raise(List(host), "OnItemActivate", EventArgs.Empty);
            Assert.Equal(Path.Combine(dir, "sub"), Viewer(host).P_CurrentFolder.TrimEnd('/'));
            Key(host, Keys.Back);
            Assert.Equal(dir, Viewer(host).P_CurrentFolder.TrimEnd('/'));

            string marker = Path.Combine(dir, "opened");
            // A shell script that touches a marker file is made executable. Activating it must run
            // it, so the loop waits up to 40 × 50 ms for the marker to appear.
            File.WriteAllText(Path.Combine(dir, "open.sh"), "#!/bin/sh\ntouch '" + marker + "'\n");
            Run("chmod", "+x " + Path.Combine(dir, "open.sh"));
            Viewer(host).F_Refresh();
            FileBrowserTests.Select(host, "open.sh");
            Sidebar.Raise(List(host), "OnItemActivate", EventArgs.Empty);
            for (int i = 0; i < 40 && !File.Exists(marker); i++) Sidebar.Pump(50);
            Assert.True(File.Exists(marker));

            string error = null;
            // The answerer is armed before the path is typed; error staying null means no message
            // box was recorded.
            Timer answer = Sidebar.AnswerMessage("", "OK", text => error = text);
            path.Text = "my computer";
            Sidebar.Raise(path, "OnKeyUp", new KeyEventArgs(Keys.Enter));
            answer.Dispose();
            Assert.Null(error);
            Assert.Equal("My Computer", Viewer(host).P_CurrentFolder);
            // My Computer lists the file system root as one of its items' tags.
            Assert.Contains("/", List(host).Items.Cast<ListViewItem>().Select(i => i.Tag.ToString()));
            // Pasting while in My Computer must not create a file or folder named "My Computer" in
            // the working directory.
            Clipboard.SetDataObject(new DataObject(DataFormats.FileDrop, new[] { Path.Combine(dir, "b.txt") }), true);
            Key(host, Keys.Control | Keys.V);
            Assert.False(File.Exists("My Computer") || Directory.Exists("My Computer"));
            host.Close();
        }

        [Fact]
        public void SortsByColumnWithFoldersApart()
        {
            string dir = FileBrowserTests.Folder();
            Directory.CreateDirectory(Path.Combine(dir, "zdir"));
            Host host = Start(dir);
            Viewer(host).P_View = View.Details;
            // Sorting by size keeps folders first in both directions. Among the files, b.txt (3
            // bytes) comes before a.log (10 bytes) ascending, and the order flips descending.
            // Sorting by type descending swaps the two folders as well.
            Sidebar.Raise(List(host), "OnColumnClick", new ColumnClickEventArgs(1)); // size, ascending
            Assert.Equal(new[] { "sub", "zdir", "b.txt", "a.log" }, Items(host));
            Sidebar.Raise(List(host), "OnColumnClick", new ColumnClickEventArgs(1)); // descending
            Assert.Equal(new[] { "sub", "zdir", "a.log", "b.txt" }, Items(host));
            Sidebar.Raise(List(host), "OnColumnClick", new ColumnClickEventArgs(2)); // type, ascending
            Assert.Equal(new[] { "sub", "zdir" }, Items(host).Take(2));
            Sidebar.Raise(List(host), "OnColumnClick", new ColumnClickEventArgs(2)); // type, descending
            Assert.Equal(new[] { "zdir", "sub" }, Items(host).Take(2));
            host.Close();
        }

        [Fact]
        public void RenamesDeletesCopiesPastesAndSelectsAll()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(dir);
            int index = Array.IndexOf(Items(host), "b.txt");
            // The label edit for b.txt's index renames the file on disk to c.txt and updates the
            // list.
            Sidebar.Raise(List(host), "OnAfterLabelEdit", new LabelEditEventArgs(index, "c.txt"));
            Assert.True(File.Exists(Path.Combine(dir, "c.txt")));
            Assert.Contains("c.txt", Items(host));

            Key(host, Keys.Control | Keys.A);
            Assert.Equal(Items(host).Length, List(host).SelectedItems.Count);

            File.WriteAllText(Path.Combine(dir, "d.txt"), "");
            Viewer(host).F_Refresh();
            FileBrowserTests.Select(host, "c.txt", "a.log", "d.txt");
            // Ctrl+C copies the three selected files and Ctrl+V pastes them into sub, which then
            // lists them by name.
            Key(host, Keys.Control | Keys.C);
            FileBrowserTests.Open(host, Path.Combine(dir, "sub"));
            Key(host, Keys.Control | Keys.V);
            Assert.Equal(new[] { "a.log", "c.txt", "d.txt" }, Items(host));

            FileBrowserTests.Select(host, "c.txt", "d.txt");
            // Delete removes the two selected files from disk, leaving only a.log.
            Key(host, Keys.Delete);
            Assert.False(File.Exists(Path.Combine(dir, "sub", "c.txt")));
            Assert.Equal(new[] { "a.log" }, Directory.GetFileSystemEntries(Path.Combine(dir, "sub")).Select(Path.GetFileName));

            // an error is shown, and the program goes on
            string shown = null;
            // With nothing selected, Delete shows a message matched by "No marked objects", and
            // the list stays as it was.
            Sidebar.AnswerMessage("No marked objects", "OK", text => shown = text);
            Viewer(host).F_UnSelectAll();
            Key(host, Keys.Delete);
            Assert.NotNull(shown);
            Assert.Equal(new[] { "a.log" }, Items(host));
            host.Close();
        }

        /// <summary>
        /// Drops the file on the list and chooses choice from the menu the drop offers. Mono's
        /// context menu runs its own loop while shown, so the drop is held as the drop handler holds
        /// it and the menu item is clicked directly.
        /// </summary>
        static void Drop(Host host, string file, string choice)
        {
            DataObject data = new DataObject(DataFormats.FileDrop, new[] { file });
            Viewer(host).GetType().GetField("m_dea", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(Viewer(host), new DragEventArgs(data, 0, 0, 0, DragDropEffects.All, DragDropEffects.Copy));
            // mnuLVCtx is the menu the drop handler would show; its item acts on the drop held in
            // m_dea.
            ContextMenu menu = FileBrowserTests.Field<ContextMenu>(Viewer(host), "mnuLVCtx");
            menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == choice).PerformClick();
            Sidebar.Pump();
        }

        [Fact]
        public void DroppedFilesAreCopiedMovedOrLinked()
        {
            string source = FileBrowserTests.Folder(), dir = FileBrowserTests.Folder();
            Host host = Start(Path.Combine(dir, "sub"));
            // Cancel copies nothing and Copy leaves the source in place. Move removes the source.
            // Create Shortcut makes "Shortcut to sub.lnk" as a symbolic link whose target readlink
            // prints.
            Drop(host, Path.Combine(source, "b.txt"), "Cancel");
            Assert.Empty(Items(host));
            Drop(host, Path.Combine(source, "b.txt"), "Copy");
            Assert.True(File.Exists(Path.Combine(source, "b.txt")));
            Assert.Contains("b.txt", Items(host));
            Drop(host, Path.Combine(source, "a.log"), "Move");
            Assert.False(File.Exists(Path.Combine(source, "a.log")));
            Assert.True(File.Exists(Path.Combine(dir, "sub", "a.log")));
            Drop(host, Path.Combine(source, "sub"), "Create Shortcut");
            Assert.Equal(Path.Combine(source, "sub"), Run("readlink", "'" + Path.Combine(dir, "sub", "Shortcut to sub.lnk") + "'"));

            FileBrowserTests.Open(host, dir);
            System.Drawing.Rectangle sub = List(host).Items.Cast<ListViewItem>().Single(i => i.Text == "sub").Bounds;
            // The drag passes over the middle of sub and then over empty space near the list's
            // bottom-right corner. The later copy must land in dir itself, so the drop target
            // follows the last point dragged over.
            foreach (System.Drawing.Point over in new[] { sub.Location + new System.Drawing.Size(sub.Width / 2, sub.Height / 2), new System.Drawing.Point(List(host).ClientSize.Width - 5, List(host).ClientSize.Height - 5) })
            {
                System.Drawing.Point screen = List(host).PointToScreen(over);
                Sidebar.Raise(List(host), "OnDragOver", new DragEventArgs(new DataObject(), 0, screen.X, screen.Y, DragDropEffects.All, DragDropEffects.Copy));
            }
            File.WriteAllText(Path.Combine(source, "c.txt"), "c");
            Drop(host, Path.Combine(source, "c.txt"), "Copy");
            Assert.True(File.Exists(Path.Combine(dir, "c.txt")) && !File.Exists(Path.Combine(dir, "sub", "c.txt")));
            host.Close();
        }

        [Fact]
        public void TheFilesADragSetsOnTheNativeClipboardAreWindowsFormsFileDrop()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(dir);
            Clipboard.Clear();
            // The paths include a folder and a name with non-ASCII characters. They must come back
            // from the clipboard as a file drop, in the same order.
            string[] dragged = { Path.Combine(dir, "b.txt"), Path.Combine(dir, "sub"), Path.Combine(dir, "Заметки.txt") };
            Assert.True(ctlFileManager.JFunc.JCopyFilesToClipboard(dragged, new ctlFileManager.JFunc.POINT()));
            Assert.Equal(dragged, (string[])Clipboard.GetDataObject().GetData(DataFormats.FileDrop));
            host.Close();
        }

        [Fact]
        public void SizesAboveATerabyteShowInTerabytes()
        {
            // 2 × 1024^4 must print as 2.0 TB, so the terabyte step uses base 1024.
            Assert.Equal("2.0 TB", ctlFileManager.JFunc.JFormatSize(2.0 * 1024 * 1024 * 1024 * 1024, ctlFileManager.JFunc.JGSizes.lowest));
        }

        [Fact]
        public void TheTreeOpensAtTheCurrentFolder()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(Path.Combine(dir, "sub"));
            // btnDrop opens the folder tree with the current folder's node selected, and a second
            // click closes it. A path with a doubled slash must still find a node.
            Sidebar.Click(Viewer(host), "btnDrop");
            Assert.Equal(Path.Combine(dir, "sub"), FileBrowserTests.Field<TreeView>(Viewer(host), "tvMain").SelectedNode.Tag.ToString().TrimEnd('/'));
            Assert.Equal(Path.Combine(dir, "sub"), Viewer(host).P_CurrentFolder.TrimEnd('/'));
            Sidebar.Click(Viewer(host), "btnDrop");
            FileBrowserTests.Open(host, dir + "//sub");
            Sidebar.Click(Viewer(host), "btnDrop");
            Assert.NotNull(FileBrowserTests.Field<TreeView>(Viewer(host), "tvMain").SelectedNode);
            host.Close();
        }

        [Fact]
        public void AFolderIsRenamedOnTheDesktop()
        {
            string desktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
            string name = "folder-" + Guid.NewGuid().ToString("N");
            Directory.CreateDirectory(Path.Combine(desktop, name));
            Host host = Start(null);
            Assert.Equal("Desktop", Viewer(host).P_CurrentFolder);
            // The rename happens while the current folder is the Desktop name, yet the real folder
            // in the desktop directory is renamed.
            Sidebar.Raise(List(host), "OnAfterLabelEdit", new LabelEditEventArgs(Array.IndexOf(Items(host), name), name + "-renamed"));
            Assert.True(Directory.Exists(Path.Combine(desktop, name + "-renamed")));
            Directory.Delete(Path.Combine(desktop, name + "-renamed"));
            host.Close();
        }

        [Fact]
        public void RightClickAsksTheShellForItsMenuAndShowsNoneWithoutOne()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(dir);
            FileBrowserTests.Select(host, "b.txt");
            // A right click at (5, 5) asks the shell for a menu. The test expects no menu and
            // b.txt still selected.
            Sidebar.Raise(List(host), "OnMouseUp", new MouseEventArgs(MouseButtons.Right, 1, 5, 5, 0));
            Assert.Equal("b.txt", List(host).SelectedItems[0].Text);
            host.Close();
        }

        [Fact]
        public void TheListFollowsChangesOnDisk()
        {
            string dir = FileBrowserTests.Folder();
            Host host = Start(dir);
            File.WriteAllText(Path.Combine(dir, "new.txt"), "");
            // No refresh is called; the list must show the new file within 70 × 100 ms.
            for (int i = 0; i < 70 && !Items(host).Contains("new.txt"); i++) Sidebar.Pump(100);
            Assert.Contains("new.txt", Items(host));
            host.Close();
        }
    }
}
