/*
 * Shows a wireless signal reading as a sidebar bar chart on a 0..100 scale. Create builds the
 * chart, draws it once and then loads settings from the panel XML. Every Tick then refreshes the
 * chart through UpdateBarChart, which reads the strength over WMI and applies either the min..max
 * mapping or the offset and multiplier. InitializeSettings, Save and ShowProperties share the
 * settings fields, and Save writes the element names that InitializeSettings reads, with flags
 * stored as 1 or 0. When enabled, the details window shows the SSID, also read over WMI.
 */
using System;
using System.Management;
using System.Windows.Forms;
using DesktopSidebar;


namespace WirelessPanel
{
	public class Panel : IPanel, IBarChartParent, IPerfmonTicket, IPanelProperties, IPanelWindow, IDetailsWndParent
	{
		private IPanelParent m_panelParent;
		private int m_panelCookie;
		private Sidebar m_sidebar;
		private IPanelConfig m_config;

		/// <summary>
		/// Bounds for the limits mapping in UpdateBarChart; the defaults are -100 and -50.
		/// </summary>
		private int min;
		private int max;
		/// <summary>
		/// Custom multiplier and offset, used only when defmult or defoff is false; the defaults
		/// are 2 and 100.
		/// </summary>
		private int cmult;
		private int coff;
		/// <summary>
		/// When true, UpdateBarChart uses the fixed 2 or 100 instead of cmult or coff.
		/// </summary>
		private bool defmult;
		private bool defoff;
		private String title;
		/// <summary>
		/// Gates the details window; mult, offset, limits and caps switch the scaling steps in
		/// UpdateBarChart.
		/// </summary>
		private bool showdet;
		private bool mult;
		private bool offset;
		private bool limits;
		private bool caps;

		private IBarChart m_output;

