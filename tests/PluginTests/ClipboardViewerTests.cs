/*
 * Tests the ClipboardViewer plugin, which lists clipboard contents newest first and keeps a
 * history in a binary file under the application data folder. Each test starts from a cleared
 * clipboard and, unless settings are passed in, a deleted history file. Tests copy through the
 * real clipboard and pump messages long enough for the panel's polling to notice. Two tests write
 * a history file directly with the ClipObjects store types: one to feed the panel a bitmap, the
 * other to check what survives a failed save.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class ClipboardViewerTests
    {
        /// <summary>
        /// The history file the panel reads on start and writes on change. Deleting it gives an
        /// empty list when the panel starts.
        /// </summary>
        static readonly string History = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Desktop Sidebar", "ClipObjects.bin");

        /// <summary>
        /// Rows gives each row's text, top row first.
        /// </summary>
        static ListOutput Clips(Host host) { return Sidebar.Find<ListOutput>(host.Panels[0].Window); }
        static string[] Rows(Host host) { return Clips(host).Rows.Select(r => r.Text).ToArray(); }

        /// <summary>Starts on an empty clipboard and no saved history.</summary>
        static Host Start(string settings = null)
        {
            Sidebar.CloseLeftovers();
            Sidebar.Pump(300); // the last history save of an earlier test ends
            if (settings == null)
            {
                File.Delete(History);
                settings = Sidebar.NewSettings();
            }
            // Clearing the clipboard keeps the panel from taking whatever an earlier test left
            // there as its first row.
            Clipboard.Clear();
            Sidebar.Pump(100);
            return Sidebar.Start(settings, typeof(ClipboardViewer.Plugin));
        }

        /// <summary>Another program copies: the notifier sees the change within its poll.</summary>
        static void Copy(Action copy)
        {
            copy();
            Sidebar.Pump(600);
        }

        [Fact]
        public void RegistersThePanel()
        {
            Host host = Start();
            Assert.Equal("ClipboardViewer", host.Registered[0].PanelClass);
            host.Close();
        }

        [Fact]
        public void EachChangeIsCapturedAtTheTop()
        {
            Host host = Start();
            // Multi-line text shows only its first line while single-line display is on.
            Copy(() => Clipboard.SetText("first line\nsecond line"));
            Copy(() => Clipboard.SetText("other"));
            Assert.Equal(new[] { "other", "first line" }, Rows(host));
            Copy(() => Clipboard.SetText("first line\nsecond line"));
            // Copying a text already in the list moves that row to the top instead of adding a
            // second copy.
            Assert.Equal(new[] { "first line", "other" }, Rows(host)); // no duplicate
            Copy(() => Clipboard.SetDataObject(new DataObject(DataFormats.FileDrop, new[] { "/tmp/a.txt", "/tmp/b.txt" })));
            Assert.Equal("< 2 files >", Rows(host)[0]);

            // A limit of 2 trims the list to the newest two. Turning off single-line text shows
            // the full text, line break included.
            Sidebar.Properties<ClipboardViewer.CPropertiesDlg>(host, "OK", dialog => { dialog.MaxItemsUpDown = 2; dialog.ShowSingleLineText = false; });
            Assert.Equal(new[] { "< 2 files >", "first line\nsecond line" }, Rows(host));
            Copy(() => Clipboard.SetText("newest"));
            Assert.Equal(new[] { "newest", "< 2 files >" }, Rows(host));
            host.Close();
        }

        [Fact]
        public void ClickingARowPutsItBackOnTheClipboard()
        {
            Host host = Start();
            Copy(() => Clipboard.SetText("old"));
            Copy(() => Clipboard.SetText("new"));
            // GetRowRect gives the row's rectangle in list coordinates. A click 2 px inside its
            // top-left corner hits the older row, which is then copied back and so moves to the
            // top.
            DesktopSidebar.tagRECT rect = Clips(host).GetRowRect(Clips(host).Rows[1]);
            Sidebar.Raise(Clips(host), "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, rect.left + 2, rect.top + 2, 0));
            Sidebar.Pump(600);
            Assert.Equal("old", Clipboard.GetText());
            Assert.Equal("old", Rows(host)[0]);
            host.Close();
        }

        [Fact]
        public void HoveringShowsTheTextOrTheBitmap()
        {
            Host host = Start();
            Copy(() => Clipboard.SetText("line one\nline two"));
            Clips(host).Hover(Clips(host).Rows[0]);
            Sidebar.Pump(800);
            // Hovering a text row opens exactly one details window whose body holds the whole
            // text.
            Assert.Equal("line one\nline two", ((TextDetailsWnd)Assert.Single(host.Factory.OpenDetails)).Body.Text);
            Clips(host).Hover(null);

            host.Close();

            // Mono's clipboard carries no images: the bitmap comes from a saved history instead.
            Bitmap picture = new Bitmap(8, 6);
            // An 8 by 6 bitmap is saved as a one-item history. The panel loads it on start and
            // shows its picture on hover.
            picture.SetPixel(1, 1, Color.Red);
            ClipObjects.ClipObjectStore store = new ClipObjects.ClipObjectStore();
            store.m_ClipObjects.Add(new ClipObjects.MyClipObject(new[] { DataFormats.Bitmap }, DataFormats.Bitmap, "< bitmap >", "< bitmap >", picture, null));
            new ClipObjects.StoreRestore(ref store, History).Serialize();
            host = Sidebar.Start(Sidebar.NewSettings(), typeof(ClipboardViewer.Plugin));
            Assert.Equal("< bitmap >", Rows(host)[0]);
            Clips(host).Hover(Clips(host).Rows[0]);
            Sidebar.Pump(800);
            HTMLDetailsWnd details = (HTMLDetailsWnd)Assert.Single(host.Factory.OpenDetails);
            Assert.Equal(new Size(8, 6), details.Picture.Image.Size);
            host.Close();
        }

        [Fact]
        public void AStoreThatCannotBeSavedKeepsTheClipsSavedBefore()
        {
            string file = Path.GetTempFileName();
            ClipObjects.ClipObjectStore store = new ClipObjects.ClipObjectStore();
            store.m_ClipObjects.Add(new ClipObjects.MyClipObject(new[] { DataFormats.Text }, DataFormats.Text, "kept", "kept", "kept", null));
            new ClipObjects.StoreRestore(ref store, file).Serialize();
            // The second save adds an item holding a Stopwatch, which the test expects cannot be
            // written. The file must still hold only the first item, so a failed save leaves the
            // previous file in place.
            store.m_ClipObjects.Add(new ClipObjects.MyClipObject(new[] { "Custom" }, "Custom", "custom", "custom", new System.Diagnostics.Stopwatch(), null));
            new ClipObjects.StoreRestore(ref store, file).Serialize();
            Assert.Equal("kept", ((ClipObjects.MyClipObject)Assert.Single(ClipObjects.StoreRestore.Deserialize(file).m_ClipObjects)).m_longName);
        }

        [Fact]
        public void TheMenuClearsTheListAndDeletesARow()
        {
            Host host = Start();
            Copy(() => Clipboard.SetText("keep"));
            Copy(() => Clipboard.SetText("drop"));
            Copy(() => Clipboard.SetText("top"));
            DesktopSidebar.tagRECT rect = Clips(host).GetRowRect(Clips(host).Rows[1]);
            // Delete Item acts on the row under the given screen point, here the middle of three
            // rows.
            Sidebar.Choose(host.Panels[0], "Delete Item", Clips(host).PointToScreen(new Point(rect.left + 2, rect.top + 2)));
            Assert.Equal(new[] { "top", "keep" }, Rows(host));
            Sidebar.Choose(host.Panels[0], "Clear Clipboard");
            Sidebar.Pump(600);
            Assert.Equal(new[] { "top" }, Rows(host)); // the system clipboard is kept by default, so only its item stays

            Sidebar.Properties<ClipboardViewer.CPropertiesDlg>(host, "OK", dialog => dialog.EmptyWindowsClipboard = true);
            Copy(() => Clipboard.SetText("gone"));
            Sidebar.Choose(host.Panels[0], "Clear Clipboard");
            Sidebar.Pump(600);
            // With the system clipboard emptied too, the list falls back to its empty placeholder
            // row.
            Assert.Equal(new[] { "<-- Empty -->" }, Rows(host));
            Assert.False(Clipboard.ContainsText());
            host.Close();
        }

        [Fact]
        public void SettingsAndTheHistoryAreSavedAndReadBack()
        {
            Host host = Start();
            Copy(() => Clipboard.SetText("one"));
            Copy(() => Clipboard.SetText("two"));
            Copy(() => Clipboard.SetText("three"));
            // Five items are allowed and duplicates are no longer prevented; both settings are
            // checked after the restart.
            Sidebar.Properties<ClipboardViewer.CPropertiesDlg>(host, "OK", dialog => { dialog.MaxItemsUpDown = 5; dialog.PreventDuplicates = false; });
            DesktopSidebar.tagRECT rect = Clips(host).GetRowRect(Clips(host).Rows[1]);
            Sidebar.Choose(host.Panels[0], "Delete Item", Clips(host).PointToScreen(new Point(rect.left + 2, rect.top + 2)));
            Sidebar.Pump(300);
            Assert.True(File.Exists(History));
            host = Sidebar.Restart(host, typeof(ClipboardViewer.Plugin));
            Assert.Contains("<preventduplicates value=\"no\" />", File.ReadAllText(host.SettingsPath));
            // The deleted middle row stays gone after the restart, so the history was saved after
            // the delete.
            Assert.Equal(new[] { "three", "one" }, Rows(host));
            int kept = 0;
            // Cancel leaves the settings alone, so the dialog is only used to read the loaded
            // maximum.
            Sidebar.Properties<ClipboardViewer.CPropertiesDlg>(host, "Cancel", dialog => kept = dialog.MaxItemsUpDown);
            Assert.Equal(5, kept);
            host.Close();
        }
    }
}
