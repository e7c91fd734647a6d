/*
 * Exercises the CapturePanel plugin, which takes another program's top-level or child window and
 * re-parents it into the panel. Tests start xlogo either themselves or through run settings
 * written for the panel. They wait for the native window to appear, then check parenting,
 * position, hiding and release through user32 calls and private fields read by reflection.
 * KillLogos runs before the tests that start the program, so no window from an earlier test is
 * found first. The finder dialog's drag is driven by raising its protected mouse handlers
 * directly.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    /// <summary>The other program here is xlogo (class "XLogo", title "xlogo") from Debian's x11-apps.</summary>
    public class CapturePanelTests
    {
        [DllImport("user32.dll")] static extern IntPtr FindWindow(string className, string windowName);
        [DllImport("user32.dll")] static extern IntPtr GetParent(IntPtr hWnd);
        [DllImport("user32.dll")] static extern bool SetForegroundWindow(IntPtr hWnd);
        [DllImport("user32.dll")] static extern bool GetWindowRect(IntPtr hWnd, out DesktopSidebar.tagRECT rect);
        [DllImport("user32.dll")] static extern bool SetWindowPos(IntPtr hWnd, IntPtr after, int x, int y, int cx, int cy, uint flags);

        /// <summary>
        /// Reads a private instance field by name, reusing the reflection helper from
        /// FileBrowserTests.
        /// </summary>
        static T Field<T>(object owner, string name) { return FileBrowserTests.Field<T>(owner, name); }
        static Control Panel(Host host) { return host.Panels[0].Window; }

        /// <summary>
        /// Polls up to 100 times, pumping messages for 50 ms between tries, so it waits about five
        /// seconds at most. It returns the first nonzero handle, or zero if none appeared in time.
        /// </summary>
        static IntPtr WaitForWindow(Func<IntPtr> find)
        {
            IntPtr found = IntPtr.Zero;
            for (int i = 0; i < 100 && (found = find()) == IntPtr.Zero; i++) Sidebar.Pump(50);
            return found;
        }

        /// <summary>
        /// Ends every running xlogo process and waits for each to exit. Errors, such as a process
        /// that has already gone, are swallowed.
        /// </summary>
        static void KillLogos()
        {
            foreach (Process logo in Process.GetProcessesByName("xlogo")) { try { logo.Kill(); logo.WaitForExit(); } catch { } }
        }

        /// <summary>Settings as the panel saves them, for xlogo under the given policy (0 always, 1 never, 2 auto).</summary>
        static string Settings(int policy, bool closeApplication, string path = "<window className=\"XLogo\" caption=\"xlogo\" occurrence=\"1\" />")
        {
            // Writes a settings file in the shape the panel saves. It holds the window path, the
            // program file, the run policy, auto fit, the release button, closing on exit, and
            // arguments placing a 120 by 90 window at (300, 300). It also holds the process name,
            // the waiting time and the search interval.
            string file = Sidebar.NewSettings();
            File.WriteAllText(file, "<sidebar><panel class=\"CapturePanel\"><windowPath>" + path + "</windowPath>" +
                "<fileName value=\"/usr/bin/xlogo\" /><runFile value=\"" + policy + "\" /><autoFit value=\"yes\" />" +
                "<showReleaseCapture value=\"yes\" /><closeApplication value=\"" + (closeApplication ? "yes" : "no") + "\" />" +
                "<commandLineArgs value=\"-geometry 120x90+300+300\" /><processName value=\"xlogo\" />" +
                "<waitingTime value=\"5000\" /><searchInterval value=\"100\" /></panel></sidebar>");
            return file;
        }

        /// <summary>
        /// The panel keeps the captured handle in a private field. Polling that field waits until
        /// the panel's search has found and taken the window.
        /// </summary>
        static IntPtr Captured(Host host)
        {
            return WaitForWindow(() => Field<IntPtr>(Panel(host), "capturedWindow"));
        }

        /// <summary>Drags the dialog's finder tool from its picture to the screen point and lets it go there.</summary>
        static void DropFinderOn(CapturePanel.WindowFinderDlg dialog, Point at)
        {
            dialog.Location = new Point(520, 0); // aside, off the window the finder is dropped on
            // The press on the finder picture starts the drag. The real cursor is moved to the
            // target before the move and release are raised on the dialog, so the window under the
            // cursor at release is the one picked.
            Sidebar.Raise(Field<PictureBox>(dialog, "finderPicture"), "OnMouseDown", new MouseEventArgs(MouseButtons.Left, 1, 2, 2, 0));
            Cursor.Position = at;
            Sidebar.Raise(dialog, "OnMouseMove", new MouseEventArgs(MouseButtons.Left, 0, 0, 0, 0));
            Sidebar.Raise(dialog, "OnMouseUp", new MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0));
        }

        [Fact]
        public void RegistersAndSaysNoWindowIsSelected()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(CapturePanel.Plugin));
            Assert.Equal("CapturePanel", host.Registered[0].PanelClass);
            Assert.Equal("No window selected.", Sidebar.Find<TextOutput>(Panel(host)).Text);
            host.Close();
        }

        [Fact]
        public void TheFinderToolFillsInTheWindowUnderTheCursorAndOkCapturesIt()
        {
            KillLogos();
            // xlogo is placed at (40, 450) with size 120 by 90. Screen point (100, 495) is
            // therefore 60 and 45 px inside it.
            Process logo = Process.Start("xlogo", "-geometry 120x90+40+450");
            IntPtr window = WaitForWindow(() => FindWindow("XLogo", "xlogo"));
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(CapturePanel.Plugin));
            // xlogo is brought to the front so the point lands on its window rather than on
            // another one.
            SetForegroundWindow(window);
            string found = null;
            IntPtr widget = CapturePanelTestsHelper.WindowAt(new Point(100, 495)); // xlogo's drawing window inside its top-level one
            Sidebar.Properties<CapturePanel.WindowFinderDlg>(host, "btnOK", dialog =>
            {
                DropFinderOn(dialog, new Point(100, 495));
                // The four text boxes are joined with bars in the order class, caption,
                // occurrence, process name.
                found = string.Join("|", new[] { "txtClass", "txtCaption", "txtOccurrence", "txtProcessName" }.Select(n => Field<TextBox>(dialog, n).Text));
                Field<CheckBox>(dialog, "chkShowReleaseCapture").Checked = true;
                Field<CheckBox>(dialog, "chkCloseApplication").Checked = false;
            });
            Assert.Equal("||1|xlogo", found); // the drawing window has no class or title of its own
            Assert.Equal(widget, Captured(host));
            Assert.Equal(Panel(host).Handle, GetParent(widget));
            Assert.False(CapturePanelTestsHelper.Visible(window)); // its top-level window is hidden
            host.Close();
            KillLogos();
        }

        [Fact]
        public void ThePanelStartsTheProgramFindsItsWindowAndCapturesIt()
        {
            KillLogos();
            Host host = Sidebar.Start(Settings(0, true), typeof(CapturePanel.Plugin));
            IntPtr window = Captured(host);
            Assert.NotEqual(IntPtr.Zero, window);
            Assert.Equal(Panel(host).Handle, GetParent(window));
            DesktopSidebar.tagRECT rect;
            GetWindowRect(window, out rect);
            // The captured window is expected 10 px below the release button's bottom edge, at the
            // panel's left. This panel point is converted to screen coordinates to compare with
            // the window rectangle.
            Point corner = Panel(host).PointToScreen(new Point(0, Field<Button>(Panel(host), "btnReleaseCapture").Bottom + 10));
            Assert.Equal(corner, new Point(rect.left, rect.top));
            Assert.Equal(Panel(host).Width, rect.right - rect.left - 2); // auto fit (the window's 1-pixel border aside)

            // The window is moved far off. One host tick must be enough for the panel to put it
            // back at the same corner.
            SetWindowPos(window, IntPtr.Zero, 5000, 5000, 0, 0, 1); // drifted away
            host.Tick();
            GetWindowRect(window, out rect);
            Assert.Equal(corner, new Point(rect.left, rect.top));

            host.Close(); // close application: the program is ended
            Assert.Empty(Process.GetProcessesByName("xlogo").Where(p => !p.HasExited));
        }

        [Fact]
        public void ReleaseHandsTheWindowBackAndRecaptureTakesItAgain()
        {
            KillLogos();
            Host host = Sidebar.Start(Settings(0, false), typeof(CapturePanel.Plugin));
            IntPtr window = Captured(host);
            Button release = Field<Button>(Panel(host), "btnReleaseCapture");
            // The first click releases the window: it loses its parent and the button reads
            // Recapture. The second click takes the window again.
            release.PerformClick();
            Assert.Equal(IntPtr.Zero, GetParent(window));
            Assert.Equal("Recapture", release.Text);
            release.PerformClick();
            Assert.Equal(Panel(host).Handle, GetParent(window));
            host.Close(); // the program stays: its window is handed back
            Assert.Equal(IntPtr.Zero, GetParent(window));
            KillLogos();
        }

        [Fact]
        public void TheOccurrenceAndPathFindTheRightWindow()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(CapturePanel.Plugin));
            // A window with three alike child windows (no class, no title): the third is occurrence 3.
            Form other = new Form { TopMost = true, StartPosition = FormStartPosition.Manual, Location = new Point(40, 600), ClientSize = new Size(300, 100), Text = "alike" };
            // Three gray child panels are each 85 wide and 95 apart, so the third spans x 200 to
            // 285 of the client area. Point (240, 50) is inside it.
            for (int i = 0; i < 3; i++) other.Controls.Add(new System.Windows.Forms.Panel { Bounds = new Rectangle(10 + 95 * i, 10, 85, 80), BackColor = Color.Gray });
            other.Show();
            Sidebar.Pump(300);
            Point third = other.PointToScreen(new Point(10 + 95 * 2 + 40, 50));
            IntPtr target = CapturePanelTestsHelper.WindowAt(third);
            string occurrence = null;
            Sidebar.Properties<CapturePanel.WindowFinderDlg>(host, "btnOK", dialog =>
            {
                DropFinderOn(dialog, third);
                // SelectedWindowPath holds one WindowInfo per level, and their occurrences are
                // joined with commas.
                occurrence = string.Join(",", dialog.SelectedWindowPath.Cast<CapturePanel.WindowInfo>().Select(w => w.Occurrence));
                Field<CheckBox>(dialog, "chkCloseApplication").Checked = false; // the other window is this test's own
            });
            Assert.EndsWith(",3,1", occurrence); // the third alike child, then its own drawing window
            Assert.Equal(target, Captured(host));
            host.Close();
            other.Dispose();
        }

        [Fact]
        public void TheTenSettingsAreSavedAndReadBack()
        {
            KillLogos();
            Host host = Sidebar.Start(Settings(1, false), typeof(CapturePanel.Plugin));
            // Under this run policy the panel does not start xlogo, which the last check relies
            // on. After the restart the file must still hold all ten values.
            host = Sidebar.Restart(host, typeof(CapturePanel.Plugin));
            string saved = File.ReadAllText(host.SettingsPath);
            foreach (string setting in new[] { "<window className=\"XLogo\" caption=\"xlogo\" occurrence=\"1\" />", "<fileName value=\"/usr/bin/xlogo\" />",
                "<runFile value=\"1\" />", "<autoFit value=\"yes\" />", "<showReleaseCapture value=\"yes\" />", "<closeApplication value=\"no\" />",
                "<commandLineArgs value=\"-geometry 120x90+300+300\" />", "<processName value=\"xlogo\" />", "<waitingTime value=\"5000\" />", "<searchInterval value=\"100\" />" })
                Assert.Contains(setting, saved);
            // The saved release-button setting makes the button visible even though nothing was
            // captured.
            Assert.True(Field<Button>(Panel(host), "btnReleaseCapture").Visible);
            Assert.Empty(Process.GetProcessesByName("xlogo")); // never run
            host.Close();
        }
    }

    /// <summary>
    /// Thin wrappers over WindowFromPoint and IsWindowVisible, used by the capture tests above.
    /// </summary>
    static class CapturePanelTestsHelper
    {
        [DllImport("user32.dll")] static extern IntPtr WindowFromPoint(Point point);
        public static IntPtr WindowAt(Point point) { return WindowFromPoint(point); }
        [DllImport("user32.dll")] static extern bool IsWindowVisible(IntPtr hWnd);
        public static bool Visible(IntPtr hWnd) { return IsWindowVisible(hWnd); }
    }
}
