/*
 * Hosts a MonthCalendar as a sidebar panel. The host calls Create first, which stores the sidebar,
 * parent and cookie, reparents the window, loads saved settings, builds the control, applies the
 * settings and then the skin. Save, ShowProperties, painting and SettingsChanged later depend on
 * those stored fields. Three settings live in fields: show today, first day and week numbers. They
 * come from saved XML or the properties dialog, reach the control through UpdateCalendar, and Save
 * writes them back.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace SimpleCalendar
{
	public class Panel : System.Windows.Forms.UserControl, DesktopSidebar.IPanel, DesktopSidebar.IPanelWindow, DesktopSidebar.IPanelProperties, DesktopSidebar.IPanelNotification
	{
		#region Disposing by plugin

		private System.ComponentModel.Container components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing)
				if (components != null)
					components.Dispose();
			base.Dispose(disposing);
		}

		#endregion

		#region IPanel implementation

		private DesktopSidebar.IPanelParent m_panelParent;
		private int m_panelCookie;
		[DllImport("user32.dll", EntryPoint = "SetParent")]
		private static extern int SetParent(int hwndChild, int hwndNewParent);
		public void Create(int hwndParent, DesktopSidebar.Sidebar sidebar, DesktopSidebar.IPanelParent parent, DesktopSidebar.IPanelConfig config, DesktopSidebar.ICanvas canvas, DesktopSidebar.IXmlNode configRoot, DesktopSidebar.IXmlNode panelConfig, DesktopSidebar.IXmlNode settingsRoot, DesktopSidebar.IXmlNode panelSettings, int cookie)
		{
			m_sidebar = sidebar;
			m_panelParent = parent;
			m_panelCookie = cookie;

			// Moves this control's native window under the host window; reading Handle creates the
			// window if it does not exist yet.
			SetParent((int)this.Handle, hwndParent);

			m_panelParent.SetCaption(m_panelCookie, "Simple Calendar");

			// Settings must be read before UpdateCalendar applies them. InitializeComponent must
			// run before UpdateCalendar and SkinCalendar, because both write to monthCalendar.
			InitializeSettings(panelSettings);
			InitializeComponent();
			UpdateCalendar();
			SkinCalendar();
		}

		public void Close()
		{
		}

		public bool Tick(bool minute)
		{
			return false;
		}

		/// <summary>
		/// Writes three child nodes, each with a value attribute. Booleans become "yes" or "no",
		/// and the first day is stored by its display name, which InitializeSettings reads back
		/// through DayWithName.FromName.
		/// </summary>
		public void Save(DesktopSidebar.IXmlBuilder panelSettings, DesktopSidebar.IXmlBuilder settingsRoot)
		{
			DesktopSidebar.IXmlBuilder currBuilder = panelSettings.AddChild("showToday");
			currBuilder.AddAttribute("value", (showToday) ? "yes" : "no");
			currBuilder = panelSettings.AddChild("firstDayOfWeek");
			currBuilder.AddAttribute("value", firstDay.Name);
			currBuilder = panelSettings.AddChild("showWeekNumbers");
			currBuilder.AddAttribute("value", (showWeekNumbers) ? "yes" : "no");
		}

		public int GetFitHeight(int width)
		{
			// The height follows the calendar's current size, which the skin font can change,
			// whatever the width.
			return monthCalendar.Height;
		}

		public IntPtr GetHwnd()
		{
			return this.Handle;
		}

		private MonthCalendar monthCalendar;
		private DesktopSidebar.Sidebar m_sidebar;
		/// <summary>
		/// These defaults stay in effect for any setting that InitializeSettings does not reach.
		/// </summary>
		private DayWithName firstDay = new DayWithName("System Default", Day.Default);
		private bool showToday = true;
		private bool showWeekNumbers = false;

		public void ShowProperties(int hwnd)
		{
			PropertiesDlg dlg = new PropertiesDlg();
			dlg.ShowToday = showToday;
			dlg.FirstDayOfWeek = firstDay;
			dlg.ShowWeekNumbers = showWeekNumbers;

			// The fields change only on OK; UpdateCalendar then reapplies them, while the skin is
			// left as is.
			if (dlg.ShowDialog() == DialogResult.OK)
			{
				showToday = dlg.ShowToday;
				firstDay = dlg.FirstDayOfWeek;
				showWeekNumbers = dlg.ShowWeekNumbers;
				UpdateCalendar();
			}
			dlg.Dispose();
		}

		/// <summary>
		/// Reads the nodes Save writes, in the same order. Any exception, such as a lookup on a
		/// missing node, ends reading there and is swallowed. Settings read earlier keep their new
		/// values and later ones keep their defaults. Any value other than "yes" means false.
		/// </summary>
		private void InitializeSettings(DesktopSidebar.IXmlNode root)
		{
			if (root != null)
			{
				try
				{
					DesktopSidebar.IXmlNode n = root.GetNode("showToday/");
					showToday = n.GetAttribute("value") == "yes";				

					DesktopSidebar.IXmlNode day = root.GetNode("firstDayOfWeek/");
					firstDay = DayWithName.FromName(day.GetAttribute("value"));

					DesktopSidebar.IXmlNode weeks = root.GetNode("showWeekNumbers/");
					showWeekNumbers = weeks.GetAttribute("value") == "yes";
				}
				catch {}
			}
		}

		private void Panel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The device context is valid only between GetHdc and ReleaseHdc, so the host paints
			// the panel background inside that window.
			IntPtr hdc1 = e.Graphics.GetHdc();
			DesktopSidebar.IGraphics graphics = m_sidebar.CreateGraphics((int)hdc1);
			m_panelParent.DrawPanelBackground(graphics, m_panelCookie);
			e.Graphics.ReleaseHdc(hdc1);
		}

		public void SettingsChanged(int flags)
		{
			// The skin is reapplied only when the bit with value 2 is set; other bits are ignored.
			if ((flags & 2) == 2)
				SkinCalendar();
		}

		/// <summary>
		/// Copies fill colour, text colour and font from the named skin element, and colours from
		/// the title element, for the normal state. On failure a message appears and any properties
		/// already set remain. ArrangePanels runs either way, since a font change can alter the
		/// height GetFitHeight reports.
		/// </summary>
		private void SkinCalendar()
		{
			try
			{
				DesktopSidebar.ISkinManager skinMgr = m_sidebar.GetSkinManager();
				DesktopSidebar.ISkinElement calendarElement = skinMgr.Get(skinMgr.Name2Id("SimpleCalendar.calendar"), DesktopSidebar.ESkinState.normal);

				// The skin colour values are cast to int before Color.FromArgb reads them as ARGB.
				monthCalendar.BackColor = Color.FromArgb((int)calendarElement.GetFillColor());
				// The skin's style value is cast directly to FontStyle flags.
				monthCalendar.Font = new Font(calendarElement.GetFontFamily(), calendarElement.GetFontSize(), (FontStyle)calendarElement.GetFontStyle());
				monthCalendar.ForeColor = Color.FromArgb((int)calendarElement.GetTextColor());

				DesktopSidebar.ISkinElement titleElement = skinMgr.Get(skinMgr.Name2Id("SimpleCalendar.calendarTitle"), DesktopSidebar.ESkinState.normal);
				monthCalendar.TitleBackColor = Color.FromArgb((int)titleElement.GetFillColor());
				monthCalendar.TitleForeColor = Color.FromArgb((int)titleElement.GetTextColor());
			}
			catch
			{
				MessageBox.Show("Skin error. Please make sure that the skin file defines all the elements.", "SimpleCalendar Error");
			}

			m_panelParent.ArrangePanels();
		}

		private void UpdateCalendar()
		{
			monthCalendar.ShowToday = showToday;
			// Day.Default lets the control use the first day of the week from system settings.
			monthCalendar.FirstDayOfWeek = firstDay.Day;
			monthCalendar.ShowWeekNumbers = showWeekNumbers;
		}

		#endregion
		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Panel));
			this.monthCalendar = new System.Windows.Forms.MonthCalendar();
			this.SuspendLayout();
			// 
			// monthCalendar
			// 
			this.monthCalendar.BackColor = System.Drawing.SystemColors.Window;
			this.monthCalendar.Cursor = System.Windows.Forms.Cursors.Default;
			this.monthCalendar.Dock = System.Windows.Forms.DockStyle.Fill;
			this.monthCalendar.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(177)));
			this.monthCalendar.Location = new System.Drawing.Point(0, 0);
			this.monthCalendar.MaxSelectionCount = 1;
			this.monthCalendar.Name = "monthCalendar";
			this.monthCalendar.TabIndex = 0;
			// 
			// Panel
			// 
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.monthCalendar);
			this.Name = "Panel";
			this.Size = new System.Drawing.Size(192, 152);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
			this.ResumeLayout(false);

		}
		#endregion

	}
}
