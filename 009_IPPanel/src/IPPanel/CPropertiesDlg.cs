/*
 * Implements the properties dialog of an IP address sidebar panel: a four-tab form whose controls
 * hold display names, show/hide flags and vertical-view flags for eleven fields, plus a list of
 * network adapters read through WMI. The constructor builds all controls, fills the adapter list
 * from Win32_NetworkAdapterConfiguration captions, then has the sidebar's translator localise the
 * form. A caller pushes saved settings in with setLabels, setChecks, setChecks2 and setarr, and
 * can read them back through the bool, string and naa properties. The field na holds the adapter
 * captions given to setarr; SetSelect re-applies them the first time the adapter tab is shown, and
 * the OK button copies the current selection back into it.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Management;
using System.Net;
using DesktopSidebar;

namespace IPPanel
{
	/// <summary>
	/// Every public bool or string property is a thin view over one control, so the dialog keeps no
	/// setting apart from na; values live in the controls until the form is disposed.
	/// </summary>
	public class CPropertiesDlg : Form
	{
		/// <summary>
		/// Kept so Resett can reach the translator after construction.
		/// </summary>
		ISidebar m_sidebar;
		/// <summary>
		/// Captions of the adapters to preselect, set only by setarr; stays null if setarr is never
		/// called.
		/// </summary>
		string[] na;
		private System.Windows.Forms.Label lcp;
		private System.Windows.Forms.Label lcp2;
		private System.Windows.Forms.Label lcp4;
		private System.Windows.Forms.Label lac;
		private System.Windows.Forms.Label lcp3;
		private System.Windows.Forms.Label lip;
		private System.Windows.Forms.Label leip;
		private System.Windows.Forms.Label lphip;
		private System.Windows.Forms.Label lcap;
		private System.Windows.Forms.Label lnaip;
		private System.Windows.Forms.Label lhostname;
		private System.Windows.Forms.Label ldsn;
		private System.Windows.Forms.Label lsn;
		private System.Windows.Forms.Label lds;
		private System.Windows.Forms.Label ldom;
		private System.Windows.Forms.Label ldg;
		private System.Windows.Forms.Label c;
		private System.Windows.Forms.LinkLabel ll1;
		private System.Windows.Forms.TabControl tabcontrol1;
		private System.Windows.Forms.TabPage tp1;
		private System.Windows.Forms.TabPage tp2;
		private System.Windows.Forms.TabPage tp3;
		private System.Windows.Forms.TabPage tp4;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.PictureBox pictureBox2;
		private System.Windows.Forms.PictureBox pictureBox3;
		private System.Windows.Forms.PictureBox pictureBox4;
		private System.Windows.Forms.CheckBox chde;
		private System.Windows.Forms.CheckBox chg;
		private System.Windows.Forms.CheckBox chg2;
		private System.Windows.Forms.CheckBox nade;
		private System.Windows.Forms.CheckBox chip;
		private System.Windows.Forms.CheckBox cheip;
		private System.Windows.Forms.CheckBox chphip;
		private System.Windows.Forms.CheckBox chcap;
		private System.Windows.Forms.CheckBox chnaip;
		private System.Windows.Forms.CheckBox chhn;
		private System.Windows.Forms.CheckBox chdsn;
		private System.Windows.Forms.CheckBox chsn;
		private System.Windows.Forms.CheckBox chds;
		private System.Windows.Forms.CheckBox chdom;
		private System.Windows.Forms.CheckBox chdg;
		private System.Windows.Forms.CheckBox cvip;
		private System.Windows.Forms.CheckBox cveip;
		private System.Windows.Forms.CheckBox cvphip;
		private System.Windows.Forms.CheckBox cvcap;
		private System.Windows.Forms.CheckBox cvnaip;
		private System.Windows.Forms.CheckBox cvhn;
		private System.Windows.Forms.CheckBox cvdsn;
		private System.Windows.Forms.CheckBox cvsn;
		private System.Windows.Forms.CheckBox cvds;
		private System.Windows.Forms.CheckBox cvdom;
		private System.Windows.Forms.CheckBox cvdg;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnRes;
		private System.Windows.Forms.Button btnCa;
		private System.Windows.Forms.Button btnCn;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox txtip;
		private System.Windows.Forms.TextBox txteip;
		private System.Windows.Forms.TextBox txtphip;
		private System.Windows.Forms.TextBox txtcap;
		private System.Windows.Forms.TextBox txtnaip;
		private System.Windows.Forms.TextBox txthostname;
		private System.Windows.Forms.TextBox txtdsn;
		private System.Windows.Forms.TextBox txtsn;
		private System.Windows.Forms.TextBox txtds;
		private System.Windows.Forms.TextBox txtdom;
		private System.Windows.Forms.TextBox txtdg;
		private System.Windows.Forms.TextBox txb;
		private System.Windows.Forms.TextBox txb2;
		private System.Windows.Forms.ListBox lb1;
		string strHostName = System.Net.Dns.GetHostName();
		/// <summary>
		/// Set once the adapter tab has been shown, so SetSelect re-applies na only on the first
		/// visit and later user changes are not overwritten.
		/// </summary>
		bool init = false;
		private System.ComponentModel.Container components = null;

		public CPropertiesDlg(ISidebar sidebar)
		{
			m_sidebar = sidebar;
			InitializeComponent();
			// Runs after InitializeComponent because the translator can only work on controls that
			// already exist; "IPPanel.Properties" is the key it looks up.
			sidebar.GetTranslator().TranslateDialog2(new DialogTranslator(this),"IPPanel.Properties");
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only managed components are released on the disposing path; the base call runs in
			// both cases.
			if( disposing )
			{
				if (components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// On the Appearance tab each field takes one row 30 pixels below the previous, with
		/// checkboxes starting at y 54, text boxes at y 58 and labels at y 60; the show/hide
		/// checkbox sits at x 255 and the vertical-view one at x 345, under the lcp2 header.
		/// Initializef is called last so lb1 exists before it is filled.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(CPropertiesDlg));
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("Icon2")));

			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.pictureBox3 = new System.Windows.Forms.PictureBox();
			this.pictureBox4 = new System.Windows.Forms.PictureBox();
			this.tabcontrol1 = new System.Windows.Forms.TabControl();
			this.tp1 = new System.Windows.Forms.TabPage();
			this.tp1.Text = "Appearance";
			this.tp2 = new System.Windows.Forms.TabPage();
			this.tp2.Text = "Help";
			this.tp3 = new System.Windows.Forms.TabPage();
			this.tp3.Text = "About";
			this.tp4 = new System.Windows.Forms.TabPage();
			this.tp4.Text = "Network Adapters";
			this.chde = new System.Windows.Forms.CheckBox();
			this.chg2 = new System.Windows.Forms.CheckBox();
			this.chg = new System.Windows.Forms.CheckBox();
			this.nade = new System.Windows.Forms.CheckBox();
			this.chip = new System.Windows.Forms.CheckBox();
			this.cheip = new System.Windows.Forms.CheckBox();
			this.chphip = new System.Windows.Forms.CheckBox();
			this.chcap = new System.Windows.Forms.CheckBox();
			this.chnaip = new System.Windows.Forms.CheckBox();
			this.chhn = new System.Windows.Forms.CheckBox();
			this.chdsn = new System.Windows.Forms.CheckBox();
			this.chsn = new System.Windows.Forms.CheckBox();
			this.chds = new System.Windows.Forms.CheckBox();
			this.chdom = new System.Windows.Forms.CheckBox();
			this.chdg = new System.Windows.Forms.CheckBox();
			this.cvip = new System.Windows.Forms.CheckBox();
			this.ll1 = new System.Windows.Forms.LinkLabel();
			this.cveip = new System.Windows.Forms.CheckBox();
			this.cvphip = new System.Windows.Forms.CheckBox();
			this.cvcap = new System.Windows.Forms.CheckBox();
			this.cvnaip = new System.Windows.Forms.CheckBox();
			this.cvhn = new System.Windows.Forms.CheckBox();
			this.cvdsn = new System.Windows.Forms.CheckBox();
			this.cvsn = new System.Windows.Forms.CheckBox();
			this.cvds = new System.Windows.Forms.CheckBox();
			this.cvdom = new System.Windows.Forms.CheckBox();
			this.cvdg = new System.Windows.Forms.CheckBox();
			this.txb = new System.Windows.Forms.TextBox();
			this.txb2 = new System.Windows.Forms.TextBox();
			this.txtip = new System.Windows.Forms.TextBox();
			this.txteip = new System.Windows.Forms.TextBox();
			this.txtphip = new System.Windows.Forms.TextBox();
			this.txtcap = new System.Windows.Forms.TextBox();
			this.txtnaip = new System.Windows.Forms.TextBox();
			this.txthostname = new System.Windows.Forms.TextBox();
			this.txtdsn = new System.Windows.Forms.TextBox();
			this.txtsn = new System.Windows.Forms.TextBox();
			this.txtds = new System.Windows.Forms.TextBox();
			this.txtdom = new System.Windows.Forms.TextBox();
			this.txtdg = new System.Windows.Forms.TextBox();
			this.lb1 = new System.Windows.Forms.ListBox();
			this.btnRes = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnOK.Click += new System.EventHandler(this.SetSelect2);
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnCa = new System.Windows.Forms.Button();
			this.btnCn = new System.Windows.Forms.Button();

			this.tabcontrol1.Location = new System.Drawing.Point(8, 16);
			this.tabcontrol1.Name = "tabcontrol1";
			this.tabcontrol1.SelectedIndex = 0;
			this.tabcontrol1.Size = new System.Drawing.Size(422, 508);
			this.tabcontrol1.TabIndex = 0;

			this.tp1.Location = new System.Drawing.Point(10, 20);
			this.tp1.Name = "tp1";
			this.tp1.Size = new System.Drawing.Size(422, 470);

			this.tp2.Location = new System.Drawing.Point(10, 20);
			this.tp2.Name = "tp2";
			this.tp2.Size = new System.Drawing.Size(422, 470);
			
			this.tp3.Location = new System.Drawing.Point(10, 20);
			this.tp3.Name = "tp3";
			this.tp3.Size = new System.Drawing.Size(422, 470);
			this.tp3.TabIndex = 0;
			
			this.tp4.Location = new System.Drawing.Point(10, 20);
			this.tp4.Name = "tp3";
			this.tp4.Size = new System.Drawing.Size(422, 470);
			this.tp4.TabIndex = 0;

			this.chip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chip.Location = new System.Drawing.Point(255, 54);
			this.chip.Name = "chip";
			this.chip.Size = new System.Drawing.Size(21, 21);

			this.cheip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cheip.Location = new System.Drawing.Point(255, 84);
			this.cheip.Name = "cheip";
			this.cheip.Size = new System.Drawing.Size(21, 21);

			this.chcap.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chcap.Location = new System.Drawing.Point(255, 114);
			this.chcap.Name = "chcap";
			this.chcap.Size = new System.Drawing.Size(21, 21);
			
			this.chnaip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chnaip.Location = new System.Drawing.Point(255, 144);
			this.chnaip.Name = "chnaip";
			this.chnaip.Size = new System.Drawing.Size(21, 21);
			
			this.chphip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chphip.Location = new System.Drawing.Point(255, 174);
			this.chphip.Name = "chphip";
			this.chphip.Size = new System.Drawing.Size(21, 21);
			
			this.chhn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chhn.Location = new System.Drawing.Point(255, 204);
			this.chhn.Name = "chhn";
			this.chhn.Size = new System.Drawing.Size(21, 21);
			
			this.chdsn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chdsn.Location = new System.Drawing.Point(255, 234);
			this.chdsn.Name = "chdsn";
			this.chdsn.Size = new System.Drawing.Size(21, 21);
			
			this.chsn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chsn.Location = new System.Drawing.Point(255, 264);
			this.chsn.Name = "chsn";
			this.chsn.Size = new System.Drawing.Size(21, 21);
			
			this.chds.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chds.Location = new System.Drawing.Point(255, 294);
			this.chds.Name = "chds";
			this.chds.Size = new System.Drawing.Size(21, 21);
			
			this.chdom.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chdom.Location = new System.Drawing.Point(255, 324);
			this.chdom.Name = "chdom";
			this.chdom.Size = new System.Drawing.Size(21, 21);
			
			this.chdg.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chdg.Location = new System.Drawing.Point(255, 354);
			this.chdg.Name = "chdg";
			this.chdg.Size = new System.Drawing.Size(21, 21);
			
			this.chg2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chg2.Location = new System.Drawing.Point(10, 414);
			this.chg2.Name = "chg2";
			this.chg2.Size = new System.Drawing.Size(391, 21);
			this.chg2.Text="Show a gap between the network adapters";
			
			this.chg.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chg.Location = new System.Drawing.Point(10, 384);
			this.chg.Name = "chg";
			this.chg.Size = new System.Drawing.Size(391, 21);
			this.chg.Text="Show a gap after internal/external IP addresses";
			
			this.chde.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.chde.Location = new System.Drawing.Point(10, 444);
			this.chde.Name = "chde";
			this.chde.Size = new System.Drawing.Size(391, 21);
			this.chde.Text="Show details window";
			
			this.nade.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.nade.Location = new System.Drawing.Point(55, 200);
			this.nade.Name = "nade";
			this.nade.Size = new System.Drawing.Size(300, 21);
			this.nade.Text="Show the network adapters inside the context menu";
			
			this.cvip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvip.Location = new System.Drawing.Point(345, 54);
			this.cvip.Name = "cvip";
			this.cvip.Size = new System.Drawing.Size(21, 21);

			this.cveip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cveip.Location = new System.Drawing.Point(345, 84);
			this.cveip.Name = "cveip";
			this.cveip.Size = new System.Drawing.Size(21, 21);

			this.cvcap.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvcap.Location = new System.Drawing.Point(345, 114);
			this.cvcap.Name = "cvcap";
			this.cvcap.Size = new System.Drawing.Size(21, 21);
			
			this.cvnaip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvnaip.Location = new System.Drawing.Point(345, 144);
			this.cvnaip.Name = "cvnaip";
			this.cvnaip.Size = new System.Drawing.Size(21, 21);
			
			this.cvphip.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvphip.Location = new System.Drawing.Point(345, 174);
			this.cvphip.Name = "cvphip";
			this.cvphip.Size = new System.Drawing.Size(21, 21);
			
			this.cvhn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvhn.Location = new System.Drawing.Point(345, 204);
			this.cvhn.Name = "cvhn";
			this.cvhn.Size = new System.Drawing.Size(21, 21);
			
			this.cvdsn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvdsn.Location = new System.Drawing.Point(345, 234);
			this.cvdsn.Name = "cvdsn";
			this.cvdsn.Size = new System.Drawing.Size(21, 21);
			
			this.cvsn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvsn.Location = new System.Drawing.Point(345, 264);
			this.cvsn.Name = "cvsn";
			this.cvsn.Size = new System.Drawing.Size(21, 21);
			
			this.cvds.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvds.Location = new System.Drawing.Point(345, 294);
			this.cvds.Name = "cvds";
			this.cvds.Size = new System.Drawing.Size(21, 21);
			
			this.cvdom.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvdom.Location = new System.Drawing.Point(345, 324);
			this.cvdom.Name = "cvdom";
			this.cvdom.Size = new System.Drawing.Size(21, 21);
			
			this.cvdg.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.cvdg.Location = new System.Drawing.Point(345, 354);
			this.cvdg.Name = "cvdg";
			this.cvdg.Size = new System.Drawing.Size(21, 21);

			this.lb1.Location = new System.Drawing.Point(55, 70);
			this.lb1.Size = new System.Drawing.Size(300, 100);
			this.lb1.MultiColumn=false;
			this.lb1.SelectionMode = System.Windows.Forms.SelectionMode.MultiSimple;

			this.txtip.Location = new System.Drawing.Point(105, 58);
			this.txtip.Multiline = true;
			this.txtip.Name = "txtip";
			this.txtip.Size = new System.Drawing.Size(100, 20);
			this.txtip.TabIndex = 0;
			this.txtip.Text = "";
			this.txtip.WordWrap = false;
			this.txtip.Multiline = false;

			this.txteip.Location = new System.Drawing.Point(105, 88);
			this.txteip.Multiline = true;
			this.txteip.Name = "txteip";
			this.txteip.Size = new System.Drawing.Size(100, 20);
			this.txteip.TabIndex = 0;
			this.txteip.Text = "";
			this.txteip.WordWrap = false;
			this.txteip.Multiline = false;
			
			this.txtcap.Location = new System.Drawing.Point(105, 118);
			this.txtcap.Name = "txtcap";
			this.txtcap.Size = new System.Drawing.Size(100, 20);
			this.txtcap.TabIndex = 0;
			this.txtcap.Text = "";
			this.txtcap.WordWrap = false;
			this.txtcap.Multiline = false;
			
			this.txtnaip.Location = new System.Drawing.Point(105, 148);
			this.txtnaip.Name = "txtnaip";
			this.txtnaip.Size = new System.Drawing.Size(100, 20);
			this.txtnaip.TabIndex = 0;
			this.txtnaip.Text = "";
			this.txtnaip.WordWrap = false;
			this.txtnaip.Multiline = false;
			
			this.txtphip.Location = new System.Drawing.Point(105, 178);
			this.txtphip.Name = "txtphip";
			this.txtphip.Size = new System.Drawing.Size(100, 20);
			this.txtphip.TabIndex = 0;
			this.txtphip.Text = "";
			this.txtphip.WordWrap = false;
			this.txtphip.Multiline = false;

			this.txthostname.Location = new System.Drawing.Point(105, 208);
			this.txthostname.Name = "txthostname";
			this.txthostname.Size = new System.Drawing.Size(100, 20);
			this.txthostname.TabIndex = 0;
			this.txthostname.Text = "";
			this.txthostname.WordWrap = false;
			this.txthostname.Multiline = false;

			this.txtdsn.Location = new System.Drawing.Point(105, 238);
			this.txtdsn.Name = "txtdsn";
			this.txtdsn.Size = new System.Drawing.Size(100, 20);
			this.txtdsn.TabIndex = 0;
			this.txtdsn.Text = "";
			this.txtdsn.WordWrap = false;
			this.txtdsn.Multiline = false;
			
			this.txtsn.Location = new System.Drawing.Point(105, 268);
			this.txtsn.Name = "txtsn";
			this.txtsn.Size = new System.Drawing.Size(100, 20);
			this.txtsn.TabIndex = 0;
			this.txtsn.Text = "";
			this.txtsn.WordWrap = false;
			this.txtsn.Multiline = false;
			
			this.txtds.Location = new System.Drawing.Point(105, 298);
			this.txtds.Name = "txtds";
			this.txtds.Size = new System.Drawing.Size(100, 20);
			this.txtds.TabIndex = 0;
			this.txtds.Text = "";
			this.txtds.WordWrap = false;
			this.txtds.Multiline = false;
			
			this.txtdom.Location = new System.Drawing.Point(105, 328);
			this.txtdom.Name = "txtdom";
			this.txtdom.Size = new System.Drawing.Size(100, 20);
			this.txtdom.TabIndex = 0;
			this.txtdom.Text = "";
			this.txtdom.WordWrap = false;
			this.txtdom.Multiline = false;
			
			this.txtdg.Location = new System.Drawing.Point(105, 358);
			this.txtdg.Name = "txtdg";
			this.txtdg.Size = new System.Drawing.Size(100, 20);
			this.txtdg.TabIndex = 0;
			this.txtdg.Text = "";
			this.txtdg.WordWrap = false;
			this.txtdg.Multiline = false;

			this.txb.Location = new System.Drawing.Point(10, 30);
			this.txb.Name="txb";
			this.txb.Size = new System.Drawing.Size(392, 368);
			this.txb.Text = "";
			this.txb.ReadOnly = true;
			this.txb.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txb.Multiline=true;
			
			this.txb2.Location = new System.Drawing.Point(10, 30);
			this.txb2.Name="txb2";
			this.txb2.Size = new System.Drawing.Size(392, 258);
			this.txb2.Text = "";
			this.txb2.ReadOnly = true;
			this.txb2.Multiline=true;
			this.txb2.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;

			this.pictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox1.Location = new System.Drawing.Point(355, 433);
			this.pictureBox1.Name = "pictureBox1";
			this.pictureBox1.Size = new System.Drawing.Size(57, 50);

			this.pictureBox2.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox2.Location = new System.Drawing.Point(355, 433);
			this.pictureBox2.Name = "pictureBox2";
			this.pictureBox2.Size = new System.Drawing.Size(57, 50);
			
			this.pictureBox3.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox3.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox3.Location = new System.Drawing.Point(147, 330);
			this.pictureBox3.Name = "pictureBox3";
			this.pictureBox3.Size = new System.Drawing.Size(137, 100);
			
			this.pictureBox4.Image = ((System.Drawing.Image)(resources.GetObject("pictureBox1.Image")));
			this.pictureBox4.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pictureBox4.Location = new System.Drawing.Point(355, 433);
			this.pictureBox4.Name = "pictureBox4";
			this.pictureBox4.Size = new System.Drawing.Size(57, 50);



			this.lcp = new System.Windows.Forms.Label();
			this.lcp.Location = new System.Drawing.Point(10, 10);
			this.lcp.Name = "lcp";
			this.lcp.Text="                               Description Labels";
			this.lcp.Font = new Font("Tahoma", (float)(10), System.Drawing.FontStyle.Bold);
			this.lcp.Size = new System.Drawing.Size(300, 20);  

			this.lcp4 = new System.Windows.Forms.Label();
			this.lcp4.Location = new System.Drawing.Point(10, 10);
			this.lcp4.Name = "lcp4";
			this.lcp4.Text="                     Network Adapters Configuration";
			this.lcp4.Font = new Font("Tahoma", (float)(10), System.Drawing.FontStyle.Bold);
			this.lcp4.Size = new System.Drawing.Size(330, 20);
			
			this.ll1 = new System.Windows.Forms.LinkLabel();
			this.ll1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.ll1_LinkClicked);
			this.ll1.Location=new System.Drawing.Point(80,310);
			this.ll1.Name = "ll1";
			this.ll1.Text = "I'll be glad to get feedback from you.Click here!!!";
			this.ll1.Size = new System.Drawing.Size(300, 40);
			this.ll1.Links.Add(0,90 ,"http://www.desktopsidebar.com/forums/index.php?showtopic=1347&st=0");

			this.lcp2 = new System.Windows.Forms.Label();
			this.lcp2.Location = new System.Drawing.Point(10, 30);
			this.lcp2.Name = "lcp2";            
			this.lcp2.Text="   Set the description labels' names:      Show/Hide:    Vertical View:";
			this.lcp2.Font = new Font("Tahoma", (float)(8), System.Drawing.FontStyle.Bold);
			this.lcp2.Size = new System.Drawing.Size(380, 20);
			
			this.lac = new System.Windows.Forms.Label();
			this.lac.Location = new System.Drawing.Point(10, 10);
			this.lac.Name = "lac";
			this.lac.Text="                    IP Address v.3 for Desktop Sidebar";
			this.lac.Font = new Font("Tahoma", (float)(10), System.Drawing.FontStyle.Bold);
			this.lac.Size = new System.Drawing.Size(380, 20);

			this.lcp3 = new System.Windows.Forms.Label();
			this.lcp3.Location = new System.Drawing.Point(10, 10);        
			this.lcp3.Name = "lcp3";
			this.lcp3.Text="                            IP Address v.3-Help";
			this.lcp3.Font = new Font("Tahoma", (float)(10), System.Drawing.FontStyle.Bold);
			this.lcp3.Size = new System.Drawing.Size(300, 20);  
			
			this.c = new System.Windows.Forms.Label();
			this.c.Location = new System.Drawing.Point(70, 40);
			this.c.Name = "c";
			this.c.Text="Select the netwotk adapter/s that you want to be used:";
			this.c.Size = new System.Drawing.Size(400, 30);  
			
			this.lip = new System.Windows.Forms.Label();
			this.lip.Location = new System.Drawing.Point(10, 60);
			this.lip.Name = "lip";
			this.lip.Text="Inernal IP:";
			this.lip.Size = new System.Drawing.Size(300, 20);  

			this.leip = new System.Windows.Forms.Label();
			this.leip.Location = new System.Drawing.Point(10, 90);
			this.leip.Name = "leip";
			this.leip.Text="External IP:";
			this.leip.Size = new System.Drawing.Size(300, 20);
			
			this.lcap = new System.Windows.Forms.Label();
			this.lcap.Location = new System.Drawing.Point(10, 120);
			this.lcap.Name = "lcap";
			this.lcap.Text="Caption:";
			this.lcap.Size = new System.Drawing.Size(300, 20);
			
			this.lnaip = new System.Windows.Forms.Label();
			this.lnaip.Location = new System.Drawing.Point(10, 150);
			this.lnaip.Name = "lnaip";
			this.lnaip.Text="NA IP Address:";
			this.lnaip.Size = new System.Drawing.Size(300, 20);
			
			this.lphip = new System.Windows.Forms.Label();
			this.lphip.Location = new System.Drawing.Point(10, 180);
			this.lphip.Name = "lphip";
			this.lphip.Text="Physical Address:";
			this.lphip.Size = new System.Drawing.Size(300, 20);

			this.lhostname = new System.Windows.Forms.Label();
			this.lhostname.Location = new System.Drawing.Point(10, 210);
			this.lhostname.Name = "lhostname";
			this.lhostname.Text="Host Name:";
			this.lhostname.Size = new System.Drawing.Size(300, 20);

			this.ldsn = new System.Windows.Forms.Label();
			this.ldsn.Location = new System.Drawing.Point(10, 240);
			this.ldsn.Name = "ldsn";
			this.ldsn.Text="Description:";
			this.ldsn.Size = new System.Drawing.Size(300, 20);
			
			this.lsn = new System.Windows.Forms.Label();
			this.lsn.Location = new System.Drawing.Point(10, 270);
			this.lsn.Name = "lsn";
			this.lsn.Text="Subnet:";
			this.lsn.Size = new System.Drawing.Size(300, 20);
			
			this.lds = new System.Windows.Forms.Label();
			this.lds.Location = new System.Drawing.Point(10, 300);
			this.lds.Name = "lds";
			this.lds.Text="DNS Servers:";
			this.lds.Size = new System.Drawing.Size(300, 20);
			
			this.ldom = new System.Windows.Forms.Label();
			this.ldom.Location = new System.Drawing.Point(10, 330);
			this.ldom.Name = "ldom";
			this.ldom.Text="DNS Domain:";
			this.ldom.Size = new System.Drawing.Size(300, 20);
			
			this.ldg = new System.Windows.Forms.Label();
			this.ldg.Location = new System.Drawing.Point(10, 360);
			this.ldg.Name = "ldg";
			this.ldg.Text="Default Gateway:";
			this.ldg.Size = new System.Drawing.Size(300, 20);
			
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnOK.Location = new System.Drawing.Point(352, 540);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 1;
			this.btnOK.Text = "OK";
			
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCancel.Location = new System.Drawing.Point(265, 540);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 2;
			this.btnCancel.Text = "Cancel";
			
			this.btnRes.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnRes.Location = new System.Drawing.Point(10, 540);
			this.btnRes.Name = "btnRes";
			this.btnRes.TabIndex = 2;
			this.btnRes.Text = "Reset";
			this.btnRes.Click  += new System.EventHandler(this.Resett);

			this.btnCa.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCa.Location = new System.Drawing.Point(110, 170);
			this.btnCa.Name = "btnCa";
			this.btnCa.TabIndex = 2;
			this.btnCa.Text = "Select All";
			this.btnCa.Click  += new System.EventHandler(this.CAl);

			this.btnCn.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.btnCn.Location = new System.Drawing.Point(200, 170);
			this.btnCn.Name = "btnCn";
			this.btnCn.TabIndex = 2;
			this.btnCn.Text = "Select None";
			this.btnCn.Click  += new System.EventHandler(this.CNl);
			
			this.tabcontrol1.SelectedIndexChanged  += new System.EventHandler(this.SetSelect);
			
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(438, 566);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnRes);

			this.tabcontrol1.Controls.Add(this.tp1);
			this.tabcontrol1.Controls.Add(this.tp4);
			this.tabcontrol1.Controls.Add(this.tp2);
			this.tabcontrol1.Controls.Add(this.tp3);
			
			this.tp1.Controls.Add(this.pictureBox1);
			this.tp2.Controls.Add(this.pictureBox2);
			this.tp3.Controls.Add(this.pictureBox3);
			this.tp4.Controls.Add(this.pictureBox4);
			
			this.tp1.Controls.Add(this.chde);
			this.tp1.Controls.Add(this.chg2);
			this.tp1.Controls.Add(this.chg);
			
			this.tp1.Controls.Add(this.chip);
			this.tp1.Controls.Add(this.cheip);
			this.tp1.Controls.Add(this.chphip);
			this.tp1.Controls.Add(this.chcap);
			this.tp1.Controls.Add(this.chnaip);
			this.tp1.Controls.Add(this.chhn);
			this.tp1.Controls.Add(this.chdsn);
			this.tp1.Controls.Add(this.chsn);
			this.tp1.Controls.Add(this.chds);
			this.tp1.Controls.Add(this.chdom);
			this.tp1.Controls.Add(this.chdg);
			this.tp1.Controls.Add(this.cvip);
			this.tp1.Controls.Add(this.cveip);
			this.tp1.Controls.Add(this.cvphip);
			this.tp1.Controls.Add(this.cvcap);
			this.tp1.Controls.Add(this.cvnaip);
			this.tp1.Controls.Add(this.cvhn);
			this.tp1.Controls.Add(this.cvdsn);
			this.tp1.Controls.Add(this.cvsn);
			this.tp1.Controls.Add(this.cvds);
			this.tp1.Controls.Add(this.cvdom);
			this.tp1.Controls.Add(this.cvdg);
			
			this.tp1.Controls.Add(this.txtip);
			this.tp1.Controls.Add(this.txteip);
			this.tp1.Controls.Add(this.txtphip);
			this.tp1.Controls.Add(this.txtcap);
			this.tp1.Controls.Add(this.txtnaip);
			this.tp1.Controls.Add(this.txthostname);
			this.tp1.Controls.Add(this.txtdsn);
			this.tp1.Controls.Add(this.txtsn);
			this.tp1.Controls.Add(this.txtds);
			this.tp1.Controls.Add(this.txtdom);
			this.tp1.Controls.Add(this.txtdg);

			this.tp1.Controls.Add(this.lcp);
			this.tp1.Controls.Add(this.lcp2);
			this.tp1.Controls.Add(this.lip);
			this.tp1.Controls.Add(this.leip);
			this.tp1.Controls.Add(this.lphip);
			this.tp1.Controls.Add(this.lcap);
			this.tp1.Controls.Add(this.lnaip);
			this.tp1.Controls.Add(this.lhostname);
			this.tp1.Controls.Add(this.ldsn);
			this.tp1.Controls.Add(this.lsn);
			this.tp1.Controls.Add(this.lds);
			this.tp1.Controls.Add(this.ldom);
			this.tp1.Controls.Add(this.ldg);
			
			this.tp2.Controls.Add(this.lcp3);
			this.tp2.Controls.Add(this.txb);

			this.tp3.Controls.Add(this.lac);
			this.tp3.Controls.Add(this.txb2);
			this.tp3.Controls.Add(this.ll1);

			this.tp4.Controls.Add(this.lcp4);
			this.tp4.Controls.Add(this.c);
			this.tp4.Controls.Add(this.lb1);
			this.tp4.Controls.Add(this.btnCa);
			this.tp4.Controls.Add(this.btnCn);
			this.tp4.Controls.Add(this.nade);
			
			this.Controls.Add(this.tabcontrol1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = true;
			this.Name = "CPropertiesDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "IP Address v.3 Properties";
			Initializef();
		}

		/// <summary>
		/// Fills lb1 with the Caption of each WMI adapter configuration, in the order WMI returns
		/// them; these captions are the strings setarr and SetSelect later match against.
		/// </summary>
		private void Initializef()
		{
			string searchText;
			searchText = "SELECT * FROM Win32_NetworkAdapterConfiguration";
 
			ManagementObjectSearcher mosearcher = new ManagementObjectSearcher (searchText);
            // BeginUpdate and EndUpdate bracket the adds so the list redraws once, not once per
            // adapter.
            lb1.BeginUpdate();
			if (mosearcher != null)
			{
				ManagementObjectCollection moCollection = mosearcher.Get ();
				if (moCollection != null)
				{
					foreach (ManagementObject mo in moCollection)
						lb1.Items.Add(mo["Caption"]);
				}
			}
  			lb1.EndUpdate();
		}

		/// <summary>
		/// Clears first so the list ends with every item selected exactly once; with zero adapters
		/// the loop does nothing.
		/// </summary>
		private void CAl(object sender, System.EventArgs e)
		{
			lb1.ClearSelected();
			for (int i=0;i<lb1.Items.Count;i++)
				lb1.SetSelected(i, true);
		}
		private void CNl(object sender, System.EventArgs e)
		{
			lb1.ClearSelected();
		}
		/// <summary>
		/// Attached to btnOK's Click, so it runs before the dialog closes with OK. It writes the
		/// selected captions into na in place; if na is null or has fewer slots than there are
		/// selections, the exception is caught and the copy stops where it failed.
		/// </summary>
		private void SetSelect2(object sender, System.EventArgs e)
		{
			try
			{
				for (int i=0;i<lb1.SelectedItems.Count;i++)
					na[i]=lb1.SelectedItems[i].ToString();
			}
			catch{}
		}
		/// <summary>
		/// Handles every tab change but does work only on the first switch to tp4. Example: with na
		/// = {"A","C"} and lb1 holding "A","B","C", items 0 and 2 become selected; a caption not in
		/// the list gives IndexOf -1 and is skipped.
		/// </summary>
		private void SetSelect(object sender, System.EventArgs e)
		{
			if ((!init)&& (tp4==tabcontrol1.SelectedTab))
			{
				init=true;
				try
				{	for (int i=0;i<na.Length;i++)
					{
						int index=lb1.Items.IndexOf(na[i]);
						if (index>=0)
							lb1.SetSelected(index, true);
					}
				}
				catch (Exception)
				{
				}
			}
		}
		private void ll1_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			// Marks the clicked link visited, then passes its LinkData string to Process.Start,
			// which hands it to the shell to open.
			ll1.Links[ll1.Links.IndexOf(e.Link)].Visited = true;
			System.Diagnostics.Process.Start( e.Link.LinkData.ToString() );
		}
		/// <summary>
		/// Builds a fresh array from the current selection on each read, so it reflects the list
		/// rather than na; an empty selection gives an empty array.
		/// </summary>
		public string[] naa
		{
			get
			{
				string[] captions=new string[lb1.SelectedItems.Count];
				for (int i=0;i<lb1.SelectedItems.Count;i++)
					captions[i]=lb1.SelectedItems[i].ToString();
				return captions;
			}
			set {  }
		}
		/// <summary>
		/// Stores the array as na and selects each caption found in lb1, skipping unknown ones; a
		/// null array throws inside the try and is swallowed, leaving na null. Items already
		/// selected stay selected, since nothing is cleared first.
		/// </summary>
		public void setarr(string[] naa)
		{
			na=naa;
			try
			{	
				for (int i=0;i<na.Length;i++)
				{
					int index=lb1.Items.IndexOf(na[i]);
					if (index>=0)
						lb1.SetSelected(index, true);
				}
			}
			catch (Exception)
			{
			}
		}
		/// <summary>
		/// Each bool property below maps to one checkbox's Checked state; names starting with c
		/// mirror the show/hide column and those starting with v the vertical-view column.
		/// </summary>
		public bool cde
		{
			get	{ return chde.Checked; }
			set	{ if (value) chde.Checked=true; else chde.Checked=false; 	}
		}
		public bool cg2
		{
			get	{ return chg2.Checked; }
			set	{ if (value) chg2.Checked=true; else chg2.Checked=false; 	}
		}
		public bool cg
		{
			get	{ return chg.Checked; }
			set	{ if (value) chg.Checked=true; else chg.Checked=false; 	}
		}
		public bool nadee
		{
			get	{ return nade.Checked; }
			set	{ if (value) nade.Checked=true; else nade.Checked=false; 	}
		}
		public bool cip
		{
			get { return chip.Checked; }
			set	{ if (value) chip.Checked=true; else chip.Checked=false;	}
		}
		public bool ceip
		{
			get	{ return cheip.Checked; }
			set	{ if (value) cheip.Checked=true; else cheip.Checked=false; 	}
		}
		public bool cphip
		{
			get	{ return chphip.Checked; }
			set	{ if (value) chphip.Checked=true; else chphip.Checked=false; 	}
		}
		public bool ccap
		{
			get	{ return chcap.Checked; }
			set	{ if (value) chcap.Checked=true; else chcap.Checked=false; 	}
		}
		public bool cnaip
		{
			get { return chnaip.Checked; }
			set	{ if (value) chnaip.Checked=true; else chnaip.Checked=false;	}
		}
		public bool chn
		{
			get	{ return chhn.Checked; }
			set	{ if (value) chhn.Checked=true; else chhn.Checked=false; 	}
		}
		public bool cdsn
		{
			get	{ return chdsn.Checked; }
			set	{ if (value) chdsn.Checked=true; else chdsn.Checked=false; 	}
		}
		public bool csn
		{
			get	{ return chsn.Checked; }
			set	{ if (value) chsn.Checked=true; else chsn.Checked=false; 	}
		}
		public bool cds
		{
			get	{ return chds.Checked; }
			set	{ if (value) chds.Checked=true; else chds.Checked=false; 	}
		}
		public bool cdom
		{
			get	{ return chdom.Checked; }
			set	{ if (value) chdom.Checked=true; else chdom.Checked=false; 	}
		}
		public bool cdg
		{
			get	{ return chdg.Checked; }
			set	{ if (value) chdg.Checked=true; else chdg.Checked=false; 	}
		}
		public bool vip
		{
			get { return cvip.Checked; }
			set	{ if (value) cvip.Checked=true; else cvip.Checked=false;	}
		}
		public bool veip
		{
			get	{ return cveip.Checked; }
			set	{ if (value) cveip.Checked=true; else cveip.Checked=false; 	}
		}
		public bool vphip
		{
			get	{ return cvphip.Checked; }
			set	{ if (value) cvphip.Checked=true; else cvphip.Checked=false; 	}
		}
		public bool vcap
		{
			get	{ return cvcap.Checked; }
			set	{ if (value) cvcap.Checked=true; else cvcap.Checked=false; 	}
		}
		public bool vnaip
		{
			get { return cvnaip.Checked; }
			set	{ if (value) cvnaip.Checked=true; else cvnaip.Checked=false;	}
		}
		public bool vhn
		{
			get	{ return cvhn.Checked; }
			set	{ if (value) cvhn.Checked=true; else cvhn.Checked=false; 	}
		}
		public bool vdsn
		{
			get	{ return cvdsn.Checked; }
			set	{ if (value) cvdsn.Checked=true; else cvdsn.Checked=false; 	}
		}
		public bool vsn
		{
			get	{ return cvsn.Checked; }
			set	{ if (value) cvsn.Checked=true; else cvsn.Checked=false; 	}
		}
		public bool vds
		{
			get	{ return cvds.Checked; }
			set	{ if (value) cvds.Checked=true; else cvds.Checked=false; 	}
		}
		public bool vdom
		{
			get	{ return cvdom.Checked; }
			set	{ if (value) cvdom.Checked=true; else cvdom.Checked=false; 	}
		}
		public bool vdg
		{
			get	{ return cvdg.Checked; }
			set	{ if (value) cvdg.Checked=true; else cvdg.Checked=false; 	}
		}
		/// <summary>
		/// Each string property below reads or writes the Text of one display-name text box on the
		/// Appearance tab.
		/// </summary>
		public string ipa
		{
			get { return txtip.Text; }
			set	{ txtip.Text=value;}
		}
		public string eip
		{
			get { return txteip.Text; }
			set	{ txteip.Text=value;}
		}
		public string phip
		{
			get { return txtphip.Text; }
			set	{ txtphip.Text=value;}
		}
		public string cap
		{
			get { return txtcap.Text; }
			set	{ txtcap.Text=value;}
		}
		public string naip
		{
			get { return txtnaip.Text; }
			set	{ txtnaip.Text=value;}
		}
		public string hn
		{
			get { return txthostname.Text; }
			set	{ txthostname.Text=value;}
		}
		public string dsn
		{
			get { return txtdsn.Text; }
			set	{ txtdsn.Text=value;}
		}
		public string sn
		{
			get { return txtsn.Text; }
			set	{ txtsn.Text=value;}
		}
		public string ds
		{
			get { return txtds.Text; }
			set	{ txtds.Text=value;}
		}
		public string dom
		{
			get { return txtdom.Text; }
			set	{ txtdom.Text=value;}
		}
		public string dg
		{
			get { return txtdg.Text; }
			set	{ txtdg.Text=value;}
		}

		/// <summary>
		/// Restores defaults only after the user confirms a box whose caption and question come
		/// from the translator keys "rc" and "rq"; Cancel leaves every control unchanged.
		/// </summary>
		public void Resett(object sender, System.EventArgs e)
		{
			// This local shares its name with the cap property, so inside this method cap refers
			// to the local string, not the property.
			string cap=m_sidebar.GetTranslator().Msg("rc");
			string q=m_sidebar.GetTranslator().Msg("rq");
			if (MessageBox.Show(q, cap, MessageBoxButtons.OKCancel, MessageBoxIcon.Information)==DialogResult.OK)
			{
				ipa=m_sidebar.GetTranslator().TranslateCommand("ipa");
				eip=m_sidebar.GetTranslator().TranslateCommand("eip");
				phip=m_sidebar.GetTranslator().TranslateCommand("phip");
				// Assigns the local cap, not the property; txtcap receives this value through the
				// later txtcap.Text assignment.
				cap=m_sidebar.GetTranslator().TranslateCommand("cap");
				naip=m_sidebar.GetTranslator().TranslateCommand("naip");
				hn=m_sidebar.GetTranslator().TranslateCommand("hn");
				dsn=m_sidebar.GetTranslator().TranslateCommand("dsn");
				sn=m_sidebar.GetTranslator().TranslateCommand("sn");
				ds=m_sidebar.GetTranslator().TranslateCommand("ds");
				dom=m_sidebar.GetTranslator().TranslateCommand("dom");
				dg=m_sidebar.GetTranslator().TranslateCommand("dg");
				
				// Defaults: every show/hide and vertical-view box is checked, the gap and details
				// options are on, and only the context-menu adapter option (nade) is off.
				cde=true;
				cg2=true;
				cg=true;
				nadee=false;
				cip=true;
				ceip=true;
				cphip=true;
				ccap=true;
				cnaip=true;
				chn=true;
				cdsn=true;
				csn=true;
				cds=true;
				cdom=true;
				cdg=true;
				vip=true;
				veip=true;
				vphip=true;
				vcap=true;
				vnaip=true;
				vhn=true;
				vdsn=true;
				vsn=true;
				vds=true;
				vdom=true;
				vdg=true;
				
				// Writes the property values back into the controls they already read from, so the
				// text boxes end with the same text.
				txtip.Text=ipa;
				txteip.Text=eip;
				txtphip.Text=phip;
				txtcap.Text=cap;
				txtnaip.Text=naip;
				txthostname.Text=hn;
				txtdsn.Text=dsn;
				txtsn.Text=sn;
				txtds.Text=ds;
				txtdom.Text=dom;
				txtdg.Text=dg;
				
				cvip.Checked=vip;
				cveip.Checked=veip;
				cvphip.Checked=veip;
				cvcap.Checked=vcap;
				cvnaip.Checked=vnaip;
				cvhn.Checked=vhn;
				cvdsn.Checked=vdsn;
				cvsn.Checked=vsn;
				cvds.Checked=vds;
				cvdom.Checked=vdom;
				cvdg.Checked=vdg;
				
				chg2.Checked=cg2;
				chg.Checked=cg;
				nade.Checked=nadee;
				chip.Checked=cip;
				cheip.Checked=ceip;
				chcap.Checked=ccap;
				chhn.Checked=chn;
				chdsn.Checked=cdsn;
				chsn.Checked=csn;
				chds.Checked=cds;
				chdom.Checked=cdom;
				chdg.Checked=cdg;
			}
		}
		/// <summary>
		/// Parameters run in Appearance-tab row order except phip, which comes third here while its
		/// row sits fifth; callers must pass values in this parameter order.
		/// </summary>
		public void setLabels(string ipa,string eip,string phip,string cap,string naip,string hn, string dsn, string sn, string ds, string dom, string dg)
		{
			txtip.Text=ipa;
			txteip.Text=eip;
			txtphip.Text=phip;
			txtcap.Text=cap;
			txtnaip.Text=naip;
			txthostname.Text=hn;
			txtdsn.Text=dsn;
			txtsn.Text=sn;
			txtds.Text=ds;
			txtdom.Text=dom;
			txtdg.Text=dg;
		}
		/// <summary>
		/// Sets only the vertical-view column; the show/hide boxes are set by setChecks.
		/// </summary>
		public void setChecks2(bool vip, bool veip, bool vphip, bool vcap, bool vnaip, bool vhn, bool vdsn, bool vsn, bool vds, bool vdom, bool vdg)
		{
			cvip.Checked=vip;
			cveip.Checked=veip;
			cvphip.Checked=vphip;
			cvcap.Checked=vcap;
			cvnaip.Checked=vnaip;
			cvhn.Checked=vhn;
			cvdsn.Checked=vdsn;
			cvsn.Checked=vsn;
			cvds.Checked=vds;
			cvdom.Checked=vdom;
			cvdg.Checked=vdg;
		}
		/// <summary>
		/// Takes the eleven show/hide flags first, then nadee, cg, cg2 and cde last, so a caller
		/// must match this order exactly; assignment order inside does not matter because each line
		/// sets a separate checkbox.
		/// </summary>
		public void setChecks(bool cip, bool ceip, bool cphip, bool ccap, bool cnaip, bool chn, bool cdsn, bool csn, bool cds, bool cdom, bool cdg, bool nadee, bool cg, bool cg2, bool cde)
		{
			chde.Checked=cde;
			chg2.Checked=cg2;
			chg.Checked=cg;
			chip.Checked=cip;
			cheip.Checked=ceip;
			chphip.Checked=cphip;
			chcap.Checked=ccap;
			chnaip.Checked=cnaip;
			chhn.Checked=chn;
			chdsn.Checked=cdsn;
			chsn.Checked=csn;
			chds.Checked=cds;
			chdom.Checked=cdom;
			chdg.Checked=cdg;
			nade.Checked=nadee;
		}
	}
}
