/*
 * Embeds a window belonging to another program inside a sidebar panel. Create reads the saved
 * settings and, depending on the run policy, starts the program. It then starts a timer that polls
 * for the target window along a stored path of class name, caption and occurrence. Once the window
 * is found, CaptureWindow reparents and restyles it into the panel, recording its parent,
 * position, z-order neighbour and styles so that ReleaseCapture can put them back. ShowProperties
 * edits the same fields through a dialog and restarts the search when the target changes. Save
 * writes the fields in the node layout that InitializeSettings reads.
 */
using System;
using System.Diagnostics;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using DesktopSidebar;

namespace CapturePanel
{
	public class Panel : System.Windows.Forms.UserControl, IPanel, IPanelWindow, ITextOutputParent, IPanelProperties
	{
		private System.ComponentModel.IContainer components;
		private IPanelParent m_panelParent;
		private int m_panelCookie;
		private Sidebar m_sidebar;
		private ITextOutput m_output;
		private IPanelConfig m_panelConfig;
		/// <summary>
		/// Set either by RunProcessAndWait or, on capture, from the process that owns the captured
		/// window; Close and ShowProperties kill it when closeApplication is set and the capture
		/// was not released.
		/// </summary>
		private Process capturedProcess = null;
		/// <summary>
		/// Style and extended style read from the window just before CaptureWindow changes them,
		/// and written back by ReleaseCapture.
		/// </summary>
		private uint oldWindowStyle = 0;
		private uint oldWindowStyleEx = 0;
		private IntPtr capturedWindow = IntPtr.Zero;
		/// <summary>
		/// The window matched by the first path step, set as a side effect of GetWindowByPath; it
		/// is hidden while a deeper descendant is captured and shown again on release.
		/// </summary>
		private IntPtr capturedWindowAncestor = IntPtr.Zero;
		private String selectedWindowFileName = "";
		/// <summary>
		/// WindowInfo entries, outermost first; each entry after the first is searched among the
		/// children of the previous entry's match.
		/// </summary>
		private ArrayList selectedWindowPath = new ArrayList();
		private bool textOutputDisplayed = false;
		private IntPtr oldParent = IntPtr.Zero;
		/// <summary>
		/// Auto starts the program only when no process named processName is running (see
		/// ShouldRunFile).
		/// </summary>
		private FileRunningPolicy runFile = FileRunningPolicy.RunFileAuto;
		private bool autoFit = false;
		private bool captureReleased = false;
		/// <summary>
		/// Screen coordinates of the window before capture; ReleaseCapture converts them to the old
		/// parent's client coordinates.
		/// </summary>
		private Win32.RECT oldWindowPos = new Win32.RECT();
		private bool showReleaseCapture = false;
		private bool closeApplication = true;
		/// <summary>
		/// Vertical offset of the captured window inside the panel: 0, or the release button's
		/// bottom plus 10 when the button is shown (8 + 24 + 10 = 42).
		/// </summary>
		private int capturedWindowY = 0;
		private System.Windows.Forms.Button btnReleaseCapture;
		private System.Windows.Forms.Timer tmrCapture;
		/// <summary>
		/// Milliseconds accumulated by tmrCapture_Tick; with the defaults, 100 ticks of 200 ms
		/// reach the 20000 ms limit, and a waitingTime of -1 never times out.
		/// </summary>
		private int totalTime = 0;
		private int waitingTime = 20000;
		private int searchInterval = 200;
		/// <summary>
		/// Sibling just above the captured window in z-order, used as the insert-after window on
		/// release; zero places the window at the top.
		/// </summary>
		private IntPtr oldPrevWindow = IntPtr.Zero;
		private string commandLineArgs = "";
		private string processName = "";
		[DllImport("user32.dll")]
		static extern int SetParent(int hwndChild, int hwndNewParent);

