/*
 * Drives the SimpleCalendar and StartMenu plugins through the test host and checks what each panel
 * shows and does. Each test starts a host on fresh settings with one plugin type. It then finds
 * the embedded control in the first panel's window, acts on it through the Sidebar helpers, and
 * closes the host at the end. The settings test restarts the host in between and reads the saved
 * file. The pixel checks take a screenshot of a control and pass as soon as any pixel in a chosen
 * area differs from the background.
 */
using System;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class SimpleCalendarTests
    {
        /// <summary>
        /// Each test here loads a single plugin, so panel 0 is the calendar panel and the lookup
        /// finds its MonthCalendar.
        /// </summary>
        static MonthCalendar Calendar(Host host) { return Sidebar.Find<MonthCalendar>(host.Panels[0].Window); }

        [Fact]
        public void RegistersAndShowsTheSkinnedCalendar()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(SimpleCalendar.Plugin));
            Assert.Equal("SimpleCalendar", host.Registered[0].PanelClass);
            MonthCalendar calendar = Calendar(host);
            Assert.Equal(8, calendar.Font.Size);
            Assert.Equal(Color.LightGray.ToArgb(), calendar.TitleBackColor.ToArgb());
            Assert.Equal(Color.Black.ToArgb(), calendar.ForeColor.ToArgb());
            Assert.Equal(calendar.Height, host.Panels[0].Holder.Height);
            // the weekday names, drawn in the title's colour, show on the white body
            int x = calendar.Width / 2, y = 0;
            while (calendar.HitTest(x, y).HitArea != MonthCalendar.HitArea.DayOfWeek) y++;
            // y is the first row, scanning down the middle column, where the hit test reports the
            // weekday names. A 10 pixel band from there across the full width is the area
            // searched.
            Rectangle row = new Rectangle(0, y, calendar.Width, 10);
            // The band is walked as one index range: index i maps to column i % width and row i /
            // width. For a 180 px wide calendar, i = 185 is pixel (5, y + 1). Any non-white pixel
            // passes.
            using (Bitmap shot = Sidebar.Shot(calendar))
                Assert.Contains(Enumerable.Range(0, row.Width * row.Height), i => shot.GetPixel(row.X + i % row.Width, row.Y + i / row.Width).ToArgb() != Color.White.ToArgb());
            host.Close();
        }

        [Fact]
        public void OnlyTheSkinFlagReappliesTheSkin()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(SimpleCalendar.Plugin));
            MonthCalendar calendar = Calendar(host);
            // The font is changed by hand first so the test can tell whether the skin was applied
            // again. A settings-change notification with value 1 leaves the 12 point font in
            // place, while the Reload skin menu item puts back 8 points.
            calendar.Font = new Font(calendar.Font.FontFamily, 12);
            ((DesktopSidebar.IPanelNotification)host.Panels[0].Panel).SettingsChanged(1);
            Assert.Equal(12, calendar.Font.Size);
            Sidebar.Choose(host.Panels[0], "Reload skin");
            Assert.Equal(8, calendar.Font.Size);
            host.Close();
        }

        /// <summary>
        /// Opens the properties dialog and picks the first day by its exact text in the only combo
        /// box. It then sets the two check boxes found by their captions and closes with OK, so the
        /// panel applies the choices.
        /// </summary>
        static void SetProperties(Host host, string firstDay, bool weekNumbers, bool today)
        {
            Sidebar.Properties<SimpleCalendar.PropertiesDlg>(host, "OK", dialog =>
            {
                ComboBox days = Sidebar.Find<ComboBox>(dialog);
                days.SelectedIndex = days.FindStringExact(firstDay);
                Sidebar.Find<CheckBox>(dialog, c => c.Text == "Show week numbers.").Checked = weekNumbers;
                Sidebar.Find<CheckBox>(dialog, c => c.Text == "Show today caption.").Checked = today;
            });
        }

        [Fact]
        public void PropertiesApplyToTheCalendarAndAboutShows()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(SimpleCalendar.Plugin));
            SetProperties(host, "Monday", true, false);
            Assert.Equal(Day.Monday, Calendar(host).FirstDayOfWeek);
            Assert.True(Calendar(host).ShowWeekNumbers);
            Assert.False(Calendar(host).ShowToday);

            string about = null;
            Sidebar.Properties<SimpleCalendar.PropertiesDlg>(host, "Cancel", dialog =>
            {
                // The message answerer is armed before About is clicked, so it can record the
                // box's text and dismiss it. The dialog itself is then closed with Cancel.
                Sidebar.AnswerMessage("Solneza", "OK", text => about = text);
                Sidebar.Click(dialog, "About...");
            });
            Assert.Contains("SimpleCalendar", about);
            host.Close();
        }

        [Fact]
        public void TheSettingsAreSavedAndReadBack()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(SimpleCalendar.Plugin));
            SetProperties(host, "Saturday", true, false);
            // Restart closes the host and starts it again on the same settings file. The checks
            // after it pass only if the three choices were written and read back.
            host = Sidebar.Restart(host, typeof(SimpleCalendar.Plugin));
            Assert.Contains("<firstDayOfWeek value=\"Saturday\" />", File.ReadAllText(host.SettingsPath));
            Assert.Equal(Day.Saturday, Calendar(host).FirstDayOfWeek);
            Assert.True(Calendar(host).ShowWeekNumbers);
            Assert.False(Calendar(host).ShowToday);
            host.Close();
        }
    }

    public class StartMenuTests
    {
        /// <summary>
        /// Native lookups let the test find the menu window the button opens, by class and title,
        /// and read its screen rectangle.
        /// </summary>
        [DllImport("user32.dll")]
        static extern IntPtr FindWindow(string className, string windowName);

        [DllImport("user32.dll")]
        static extern bool GetWindowRect(IntPtr hWnd, out DesktopSidebar.tagRECT rect);

        [Fact]
        public void RegistersAndShowsOneSkinButton()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(StartMenu.Plugin));
            Assert.Equal("StartMenu", host.Registered[0].PanelClass);
            SkinButton button = Sidebar.Find<SkinButton>(host.Panels[0].Window);
            Assert.Equal("StartMenu.button", host.Skins.Name(button.NormalSkin));
            // The panel holder must be 24 px high. The 400 indices below cover a 20 by 20 square
            // starting at (2, 2) of the holder's screenshot, so i = 21 is pixel (3, 3). One pixel
            // darker than half brightness is enough.
            Assert.Equal(24, host.Panels[0].Holder.Height);
            // the face shows within the 24 px the panel is given
            using (Bitmap shot = Sidebar.Shot(host.Panels[0].Holder))
                Assert.Contains(Enumerable.Range(0, 400), i => shot.GetPixel(2 + i % 20, 2 + i / 20).GetBrightness() < 0.5);
            host.Close();
        }

        [Fact]
        public void ClickingOpensTheStartMenuBesideThePanel()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(StartMenu.Plugin));
            Control panel = host.Panels[0].Window;
            // The click should open a native window of class DV2ControlHost titled Start Menu.
            Sidebar.ClickOn(Sidebar.Find<SkinButton>(panel));
            IntPtr menu = FindWindow("DV2ControlHost", "Start Menu");
            Assert.NotEqual(IntPtr.Zero, menu);
            DesktopSidebar.tagRECT rect;
            Assert.True(GetWindowRect(menu, out rect));
            Point corner = panel.PointToScreen(Point.Empty); // the bar is on the right: the menu opens left of the panel
            // With the menu opening to the left, its right edge meets the panel's left edge. A
            // panel at x 1700 and a menu 400 wide give a left edge of 1300. The tops must match
            // too.
            Assert.Equal(corner.X - (rect.right - rect.left), rect.left);
            Assert.InRange(rect.left, 0, corner.X);
            Assert.Equal(corner.Y, rect.top);
            host.Close();
        }
    }
}
