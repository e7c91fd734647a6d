/*
 * Hosts a single skinned button inside a sidebar panel and, when it is clicked, opens the Windows
 * Start menu and moves it next to the panel. Create must run first: it stores the sidebar, parent
 * and cookie that later painting and background callbacks use, reparents this control's window
 * under the host window, and builds the button with this control as its callback parent. Clicks
 * arrive through OnClick, and both the panel and the button draw their backgrounds through the
 * panel parent.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;
using System.Runtime.InteropServices;
using DesktopSidebar;

namespace StartMenu
{
	public class Panel : UserControl, DesktopSidebar.IPanel, DesktopSidebar.IPanelWindow, DesktopSidebar.ISkinButtonParent
	{
        [DllImport("user32.dll")]
        private static extern int SetParent(int hwndChild, int hwndNewParent);

        [DllImport("user32.dll")]
        private static extern IntPtr SendMessage(IntPtr hWnd, uint Msg,
            IntPtr wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        private static extern IntPtr FindWindow(string lpClassName,
           string lpWindowName);

        [DllImport("user32.dll")]
        static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter,
               int X, int Y, int cx, int cy, uint uFlags);

        [DllImport("user32.dll")]
        static extern bool GetWindowRect(IntPtr hWnd, out RECT lpRect);

        const uint WM_SYSCOMMAND = 0x112;
        const uint SC_TASKLIST = 0xF130;

        const uint SWP_NOSIZE = 0x0001;
        const uint SWP_NOZORDER = 0x0004;

		private ISkinButton startButton;
		private int m_panelCookie;
		private IPanelParent m_panelParent;
		private Sidebar m_sidebar;
		private System.ComponentModel.Container components = null;
		
		public Panel()
		{
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			ResourceManager resources = new ResourceManager(typeof(Panel));
			this.BackgroundImage = ((Image)(resources.GetObject("$this.BackgroundImage")));
			this.Name = "Panel";
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
		}

		/// <summary>
		/// Order matters: the fields are set before the button is created, because the button is
		/// given this control as its parent and may call OnDrawBackground, which reads
		/// m_panelParent and m_panelCookie. Reading Handle also makes sure the window handle exists
		/// before SetParent.
		/// </summary>
		public void Create(int hwndParent, Sidebar Sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
		{
			m_sidebar = Sidebar;
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_panelParent.SetCaption(m_panelCookie, "Start Menu");

			SetParent((int)Handle, hwndParent);

			ISkinManager pMgr = m_sidebar.GetSkinManager();
			startButton = m_sidebar.GetControlFactory().CreateSkinButton();
            // The name StartMenu.button is looked up twice, so both id arguments get the same skin
            // id.
            startButton.Init(pMgr, this, pMgr.Name2Id("StartMenu.button"), pMgr.Name2Id("StartMenu.button"), 100);
            startButton.Create((int)Handle, true);
			startButton.MoveWindow(0, 0, 100, 100);
			
			InitializeComponent();
		}

		public void Close()
		{
			startButton.Close();
			startButton = null;
		}

		public bool Tick(bool minute)
		{
			return false;
		}

		public void Save(IXmlBuilder panelItem, IXmlBuilder settingsRoot)
		{
		}

		/// <summary>
		/// The height comes from the button's own size and ignores width. It works only between
		/// Create and Close, since Close clears startButton.
		/// </summary>
		public int GetFitHeight(int width)
		{
			return startButton.GetSize().cy;
		}

		public IntPtr GetHwnd()
		{
			return Handle;
		}

		public void OnClick(ISkinButton button, int commandId)
		{
            // SC_TASKLIST sent through WM_SYSCOMMAND asks the shell to open the Start menu. The
            // menu window is then found by its class and title so it can be moved.
            SendMessage(this.Handle, WM_SYSCOMMAND, (IntPtr)SC_TASKLIST, IntPtr.Zero);
            IntPtr start = FindWindow("DV2ControlHost", "Start Menu");

            //unfortunately we have to sleep and wait for the window to appear
            System.Threading.Thread.Sleep(100);
            
            int x;
            // When the bar-position setting is 1, the menu's right edge is aligned to the panel's
            // left edge. For example, a panel at screen x 500 and a menu 300 wide give x = 200.
            // Otherwise the menu starts at the panel's right edge.
            if (m_sidebar.GetGlobalSettings().GetInt(EGlobalParam.eGlobalBarPosition) == 1)
            {
                RECT rc;
                GetWindowRect(start, out rc);
                x = this.PointToScreen(new Point(0, 0)).X - (rc.right - rc.left);
            }
            else
            {
                x = this.PointToScreen(new Point(this.Width, 0)).X;
            }

            // The menu's top is aligned with the panel's top. SWP_NOSIZE and SWP_NOZORDER keep its
            // size and stacking order, so the zero size and insert-after arguments are ignored.
            int y = this.PointToScreen(new Point(0, 0)).Y;
            SetWindowPos(start, IntPtr.Zero, x, y, 0, 0, SWP_NOSIZE | SWP_NOZORDER);
		}

		public void OnDrawBackground(ISkinButton button, IGraphics graphics)
		{
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, startButton.GetHwnd());
		}

		/// <summary>
		/// Lends the Graphics object's device context to the parent for background drawing. The
		/// context must be released before the handler returns.
		/// </summary>
		private void Panel_Paint(object sender, PaintEventArgs e)
		{
			IntPtr hdc = e.Graphics.GetHdc();
			IGraphics graph = m_sidebar.CreateGraphics((int)hdc);
			m_panelParent.DrawPanelBackground(graph, m_panelCookie);
			e.Graphics.ReleaseHdc(hdc);
		}

        /// <summary>
        /// Sequential layout matches the Win32 RECT that GetWindowRect fills.
        /// </summary>
        [StructLayout(LayoutKind.Sequential)]
        private struct RECT
        {
            public int left;
            public int top;
            public int right;
            public int bottom;
        }
	}
}
