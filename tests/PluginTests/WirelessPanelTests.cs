/*
 * Drives the WirelessPanel plugin through the sidebar host, feeding it a wireless status file
 * written to the temp folder and named by an environment variable. Each test writes a signal
 * level, starts the host, and reads the bar chart value after a tick. Some tests also change the
 * properties dialog through a callback before pressing OK. Together they cover registration,
 * scaling and caps, the hover details window, which dialog boxes are enabled, and settings that
 * survive a restart.
 */
using System;
using System.IO;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class WirelessPanelTests
    {
        /// <summary>Points the WMI stand-in at a made-up /proc/net/wireless with one interface at level dBm.</summary>
        static void Signal(int? level)
        {
            // A fresh name on each call keeps the files written by successive calls within one
            // test apart.
            string path = Path.Combine(Path.GetTempPath(), "wireless-" + Guid.NewGuid().ToString("N"));
            // The two header lines are always written, and the interface line only when a level is
            // given, so null gives a file with no interface.
            File.WriteAllText(path, "Inter-| sta-|   Quality        |   Discarded packets               | Missed | WE\n" +
                " face | tus | link level noise |  nwid  crypt   frag  retry   misc | beacon | 22\n" +
                (level == null ? "" : " wlan9: 0000   54.  " + level + ".  -256        0      0      0      0      0        0\n"));
            // The variable is process-wide, so each later tick reads whichever file was set last.
            Environment.SetEnvironmentVariable("WMI_NET_WIRELESS", path);
        }

        static BarChart Chart(Host host) { return (BarChart)host.Panels[0].Window; }

        /// <summary>
        /// Ticks before reading, so the chart value reflects the file most recently set by Signal.
        /// </summary>
        static int Shown(Host host)
        {
            host.Tick();
            return Chart(host).Value;
        }

        [Fact]
        public void RegistersAPerformanceTicket()
        {
            Signal(-75);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(WirelessPanel.Plugin));
            Assert.Equal("WirelessPanel", host.Registered[0].PanelClass);
            Assert.Equal("PERFORMANCE_TICKET", host.Registered[0].Category);
            host.Close();
        }

        [Fact]
        public void EachTickShowsTheScaledSignal()
        {
            Signal(-75);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(WirelessPanel.Plugin));
            // With the default limits, -75 sits halfway between -100 and -50, so (-75 + 100) / 50
            // × 100 = 50.
            Assert.Equal(50, Shown(host)); // limits -100..-50
            Signal(-120);
            Assert.Equal(0, Shown(host)); // below the minimum: capped at 0
            Signal(-20);
            Assert.Equal(100, Shown(host)); // capped
            // Limits and caps are turned off and a custom offset of 90 with a multiplier of 3 is
            // chosen, so the raw level is shifted and scaled with no clamping.
            Sidebar.Properties<WirelessPanel.PropertiesDlg>(host, "OK", dialog => { dialog.uselims.Checked = false; dialog.offcustom.Checked = true; dialog.customoffset.Text = "90"; dialog.multcustom.Checked = true; dialog.custommultiplier.Text = "3"; dialog.usecaps.Checked = false; });
            Assert.Equal(210, Shown(host)); // (-20 + 90) * 3
            Signal(null);
            Assert.Equal(0, Shown(host)); // no wireless: the error reading
            // A path with no file behind it is expected to read as 0, the same as a file with no
            // interface.
            Environment.SetEnvironmentVariable("WMI_NET_WIRELESS", "/nonexistent");
            Assert.Equal(0, Shown(host));
            host.Close();
        }

        [Fact]
        public void HoveringShowsTheSsidInADetailsWindow()
        {
            Signal(-75);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(WirelessPanel.Plugin));
            // Calls the chart's OnMouseHover by name, as a real hover would.
            Sidebar.Raise(Chart(host), "OnMouseHover", EventArgs.Empty);
            TextDetailsWnd details = (TextDetailsWnd)Assert.Single(host.Factory.OpenDetails);
            Assert.Equal("SSID: ", details.Body.Text);
            Assert.True(details.Visible);
            // Runs messages for 1500 ms, after which the details window is expected to have closed
            // by itself.
            Sidebar.Pump(1500);
            Assert.Empty(host.Factory.OpenDetails);

            Sidebar.Properties<WirelessPanel.PropertiesDlg>(host, "OK", dialog => dialog.showdetails.Checked = false);
            Sidebar.Raise(Chart(host), "OnMouseHover", EventArgs.Empty);
            Assert.Empty(host.Factory.OpenDetails);
            host.Close();
        }

        [Fact]
        public void PropertiesEnableTheBoxesAndOkAppliesTheTitle()
        {
            Signal(-75);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(WirelessPanel.Plugin));
            // Each flag starts opposite to its expected value, so the asserts fail if the callback
            // never runs.
            bool offsetWithLimits = true, offsetWithout = false, customBox = true;
            Sidebar.Properties<WirelessPanel.PropertiesDlg>(host, "OK", dialog =>
            {
                offsetWithLimits = dialog.useoffset.Enabled;
                dialog.uselims.Checked = false;
                // Called directly so the enabled states are recomputed from the new checkbox value
                // before they are read.
                dialog.limit_enable(null, null);
                offsetWithout = dialog.useoffset.Enabled && !dialog.min.Enabled;
                customBox = dialog.customoffset.Enabled;
                dialog.title.Text = "WLAN";
            });
            Assert.False(offsetWithLimits);
            Assert.True(offsetWithout);
            Assert.False(customBox); // the default offset is chosen
            Assert.Equal("WLAN", Chart(host).Label);
            host.Close();
        }

        [Fact]
        public void AllSettingsAreSavedAndReadBack()
        {
            Signal(-20);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(WirelessPanel.Plugin));
            Sidebar.Properties<WirelessPanel.PropertiesDlg>(host, "OK", dialog => { dialog.uselims.Checked = false; dialog.offcustom.Checked = true; dialog.customoffset.Text = "90"; dialog.multcustom.Checked = true; dialog.custommultiplier.Text = "3"; dialog.usecaps.Checked = false; dialog.title.Text = "WLAN"; dialog.min.Text = "-90"; dialog.max.Text = "-30"; });
            // Restart replaces the host, so later calls must use the returned one.
            host = Sidebar.Restart(host, typeof(WirelessPanel.Plugin));
            Assert.Contains("<title value=\"WLAN\" />", File.ReadAllText(host.SettingsPath));
            Assert.Equal("WLAN", Chart(host).Label);
            // 210 = (-20 + 90) × 3 shows that the offset, multiplier and cap choices were read
            // back.
            Assert.Equal(210, Shown(host));
            string limits = null;
            // Joining min and max lets one assert check both: "-90" + "-30" gives "-90-30".
            Sidebar.Properties<WirelessPanel.PropertiesDlg>(host, "OK", dialog => limits = dialog.min.Text + dialog.max.Text);
            Assert.Equal("-90-30", limits);
            host.Close();
        }
    }
}
