/*
 * Shows the laptop battery charge as a bar chart panel in the sidebar and refreshes it on a timer.
 * Plugin.Load registers the "BatteryMonitor" panel class, and CreatePanel builds a Panel when
 * asked for that class. Panel.Create builds the chart, reads the saved interval and starts the
 * timer. Each tick asks Windows for the power status and sets the bar to the charge percentage.
 * The interval in milliseconds is shared by the timer, Save and the properties dialog.
 */
namespace BatteryMonitor
{
    using System;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using System.Windows.Forms;
    using DesktopSidebar;

    public class Panel : IPanel, IPanelWindow, IBarChartParent, IPerfmonTicket, IPanelProperties
    {
        public void Create(int hwndParent, Sidebar Sidebar,
            IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig,
            IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
        {
            this.m_panelParent = parent;
            this.m_panelCookie = cookie;

            this.m_panelParent.SetCaption(this.m_panelCookie, "Battery\tMonitor");

            // The chart is created and filled with a first reading before the timer starts, so the
            // panel shows a value at once rather than after the first interval.
            this.m_output = Sidebar.GetControlFactory().CreateBarChart();
            this.m_output.Init(Sidebar.GetGlobalSettings(), Sidebar.GetSkinManager(), this, "BAT");
            this.m_output.Create(hwndParent, true);
            // The range matches the 0 to 100 charge percentage passed to SetValue.
            this.m_output.SetRangeD(0, 100);
            this.UpdateBarChart();

            // This runs before the timer is built, so a saved interval takes effect from the first
            // tick; if the setting is missing or does not parse, the 30000 ms default stays.
            this.InitializeSettings(panelSettings);

            this.m_timer = new Timer();
            this.m_timer.Interval = updateInterval;
            this.m_timer.Tick += new EventHandler(m_timer_Tick);
            this.m_timer.Start();
        }

        public IntPtr GetHwnd()
        {
            return (IntPtr)this.m_output.GetHwnd();
        }

        public int GetFitHeight(int width)
        {
            return 0;
        }

        public void Close()
        {
            this.m_output.Close();
            this.m_output = null;
            this.m_timer.Stop();
            this.m_timer.Dispose();
        }
        /// <summary>
        /// Returns false and does no work; refreshing is driven by m_timer instead.
        /// </summary>
        public bool Tick(bool minute)
        {
            return false;
        }
        public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot) {
            // Stored in milliseconds under the same node and attribute names that
            // InitializeSettings reads back.
            panelSettings.AddChild("updateInterval").AddAttribute("value", this.updateInterval.ToString());
        }
        public void OnClick(IBarChart barchart, bool dbclk) {}

        public void OnDrawBackground(IBarChart barchart, IGraphics graphics) {
          // The parent paints the panel background behind the chart's own window.
          this.m_panelParent.DrawControlBackground(graphics, this.m_panelCookie, this.m_output.GetHwnd());
        }
        
        public void OnMouseLeave(IBarChart barchart) {}
        public void OnShowDetails(IBarChart barchart) {}
        public void OnMouseHover(IBarChart barchart) {}

        [DllImport("kernel32.dll")]
        private static extern bool GetSystemPowerStatus(ref SystemPowerStatus sps);
        /// <summary>
        /// The return value of the native call is not checked, so a failed call gives a zero-filled
        /// struct.
        /// </summary>
        private static SystemPowerStatus GetSystemPowerStatus()
        {
            SystemPowerStatus sps = new SystemPowerStatus();
            GetSystemPowerStatus(ref sps);
            return sps;
        }

        public DesktopSidebar.tagSIZE GetMinimalSize()
        {
            DesktopSidebar.tagSIZE size = new DesktopSidebar.tagSIZE();
            this.m_output.GetControlRect();
            // Measured on the text "100", the widest percentage, so the panel is large enough for
            // any reading.
            this.m_output.GetFitSize("100", ref size);
            return size;
        }

        public void ShowProperties(int hwnd)
        {
            PropertiesDlg dlg = new PropertiesDlg();
            // The dialog works in whole seconds; see PropertiesDlg.UpdateInterval for the
            // conversion.
            dlg.UpdateInterval = updateInterval;
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                updateInterval = dlg.UpdateInterval;
                // The timer is stopped and restarted so the new interval applies from now on;
                // Cancel leaves the timer running unchanged.
                m_timer.Stop();
                m_timer.Interval = updateInterval;
                m_timer.Start();
            }
            dlg.Dispose();
        }

        private void InitializeSettings(IXmlNode root)
        {
            if (root != null)
            {
              try
              {
                updateInterval = int.Parse(root.GetNode("updateInterval/").GetAttribute("value"));
              }
              catch
              {
              }
            }
        }

        private void m_timer_Tick(object sender, EventArgs e)
        {
            UpdateBarChart();
        }

        private void UpdateBarChart()
        {
            int value = Convert.ToInt32(GetSystemPowerStatus().BatteryLifePercent);
            // Windows reports 255 when the charge is unknown; such readings show as 0, for example
            // 255 becomes 0 while 87 stays 87.
            if (value > 100) value = 0;
            m_output.SetValue(value);
        }



        /// <summary>
        /// Sequential layout with the fields in this order mirrors the Win32 SYSTEM_POWER_STATUS
        /// structure, so the field order and sizes must not change.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct SystemPowerStatus
        {
            public ACLineStatus ACLineStatus;
            public BatteryFlag BatteryFlag;
            public byte BatteryLifePercent;
            public byte Reserved1;
            public int BatteryLifeTime;
            public int BatteryFullLifeTime;
        }

        enum ACLineStatus : byte
        {
            Offline = 0,
            Online = 1,
            Unknown = 255
        }

        enum BatteryFlag : byte
        {
            High = 1,
            Low = 2,
            Critical = 4,
            Charging = 8,
            NoSystemBattery = 128,
            Unknown = 255
        }

        private IPanelParent m_panelParent;
        private int m_panelCookie;
        private IBarChart m_output;
        /// <summary>
        /// Milliseconds; 30000 is 30 seconds.
        /// </summary>
        private int updateInterval = 30000;
        private Timer m_timer;
    }

    public class Plugin : IPlugin, IPanelCreator
    {
        public void Unload()
        {
        }

        public void OnPluginLoaded(string plugin)
        {
        }

        public void Load(out string author, out string authorEMail, out string description, out string homepage,
            int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
        {
            author = "SolvaDor";
            authorEMail = "";
            description = "A panel to monitor the battery life of a Laptop.";
            homepage = "";

            Bitmap bmp = new Bitmap(this.GetType(), "icon.bmp");
            ImageList imglist = new ImageList();
            // Pure green pixels in the icon are used as the transparency mask colour.
            imglist.Images.Add(bmp, Color.FromArgb(0, 255, 0));
            Sidebar.RegisterPanel("BatteryMonitor", "Battery Monitor", "A panel to monitor the battery life of a Laptop.",
                (int)imglist.Handle, "0", "PERFORMANCE_TICKET", "", "", "", pluginCookie);
        }

        public void CreatePanel(ref IPanel panel, string panelClass)
        {
            // For any other class name the panel reference is left as it was passed in.
            if (panelClass == "BatteryMonitor")
                panel = new Panel();
        }
    }
}