		/// <summary>
		/// Save stores the integer value, so the order of these members (0, 1, 2) is part of the
		/// saved settings format.
		/// </summary>
		public enum FileRunningPolicy
		{
			RunFileAlways, 
			RunFileNever,
			RunFileAuto
		};

		public Panel()
		{
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Panel));
			this.btnReleaseCapture = new System.Windows.Forms.Button();
			this.tmrCapture = new System.Windows.Forms.Timer(this.components);
			this.SuspendLayout();
			// 
			// btnReleaseCapture
			// 
			this.btnReleaseCapture.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnReleaseCapture.Location = new System.Drawing.Point(8, 8);
			this.btnReleaseCapture.Name = "btnReleaseCapture";
			this.btnReleaseCapture.Size = new System.Drawing.Size(104, 24);
			this.btnReleaseCapture.TabIndex = 0;
			this.btnReleaseCapture.Text = "Release Capture";
			this.btnReleaseCapture.Visible = false;
			this.btnReleaseCapture.Click += new System.EventHandler(this.btnReleaseCapture_Click);
			// 
			// tmrCapture
			// 
			this.tmrCapture.Tick += new System.EventHandler(this.tmrCapture_Tick);
			// 
			// Panel
			// 
			this.BackgroundImage = ((System.Drawing.Image)(resources.GetObject("$this.BackgroundImage")));
			this.Controls.Add(this.btnReleaseCapture);
			this.Name = "Panel";
			this.Resize += new System.EventHandler(this.Panel_Resize);
			this.Paint += new System.Windows.Forms.PaintEventHandler(this.Panel_Paint);
			this.ResumeLayout(false);

		}
		#endregion

		// IPanel implementation
		
		public void Create(int hwndParent, Sidebar Sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
		{
			// The sidebar's references are stored before anything else because the caption call
			// and the later painting and callbacks use them.
			m_sidebar = Sidebar;
			m_panelParent = parent;
			m_panelCookie = cookie;
			m_panelConfig = config;
			m_panelParent.SetCaption(m_panelCookie, "Capture Panel");
			SetParent((int)this.Handle, hwndParent);
			InitializeSettings(panelSettings);
			// Components are built here and not in the constructor, after settings load, so
			// btnReleaseCapture and tmrCapture exist only from this point on.
			InitializeComponent();
			if(showReleaseCapture)
			{
				this.btnReleaseCapture.Visible = true;
				this.capturedWindowY = this.btnReleaseCapture.Bottom + 10;
			}
			// Without a file name or a path there is nothing to search for, so a text message is
			// shown instead; textOutputDisplayed marks that m_output must be closed later.
			if(selectedWindowFileName == "" || selectedWindowPath.Count == 0)
			{
				textOutputDisplayed = true;
				m_output = Sidebar.GetControlFactory().CreateTextOutput();
				m_output.Init(Sidebar.GetGlobalSettings(), Sidebar.GetSkinManager(), this, false);
				m_output.Create((int)this.Handle, true);
				m_output.SetText("No window selected.");
				m_output.MoveWindow(0, 0, this.Width, m_output.GetFitHeight());
			}
			else
			{
				// RunProcessAndWait blocks until the started program is idle for input; the timer
				// search begins only after that.
				if(ShouldRunFile())
					RunProcessAndWait();
				this.tmrCapture.Interval = searchInterval;
				this.tmrCapture.Start();
			}
		}

		/// <summary>
		/// Reads each setting from its node in order; any exception, such as a missing node or a
		/// non-numeric value, stops reading, and the fields not yet read keep their previous
		/// values.
		/// </summary>
		private void InitializeSettings(IXmlNode root)
		{
			if(root != null)
			{
				try
				{
					selectedWindowPath = new ArrayList();
					IXmlNode windowPath = root.GetNode("windowPath/");
					for(int i = 0; i < windowPath.GetChildCount(); i++)
					{
						IXmlNode window = windowPath.GetChild(i);
						WindowInfo info = new WindowInfo();
						info.Caption = window.GetAttribute("caption");
						info.ClassName = window.GetAttribute("className");
						// A one-based count among windows under the same parent that match both
						// class and caption, as GetWindowByPath interprets it.
						info.Occurrence = Convert.ToInt32(window.GetAttribute("occurrence"));
						selectedWindowPath.Add(info);
					}
					IXmlNode fileName = root.GetNode("fileName/");
					selectedWindowFileName = fileName.GetAttribute("value");
					IXmlNode fileRunning = root.GetNode("runFile/");
					runFile = (FileRunningPolicy)Convert.ToInt32(fileRunning.GetAttribute("value"));
					IXmlNode fitToPanel = root.GetNode("autoFit/");
					// Only the exact string "yes" gives true; any other value gives false.
					autoFit = fitToPanel.GetAttribute("value") == "yes" ? true : false;
					IXmlNode releaseCapture = root.GetNode("showReleaseCapture/");
					showReleaseCapture = releaseCapture.GetAttribute("value") == "yes" ? true : false;
					IXmlNode closeApplicationXml = root.GetNode("closeApplication/");
					closeApplication = closeApplicationXml.GetAttribute("value") == "yes" ? true : false;
					IXmlNode commandLineArgsXml = root.GetNode("commandLineArgs/");
					commandLineArgs = commandLineArgsXml.GetAttribute("value");
					IXmlNode processNameXml = root.GetNode("processName/");
					processName = processNameXml.GetAttribute("value");
					IXmlNode waitingTimeXml = root.GetNode("waitingTime");
					waitingTime = Convert.ToInt32(waitingTimeXml.GetAttribute("value"));
					IXmlNode searchIntervalXml = root.GetNode("searchInterval");
					searchInterval = Convert.ToInt32(searchIntervalXml.GetAttribute("value"));
				}
				catch {}
			}
		}

		public IntPtr GetHwnd()
		{
			return Handle;
		}
		
		/// <summary>
		/// The panel keeps its current height whatever width is offered.
		/// </summary>
		public int GetFitHeight(int width)
		{
			return this.Height;
		}

		/// <summary>
		/// With closeApplication off, the window is handed back to its old parent; with it on, the
		/// owning process is killed unless the user released the capture, and failures from Kill,
		/// such as an already exited process, are ignored.
		/// </summary>
		public void Close()
		{
			if(textOutputDisplayed)
			{
				m_output.Close();
				m_output = null;
			}
			if(!closeApplication && capturedWindow != IntPtr.Zero)
				ReleaseCapture();
			if(capturedProcess != null && !captureReleased && closeApplication)
			{
				try
				{
					capturedProcess.Kill();
				}
				catch {}
			}
		}

		/// <summary>
		/// If the panel's bottom-right screen corner, less 20 pixels, is at or before the window's
		/// left or top edge, the window has moved out of view and is put back at (0,
		/// capturedWindowY). For example, a corner at (300, 500) and a window left edge of 290
		/// gives 280 &lt;= 290, so the window is moved back.
		/// </summary>
		public bool Tick(bool minute)
		{
			if(capturedWindow != IntPtr.Zero)
			{
				Win32.RECT r = new Win32.RECT();
				Win32.GetWindowRect(capturedWindow, out r);
				System.Drawing.Point p = this.PointToScreen(new Point(this.Width, this.Height));
				if(p.X - 20 <= r.left || p.Y - 20 <= r.top)
					Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, 0, 0, Win32.SWP_NOSIZE);
			}
			return false;
		}

		/// <summary>
		/// Node names and value formats mirror InitializeSettings, so a save followed by a load
		/// gives back the same settings.
		/// </summary>
		public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot)
		{
			IXmlBuilder windowPath = panelSettings.AddChild("windowPath");
			for(int i = 0; i < selectedWindowPath.Count; i++)
			{
				IXmlBuilder window = windowPath.AddChild("window");
				window.AddAttribute("className", ((WindowInfo)selectedWindowPath[i]).ClassName);
				window.AddAttribute("caption", ((WindowInfo)selectedWindowPath[i]).Caption);
				window.AddAttribute("occurrence", ((WindowInfo)selectedWindowPath[i]).Occurrence.ToString());
			}
			IXmlBuilder fileName = panelSettings.AddChild("fileName");
			fileName.AddAttribute("value", selectedWindowFileName);
			IXmlBuilder fileRunning = panelSettings.AddChild("runFile");
			fileRunning.AddAttribute("value", ((int)runFile).ToString());
			IXmlBuilder autoFitXml = panelSettings.AddChild("autoFit");
			autoFitXml.AddAttribute("value", autoFit ? "yes" : "no");
			IXmlBuilder showReleaseCaptureXml = panelSettings.AddChild("showReleaseCapture");
			showReleaseCaptureXml.AddAttribute("value", showReleaseCapture ? "yes" : "no");
			IXmlBuilder closeApplicationXml = panelSettings.AddChild("closeApplication");
			closeApplicationXml.AddAttribute("value", closeApplication ? "yes" : "no");
			IXmlBuilder commandLineArgsXml = panelSettings.AddChild("commandLineArgs");
			commandLineArgsXml.AddAttribute("value", commandLineArgs);
			IXmlBuilder processNameXml = panelSettings.AddChild("processName");
			processNameXml.AddAttribute("value", processName);
			IXmlBuilder waitingTimeXml = panelSettings.AddChild("waitingTime");
			waitingTimeXml.AddAttribute("value", waitingTime.ToString());
			IXmlBuilder searchIntervalXml = panelSettings.AddChild("searchInterval");
			searchIntervalXml.AddAttribute("value", searchInterval.ToString());
		}

		// ITextOutputParent implementation
		
		public void OnClick(ITextOutput textOutput, bool dblclk)
		{
		}
		
		public void OnDrawBackground(ITextOutput textOutput, IGraphics graphics)
		{
			// Only the text message needs its background drawn by the sidebar; the callback does
			// nothing once a window is captured.
			if(textOutputDisplayed)
				m_panelParent.DrawControlBackground(graphics, m_panelCookie, m_output.GetHwnd());
		}
		
		public void OnMouseLeave(ITextOutput textOutput)
		{
		}
		
		public void OnShowDetails(ITextOutput textOutput)
		{
		}
		
		public void OnMouseHover(ITextOutput textOutput)
		{
		}

		private void Panel_Paint(object sender, System.Windows.Forms.PaintEventArgs e)
		{
			// The device context is released before the Graphics object is used again, after the
			// sidebar has drawn the panel background on it.
			IntPtr hdc = e.Graphics.GetHdc();
			IGraphics g = m_sidebar.CreateGraphics((int)hdc);
			m_panelParent.DrawPanelBackground(g, m_panelCookie);
			e.Graphics.ReleaseHdc(hdc);
			if(capturedWindow != IntPtr.Zero)
			{
				// RDW_FRAME | RDW_INVALIDATE | RDW_UPDATENOW | RDW_ALLCHILDREN
				uint redraw_options = 0x581;
				Win32.RedrawWindow(capturedWindow, IntPtr.Zero, IntPtr.Zero, redraw_options);
			}
		}

		public void ShowProperties(int hwnd)
		{
			WindowFinderDlg wfd = new WindowFinderDlg();
			wfd.SelectedWindowFileName = this.selectedWindowFileName;
			wfd.SelectedWindowPath = this.selectedWindowPath;
			wfd.RunFile = this.runFile;
			wfd.AutoFit = this.autoFit;
			wfd.ShowReleaseCapture = this.showReleaseCapture;
			wfd.CloseApplication = this.closeApplication;
			wfd.CommandLineArgs = this.commandLineArgs;
			wfd.ProcessName = this.processName;
			wfd.WaitingTime = this.waitingTime;
			wfd.SearchInterval = this.searchInterval;
			// On OK, the simple settings are applied at once; the captured window is moved only
			// when the release button's visibility changes, and the target is reset only when the
			// file, the path or the run policy changes as tested below.
			DialogResult res = wfd.ShowDialog(this);
			if(res == DialogResult.OK)
			{
				FileRunningPolicy oldRunFile = runFile;
				runFile = wfd.RunFile;
				bool oldAutoFit = autoFit;
				autoFit = wfd.AutoFit;
				bool oldShowReleaseCapture = showReleaseCapture;
				showReleaseCapture = wfd.ShowReleaseCapture;
				closeApplication = wfd.CloseApplication;
				commandLineArgs = wfd.CommandLineArgs;
				processName = wfd.ProcessName;
				waitingTime = wfd.WaitingTime;
				searchInterval = wfd.SearchInterval;
				// The message is removed only when the new path has more than one step; a search
				// then follows only if the target test below also passes.
				if(textOutputDisplayed && wfd.SelectedWindowPath.Count > 1)
				{
					m_output.ShowWindow(false);
					m_output.Close();
					m_output = null;
					textOutputDisplayed = false;
				}
				if(oldShowReleaseCapture != showReleaseCapture)
				{
					if(showReleaseCapture)
					{
						btnReleaseCapture.Visible = true;
						// The window is shifted below the button, or back up to 0, at its current
						// size unless autoFit fills the remaining height.
						capturedWindowY = btnReleaseCapture.Bottom + 10;
					}
					else
					{
						btnReleaseCapture.Visible = false;
						capturedWindowY = 0;
					}
					if(capturedWindow != IntPtr.Zero)
					{
						if(autoFit)
							Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, this.Width, this.Height - capturedWindowY, 0);
						else
							Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, 0, 0, Win32.SWP_NOSIZE);
					}
				}
				// A restart happens when the file or any path step differs, or when the policy
				// moves to Always from Never or Auto, even if the target is unchanged.
				if(selectedWindowFileName != wfd.SelectedWindowFileName || !ComparePaths(wfd.SelectedWindowPath, this.selectedWindowPath) || (runFile == FileRunningPolicy.RunFileAlways && (oldRunFile == FileRunningPolicy.RunFileNever || oldRunFile == FileRunningPolicy.RunFileAuto)))
				{
					if(!closeApplication && capturedWindow != IntPtr.Zero)
						ReleaseCapture();
					if(capturedProcess != null && !captureReleased && closeApplication)
					{
						try
						{
							capturedProcess.Kill();
						}
						catch(Exception e1)
						{
							MessageBox.Show(e1.Message, "Capture Panel Error");
						}
					}
					this.selectedWindowFileName = wfd.SelectedWindowFileName;
					this.selectedWindowPath = wfd.SelectedWindowPath;
					// Only Always starts the program here; under Auto the search runs without
					// checking whether the process is running.
					if(runFile == FileRunningPolicy.RunFileAlways)
						RunProcessAndWait();
					this.tmrCapture.Interval = this.searchInterval;
					this.tmrCapture.Start();
				}
				else
				{
					if(!oldAutoFit && autoFit)
						Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, this.Width, this.Height - capturedWindowY, 0);
				}
			}
			wfd.Dispose();
		}

		/// <summary>
		/// Reverses CaptureWindow. When a descendant was captured, the top-level window is shown
		/// again and the descendant is restored to its saved position. The window is then
		/// reparented to its old parent, its styles are restored, and the top-level window is
		/// brought to the foreground. Clearing capturedWindow makes Tick, Paint and Close skip it
		/// afterwards.
		/// </summary>
		private void ReleaseCapture()
		{
			if(capturedWindow != capturedWindowAncestor)
				Win32.SetWindowPos(capturedWindowAncestor, IntPtr.Zero, 0, 0, 0, 0, Win32.SWP_NOSIZE | Win32.SWP_NOMOVE | Win32.SWP_SHOWWINDOW);
			Win32.SetParent(capturedWindow, oldParent);
			if(capturedWindow != capturedWindowAncestor)
			{
				// Saved screen coordinates become old-parent client coordinates; for example, a
				// top-left of (500, 300) with a parent client origin at (400, 200) gives (100,
				// 100).
				Win32.POINT newPos = oldWindowPos.topLeft;
				Win32.ScreenToClient(oldParent, ref newPos);
				Win32.SetWindowPos(capturedWindow, oldPrevWindow, newPos.x, newPos.y, oldWindowPos.Width, oldWindowPos.Height, 0);
			}
			Win32.SetWindowLong(capturedWindow, Win32.GWL_STYLE, oldWindowStyle);
			Win32.SetWindowLong(capturedWindow, Win32.GWL_EXSTYLE, oldWindowStyleEx);
			Win32.SetForegroundWindow(capturedWindowAncestor);
			capturedWindow = IntPtr.Zero;
		}

		/// <summary>
		/// Paths match when they have equal length and every pair agrees in caption, class name and
		/// occurrence; two empty lists match.
		/// </summary>
		private bool ComparePaths(ArrayList path1, ArrayList path2)
		{
			if(path1.Count != path2.Count)
				return false;
			IEnumerator iterator1 = path1.GetEnumerator();
			IEnumerator iterator2 = path2.GetEnumerator();
			while(iterator1.MoveNext() && iterator2.MoveNext())
			{
				WindowInfo info1 = (WindowInfo)iterator1.Current;
				WindowInfo info2 = (WindowInfo)iterator2.Current;
				if(info1.Caption != info2.Caption || info1.ClassName != info2.ClassName || info1.Occurrence != info2.Occurrence)
					return false;
			}
			return true;
		}

		/// <summary>
		/// Starts the program minimized with the stored arguments and blocks the UI thread until it
		/// is idle for input; exceptions from Start or WaitForInputIdle are not caught here and
		/// reach the caller.
		/// </summary>
		private void RunProcessAndWait()
		{
			capturedProcess = new Process();
			capturedProcess.StartInfo.FileName = this.selectedWindowFileName;
			capturedProcess.StartInfo.WindowStyle = ProcessWindowStyle.Minimized;
			capturedProcess.StartInfo.Arguments = this.commandLineArgs;
			capturedProcess.Start();
			capturedProcess.WaitForInputIdle();
		}

		private void CaptureWindow(IntPtr hWnd)
		{
			captureReleased = false;
			this.btnReleaseCapture.Text = "Release Capture";
			IntPtr hWndProcessId = IntPtr.Zero;
			Win32.GetWindowThreadProcessId(hWnd, out hWndProcessId);
			// The owning process is looked up before the zero-handle check, so it replaces
			// capturedProcess even when the capture then stops.
			capturedProcess = Process.GetProcessById(hWndProcessId.ToInt32());
			capturedWindow = hWnd;
			if(capturedWindow == IntPtr.Zero)
			{
				MessageBox.Show("Unable to locate handle.");
				return;
			}
			if(textOutputDisplayed)
			{
				m_output.ShowWindow(false);
				m_output.Close();
				m_output = null;
				textOutputDisplayed = false;
			}
			oldParent = Win32.GetParent(hWnd);
			oldPrevWindow = Win32.GetWindow(hWnd, Win32.GW_HWNDPREV);
			// The previous sibling is kept only if its next sibling is the target itself;
			// otherwise zero is stored, and release inserts the window at the top.
			if(Win32.GetWindow(oldPrevWindow, Win32.GW_HWNDNEXT) != hWnd)
				oldPrevWindow = IntPtr.Zero;
			Win32.GetWindowRect(hWnd, out oldWindowPos);
			Win32.SetParent(hWnd, Handle);
			// Only the captured descendant should appear, so the top-level window of the path is
			// hidden when it is not the window being captured.
			if(capturedWindowAncestor != hWnd)
				Win32.SetWindowPos(capturedWindowAncestor, IntPtr.Zero, 0, 0, 0, 0, Win32.SWP_NOSIZE | Win32.SWP_NOMOVE | Win32.SWP_HIDEWINDOW);
			if(autoFit)
				Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, this.Width, this.Height - capturedWindowY, 0);
			else
				Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, 0, 0, Win32.SWP_NOSIZE);
			uint flag = Win32.GetWindowLong(hWnd, Win32.GWL_STYLE);
			uint flagEx = Win32.GetWindowLong(hWnd, Win32.GWL_EXSTYLE);
			// The styles are saved before they are changed so that ReleaseCapture can restore them
			// exactly. WS_POPUP is cleared and WS_CHILD is set because a window cannot be both a
			// child and a popup, and the tool-window and layered extended styles are removed.
			oldWindowStyle = flag;
			oldWindowStyleEx = flagEx;
			flag &= ~Win32.WS_POPUP;
			if((flag & Win32.WS_CHILD) != Win32.WS_CHILD)
				flag |= Win32.WS_CHILD;
			if((flagEx & Win32.WS_EX_TOOLWINDOW) == Win32.WS_EX_TOOLWINDOW)
				flagEx &= ~Win32.WS_EX_TOOLWINDOW;
			if((flagEx & Win32.WS_EX_LAYERED) == Win32.WS_EX_LAYERED)
				flagEx &= ~Win32.WS_EX_LAYERED;
			flag |= 0x2F00;
			Win32.SetWindowLong(hWnd, Win32.GWL_STYLE, flag);
			Win32.SetWindowLong(hWnd, Win32.GWL_EXSTYLE, flagEx);
		}

		private void Panel_Resize(object sender, System.EventArgs e)
		{
			// A zero width is skipped; with autoFit, the window fills the panel below the offset,
			// so a panel 200 pixels tall with the button shown gives 200 - 42 = 158.
			if(this.Width != 0)
			{
				if(autoFit && capturedWindow != IntPtr.Zero)
					Win32.SetWindowPos(capturedWindow, IntPtr.Zero, 0, capturedWindowY, this.Width, this.Height - capturedWindowY, 0);
			}
		}

		private void btnReleaseCapture_Click(object sender, System.EventArgs e)
		{
			// Recapture searches the path once, without polling; if no window is found,
			// captureReleased stays true so that the button still offers to recapture.
			if(captureReleased)
			{
				IntPtr hwnd = GetWindowByPath(selectedWindowPath);
				capturedWindow = hwnd;
				if(hwnd == IntPtr.Zero)
				{
					MessageBox.Show("The window was not found. It cannot be recaptured.", "Capture Panel Error", MessageBoxButtons.OK, MessageBoxIcon.Warning);
					return;
				}
				CaptureWindow(hwnd);
				this.btnReleaseCapture.Text = "Release Capture";
				captureReleased = false;
			}
			else
			{
				// The timer is stopped as well, so a search still in progress cannot capture the
				// window again after release.
				ReleaseCapture();
				this.tmrCapture.Stop();
				this.btnReleaseCapture.Text = "Recapture";
				captureReleased = true;
			}
		}

		private void tmrCapture_Tick(object sender, System.EventArgs e)
		{
			// The interval is added before searching, so with a 200 ms interval the first tick
			// counts as 200 ms.
			totalTime += tmrCapture.Interval;
			IntPtr hWnd = GetWindowByPath(selectedWindowPath);
			if(hWnd != IntPtr.Zero)
			{
				tmrCapture.Stop();
				totalTime = 0;
				CaptureWindow(hWnd);
			}
			else
			{
				if(totalTime >= waitingTime && waitingTime != -1)
				{
					// The timer stops before the modal box so that no ticks fire while it is open;
					// Retry restarts the count from zero for another full wait.
					tmrCapture.Stop();
					totalTime = 0;
					DialogResult result = MessageBox.Show("The maximum waiting time has ended and the window to be captured was not found. What would you like to do?", "Capture Panel Error", MessageBoxButtons.RetryCancel, MessageBoxIcon.Warning);
					if(result == DialogResult.Retry)
						tmrCapture.Start();
				}
			}
		}

		/// <summary>
		/// Walks the path from the desktop down, returning the final match or zero if any step
		/// finds nothing. The first step ignores its occurrence. For example, with the path [A, B
		/// with occurrence 2], A is found and becomes the ancestor; the first B is then skipped and
		/// the search repeats after it, so the second B under A is returned.
		/// </summary>
		private IntPtr GetWindowByPath(ArrayList path)
		{
			IntPtr prevHWnd = IntPtr.Zero;
			IntPtr hWnd = IntPtr.Zero;
			IntPtr tempHWnd;
			// The counter and prevHWnd are the state for repeating a step, and both are reset
			// whenever a step is accepted.
			int occurrence = 1;
			int i = 0;
			for(; i < path.Count ; i++)
			{
				WindowInfo info = ((WindowInfo)path[i]);
				tempHWnd = hWnd;
				hWnd = Win32.FindWindowEx(hWnd, prevHWnd, info.ClassName, info.Caption);
				if(hWnd == IntPtr.Zero)
					break;
				// After the first step, a match counts only once the counter reaches
				// info.Occurrence. Until then, i-- repeats the same step under the same parent,
				// searching after the last match. Each step starts its count and its search anew.
				if(i > 0 && occurrence < info.Occurrence)
				{
					prevHWnd = hWnd;
					hWnd = tempHWnd;
					occurrence++;
					i--;
				}
				else
				{
					if(i == 0)
						capturedWindowAncestor = hWnd;
					occurrence = 1;
					prevHWnd = IntPtr.Zero;
				}
			}
			return hWnd;
		}

		private bool ShouldRunFile()
		{
			// Always and Never decide directly; under Auto, any running process whose name equals
			// processName prevents a start.
			if(runFile == FileRunningPolicy.RunFileAlways)
				return true;
			if(runFile == FileRunningPolicy.RunFileNever)
				return false;
			Process[] processes = Process.GetProcessesByName(processName);
			if(processes.Length > 0)
				return false;
			return true;
		}
	}

	/// <summary>
	/// Registers the panel type with the sidebar and builds a Panel for that same class name; any
	/// other name leaves the panel reference unchanged.
	/// </summary>
	public class Plugin: IPlugin, IPanelCreator
	{
		public Plugin()
		{
		}

		public void Unload()
		{
		}

		public void OnPluginLoaded(string plugin)
		{
		}

		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
		{
			author = "Jordan Vale";
			authorEMail = "";
			description = "A panel for capturing external applications.";
			homepage = "";
			// The icon is an embedded resource; its ImageList handle is passed to the sidebar, and
			// registration errors are ignored.
			Bitmap bmp = new Bitmap(this.GetType(), "PanelIcon.bmp");
			System.Windows.Forms.ImageList imgList = new System.Windows.Forms.ImageList();
			imgList.Images.Add(bmp);
			try
			{
				Sidebar.RegisterPanel("CapturePanel", "Capture Panel", "A panel for capturing external applications.", (int)imgList.Handle, "0", "Third Party .Net Panels", "-1", "", "", pluginCookie);
			}
			catch {}
		}

		public void CreatePanel(ref IPanel panel, string panelClass)
		{
			if(panelClass == "CapturePanel")
				panel = new Panel();
		}
	}
}
