using System;
using System.Drawing;
using System.IO;
using System.Resources;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;

namespace UserTitle
{
	/// <summary>
	/// An extended UserControl
	/// </summary>
	public class Panel : UserControl, DesktopSidebar.IPanel, DesktopSidebar.IPanelWindow, DesktopSidebar.ITextOutputParent
	{

		DesktopSidebar.IPanelParent m_panelParent;
		int m_panelCookie;
		DesktopSidebar.Sidebar m_sidebar;

		// Used to handle the user image
		private PictureBox picUserImage;

		// Used to show username
		private DesktopSidebar.ITextOutput dstxtUsername;

		// Used to reparent this window
		[DllImport("user32.dll")]
		private static extern int SetParent(int hwndChild, int hwndNewParent);

		private System.ComponentModel.Container components = null;

		// True when the user image is shown
		private bool imageDisplayed = false;

		/// <summary>
		/// The constructor is left empty. The controls are built in Create, which the sidebar calls
		/// after construction.
		/// </summary>
		public Panel()
		{
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing ) {
			if( disposing ) {
				if( components != null ) {
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Initialization stuff
		/// </summary>
		private void InitializeComponent() {
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Panel));
			this.SuspendLayout();
			// 
			// Panel
			// 
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Name = "Panel";
			this.Size = new System.Drawing.Size(200, 42);
			this.Resize += new System.EventHandler(this.Panel_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Called after construction to create the window
		/// </summary>
		public void Create(int hwndParent, DesktopSidebar.Sidebar Sidebar, DesktopSidebar.IPanelParent parent, DesktopSidebar.IPanelConfig config,
			DesktopSidebar.ICanvas canvas, DesktopSidebar.IXmlNode configRoot, DesktopSidebar.IXmlNode panelConfig,
			DesktopSidebar.IXmlNode settingsRoot, DesktopSidebar.IXmlNode panelSettings, int cookie)
		{
			// These are kept for Paint and OnDrawBackground, which hand the cookie back to the
			// parent so it knows which panel is drawing.
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_sidebar = Sidebar;
			m_panelParent.SetCaption(m_panelCookie, "User Title");

			// Reparent child
			SetParent(this.Handle.ToInt32(), hwndParent);

			// Mandatory call
			InitializeComponent();

			// Get the skin manager
			DesktopSidebar.ISkinManager skinManager = Sidebar.GetSkinManager();

			// Create the control
			dstxtUsername = Sidebar.GetControlFactory().CreateTextOutput();
			// This panel is passed as the text output's parent, so its callbacks such as
			// OnDrawBackground and OnClick arrive here.
			dstxtUsername.Init(Sidebar.GetGlobalSettings(), skinManager, this, false);
			// The text output is created as a child window of this panel's own handle.
			dstxtUsername.Create(this.Handle.ToInt32(), true);
			
			// Get the username
			string strUserName = Environment.UserName;
			
			// Set it
			dstxtUsername.SetText(strUserName);
			
			// Set skin name
			dstxtUsername.SetSkinElement(skinManager.Name2Id("UserTitle.username"));

			// If this is Windows 2000 / XP
			if (Environment.OSVersion.Version.Major == 5)
			{
				// Create image box
				picUserImage = new PictureBox();
				// The picture is 52 by 42, which matches the panel's default height of 42.
				// ArrangeChildren places the text at 52 + 10 = 62.
				picUserImage.Location = new System.Drawing.Point(5, 0);
				picUserImage.Name = "picUserImage";
				picUserImage.Size = new System.Drawing.Size(52, 42);
				picUserImage.SizeMode = PictureBoxSizeMode.StretchImage;
				picUserImage.TabIndex = 0;
				picUserImage.TabStop = false;
				// Add it to controls
				this.Controls.Add(this.picUserImage);
				
				// The image is being displayed
				imageDisplayed = true;
				
				// Retrieve the image filename
				// It is stored in : C:\Documents and Settings\All Users\Application Data\Microsoft\User Account Pictures\
				// And the file name is the username followed by ".bmp"
				string strImageFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + "\\Microsoft\\User Account Pictures\\" + strUserName + ".bmp";
				
				// Load the image
				if (File.Exists(strImageFile))
				{
					Bitmap imageUser = new Bitmap(strImageFile);
					picUserImage.Image = imageUser;
				}
			}

			// Call sub to arrange controls
			ArrangeChildren();
		}

		/// <summary>
		/// Called by the sidebar to get the window handle for this panel
		/// </summary>
		public IntPtr GetHwnd() {
			return(this.Handle);
		}

		/// <summary>
		/// Get the height of the panel, given a width (so you can word-wrap if you need to)
		/// </summary>
		public int GetFitHeight(int width) {
			// The width argument is ignored. With the picture, the height is at least 42.
			if (imageDisplayed)
			{
				return(Math.Max(picUserImage.Height, dstxtUsername.GetFitHeight()));
			}
			
			// Return text height
			return(dstxtUsername.GetFitHeight());
		}

		/// <summary>
		/// Called when the sidebar is shutting down
		/// </summary>
		public void Close() {
			// Nothing to close
		}

		/// <summary>
		/// Called every second or minute
		/// </summary>
		/// <param name="minute">will be true if its been a minute</param>
		public bool Tick(bool minute) {
			// Nothing to do...
			return false;
		}

		/// <summary>
		/// Called when the sidebar decides to save its settings
		/// </summary>
		/// <param name="panelSettings">Use this to save your panel settings. It will be initially empty (and possibly null)</param>
		public void Save(DesktopSidebar.IXmlBuilder panelSettings, DesktopSidebar.IXmlBuilder settingsRoot) {
		}

		private void Panel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// Get device context
			IntPtr hdc = e.Graphics.GetHdc();
			// The sidebar draws into the same device context. ReleaseHdc must follow before
			// e.Graphics is used again, because GDI+ calls fail while the HDC is held.
			DesktopSidebar.IGraphics graphics = m_sidebar.CreateGraphics(hdc.ToInt32());
			m_panelParent.DrawPanelBackground(graphics, m_panelCookie);
			e.Graphics.ReleaseHdc(hdc);
		}

		/// <summary>
		/// This needs dstxtUsername to exist, so it may only run after Create has built it. The
		/// Resize handler is attached in InitializeComponent, after the initial Size is set, so it
		/// does not fire early.
		/// </summary>
		private void ArrangeChildren()
		{
			// Get the height of the username text
			int intControlHeight = dstxtUsername.GetFitHeight();
			// This centres the text vertically. For example, a panel height of 42 and a text
			// height of 16 give (42 - 16) / 2 = 13. Integer division drops the half pixel.
			int intTop = (Size.Height - intControlHeight) / 2;

			// If there is a picture
			if (imageDisplayed)
			{
				// Move the username text just to the right of the image
				dstxtUsername.MoveWindow(picUserImage.Width + 10, intTop, (Size.Width - 62), intControlHeight);

				// Move the picture top to centre image
				picUserImage.Top = (Size.Height - picUserImage.Height) / 2;
			}
			else
			{
				// Use the full width for the username text
				dstxtUsername.MoveWindow(0, intTop, Size.Width, intControlHeight);
			}
		
		}

		/// <summary>
		/// These callbacks are required by ITextOutputParent and do nothing here.
		/// </summary>
		public void OnClick(DesktopSidebar.ITextOutput textOutput, bool dbclk)
		{
		}

		/// <summary>
		/// This fills the area behind the text output's own window with the sidebar background, so
		/// the text matches the panel skin.
		/// </summary>
		public void OnDrawBackground(DesktopSidebar.ITextOutput textOutput, DesktopSidebar.IGraphics graphics)
		{
			// Draw control background
			m_panelParent.DrawControlBackground(graphics, m_panelCookie, dstxtUsername.GetHwnd());
		}

		public void OnMouseHover(DesktopSidebar.ITextOutput textOutput)
		{
		}

		public void OnMouseLeave(DesktopSidebar.ITextOutput textOutput)
		{
		}

		public void OnShowDetails(DesktopSidebar.ITextOutput textOutput)
		{
		}

		/// <summary>
		/// The text is re-centred, and the picture too when it is shown, whenever the sidebar
		/// changes the panel size.
		/// </summary>
		private void Panel_Resize(object sender, System.EventArgs e)
		{
			// Call sub to arrange controls
			ArrangeChildren();
		}

	}
}
