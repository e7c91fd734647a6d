/*
 * Runs the BatteryMonitor plug-in in a Sidebar host against made-up power-supply folders in the
 * temp directory. Supplies writes a folder and points the process-wide WIN32_POWER_SUPPLY variable
 * at it, SetCapacity changes the battery's charge later, and Sidebar.Pump gives the timer time to
 * read the change. The tests check the chart's values, the Properties dialog, and the interval
 * kept in the settings file across a restart.
 */
using System;
using System.IO;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class BatteryMonitorTests
    {
        /// <summary>A power-supply folder of made-up readings, as /sys/class/power_supply lays them out.</summary>
        static string Supplies(int? capacity)
        {
            // A fresh GUID-named folder per call keeps one test's readings out of another's.
            string dir = Path.Combine(Path.GetTempPath(), "power-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(dir, "AC"));
            File.WriteAllText(Path.Combine(dir, "AC", "type"), "Mains\n");
            File.WriteAllText(Path.Combine(dir, "AC", "online"), "1\n");
            // With no capacity there is no BAT0 folder, only mains power; the second half of
            // ShowsTheChargeAndZeroWhenUnknown expects the chart to show 0 then.
            if (capacity != null) SetCapacity(dir, capacity.Value);
            // The variable is process-wide, so the folder from the latest Supplies call serves
            // every host started after it.
            Environment.SetEnvironmentVariable("WIN32_POWER_SUPPLY", dir);
            return dir;
        }

        static void SetCapacity(string dir, int capacity)
        {
            Directory.CreateDirectory(Path.Combine(dir, "BAT0"));
            File.WriteAllText(Path.Combine(dir, "BAT0", "type"), "Battery\n");
            File.WriteAllText(Path.Combine(dir, "BAT0", "status"), "Discharging\n");
            File.WriteAllText(Path.Combine(dir, "BAT0", "capacity"), capacity + "\n");
        }

        /// <summary>
        /// The cast throws if the first panel's window is not a BarChart.
        /// </summary>
        static BarChart Chart(Host host) { return (BarChart)host.Panels[0].Window; }

        /// <summary>Sets the interval in the Properties dialog and presses the button named answer.</summary>
        static void Properties(Host host, int seconds, string answer)
        {
            // The callback sets the dialog's NumericUpDown before the button named answer is
            // pressed.
            Sidebar.Properties<BatteryMonitor.PropertiesDlg>(host, answer, dialog => Sidebar.Find<NumericUpDown>(dialog).Value = seconds);
        }

        [Fact]
        public void RegistersAPerformanceTicket()
        {
            Supplies(50);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            Assert.Equal("BatteryMonitor", host.Registered[0].PanelClass);
            Assert.Equal("PERFORMANCE_TICKET", host.Registered[0].Category);
            host.Close();
        }

        [Fact]
        public void ShowsTheChargeAndZeroWhenUnknown()
        {
            Supplies(42);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            Assert.Equal(42, Chart(host).Value);
            Assert.Equal("BAT", Chart(host).Label);
            Assert.Equal(100, Chart(host).Max);
            host.Close();

            Supplies(null);
            host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            Assert.Equal(0, Chart(host).Value);
            host.Close();
        }

        [Fact]
        public void PropertiesRestartTheTimerAndCancelChangesNothing()
        {
            string dir = Supplies(42);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            // The charge moves to 60 while the chart still shows 42; only a timer tick can show
            // the new value.
            SetCapacity(dir, 60);
            // Cancel with 5 s must leave the old interval (30 s by default), so after 1.5 s the
            // chart still shows 42.
            Properties(host, 5, "Cancel");
            Sidebar.Pump(1500);
            Assert.Equal(42, Chart(host).Value);
            // OK with 1 s restarts the timer, so a tick falls within the next 1.5 s and reads 60.
            Properties(host, 1, "OK");
            Sidebar.Pump(1500);
            Assert.Equal(60, Chart(host).Value);

            string about = null;
            Sidebar.Properties<BatteryMonitor.PropertiesDlg>(host, "Cancel", dialog =>
            {
                // The answer is registered before the click so the About message box gets "OK" and
                // its text is kept for the check below.
                Sidebar.AnswerMessage("SolvaDor", "OK", text => about = text);
                Sidebar.Click(dialog, "About...");
            });
            Assert.Contains("Battery Monitor", about);
            host.Close();
        }

        [Fact]
        public void TheIntervalIsSavedAndABadOneKeepsTheDefault()
        {
            string dir = Supplies(42);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            Properties(host, 1, "OK");
            host = Sidebar.Restart(host, typeof(BatteryMonitor.Plugin));
            // The 1 s chosen in the dialog is saved in milliseconds: 1 × 1000 = 1000.
            Assert.Contains("<updateInterval value=\"1000\" />", File.ReadAllText(host.SettingsPath));
            SetCapacity(dir, 70);
            Sidebar.Pump(1500);
            Assert.Equal(70, Chart(host).Value);
            host.Close();

            // "soon" is not a number, so the dialog must show the 30 s default.
            File.WriteAllText(host.SettingsPath, "<sidebar><panel class=\"BatteryMonitor\"><updateInterval value=\"soon\" /></panel></sidebar>");
            host = Sidebar.Start(host.SettingsPath, typeof(BatteryMonitor.Plugin));
            decimal shown = 0;
            Sidebar.Properties<BatteryMonitor.PropertiesDlg>(host, "Cancel", dialog => shown = Sidebar.Find<NumericUpDown>(dialog).Value);
            Assert.Equal(30, shown);
            host.Close();
        }

        [Fact]
        public void TheHostSizesThePanelFromItsMinimalSize()
        {
            Supplies(42);
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(BatteryMonitor.Plugin));
            DesktopSidebar.tagSIZE size = new DesktopSidebar.tagSIZE();
            // GetFitSize fills in the height the chart asks for, and the host's holder must take
            // exactly that height.
            Chart(host).GetFitSize("100", ref size);
            Assert.True(size.cy > 0);
            Assert.Equal(size.cy, host.Panels[0].Holder.Height);
            host.Close();
        }
    }
}