		public Panel()
		{
		}
		public void Create(int hwndParent, Sidebar sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
		{
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_sidebar = sidebar;
			m_config = config;

			m_panelParent.SetCaption(m_panelCookie, "Wireless Monitor");

			m_output = sidebar.GetControlFactory().CreateBarChart();
			m_output.Init(sidebar.GetGlobalSettings(), sidebar.GetSkinManager(), this, "WSS");
			m_output.Create(hwndParent, true);
			// The chart range is fixed at 0..100, the scale that UpdateBarChart aims for.
			m_output.SetRangeD(0.0, 100.0);

			// This runs before InitializeSettings, so on this first call every flag is still false
			// and the unscaled reading is set, or 0 when none is found.
			UpdateBarChart();

			// It must follow chart creation because it sets the chart label when settings exist.
			InitializeSettings(panelSettings);
		}
		public IntPtr GetHwnd()
		{
			return (IntPtr)m_output.GetHwnd();
		}
		public int GetFitHeight(int width)
		{
			return 0;
		}
		public void Close() 
		{
			m_output.Close();
			m_output = null;
		}
		public bool Tick(Boolean minute)
		{
			// Each tick reads the signal again, so settings changed in ShowProperties take effect
			// on the next tick.
			UpdateBarChart();
			return false;
		}
		public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot)
		{
			// Each setting goes into its own child element as a value attribute, with flags as 1
			// or 0, matching the names and the tmp == 1 test in InitializeSettings.
			panelSettings.AddChild("min").AddAttribute("value", Convert.ToString(min));
			panelSettings.AddChild("max").AddAttribute("value", Convert.ToString(max));
			panelSettings.AddChild("cmult").AddAttribute("value", Convert.ToString(cmult));
			panelSettings.AddChild("coff").AddAttribute("value", Convert.ToString(coff));
			panelSettings.AddChild("title").AddAttribute("value", title);

			int tmp;
			if(showdet == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("show").AddAttribute("value", Convert.ToString(tmp));

			if(mult == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("mult").AddAttribute("value", Convert.ToString(tmp));

			if(defmult == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("defmult").AddAttribute("value", Convert.ToString(tmp));

			if(defoff == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("defoff").AddAttribute("value", Convert.ToString(tmp));

			if(offset == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("offset").AddAttribute("value", Convert.ToString(tmp));

			if(limits == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("limits").AddAttribute("value", Convert.ToString(tmp));

			if(caps == true)
				tmp = 1;
			else
				tmp = 0;
			panelSettings.AddChild("caps").AddAttribute("value", Convert.ToString(tmp));
		}
		public void OnClick(IBarChart barchart, Boolean dbclk)
		{
		}
		public void OnDrawBackground(IBarChart barchart, IGraphics graphics)
		{
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, m_output.GetHwnd());
		}
		public void OnMouseLeave(IBarChart barchart)
		{
		}
		public void OnShowDetails(IBarChart barchart)
		{
			if(showdet == true)
			{
				ITextDetailsWnd wnd = m_sidebar.GetControlFactory().CreateTextDetailsWnd();
				IDetailsWnd details = wnd;
				details.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_config, this, "Wireless Details");
				tagPOINT posBarChart = new tagPOINT();
				tagSIZE size = new tagSIZE();
				size.cx = 384;
				size.cy = 128;
				// The window is created at point 0,0 with a size of 384 by 128, parented to the
				// chart handle.
				details.Create((int)GetHwnd(), 1, ref posBarChart, ref size);
				wnd.Set(GetSsid());
				details.Fade();
			}
		}
		public void OnMouseHover(IBarChart barchart)
		{
		}
		public tagSIZE GetMinimalSize()
		{
			tagSIZE size = new tagSIZE();
			// The minimal size is the fit size of the text "100".
			m_output.GetFitSize("100", ref size);
			return size;
		}
		public void ShowProperties(int hwnd)
		{
			PropertiesDlg wnd = new PropertiesDlg(this.m_sidebar);
			wnd.min.Text = Convert.ToString(min);
			wnd.max.Text = Convert.ToString(max);
			wnd.custommultiplier.Text = Convert.ToString(cmult);
			wnd.customoffset.Text = Convert.ToString(coff);
			wnd.title.Text = title;

			if(showdet == true)
				wnd.showdetails.Checked = true;
			else
				wnd.showdetails.Checked = false;

			if(caps == true)
				wnd.usecaps.Checked = true;
			else
				wnd.usecaps.Checked = false;

			if(mult == true)
				wnd.usemult.Checked = true;
			else
				wnd.usemult.Checked = false;

			// The radio pairs multdefault/multcustom and offdefault/offcustom are always set as
			// opposites from defmult and defoff.
			if(defmult == true)
			{
				wnd.multdefault.Checked = true;
				wnd.multcustom.Checked = false;
			}
			else
			{
				wnd.multcustom.Checked = true;
				wnd.multdefault.Checked = false;
			}
			
			if(offset == true)
				wnd.useoffset.Checked = true;
			else
				wnd.useoffset.Checked = false;

			if(defoff == true)
			{
				wnd.offdefault.Checked = true;
				wnd.offcustom.Checked = false;
			}
			else
			{
				wnd.offcustom.Checked = true;
				wnd.offdefault.Checked = false;
			}
			
			if(limits == true)
				wnd.uselims.Checked = true;
			else
				wnd.uselims.Checked = false;

			// Called directly as an event handler with null sender and args, once every check box
			// holds its value.
			wnd.limit_enable(null, null);

			// Fields are copied back only on OK; cancelling leaves every setting unchanged.
			if(wnd.ShowDialog() == DialogResult.OK)
			{
				// int.Parse throws on text that is not an integer, and any fields parsed before
				// that point keep their new values.
				min = int.Parse(wnd.min.Text);
				max = int.Parse(wnd.max.Text);
				cmult = int.Parse(wnd.custommultiplier.Text);
				coff = int.Parse(wnd.customoffset.Text);
				title = wnd.title.Text;
				
				if(wnd.showdetails.Checked == true)
					showdet = true; 
				else
					showdet = false;

				if(wnd.usecaps.Checked == true)
					caps = true; 
				else
					caps = false;

				if(wnd.usemult.Checked == true)
					mult = true; 
				else
					mult = false;

				if(wnd.uselims.Checked == true)
					limits = true; 
				else
					limits = false;
	
				if(wnd.multdefault.Checked == true)
					defmult = true; 
				else
					defmult = false;

				if(wnd.offdefault.Checked == true)
					defoff = true; 
				else
					defoff = false;

				if(wnd.useoffset.Checked == true)
					offset = true; 
				else
					offset = false;

				// The label changes at once; the new scaling applies from the next UpdateBarChart.
				m_output.SetLabel(title);
			}
		}
		public void OnCreateDetailsWnd(object o)
		{
		}
		public void OnCloseDetailsWnd(object o)
		{
		}

		/// <summary>
		/// Reads settings in two groups, each in its own try. If any read in a group fails, whether
		/// from a missing node or an unparsable value, every field of that group falls back to its
		/// default, even fields already read, while the other group keeps its parsed values. A null
		/// root sets all defaults and leaves the label as it is.
		/// </summary>
		private void InitializeSettings(IXmlNode root)
		{
			int tmp = 0;
			if(root != null)
			{
				try
				{
					min = int.Parse(root.GetNode("min/").GetAttribute("value"));
					max = int.Parse(root.GetNode("max/").GetAttribute("value"));
					title = root.GetNode("title/").GetAttribute("value");
					tmp = int.Parse(root.GetNode("show/").GetAttribute("value"));
					if(tmp == 1)
						showdet = true;
					else
						showdet = false;

					tmp = int.Parse(root.GetNode("mult/").GetAttribute("value"));
					if(tmp == 1)
						mult = true;
					else
						mult = false;
				}
				catch
				{
					//There was a problem, use defaults
					min = -100;
					max = -50;
					title = "WSS";
					showdet = true;
					mult = true;
				}
				// Placed between the groups, so the label shows the first group's title whether it
				// was parsed or defaulted.
				this.m_output.SetLabel(title);
				try
				{
					cmult = int.Parse(root.GetNode("cmult/").GetAttribute("value"));
					coff = int.Parse(root.GetNode("coff/").GetAttribute("value"));

					tmp = int.Parse(root.GetNode("defmult/").GetAttribute("value"));
					if(tmp == 1)
						defmult = true;
					else
						defmult = false;

					tmp = int.Parse(root.GetNode("defoff/").GetAttribute("value"));
					if(tmp == 1)
						defoff = true;
					else
						defoff = false;

					tmp = int.Parse(root.GetNode("offset/").GetAttribute("value"));
					if(tmp == 1)
						offset = true;
					else
						offset = false;

					tmp = int.Parse(root.GetNode("limits/").GetAttribute("value"));
					if(tmp == 1)
						limits = true;
					else
						limits = false;
	
					tmp = int.Parse(root.GetNode("caps/").GetAttribute("value"));
					if(tmp == 1)
						caps = true;
					else
						caps = false;
				}
				catch
				{
					coff = 100;
					cmult = 2;
					defmult = true;
					defoff = true;
					offset = true;
					limits = true;
					caps = true;
				}
			}
			else
			{
				min = -100;
				max = -50;
				coff = 100;
				cmult = 2;
				title = "WSS";
				showdet = true;
				mult = true;
				defmult = true;
				defoff = true;
				offset = true;
				limits = true;
				caps = true;

			}
		}

		private void UpdateBarChart()
		{
			double val = GetSignalStrength();
			// -999 is the no-reading value from GetSignalStrength, and it shows as an empty bar.
			if (val == -999)
			{
				val = 0;
			}
			else if (limits == true)
			{
				double range, temp;
				// Maps min..max onto 0..100 with the reading's sign. With min -100, max -50 and a
				// reading of -75, range is 50, temp is 25 and the result is 50.
				range = max - min;
				temp = val - min;
				val = ((temp * 100) / range);
			}
			else
			{
				// Without limits, the offset is added first and the multiplier applied after it.
				// With the defaults, -70 becomes 30 and then 60; -40 becomes 60 and then 120,
				// which caps clamps to 100.
				if(offset == true)
				{
					if(defoff == true)
						val += 100;
					else
						val += Convert.ToDouble(coff);
				}

				if(mult == true)
				{
					if (defmult == true)
						val *= 2;
					else
						val *= Convert.ToDouble(cmult);
				}
			}

			if (caps == true)
			{
				if (val > 100)
					val = 100;
				if (val < 0)
					val = 0;
			}

			// Convert.ToInt32 rounds to the nearest integer, with halves going to even.
			int value = Convert.ToInt32(val);
			
			m_output.SetValue(value);
		}

		/// <summary>
		/// Returns the last active adapter's reading. It returns -999 when no adapter matches or
		/// when the query or the conversion throws.
		/// </summary>
		private double GetSignalStrength()
		{
			double strength = -999;
			try
			{
				// Only active adapters are queried; with several matches the loop keeps the last
				// one's value.
				ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\WMI", "SELECT * FROM MSNdis_80211_ReceivedSignalStrength WHERE active=true");
				ManagementObjectCollection collection = searcher.Get();
				foreach(ManagementObject queryObj in collection)
				{
					strength = Convert.ToDouble(queryObj.GetPropertyValue("Ndis80211ReceivedSignalStrength"));
				}
				return strength;
			}
			catch
			{
				return -999;
			}
		}

		private string GetSsid()
		{
			string ssid = "SSID: ";
			try
			{
				ManagementObjectSearcher searcher = new ManagementObjectSearcher("root\\WMI", "SELECT * FROM MSNdis_80211_ServiceSetIdentifier WHERE active=true");
				ManagementObjectCollection collection = searcher.Get();
				foreach(ManagementObject queryObj in collection)
				{
					Byte[] val;
					val = (Byte[])queryObj.GetPropertyValue("Ndis80211SsId");

					int i;
					// val[0] gives the character count, and each character is one byte read from
					// index 4 onward; several active adapters append to the same string.
					for(i = 0; i < val[0]; i++)
					{
						ssid += (Char)val[i+4];
					}
				}
				return ssid;
			}
			catch
			{
				return "You must have an active wireless connection to retrieve SSID.";
			}
		}
	}
}
