/*
 * Builds a sidebar list panel of network details: the host's local addresses, the external address
 * read from a web page, and per-adapter values from the WMI class
 * Win32_NetworkAdapterConfiguration. Create wires up the list output and loads the labels and
 * flags through InitializeLabels. A five-second timer calls Updatet to rebuild all rows when the
 * internet connection state changes. Each row carries a numeric tag in user-data slot 0. OnClick
 * uses that tag to copy the row's value, and OnShowDetails uses it to open an adapter popup. The
 * caption array NA is shared state: settings, the properties dialog and the context menu fill it,
 * Updatet reads it and Save writes it back.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.IO;
using System.Text.RegularExpressions;
using System.Net;
using System.Net.Sockets;

using DesktopSidebar;
using System.Management;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace IPPanel
{
	/// <summary>
	/// The host drives this control through its interfaces: Create once, then GetFitHeight, Save,
	/// ShowProperties, the menu and command callbacks, and Close. The list output calls back into
	/// OnClick, OnShowDetails and OnDrawBackground because Create registers this object as its
	/// parent.
	/// </summary>
	public class MyIPPanel : UserControl, IPanel, ICommandTarget, IPanelContextMenu, IPanelWindow, IPanelProperties, IListOutputParent, IDetailsWndParent
	{
		// internet
		protected static readonly Regex regexIpInHTML = new Regex(@"\D*(?<ipaddr>(\d){1,3}\.(\d){1,3}\.(\d){1,3}\.(\d){1,3}).*",
			RegexOptions.Compiled);

		/// <summary>
		/// Buffer for the details popup, with one entry per DNS server of the adapter being shown.
		/// OnShowDetails fills it and reads entries only up to dnsLineCount.
		/// </summary>
		private String[] dnsLines = new string[30];
		/// <summary>
		/// Set by Save to the number of NAC children it wrote, which equals NA.Length.
		/// </summary>
		private int savedAdapterCount = 0;
        /// <summary>
        /// One past the last adapter menu id that GetContextMenu gave out. Ids start at 1, and
        /// OnPrivateCommand loops up to this value.
        /// </summary>
        private int nextAdapterMenuId = 0;
        /// <summary>
        /// Number of captions that OnPrivateCommand copied into the new selection array.
        /// </summary>
        private int selectedCount = 0;

        /// <summary>
        /// Captions of the adapters chosen for display. They are filled from settings, the
        /// properties dialog or OnPrivateCommand, which packs them from index 0.
        /// </summary>
        private string[] NA = new string[50];
        /// <summary>
        /// Maps context-menu item ids to adapter captions. GetContextMenu stores the caption for id
        /// k at NAT[k], and slot 0 stays unset because ids start at 1.
        /// </summary>
        private string[] NAT = new string[50];
        /// <summary>
        /// Number of non-empty NA entries counted by the last Updatet. GetPrivateCommandImage
        /// relies on it to mark the selected adapters.
        /// </summary>
        private int selectedAdapterCount =0;
        /// <summary>
        /// One past the last DNS row tag that Updatet gave out. OnClick treats tags from 11 up to
        /// just below this value as DNS rows.
        /// </summary>
        private int nextDnsTag = 0;
        /// <summary>
        /// Number of filled dnsLines entries for the current popup.
        /// </summary>
        private int dnsLineCount;
      
		/// <summary>
		/// Resolved once when the control is built. Updatet and OnClick look up the local addresses
		/// by this name.
		/// </summary>
		private String strHostName = Dns.GetHostName();
		/// <summary>
		/// Instance that CreatePanel hands out; it is created on the first request and reused
		/// afterwards.
		/// </summary>
		private IPanel m_MyPanel = null;
		private IPanelParent m_panelParent;
		private IPanelConfig m_panelConfig;
        private ISidebar m_sidebar;
		/// <summary>
		/// Cookie the host gave in Create. It is passed back when setting the caption and drawing
		/// the background, so the host knows which panel is meant.
		/// </summary>
		private int m_panelCookie;
		/// <summary>
		/// List control that shows all rows; it is set in Create and is null after Close.
		/// </summary>
		private IListOutput m_output;
        /// <summary>
        /// IPA to DG hold the label texts placed in front of each row's value. The *Line fields and
        /// dnsText are popup lines that OnShowDetails rebuilds. rowText holds the text of the last
        /// clicked row.
        /// </summary>
        private String dnsText, captionLine, hostNameLine, descriptionLine, subnetLine, gatewayLine, macLine,
            domainLine, addressLine, server, rowText, IPA, EIP, PHIP, CAP, NAIP, HN, DSN, SN, DS, DOM, DG;
		/// <summary>
		/// Last seen connection state. It is null until the first tick, so the first tick always
		/// triggers a refresh, whichever state it finds.
		/// </summary>
		private bool? m_connected = null;
		/// <summary>
		/// True while the current adapter has not yet drawn its leading separator. The fallback
		/// path in Updatet draws a separator only while this is still true.
		/// </summary>
		private bool separatorPending;
		/// <summary>
		/// False until the first selected caption has been processed in Updatet; it decides which
		/// separator rule applies.
		/// </summary>
		private bool adapterShown = false;
		/// <summary>
		/// Set in Updatet when the local or external IP row is enabled, so that a separator can
		/// divide those rows from the adapter rows.
		/// </summary>
		private bool ipRowsShown = false;

		/// <summary>
		/// A Windows Forms timer, so Tick runs on the UI thread and can touch the list directly.
		/// </summary>
		private Timer myTimer = new Timer();

		/// <summary>
		/// Show flags. CIP to CDG each switch one row kind on or off. CDE enables the details
		/// popup, CG the separator before the first adapter, CG2 the separator between adapters,
		/// and NADEE the adapter items in the context menu.
		/// </summary>
		private bool CDE, CG2, CG, NADEE, CIP, CEIP, CPHIP, CCAP, CNAIP, CHN, CDSN, CSN, CDS, CDOM, CDG;
		/// <summary>
		/// Layout flags: when one is set, that row puts a newline between its label and its value
		/// instead of keeping them on one line.
		/// </summary>
		private bool VIP, VEIP, VPHIP, VCAP, VNAIP, VHN, VDSN, VSN, VDS, VDOM, VDG;
		/// <summary>
		/// Mirrors the sINI attribute. InitializeLabels reads stored values only when it is true,
		/// and every completed path through InitializeLabels leaves it true, so Save writes True.
		/// </summary>
		private bool ini = false;

		/// <summary>
		/// Returns whether the machine reports an internet connection; this class never looks at
		/// the flags written to Description.
		/// </summary>
		[DllImport("wininet.dll", CharSet=CharSet.Auto)]
		private static extern bool InternetGetConnectedState(out int Description, int ReservedValue);

		/// <summary>
		/// Window handles are passed as 32-bit ints, matching the int parent handle that Create
		/// receives.
		/// </summary>
		[DllImport("user32")]
		private static extern int SetParent(int hwndChild, int hwndNewParent);

		/// <summary>
		/// The timer starts here, before the host calls Create. Create adds no rows, so the list
		/// stays empty until the first tick, about five seconds later, calls Updatet.
		/// </summary>
		public MyIPPanel()
		{
			myTimer.Tick+=new EventHandler(this.Timer_Tick);
			// Interval in milliseconds.
			myTimer.Interval = 5000;
			myTimer.Start();
			myTimer.Enabled = true;

			// Keeps the list output sized to the whole control whenever the host resizes it.
			Resize += new EventHandler(Panel_Resize);
		}


        /// <summary>
        /// Loads labels, show flags, layout flags and the adapter selection from the panel
        /// settings. Stored values are used only when Main/sINI parses as true. Otherwise, or when
        /// a read without its own guard throws, every label becomes its translated default, every
        /// flag is set true except NADEE, and NA[0] becomes the first IP-enabled adapter. It needs
        /// m_sidebar to be set, because the defaults come from its translator.
        /// </summary>
        private void InitializeLabels(IXmlNode root)
        {
            try
            {
                // A null root throws here and lands in the outer catch, which loads the defaults.
                IXmlNode mn = root.GetNode("Main/");
                // Convert.ToBoolean returns false for a null string and throws for any text other
                // than True or False, ignoring case and surrounding whitespace.
                ini = Convert.ToBoolean(mn.GetAttribute("sINI"));
             
                if (root != null)
                {
                    try
                    {
                        if (ini != false)
                        {
                            // IPA, EIP, HN, DSN, SN and DG are read without a guard, so a failure
                            // on any of them sends control to the catch below and discards all
                            // stored settings. The other labels each fall back singly to their
                            // translated default.
                            IXmlNode s = root.GetNode("Labels/");
                            IPA = s.GetAttribute("sIPA");
                            EIP = s.GetAttribute("sEIP");
                            try
                            {
                                PHIP = s.GetAttribute("sPHIP");
                            }
                            catch
                            {
                                PHIP = m_sidebar.GetTranslator().TranslateCommand("phip");
                            }
                            try
                            {
                                CAP = s.GetAttribute("sCAP");
                            }
                            catch
                            {
                                CAP = m_sidebar.GetTranslator().TranslateCommand("cap");
                            }
                            try
                            {
                                NAIP = s.GetAttribute("sNAIP");
                            }
                            catch
                            {
                                NAIP = m_sidebar.GetTranslator().TranslateCommand("naip");
                            }
                            HN = s.GetAttribute("sHN");
                            DSN = s.GetAttribute("sDSN");
                            SN = s.GetAttribute("sSN");
                            try
                            {
                                DS = s.GetAttribute("sDS");
                            }
                            catch
                            {
                                DS = m_sidebar.GetTranslator().TranslateCommand("ds");
                            }
                            try
                            {
                                DOM = s.GetAttribute("sDOM");
                            }
                            catch
                            {
                                DOM = m_sidebar.GetTranslator().TranslateCommand("dom");
                            }
                            DG = s.GetAttribute("sDG");

                            // Guarded flags fall back one at a time: NADEE to false, the others to
                            // true. CIP, CEIP, CHN, CDSN, CSN and CDG have no guard, so a failure
                            // on any of them resets everything.
                            IXmlNode c = root.GetNode("Checks/");
                            try
                            {
                                CDE = Convert.ToBoolean(c.GetAttribute("sCDE"));
                            }
                            catch
                            {
                                CDE = true;
                            }
                            try
                            {
                                CG2 = Convert.ToBoolean(c.GetAttribute("sCG2"));
                            }
                            catch
                            {
                                CG2 = true;
                            }
                            try
                            {
                                CG = Convert.ToBoolean(c.GetAttribute("sCG"));
                            }
                            catch
                            {
                                CG = true;
                            }
                            try
                            {
                                NADEE = Convert.ToBoolean(c.GetAttribute("sNADEE"));
                            }
                            catch
                            {
                                NADEE = false;
                            }
                            CIP = Convert.ToBoolean(c.GetAttribute("sCIP"));
                            CEIP = Convert.ToBoolean(c.GetAttribute("sCEIP"));
                            try
                            {
                                CPHIP = Convert.ToBoolean(c.GetAttribute("sCPHIP"));
                            }
                            catch
                            {
                                CPHIP = true;
                            }
                            try
                            {
                                CCAP = Convert.ToBoolean(c.GetAttribute("sCCAP"));
                            }
                            catch
                            {
                                CCAP = true;
                            }
                            try
                            {
                                CNAIP = Convert.ToBoolean(c.GetAttribute("sCNAIP"));
                            }
                            catch
                            {
                                CNAIP = true;
                            }
                            CHN = Convert.ToBoolean(c.GetAttribute("sCHN"));
                            CDSN = Convert.ToBoolean(c.GetAttribute("sCDSN"));
                            CSN = Convert.ToBoolean(c.GetAttribute("sCSN"));
                            try
                            {
                                CDS = Convert.ToBoolean(c.GetAttribute("sCDS"));
                            }
                            catch
                            {
                                CDS = true;
                            }
                            try
                            {
                                CDOM = Convert.ToBoolean(c.GetAttribute("sCDOM"));
                            }
                            catch
                            {
                                CDOM = true;
                            }
                            CDG = Convert.ToBoolean(c.GetAttribute("sCDG"));

                            // The layout flags follow the same pattern: VIP, VEIP, VHN, VDSN, VSN
                            // and VDG are unguarded, and the rest default to true.
                            IXmlNode c2 = root.GetNode("Checks2/");
                            VIP = Convert.ToBoolean(c2.GetAttribute("sVIP"));
                            VEIP = Convert.ToBoolean(c2.GetAttribute("sVEIP"));
                            try
                            {
                                VPHIP = Convert.ToBoolean(c2.GetAttribute("sVPHIP"));
                            }
                            catch
                            {
                                VPHIP = true;
                            }
                            try
                            {
                                VCAP = Convert.ToBoolean(c2.GetAttribute("sVCAP"));
                            }
                            catch
                            {
                                VCAP = true;
                            }
                            try
                            {
                                VNAIP = Convert.ToBoolean(c2.GetAttribute("sVNAIP"));
                            }
                            catch
                            {
                                VNAIP = true;
                            }
                            VHN = Convert.ToBoolean(c2.GetAttribute("sVHN"));
                            VDSN = Convert.ToBoolean(c2.GetAttribute("sVDSN"));
                            VSN = Convert.ToBoolean(c2.GetAttribute("sVSN"));
                            try
                            {
                                VDS = Convert.ToBoolean(c2.GetAttribute("sVDS"));
                            }
                            catch
                            {
                                VDS = true;
                            }
                            try
                            {
                                VDOM = Convert.ToBoolean(c2.GetAttribute("sVDOM"));
                            }
                            catch
                            {
                                VDOM = true;
                            }
                            VDG = Convert.ToBoolean(c2.GetAttribute("sVDG"));

                            try
                            {
                                // Children are read by index into NA, so the saved order becomes
                                // the display order; NA has 50 slots. If the node or a child read
                                // throws, the catch keeps whatever was already copied and sets
                                // NA[0] to the first IP-enabled adapter.
                                IXmlNode nac = root.GetNode("NAC/");

                                for (int j = 0; j < nac.GetChildCount(); j++)
                                {
                                    IXmlNode n = nac.GetChild(j);
                                    NA[j] = n.GetAttribute("sNA");
                                }
                            }
                            catch
                            {
                                // Only adapters with IP enabled are candidates for the default
                                // selection.
                                String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'";
                                ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                                if (obj != null)
                                {
                                    ManagementObjectCollection objReturns = obj.Get();
                                    if (objReturns != null)
                                    {
                                        foreach (ManagementObject objReturn in objReturns)
                                        {
                                            NA[0] = objReturn["Caption"].ToString();
                                            // Stops after the first result, so only NA[0] is set.
                                            break;
                                        }
                                    }
                                }
                            }
                        }
                    }
                    catch
                    {
                        // Reached when any unguarded read above throws. Setting ini here stops the
                        // check below from loading the defaults a second time.
                        ini = true;
                        ini = true;
                        IPA = m_sidebar.GetTranslator().TranslateCommand("ipa");
                        EIP = m_sidebar.GetTranslator().TranslateCommand("eip");
                        PHIP = m_sidebar.GetTranslator().TranslateCommand("phip");
                        CAP = m_sidebar.GetTranslator().TranslateCommand("cap");
                        NAIP = m_sidebar.GetTranslator().TranslateCommand("naip");
                        HN = m_sidebar.GetTranslator().TranslateCommand("hn");
                        DSN = m_sidebar.GetTranslator().TranslateCommand("dsn");
                        SN = m_sidebar.GetTranslator().TranslateCommand("sn");
                        DS = m_sidebar.GetTranslator().TranslateCommand("ds");
                        DOM = m_sidebar.GetTranslator().TranslateCommand("dom");
                        DG = m_sidebar.GetTranslator().TranslateCommand("dg");
                        CDE = true;
                        CG2 = true;
                        CG = true;
                        NADEE = false;
                        CIP = true;
                        CEIP = true;
                        CPHIP = true;
                        CCAP = true;
                        CNAIP = true;
                        CHN = true;
                        CDSN = true;
                        CSN = true;
                        CDS = true;
                        CDOM = true;
                        CDG = true;
                        VIP = true;
                        VEIP = true;
                        VPHIP = true;
                        VCAP = true;
                        VNAIP = true;
                        VHN = true;
                        VDSN = true;
                        VSN = true;
                        VDS = true;
                        VDOM = true;
                        VDG = true;
                        String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'";
                        ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                        if (obj != null)
                        {
                            ManagementObjectCollection objReturns = obj.Get();
                            if (objReturns != null)
                            {
                                foreach (ManagementObject objReturn in objReturns)
                                {
                                    NA[0] = objReturn["Caption"].ToString();
                                    break;
                                }
                            }
                        }
                    }
                }
                // Runs when sINI parsed as false, because the stored-value block above was then
                // skipped. The catch above has already set ini, so the defaults are never loaded
                // twice.
                if (ini != true)
                {
                    ini = true;
                    ini = true;
                    IPA = m_sidebar.GetTranslator().TranslateCommand("ipa");
                    EIP = m_sidebar.GetTranslator().TranslateCommand("eip");
                    PHIP = m_sidebar.GetTranslator().TranslateCommand("phip");
                    CAP = m_sidebar.GetTranslator().TranslateCommand("cap");
                    NAIP = m_sidebar.GetTranslator().TranslateCommand("naip");
                    HN = m_sidebar.GetTranslator().TranslateCommand("hn");
                    DSN = m_sidebar.GetTranslator().TranslateCommand("dsn");
                    SN = m_sidebar.GetTranslator().TranslateCommand("sn");
                    DS = m_sidebar.GetTranslator().TranslateCommand("ds");
                    DOM = m_sidebar.GetTranslator().TranslateCommand("dom");
                    DG = m_sidebar.GetTranslator().TranslateCommand("dg");
                    CDE = true;
                    CG2 = true;
                    CG = true;
                    NADEE = false;
                    CIP = true;
                    CEIP = true;
                    CPHIP = true;
                    CCAP = true;
                    CNAIP = true;
                    CHN = true;
                    CDSN = true;
                    CSN = true;
                    CDS = true;
                    CDOM = true;
                    CDG = true;
                    VIP = true;
                    VEIP = true;
                    VPHIP = true;
                    VCAP = true;
                    VNAIP = true;
                    VHN = true;
                    VDSN = true;
                    VSN = true;
                    VDS = true;
                    VDOM = true;
                    VDG = true;
                    String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'";
                    ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                    if (obj != null)
                    {
                        ManagementObjectCollection objReturns = obj.Get();
                        if (objReturns != null)
                        {
                            foreach (ManagementObject objReturn in objReturns)
                            {
                                NA[0] = objReturn["Caption"].ToString();
                                break;
                            }
                        }
                    }
                }
            }
            catch
            {
                // Catches failures that occur before the inner block, such as a null root or a
                // failing Main read, and applies the same defaults.
                ini = true;
                ini = true;
                IPA = m_sidebar.GetTranslator().TranslateCommand("ipa");
                EIP = m_sidebar.GetTranslator().TranslateCommand("eip");
                PHIP = m_sidebar.GetTranslator().TranslateCommand("phip");
                CAP = m_sidebar.GetTranslator().TranslateCommand("cap");
                NAIP = m_sidebar.GetTranslator().TranslateCommand("naip");
                HN = m_sidebar.GetTranslator().TranslateCommand("hn");
                DSN = m_sidebar.GetTranslator().TranslateCommand("dsn");
                SN = m_sidebar.GetTranslator().TranslateCommand("sn");
                DS = m_sidebar.GetTranslator().TranslateCommand("ds");
                DOM = m_sidebar.GetTranslator().TranslateCommand("dom");
                DG = m_sidebar.GetTranslator().TranslateCommand("dg");
                CDE = true;
                CG2 = true;
                CG = true;
                NADEE = false;
                CIP = true;
                CEIP = true;
                CPHIP = true;
                CCAP = true;
                CNAIP = true;
                CHN = true;
                CDSN = true;
                CSN = true;
                CDS = true;
                CDOM = true;
                CDG = true;
                VIP = true;
                VEIP = true;
                VPHIP = true;
                VCAP = true;
                VNAIP = true;
                VHN = true;
                VDSN = true;
                VSN = true;
                VDS = true;
                VDOM = true;
                VDG = true;
                String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'";
                ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                if (obj != null)
                {
                    ManagementObjectCollection objReturns = obj.Get();
                    if (objReturns != null)
                    {
                        foreach (ManagementObject objReturn in objReturns)
                        {
                            NA[0] = objReturn["Caption"].ToString();
                            break;
                        }
                    }
                }
            }
        }

		/// <summary>
		/// Host entry point, called once after construction. References are stored first because
		/// InitializeLabels uses the translator from m_sidebar. The list output is created before
		/// the labels are loaded and is sized last.
		/// </summary>
		public void Create(int hwndParent, Sidebar Sidebar, IPanelParent parent, IPanelConfig config, ICanvas canvas, 
			IXmlNode configRoot, IXmlNode panelConfig, IXmlNode settingsRoot, IXmlNode panelSettings, int cookie)
		{
			m_sidebar = Sidebar;
			m_panelParent = parent;
			m_panelConfig = config;
			m_panelCookie = cookie;

			// Reading Handle creates the control's window if needed; the control is then
			// re-parented into the host's window.
			SetParent(Handle.ToInt32(), hwndParent);

			m_panelParent.SetCaption(m_panelCookie, "IP Address v.4");
            // The list output is created as a child of this control's window. Passing this to Init
            // routes its clicks, hovers, details and background drawing back to the
            // parent-interface methods below.
            m_output = m_sidebar.GetControlFactory().CreateListOutput();
            m_output.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), this, true);
			m_output.Create(Handle.ToInt32(), true);
            // Must come after m_sidebar is set, since every fallback label is fetched from its
            // translator. It reads the same Main, Labels, Checks, Checks2 and NAC children that
            // Save writes.
            InitializeLabels(panelSettings);

		    m_sidebar.GetTranslator().TranslateDialog2(new DialogTranslator(this), "IPPanel.Panel");

		    // Sizes the list to the control once, before any resize event arrives.
		    ArrangeChildren();
		}

        /// <summary>
        /// Stretches the list output over the full client area; it is called from Create and on
        /// every resize.
        /// </summary>
        private void ArrangeChildren()
        {
            SuspendLayout();

            // Coordinates are relative to this control, so the list always starts at its top-left
            // corner.
            m_output.MoveWindow(0, 0, Width, Height);

            ResumeLayout(false);	// do not repaint yet
        }

        private void Panel_Resize(Object sender, EventArgs e)
        {
            ArrangeChildren();
        }


        // IPanel implementation

        public IntPtr GetHwnd()
        {
            return Handle;
        }

		public int GetFitHeight(int width)
		{
            // The list output decides the height it needs at this width.
            return m_output.GetFitHeight(width);
		}

		/// <summary>
		/// After this, m_output is null, so methods that use it throw; Timer_Tick absorbs that in
		/// its catch.
		/// </summary>
		public void Close()
		{
            // free resources
            m_output.Close();
            m_output = null;
		}

        /// <summary>
        /// Rebuilds every row from scratch. It adds the local address (tag 1) and the external
        /// address (tag 2). Then, for each selected adapter, it adds a separator and rows tagged 3
        /// caption, 10 addresses, 7 MAC, 4 host name, 5 description, 6 subnet, 11 and up DNS
        /// servers, 9 domain and 8 gateway. If anything in the adapter loop throws, the catch shows
        /// the first IP-enabled adapter below the rows already added. Called by Timer_Tick,
        /// ShowProperties and OnPrivateCommand.
        /// </summary>
        private void Updatet()
        {
            bool dag = true;
            // The list is emptied first, so a failure further down leaves only the rows added so
            // far.
            m_output.Clear();
            ipRowsShown = false;
            // Resolved even when CIP is off; an exception here leaves the list empty and reaches
            // the caller.
            IPHostEntry hostEntry = Dns.GetHostByName(strHostName);
            if (CIP == true)
            {
                IListRow rr;
                // One row serves all addresses: SetText is called once per address in AddressList
                // order, each time with the label and one address.
                rr = m_output.AddRow();
                server = Dns.GetHostName();
                if (hostEntry != null)
                {
                    foreach (IPAddress ipaddress in hostEntry.AddressList)
                        if (VIP == false)
                        rr.SetText(IPA + ipaddress.ToString());
                        else  rr.SetText(IPA + "\n" + ipaddress.ToString());
                }
                else
                rr.SetText(IPA + "N/A");
                // Tag 1 makes OnClick copy a local address.
                rr.SetUserData(0, 1);
            }
            // The && keeps IsConnectedToInternet from being called when CEIP is off. When offline,
            // the row is left out.
            if (CEIP == true && IsConnectedToInternet() == true)
            {
                String url = "http://checkip.dyndns.org";
                String response = null;
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                HttpWebResponse webResponse = null;
                try
                {
                    webResponse = (HttpWebResponse)request.GetResponse();
                    using (StreamReader stream = new StreamReader(webResponse.GetResponseStream()))
                    {
                        string html = null;
                        // Only the first line is examined; if it does not match, response stays
                        // null.
                        if ((html = stream.ReadLine()) != null && regexIpInHTML.IsMatch(html))
                            response = regexIpInHTML.Match(html).Result("${ipaddr}");
                    }
                }
                catch (WebException)
                {
                }
                finally
                {
                    if (webResponse != null)
                        webResponse.Close();
                }
               

                IListRow eip;
                // A null response concatenates as an empty string, so the row then shows the label
                // alone.
                eip = m_output.AddRow();
                if (VEIP == false)
                eip.SetText(EIP + response);
                else eip.SetText(EIP + "\n" + response);
                // Tag 2 makes OnClick fetch the address again and copy it.
                eip.SetUserData(0, 2);
            }
            // With dag always true, this reads as "either the local or the external IP row is
            // shown". The single | evaluates both sides. ipRowsShown decides whether a blank
            // separator row goes before the first adapter.
            if (CIP == dag | CEIP == dag)
                ipRowsShown = true;
            // Reset so that the adapter of the first selected caption is treated as the first one
            // and gets the CG separator rather than the CG2 one.
            adapterShown = false;

            try
            {

                // Counts the non-empty entries in NA. Null slots throw and are skipped by the
                // empty catch. The loop below reads NA[0..selectedAdapterCount), so a filled entry
                // that comes after a gap is never shown.
                selectedAdapterCount = 0;
                foreach (string str in NA)
                {
                    try
                    {
                        if (str.Length > 0)
                            selectedAdapterCount++;
                    }
                    catch
                    {
                    }
                }
                // For each selected caption the adapter list is queried again, covering all
                // adapters and not only IP-enabled ones. Rows are added for every adapter whose
                // Caption equals the selected caption exactly.
                for (int s = 0; s < selectedAdapterCount; s++)
                {
                    // Reset for each selected caption; only the CG separator clears it.
                    separatorPending = true;
                    string na = NA[s];
                    String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration";
                    ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                    if (obj != null)
                    {
                        ManagementObjectCollection objReturns = obj.Get();
                        if (objReturns != null)
                        {
                            foreach (ManagementObject objReturn in objReturns)
                            {
                                if (objReturn["Caption"].ToString() == na)
                                {
                                    // The first adapter gets a separator only when IP rows come
                                    // before it (CG). Every later adapter, with adapterShown
                                    // already set, gets one when CG2 is set. separatorPending stays
                                    // true until the first separator is drawn, so the fallback
                                    // path does not draw it twice.
                                    if (ipRowsShown == true && adapterShown == false)
                                        if (CG == true)
                                        {
                                            IListRow navg;
                                            // The separator is an empty row with no text and no
                                            // tag set.
                                            navg = m_output.AddRow();
                                            separatorPending = false;
                                        }
                                    if (adapterShown == true && CG2 == true)
                                    {
                                        IListRow navg2;
                                        // Drawn between adapters; adapterShown is true from the
                                        // second selected caption on.
                                        navg2 = m_output.AddRow();
                                    }
                                    if (CCAP == true)
                                    {
                                        IListRow cap;
                                        cap = m_output.AddRow();
                                        // Captions are expected to look like "[index] name".
                                        // Remove(0, i + 2) drops the bracket and the space after
                                        // it, giving cc as the name, and the part up to the
                                        // bracket is the bracketed index ccn. For
                                        // example, "[00000007] Ethernet" gives cc "Ethernet" and
                                        // ccn "[00000007]". If there is no "]", nothing is
                                        // removed.
                                        int i = objReturn["Caption"].ToString().IndexOf("]");
                                        string cc = objReturn["Caption"].ToString().Remove(0, i < 0 ? 0 : i + 2);
                                        // With no "]", i is -1, so ccn is empty and the row shows
                                        // the whole caption followed by two spaces.
                                        string ccn = objReturn["Caption"].ToString().Substring(0, i + 1);
                                        if (VCAP == false)
                                            cap.SetText(CAP + cc + "  " + ccn);
                                        else cap.SetText(CAP + "\n" + cc + "  " + ccn);
                                        // Tag 3 is the only tag that OnShowDetails reacts to.
                                        cap.SetUserData(0, 3);
                                    }
                                    if (CNAIP == true)
                                    {
                                        IListRow cnaip;
                                        cnaip = m_output.AddRow();
                                        // WMI returns these array properties as string arrays, and
                                        // as null when the adapter has no value, which produces
                                        // the "N/A" row.
                                        string[] naip = (string[])objReturn["IPAddress"];
                                        if (naip != null)
                                        {
                                            // Every address of the array shows in the row, IPv4
                                            // and IPv6 alike. Subnet and gateway below do the same.
                                            if (VNAIP == false)
                                                cnaip.SetText(NAIP + string.Join(", ", naip));
                                            else cnaip.SetText(NAIP + "\n" + string.Join(", ", naip));
                                            // Tag 10 is used for both the address list and its N/A
                                            // form, so OnClick copies whichever one was shown.
                                            cnaip.SetUserData(0, 10);
                                        }
                                        else
                                        {
                                            cnaip.SetText(NAIP + "N/A");
                                            cnaip.SetUserData(0, 10);
                                        }
                                    }
                                    // A null MAC value adds nothing after the label; the catch
                                    // covers a failing property read.
                                    if (CPHIP == true)
                                    {
                                        IListRow php;
                                        php = m_output.AddRow();
                                        try
                                        {
                                            if (VPHIP == false)
                                                php.SetText(PHIP + objReturn["MACAddress"]);
                                            else php.SetText(PHIP + "\n" + objReturn["MACAddress"]);
                                        }
                                        catch
                                        {
                                            php.SetText(PHIP + "N/A");
                                        }
                                        php.SetUserData(0, 7);
                                    }

                                    if (CHN == true)
                                    {
                                        IListRow hn;
                                        hn = m_output.AddRow();
                                        // A null DNSHostName leaves the label alone on the row.
                                        if (VHN == false)
                                            hn.SetText(HN + objReturn["DNSHostName"]);
                                        else hn.SetText(HN + "\n" + objReturn["DNSHostName"]);
                                        hn.SetUserData(0, 4);
                                    }

                                    if (CDSN == true)
                                    {
                                        IListRow dsn;
                                        dsn = m_output.AddRow();
                                        if (VDSN == false)
                                            dsn.SetText(DSN + objReturn["Description"]);
                                        else dsn.SetText(DSN + "\n" + objReturn["Description"]);
                                        dsn.SetUserData(0, 5);
                                    }
                                    if (CSN == true)
                                    {
                                        IListRow sn;
                                        sn = m_output.AddRow();
                                        string[] naip = (string[])objReturn["IPSubnet"];
                                        if (naip != null)
                                        {
                                            if (VSN == false)
                                                sn.SetText(SN + string.Join(", ", naip));
                                            else sn.SetText(SN + "\n" + string.Join(", ", naip));
                                            sn.SetUserData(0, 6);
                                        }
                                        else
                                        {
                                            sn.SetText(SN + "N/A");
                                            sn.SetUserData(0, 6);
                                        }
                                    }
                                    if (CDS == true)
                                    {
                                        // DNS tags start at 11, above the fixed tags 1 to 10, so
                                        // that each server row gets its own tag and OnClick can
                                        // tell it apart. It is reset per adapter, so with several
                                        // adapters the tags repeat and nextDnsTag only counts the
                                        // last adapter.
                                        nextDnsTag = 11;
                                        bool firstDns = true;
                                        // One row per server, in search order. Only the first row
                                        // carries the DS label, so the others show the bare
                                        // address.
                                        string[] dnsa = (string[])objReturn["DNSServerSearchOrder"];
                                        if (dnsa != null)
                                        {
                                            foreach (string dns in dnsa)
                                            {
                                                IListRow ds;
                                                ds = m_output.AddRow();
                                                if (VDS == false)
                                                    if (firstDns == true)
                                                    {
                                                        firstDns = false;
                                                        ds.SetText(DS + dns);
                                                    }
                                                    else ds.SetText(dns);
                                                else
                                                    if (firstDns == true)
                                                    {
                                                        firstDns = false;
                                                        ds.SetText(DS + "\n" + dns);
                                                    }
                                                    else ds.SetText(dns);
                                                ds.SetUserData(0, nextDnsTag);
                                                nextDnsTag++;
                                            }
                                        }
                                        else
                                        {
                                            // This "N/A" row gets no tag, and nextDnsTag stays 11,
                                            // so OnClick's DNS loop does not run for it.
                                            IListRow dns;
                                            dns = m_output.AddRow();
                                            dns.SetText(DS + "N/A");
                                        }
                                    }
                                    if (CDOM == true)
                                    {
                                        IListRow dom;
                                        dom = m_output.AddRow();
                                        try
                                        {
                                            if (VDOM == false)
                                                dom.SetText(DOM + objReturn["DNSDomain"]);
                                            else dom.SetText(DOM + "\n" + objReturn["DNSDomain"]);
                                        }
                                        catch
                                        {
                                            dom.SetText(DOM + "N/A");
                                        }
                                        dom.SetUserData(0, 9);
                                    }
                                    // Gateways are joined into one row, like addresses and
                                    // subnets.
                                    if (CDG == true)
                                    {
                                        IListRow dg;
                                        dg = m_output.AddRow();
                                        string[] dga = (string[])objReturn["DefaultIPGateway"];
                                        if (dga != null)
                                        {
                                            if (VDG == false)
                                                dg.SetText(DG + string.Join(", ", dga));
                                            else dg.SetText(DG + "\n" + string.Join(", ", dga));
                                            dg.SetUserData(0, 8);
                                        }
                                        else
                                        {
                                            dg.SetText(DG + "N/A");
                                            dg.SetUserData(0, 8);
                                        }
                                    }
                                }
                            }
                        }
                    }
                    // Set even when no adapter matched the caption, so the next matched adapter
                    // still gets a CG2 separator.
                    adapterShown = true;
                }
            }
            catch
            {
                // Fallback that shows only the first IP-enabled adapter and stores its caption in
                // NA[0], so later refreshes select it. Rows added before the exception stay above
                // it. Unlike the main path, addresses, subnets and gateways call SetText once per
                // element on a single row, and no CG2 separator is drawn.
                String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'";
                ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                if (obj != null)
                {
                    ManagementObjectCollection objReturns = obj.Get();
                    if (objReturns != null)
                    {
                        foreach (ManagementObject objReturn in objReturns)
                        {
                            NA[0] = objReturn["Caption"].ToString();


                            // separatorPending is still true if the exception came before the CG
                            // separator of the current adapter was drawn.
                            if (ipRowsShown == true && CG == true && separatorPending == true)
                            {
                                IListRow navg;
                                navg = m_output.AddRow();
                            }
                            if (CCAP == true)
                            {
                                IListRow cap;
                                cap = m_output.AddRow();
                                int i = objReturn["Caption"].ToString().IndexOf("]");
                                string cc = objReturn["Caption"].ToString().Remove(0, i < 0 ? 0 : i + 2);
                                string ccn = objReturn["Caption"].ToString().Substring(0, i + 1);
                                if (VCAP == false)
                                    cap.SetText(CAP + cc + "  " + ccn);
                                else cap.SetText(CAP + "\n" + cc + "  " + ccn);
                                cap.SetUserData(0, 3);
                            }
                            if (CNAIP == true)
                            {
                                IListRow cnaip;
                                cnaip = m_output.AddRow();
                                string[] naip = (string[])objReturn["IPAddress"];
                                if (naip != null)
                                {
                                    // The same row receives one SetText call per address.
                                    foreach (string ipa in naip)
                                    {
                                        if (VNAIP == false)
                                            cnaip.SetText(NAIP + ipa);
                                        else cnaip.SetText(NAIP + "\n" + ipa);
                                        cnaip.SetUserData(0, 10);
                                    }
                                }
                                else
                                {
                                    cnaip.SetText(NAIP + "N/A");
                                    cnaip.SetUserData(0, 10);
                                }
                            }
                            if (CPHIP == true)
                            {
                                IListRow php;
                                php = m_output.AddRow();
                                try
                                {
                                    if (VPHIP == false)
                                        php.SetText(PHIP + objReturn["MACAddress"]);
                                    else php.SetText(PHIP + "\n" + objReturn["MACAddress"]);
                                }
                                catch
                                {
                                    php.SetText(PHIP + "N/A");
                                }
                                php.SetUserData(0, 7);
                            }

                            if (CHN == true)
                            {
                                IListRow hn;
                                hn = m_output.AddRow();
                                if (VHN == false)
                                    hn.SetText(HN + objReturn["DNSHostName"]);
                                else hn.SetText(HN + "\n" + objReturn["DNSHostName"]);
                                hn.SetUserData(0, 4);
                            }

                            if (CDSN == true)
                            {
                                IListRow dsn;
                                dsn = m_output.AddRow();
                                if (VDSN == false)
                                    dsn.SetText(DSN + objReturn["Description"]);
                                else dsn.SetText(DSN + "\n" + objReturn["Description"]);
                                dsn.SetUserData(0, 5);
                            }

                            if (CSN == true)
                            {
                                IListRow sn;
                                sn = m_output.AddRow();
                                string[] naip = (string[])objReturn["IPSubnet"];
                                if (naip != null)
                                {
                                    foreach (string ipa in naip)
                                    {
                                        if (VSN == false)
                                            sn.SetText(SN + ipa);
                                        else sn.SetText(SN + "\n" + ipa);
                                        sn.SetUserData(0, 6);
                                    }
                                }
                                else
                                {
                                    sn.SetText(SN + "N/A");
                                    sn.SetUserData(0, 6);
                                }
                            }
                            if (CDS == true)
                            {
                                nextDnsTag = 11;
                                bool firstDns = true;
                                string[] dnsa = (string[])objReturn["DNSServerSearchOrder"];
                                if (dnsa != null)
                                {
                                    foreach (string dns in dnsa)
                                    {
                                        IListRow ds;
                                        ds = m_output.AddRow();
                                        if (VDS == false)
                                            if (firstDns == true)
                                            {
                                                firstDns = false;
                                                ds.SetText(DS + dns);
                                            }
                                            else ds.SetText(dns);
                                        else
                                            if (firstDns == true)
                                            {
                                                firstDns = false;
                                                ds.SetText(DS + "\n" + dns);
                                            }
                                            else ds.SetText(dns);
                                        ds.SetUserData(0, nextDnsTag);
                                        nextDnsTag++;
                                    }
                                }
                                else
                                {
                                    IListRow dns;
                                    dns = m_output.AddRow();
                                    dns.SetText(DS + "N/A");
                                }
                            }
                            if (CDOM == true)
                            {
                                IListRow dom;
                                dom = m_output.AddRow();
                                try
                                {
                                    if (VDOM == false)
                                        dom.SetText(DOM + objReturn["DNSDomain"]);
                                    else dom.SetText(DOM + "\n" + objReturn["DNSDomain"]);
                                }
                                catch
                                {
                                    dom.SetText(DOM + "N/A");
                                }
                                dom.SetUserData(0, 9);
                            }
                            if (CDG == true)
                            {
                                IListRow dg;
                                dg = m_output.AddRow();
                                string[] dga = (string[])objReturn["DefaultIPGateway"];
                                if (dga != null)
                                {
                                    foreach (string dgg in dga)
                                    {
                                        if (VDG == false)
                                            dg.SetText(DG + dgg);
                                        else dg.SetText(DG + "\n" + dgg + "\n\n");
                                        dg.SetUserData(0, 8);
                                    }
                                }
                                else
                                {
                                    dg.SetText(DG + "N/A");
                                    dg.SetUserData(0, 8);
                                }
                            }
                            // Only the first IP-enabled adapter is shown.
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Called by the list output when a row is clicked; dbclk is not looked at. The row's tag
        /// picks what goes on the clipboard. Local and external addresses are looked up again, and
        /// every other known tag copies the row's own text without its label. Rows whose tag
        /// matches none of the branches copy nothing.
        /// </summary>
        public void OnClick(IListOutput list, IListRow row, bool dbclk)
        {
            int rowTag = row.GetUserData(0);
            if (rowTag == 1)
            {
                // Resolved again at click time, using the same host name as Updatet.
                IPHostEntry hostEntry = Dns.GetHostByName(strHostName);
                if (hostEntry != null)
                {
                    // Each address replaces the clipboard contents in turn, so the last one in
                    // AddressList is what remains on the clipboard.
                    foreach (IPAddress ipaddress in hostEntry.AddressList)
                        Clipboard.SetDataObject(ipaddress.ToString(), true);
                }
            }
            if (rowTag == 2)
            {
                String url = "http://checkip.dyndns.org";
                String response = null;
                HttpWebRequest request = (HttpWebRequest)WebRequest.Create(url);
                HttpWebResponse webResponse = null;
                try
                {
                    webResponse = (HttpWebResponse)request.GetResponse();
                    using (StreamReader stream = new StreamReader(webResponse.GetResponseStream()))
                    {
                        string html = null;
                        // Same lookup as in Updatet: the first response line and the first dotted
                        // address on it.
                        if ((html = stream.ReadLine()) != null && regexIpInHTML.IsMatch(html))
                            response = regexIpInHTML.Match(html).Result("${ipaddr}");

                    }
                }
                catch (WebException)
                {
                }
                finally
                {
                    if (webResponse != null)
                        webResponse.Close();
                }
                // This fetches the address again at click time instead of reading it from the row,
                // so the copied value can differ from the one shown; a failed fetch copies nothing.
                if (response != null)
                    Clipboard.SetDataObject(response);
            }
            if (rowTag == 3)
            {
                // rowText is a field, but its value only matters within this call.
                rowText = row.GetText();
                // The label is stripped as a prefix, with the newline of the vertical layout.
                String rowValue = StripLabel(rowText, CAP);
                // The caption row is copied as shown, name first and then the bracketed index, for
                // example "Ethernet  [00000007]", not in WMI caption form.
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 4)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, HN);
                // Copies the host name; the result is empty if the row showed only the label.
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 5)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, DSN);
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 6)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, SN);
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 7)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, PHIP);
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 8)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, DG);
                // The gateway row holds all gateways joined by ", ", so all of them are copied
                // together.
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 9)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, DOM);
                Clipboard.SetDataObject(rowValue);
            }
            if (rowTag == 10)
            {
                rowText = row.GetText();
                String rowValue = StripLabel(rowText, NAIP);
                // The same holds for adapter addresses: the whole comma-joined list is copied.
                Clipboard.SetDataObject(rowValue);
            }

            // DNS rows are tagged 11, 12, 13 and so on, and nextDnsTag ends one past the last tag
            // Updatet gave out.
            for (int i = 11; i < nextDnsTag; i++)
                if (rowTag == i)
                {
                    // Only the first DNS row starts with the label; for the others, StripLabel
                    // just trims leading newlines.
                    rowText = row.GetText();
                    String rowValue = StripLabel(rowText, DS);
                    Clipboard.SetDataObject(rowValue);
                }

        }

        /// <summary>
        /// The panel refreshes through its own timer, so the host tick is ignored and false is
        /// returned.
        /// </summary>
        public bool Tick(bool minute)
        {
            return false;
        }


		// IPanelProperties implementation
		public void ShowProperties(int hwnd)
        {
            // Seeds the dialog with the current labels, flags and selection. On OK it copies every
            // value back, takes the dialog's array as the new NA and rebuilds the rows; Cancel
            // leaves everything unchanged. setChecks takes the show flags in the order CIP to CDG,
            // then NADEE, CG, CG2 and CDE.
            CPropertiesDlg propertiesdlg = new CPropertiesDlg(m_sidebar);

            propertiesdlg.setLabels(IPA, EIP, PHIP, CAP, NAIP, HN, DSN, SN, DS, DOM, DG);
            propertiesdlg.setChecks(CIP, CEIP, CPHIP, CCAP, CNAIP, CHN, CDSN, CSN, CDS, CDOM, CDG, NADEE, CG, CG2, CDE);
            propertiesdlg.setChecks2(VIP, VEIP, VPHIP, VCAP, VNAIP, VHN, VDSN, VSN, VDS, VDOM, VDG);
            propertiesdlg.setarr(NA);
            if (propertiesdlg.ShowDialog(this) == DialogResult.OK)
            {
                IPA = propertiesdlg.ipa;
                EIP = propertiesdlg.eip;
                PHIP = propertiesdlg.phip;
                CAP = propertiesdlg.cap;
                NAIP = propertiesdlg.naip;
                HN = propertiesdlg.hn;
                DSN = propertiesdlg.dsn;
                SN = propertiesdlg.sn;
                DS = propertiesdlg.ds;
                DOM = propertiesdlg.dom;
                DG = propertiesdlg.dg;

                CDE = propertiesdlg.cde;
                CG2 = propertiesdlg.cg2;
                CG = propertiesdlg.cg;
                NADEE = propertiesdlg.nadee;
                CIP = propertiesdlg.cip;
                CEIP = propertiesdlg.ceip;
                CPHIP = propertiesdlg.cphip;
                CCAP = propertiesdlg.ccap;
                CNAIP = propertiesdlg.cnaip;
                CHN = propertiesdlg.chn;
                CDSN = propertiesdlg.cdsn;
                CSN = propertiesdlg.csn;
                CDS = propertiesdlg.cds;
                CDOM = propertiesdlg.cdom;
                CDG = propertiesdlg.cdg;

                VIP = propertiesdlg.vip;
                VEIP = propertiesdlg.veip;
                VPHIP = propertiesdlg.vphip;
                VCAP = propertiesdlg.vcap;
                VNAIP = propertiesdlg.vnaip;
                VHN = propertiesdlg.vhn;
                VDSN = propertiesdlg.vdsn;
                VSN = propertiesdlg.vsn;
                VDS = propertiesdlg.vds;
                VDOM = propertiesdlg.vdom;
                VDG = propertiesdlg.vdg;
                // The dialog's array replaces NA, and Updatet then counts its non-empty entries
                // from the start.
                NA = propertiesdlg.naa;
                Updatet();
            }
           
           
		}

		// IPanelSettings implementation
		public void Save(IXmlBuilder panelSettings, IXmlBuilder settingsRoot)
		{
            // Writes the same five child nodes that InitializeLabels reads, with matching
            // attribute names. Booleans go out through Convert.ToString as True or False, which
            // Convert.ToBoolean parses back.
            IXmlBuilder nds = panelSettings.AddChild("Labels");
            IXmlBuilder nds2 = panelSettings.AddChild("Checks");
            IXmlBuilder nds3 = panelSettings.AddChild("Checks2");
            IXmlBuilder main = panelSettings.AddChild("Main");
            IXmlBuilder nac = panelSettings.AddChild("NAC");

            nds.AddAttribute("sIPA", IPA);
            nds.AddAttribute("sEIP", EIP);
            nds.AddAttribute("sPHIP", PHIP);
            nds.AddAttribute("sCAP", CAP);
            nds.AddAttribute("sNAIP", NAIP);
            nds.AddAttribute("sHN", HN);
            nds.AddAttribute("sDSN", DSN);
            nds.AddAttribute("sSN", SN);
            nds.AddAttribute("sDS", DS);
            nds.AddAttribute("sDOM", DOM);
            nds.AddAttribute("sDG", DG);

            nds2.AddAttribute("sCDE", Convert.ToString(CDE));
            nds2.AddAttribute("sCG2", Convert.ToString(CG2));
            nds2.AddAttribute("sCG", Convert.ToString(CG));
            nds2.AddAttribute("sNADEE", Convert.ToString(NADEE));
            nds2.AddAttribute("sCIP", Convert.ToString(CIP));
            nds2.AddAttribute("sCEIP", Convert.ToString(CEIP));
            nds2.AddAttribute("sCPHIP", Convert.ToString(CPHIP));
            nds2.AddAttribute("sCCAP", Convert.ToString(CCAP));
            nds2.AddAttribute("sCNAIP", Convert.ToString(CNAIP));
            nds2.AddAttribute("sCHN", Convert.ToString(CHN));
            nds2.AddAttribute("sCDSN", Convert.ToString(CDSN));
            nds2.AddAttribute("sCSN", Convert.ToString(CSN));
            nds2.AddAttribute("sCDS", Convert.ToString(CDS));
            nds2.AddAttribute("sCDOM", Convert.ToString(CDOM));
            nds2.AddAttribute("sCDG", Convert.ToString(CDG));

            nds3.AddAttribute("sVIP", Convert.ToString(VIP));
            nds3.AddAttribute("sVEIP", Convert.ToString(VEIP));
            nds3.AddAttribute("sVPHIP", Convert.ToString(VPHIP));
            nds3.AddAttribute("sVCAP", Convert.ToString(VCAP));
            nds3.AddAttribute("sVNAIP", Convert.ToString(VNAIP));
            nds3.AddAttribute("sVHN", Convert.ToString(VHN));
            nds3.AddAttribute("sVDSN", Convert.ToString(VDSN));
            nds3.AddAttribute("sVSN", Convert.ToString(VSN));
            nds3.AddAttribute("sVDS", Convert.ToString(VDS));
            nds3.AddAttribute("sVDOM", Convert.ToString(VDOM));
            nds3.AddAttribute("sVDG", Convert.ToString(VDG));

            // ini is written so that the next load uses the stored values instead of the defaults.
            main.AddAttribute("sINI", Convert.ToString(ini));

            savedAdapterCount = 0;
            // Every NA slot is written, empty ones included, and InitializeLabels restores them by
            // position, so the selection comes back in the same slots.
            foreach (String caption in NA)
            {
                // Children are named sna; the loader reads them by index, not by name.
                IXmlBuilder na = nac.AddChild("sna");
                na.AddAttribute("sNA", caption);
                savedAdapterCount++;
            }
        }


		/// <summary>
		/// The row's value: its text without the label prefix and the newline that follows the
		/// label in the vertical layout.
		/// </summary>
		private static string StripLabel(string text, string label)
		{
			if (label != null && text.StartsWith(label))
				text = text.Substring(label.Length);
			return text.TrimStart('\n');
		}

		/// <summary>
		/// Static wrapper over the wininet call, used by Updatet and Timer_Tick.
		/// </summary>
		public static Boolean IsConnectedToInternet()
		{
			int Description;
			return InternetGetConnectedState(out Description, 0);
		}

		// 5 sec timer events implementation
		public void Timer_Tick(Object sender, EventArgs eArgs)
		{
			try
			{	
						// The list refreshes on the first check and when connectivity changes
						// state, checked every 5 seconds. The connection state is queried twice
						// per tick, so a change between the two calls is handled on the next
						// tick. Exceptions are swallowed so that the timer keeps running.
						if ( IsConnectedToInternet() == true & m_connected != true)
						{
							// m_connected is updated before Updatet runs. If Updatet then throws,
							// the change still counts as handled, and the next refresh waits for
							// the next state change.
							m_connected = true;
							this.Updatet();
							// Invalidate makes the list repaint with the rebuilt rows.
							m_output.Invalidate();
						}
						if ( IsConnectedToInternet() == false & m_connected != false)
						{
							m_connected = false;
							this.Updatet();
							m_output.Invalidate();
						}
			}
			catch(Exception)
			{
			}
		}

		// define all non creatable UI classes
		public void CreatePanel(ref IPanel panel, String panelClass)
		{
			// Only the class name "MyIPPanel" is recognized; any other name leaves panel as it
			// was. The instance is made once and handed out again on later calls, and it is a
			// separate object from this one.
			if (panelClass == "MyIPPanel")
			{
				if (m_MyPanel == null)
					m_MyPanel = new MyIPPanel();
				panel = m_MyPanel;
			}
		}

		// IPanelContextMenu
		IntPtr IPanelContextMenu.GetContextMenu(tagPOINT pt)
		{
			// Builds the context menu: a refresh item with id 101, a separator and, when NADEE is
			// set, one item per adapter with ids from 1. Every adapter that WMI reports is listed,
			// IP-enabled or not. NAT records each id's caption, so OnPrivateCommand and
			// GetPrivateCommandImage can map the id back.
			IntPtr menu = m_sidebar.GetControlFactory().CreatePopupMenu();
			var mn = m_sidebar.GetTranslator().TranslateCommand("rr");
            m_sidebar.GetControlFactory().InsertMenuItem(menu.ToInt32(), 0, mn, 101);
			m_sidebar.GetControlFactory().InsertMenuSeparator(menu.ToInt32(), 1);

            if (NADEE == true)
            {   
                // Adapter ids start at 1, below the refresh id 101. NAT's 50 slots allow ids up to
                // 49.
                nextAdapterMenuId = 1;
                String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration";
                ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                if (obj != null)
                {
                    ManagementObjectCollection objReturns = obj.Get();
                    if (objReturns != null)
                    {
                        string nat;
                        foreach (ManagementObject objReturn in objReturns)
                        {
                            nat = objReturn["Caption"].ToString();
                            NAT[nextAdapterMenuId] = objReturn["Caption"].ToString();
                            m_sidebar.GetControlFactory().InsertMenuItem(menu.ToInt32(), 0, nat, nextAdapterMenuId);
                            nextAdapterMenuId++;
                        }
                    }
                    // The separator position depends on the number of adapter items inserted.
                    m_sidebar.GetControlFactory().InsertMenuSeparator(menu.ToInt32(), nextAdapterMenuId-1);
                }
			}   

            return menu;
		}

        public void OnUpdatePrivateCommand(int id, IUpdateUI pAction)
        {
        }

		/// <summary>
		/// Id 101 refreshes the list. An adapter id toggles that adapter in the selection: if its
		/// caption is in NA it is blanked out, otherwise it is added. The selection is then rebuilt
		/// in WMI order from the captions WMI still reports, so click order is lost and adapters
		/// that are gone drop out. Example: with NA = {"A", "B"}, a click on B leaves {"A"}. A
		/// click on C then gives A and C in whatever order WMI lists them.
		/// </summary>
		public void OnPrivateCommand(int id)
		{
			if (id == 101)
			{
				Updatet();
				m_output.Invalidate();
			}
            // Compares every id from 1 up to and including nextAdapterMenuId with the command id;
            // at most one of them matches.
            for (int i = 1; i < nextAdapterMenuId+1; i++)
                if (id == i)
                {
                    
                    // u is the slot of the clicked caption in NA, or -1 when that adapter is not
                    // selected.
                    int u = Array.IndexOf(NA, NAT[i]);
                    // A new array of 50 filled from index 0, so the selection has no gaps, which
                    // Updatet's count depends on.
                    string[] na2 = new string[50];
                    if (u != -1)
                    {
                        // Blanking the entry makes the rebuild below skip it.
                        NA[u] = "";
                        selectedCount = 0;
                        String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration";
                        ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                        if (obj != null)
                        {
                            ManagementObjectCollection objReturns = obj.Get();
                            if (objReturns != null)
                            {
                                foreach (ManagementObject objReturn in objReturns)
                                {
                                    // Every adapter still listed in NA is kept, at its WMI
                                    // position.
                                    int l = Array.IndexOf(NA, objReturn["Caption"].ToString());
                                    if (l != -1)
                                    {
                                        na2[selectedCount] = objReturn["Caption"].ToString();
                                        selectedCount++;
                                    }
                                }
                            }
                        }
                    }

                    else
                    {
                        selectedCount = 0;
                        String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration";
                        ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                        if (obj != null)
                        {
                            ManagementObjectCollection objReturns = obj.Get();
                            if (objReturns != null)
                            {
                                foreach (ManagementObject objReturn in objReturns)
                                {
                                    int l = Array.IndexOf(NA, objReturn["Caption"].ToString());
                                    if (l != -1)
                                    {
                                        na2[selectedCount] = objReturn["Caption"].ToString();
                                        selectedCount++;
                                    }
                                    // On this path the clicked adapter is not in NA, so it is
                                    // added here at its WMI position.
                                    if (objReturn["Caption"].ToString() == NAT[i])
                                    {
                                        na2[selectedCount] = objReturn["Caption"].ToString();
                                        selectedCount++;
                                    }
                                }
                            }
                        }
                    }
                    // Removing the last selected adapter leaves NA empty; Updatet then shows no
                    // adapter rows and does not fall back.
                    NA = na2;
                    Updatet();
                }
		}

		/// <summary>
		/// Named commands are ignored; the panel acts only on private ids from its own menu.
		/// </summary>
		public void OnCommand(string cmdName)
		{
		}

        public void OnUpdateCommand(string cmdName, IUpdateUI pAction)
		{
		}

		/// <summary>
		/// Gives the image for a context-menu item: 17 for refresh, 12 for an adapter that is
		/// currently selected, and -1 otherwise.
		/// </summary>
		public int GetPrivateCommandImage(int id)
		{
            if (id == 101)
               return 17;
            // Marks the adapters that are currently selected with image 12. For id 101, NAT would
            // be indexed out of range, which is why the early return must stay first.
            // selectedAdapterCount comes from the last Updatet.
            for (int i = 0; i < selectedAdapterCount; ++i)
                if (NAT[id] == NA[i])
                    return 12;
            return -1;

		}




        public void OnCreateDetailsWnd(Object details)
        {
        }

        public void OnCloseDetailsWnd(Object details)
        {
        }

        private void row_Click(object sender, EventArgs e)
        {
           
        }

        /// <summary>
        /// Lets the host paint the panel's background behind the list, keyed by the panel cookie
        /// and the list's window.
        /// </summary>
        public void OnDrawBackground(IListOutput list, IGraphics graphics)
        {
            m_panelParent.DrawControlBackground(graphics, m_panelCookie, list.GetHwnd());
        }

        public void OnMouseLeave(IListOutput list, IListRow row)
        {
        }

        /// <summary>
        /// When CDE is set, opens a text popup with the full details of the adapter behind a
        /// caption row; other rows do nothing. The popup uses the same show flags as the rows but
        /// ignores the layout flags. Each value sits on one line with its label, and DNS servers
        /// get lines of their own.
        /// </summary>
        public void OnShowDetails(IListOutput list, IListRow row)
        {
            if (CDE == true)
            {
                int rowTag = row.GetUserData(0);
                if (rowTag == 3)
                {
                    String cpa = row.GetText();
                    // Rebuilds the WMI caption "[index] name" from the row text "label name
                    // [index]", so it can be matched against Caption below. capx is the bracket
                    // part onward, and the label, the optional newline, capx and the trailing
                    // spaces are peeled off around the name.
                    int i = cpa.IndexOf("[");
                    string capx = cpa.Remove(0, i);
                    string capp = StripLabel(cpa, CAP);
                    string capp2;
                    if (VCAP == true)
                        capp2 = capp.TrimStart("\n".ToCharArray());
                    else capp2 = capp;
                    // Worked example with row text CAP + "Ethernet  [00000007]". capx is
                    // "[00000007]" and capp2 is "Ethernet  [00000007]". capp3 is "Ethernet  ",
                    // capp4 is "Ethernet", and capp5 is "[00000007] Ethernet".
                    string capp3 = capp2.Substring(0, capp2.Length - capx.Length);
                    string capp4 = capp3.TrimEnd(" ".ToCharArray());
                    string capp5 = capx + " " + capp4;
                    // A new popup is created on each call and handed to the list below, which
                    // shows it for this row.
                    ITextDetailsWnd navgdet = m_sidebar.GetControlFactory().CreateTextDetailsWnd();
                    navgdet.Init(m_sidebar.GetGlobalSettings(), m_sidebar.GetSkinManager(), m_panelConfig, this, capp5);
                    tagPOINT ptdet = new tagPOINT();
                    ptdet.x = 0;
                    ptdet.y = 0;
                    tagSIZE szdet = new tagSIZE();
                    szdet.cx = 0;
                    szdet.cy = 0;

                    navgdet.Create(Handle.ToInt32(), 3, ref ptdet, ref szdet);


                    // Each popup starts with no lines left from an earlier one.
                    captionLine = hostNameLine = descriptionLine = subnetLine = gatewayLine = macLine = domainLine = addressLine = dnsText = null;
                    dnsLineCount = 0;
                    String queryString = "SELECT * FROM Win32_NetworkAdapterConfiguration";
                    ManagementObjectSearcher obj = new ManagementObjectSearcher(queryString);
                    if (obj != null)
                    {
                        ManagementObjectCollection objReturns = obj.Get();
                        if (objReturns != null)
                        {
                            foreach (ManagementObject objReturn in objReturns)
                            {

                                // Only the adapter whose caption equals the rebuilt text fills the
                                // lines; with no match, all lines stay empty.
                                if (objReturn["Caption"].ToString() == capp5)
                                {
                                    if (CCAP == true)
                                    {
                                        int closing = objReturn["Caption"].ToString().IndexOf("]");
                                        string cc = objReturn["Caption"].ToString().Remove(0, closing < 0 ? 0 : closing + 2);
                                        string ccn = objReturn["Caption"].ToString().Substring(0, closing + 1);
                                        captionLine = CAP + cc + "  " + ccn;
                                    }
                                    if (CNAIP == true)
                                    {
                                        string[] naip = (string[])objReturn["IPAddress"];
                                        if (naip != null)
                                            addressLine = NAIP + string.Join(", ", naip);
                                        else addressLine = NAIP + "N/A";
                                    }
                                    if (CPHIP == true)
                                    {
                                        try
                                        {
                                            macLine = PHIP + objReturn["MACAddress"];
                                        }
                                        catch
                                        {
                                            macLine = PHIP + "N/A";
                                        }
                                    }
                                    if (CHN == true)
                                        hostNameLine = HN + objReturn["DNSHostName"];
                                    if (CDSN == true)
                                        descriptionLine = DSN + objReturn["Description"];
                                    if (CSN == true)
                                    {
                                        string[] naip = (string[])objReturn["IPSubnet"];
                                        if (naip != null)
                                            subnetLine = SN + string.Join(", ", naip);
                                        else subnetLine = SN + "N/A";
                                    }
                                    if (CDS == true)
                                    {
                                        bool firstDns = true;
                                        // dnsLines holds one line per DNS server, with the label
                                        // only on the first. It has 30 slots, so more servers than
                                        // that would overflow.
                                        dnsLineCount = 0;
                                        string[] dnsa = (string[])objReturn["DNSServerSearchOrder"];
                                        if (dnsa != null)
                                        {
                                            foreach (string dns in dnsa)
                                                if (firstDns == true)
                                                {
                                                    firstDns = false;
                                                    dnsLines[dnsLineCount] = DS + dns;
                                                    dnsLineCount++;
                                                }
                                                else
                                                {
                                                    dnsLines[dnsLineCount] = dns;
                                                    dnsLineCount++;
                                                }
                                        }
                                        else
                                        {
                                            // With no servers, the single line holds the label and
                                            // N/A.
                                            dnsLines[dnsLineCount] = DS + "N/A";
                                            dnsLineCount++;
                                        }
                                    }
                                    if (CDOM == true)
                                    {
                                        try
                                        {
                                            domainLine = DOM + objReturn["DNSDomain"];
                                        }
                                        catch
                                        {
                                            domainLine = DOM + "N/A";
                                        }
                                    }
                                    if (CDG == true)
                                    {
                                        string[] dga = (string[])objReturn["DefaultIPGateway"];
                                        if (dga != null)
                                            gatewayLine = DG + string.Join(", ", dga) + "\r\n";
                                        else gatewayLine = DG + "N/A";
                                    }
                                }
                            }
                        }
                    }

                    bool firstLine = true;

                    // DNS lines are joined with "\r\n" into one block; the first line starts it
                    // without a leading separator.
                    for (int j = 0; j < dnsLineCount; j++)
                        if (firstLine == true)
                        {
                            dnsText = "" + dnsLines[j];
                            firstLine = false;
                        }
                        else dnsText = dnsText + "\r\n" + dnsLines[j];
                    // Lines for checks that are switched off, or a caption that matches no
                    // adapter, stay empty.
                    navgdet.Set(captionLine + "\r\n" + addressLine + "\r\n" + macLine + "\r\n" + hostNameLine + "\r\n" +
                        descriptionLine + "\r\n" + subnetLine + "\r\n" + dnsText + "\r\n" + domainLine + "\r\n" + gatewayLine);


                    // The list takes over the popup and shows it for this row.
                    list.TakeoverDetails(navgdet, row);
                }

			}
		}





        /// <summary>
        /// Hovering needs no action here.
        /// </summary>
        public void OnHover(IListOutput list, IListRow row)
        {
        }

        /// <summary>
        /// Leaving a row needs no action here.
        /// </summary>
        public void OnLeave(IListOutput list, IListRow row)
        {
        }

        public void OnScrolled(IListOutput list)
        {
        }
		
	}
}
