/*
 * A modal properties dialog whose public controls the caller reads after it closes, with OK or
 * Cancel setting the DialogResult. Handlers keep enable states consistent: Min/Max limits disable
 * the offset and multiplier sections, each of those sections enables its radio pair only when its
 * box is checked, and a Custom radio enables its text box. The handlers call one another with null
 * arguments, so none may read sender or e.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WirelessPanel
{
	public class PropertiesDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label exp1;
		private System.Windows.Forms.GroupBox group1;
		private System.Windows.Forms.GroupBox group2;
		private System.Windows.Forms.Label labeltitle;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;
		
		// Variables
		public System.Windows.Forms.CheckBox uselims;
		/// <summary>
		/// These public controls double as the dialog's settings, and the caller reads Checked or
		/// Text from them directly.
		/// </summary>
		public System.Windows.Forms.CheckBox usecaps;
		public System.Windows.Forms.Label labelmin;
		public System.Windows.Forms.TextBox min;
		public System.Windows.Forms.Label labelmax;
		public System.Windows.Forms.TextBox max;
		public System.Windows.Forms.CheckBox usemult;
		public System.Windows.Forms.RadioButton multdefault;
		public System.Windows.Forms.RadioButton multcustom;
		public System.Windows.Forms.TextBox custommultiplier;
		public System.Windows.Forms.CheckBox useoffset;
		public System.Windows.Forms.RadioButton offdefault;
		public System.Windows.Forms.RadioButton offcustom;
		public System.Windows.Forms.TextBox customoffset;
		public System.Windows.Forms.TextBox title;
		public System.Windows.Forms.CheckBox showdetails;
		
		public PropertiesDlg(DesktopSidebar.ISidebar sidebar) : base()
		{
			// Each Checked value is set before its handler is subscribed, so building the form
			// runs none of the handlers.
			InitializeComponent();
		}
		
		private void InitializeComponent()
		{
			this.exp1 = new System.Windows.Forms.Label();
			this.uselims = new System.Windows.Forms.CheckBox();
			this.labelmin = new System.Windows.Forms.Label();
			this.min = new System.Windows.Forms.TextBox();
			this.labelmax = new System.Windows.Forms.Label();
			this.max = new System.Windows.Forms.TextBox();
			this.usemult = new System.Windows.Forms.CheckBox();
			this.usecaps = new System.Windows.Forms.CheckBox();
			this.group1 = new System.Windows.Forms.GroupBox();
			this.multdefault = new System.Windows.Forms.RadioButton();
			this.multcustom = new System.Windows.Forms.RadioButton();
			this.custommultiplier = new System.Windows.Forms.TextBox();
			this.useoffset = new System.Windows.Forms.CheckBox();
			this.group2 = new System.Windows.Forms.GroupBox();
			this.offdefault = new System.Windows.Forms.RadioButton();
			this.offcustom = new System.Windows.Forms.RadioButton();
			this.customoffset = new System.Windows.Forms.TextBox();
			this.labeltitle = new System.Windows.Forms.Label();
			this.title = new System.Windows.Forms.TextBox();
			this.showdetails = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.group1.SuspendLayout();
			this.group2.SuspendLayout();
			this.SuspendLayout();
			//
			// multdefault
			//
			this.multdefault.Checked = true;
			this.multdefault.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.multdefault.Location = new System.Drawing.Point(8, 24);
			this.multdefault.Name = "multdefault";
			this.multdefault.Size = new System.Drawing.Size(88, 24);
			this.multdefault.TabIndex = 8;
			this.multdefault.TabStop = true;
			this.multdefault.Text = "Default (2)";
			// 
			// uselims
			//
			this.uselims.Checked = true;
			this.uselims.CheckState = System.Windows.Forms.CheckState.Checked;
			this.uselims.CheckedChanged += new System.EventHandler(this.limit_enable);
			this.uselims.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.uselims.Location = new System.Drawing.Point(8, 40);
			this.uselims.Name = "uselims";
			this.uselims.Size = new System.Drawing.Size(160, 16);
			this.uselims.TabIndex = 1;
			this.uselims.Text = "Use Min/Max Limits";
			//
			// usecaps
			//
			this.usecaps.Checked = true;
			this.usecaps.CheckState = System.Windows.Forms.CheckState.Checked;
			this.usecaps.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.usecaps.Location = new System.Drawing.Point(8, 286);
			this.usecaps.Name = "usecaps";
			this.usecaps.Size = new System.Drawing.Size(160, 16);
			this.usecaps.TabIndex = 21;
			this.usecaps.Text = "Use Percent Caps";
			//
			// offcustom
			//
			this.offcustom.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.offcustom.Location = new System.Drawing.Point(128, 24);
			this.offcustom.Name = "offcustom";
			this.offcustom.Size = new System.Drawing.Size(72, 24);
			this.offcustom.TabIndex = 14;
			this.offcustom.TabStop = true;
			this.offcustom.Text = "Custom:";
			this.offcustom.CheckedChanged += new System.EventHandler(this.customoffset_enable);
			//
			// max
			//
			this.max.Location = new System.Drawing.Point(136, 64);
			this.max.MaxLength = 100;
			this.max.Name = "max";
			this.max.Size = new System.Drawing.Size(32, 21);
			this.max.TabIndex = 5;
			this.max.Text = "";
			//
			// min
			//
			this.min.Location = new System.Drawing.Point(48, 64);
			this.min.MaxLength = 100;
			this.min.Name = "min";
			this.min.Size = new System.Drawing.Size(32, 21);
			this.min.TabIndex = 3;
			this.min.Text = "";
			//
			// custommultiplier
			//
			this.custommultiplier.Location = new System.Drawing.Point(208, 24);
			this.custommultiplier.MaxLength = 100;
			this.custommultiplier.Name = "custommultiplier";
			this.custommultiplier.Size = new System.Drawing.Size(32, 21);
			this.custommultiplier.TabIndex = 10;
			this.custommultiplier.Text = "";
			//
			// labeltitle
			//
			this.labeltitle.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labeltitle.Location = new System.Drawing.Point(8, 316);
			this.labeltitle.Name = "labeltitle";
			this.labeltitle.Size = new System.Drawing.Size(40, 16);
			this.labeltitle.TabIndex = 16;
			this.labeltitle.Text = "Title:";
			//
			// useoffset
			//
			this.useoffset.Checked = true;
			this.useoffset.CheckState = System.Windows.Forms.CheckState.Checked;
			this.useoffset.CheckedChanged += new System.EventHandler(this.offset_enable);
			this.useoffset.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.useoffset.Location = new System.Drawing.Point(8, 104);
			this.useoffset.Name = "useoffset";
			this.useoffset.Size = new System.Drawing.Size(160, 16);
			this.useoffset.TabIndex = 11;
			this.useoffset.Text = "Use Offset";
			//
			// labelmin
			//
			this.labelmin.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labelmin.Location = new System.Drawing.Point(8, 64);
			this.labelmin.Name = "labelmin";
			this.labelmin.Size = new System.Drawing.Size(40, 16);
			this.labelmin.TabIndex = 2;
			this.labelmin.Text = "Min:";
			//
			// group1
			//
			this.group1.Controls.Add(this.multcustom);
			this.group1.Controls.Add(this.multdefault);
			this.group1.Controls.Add(this.custommultiplier);
			this.group1.Location = new System.Drawing.Point(8, 224);
			this.group1.Name = "group1";
			this.group1.Size = new System.Drawing.Size(264, 56);
			this.group1.TabIndex = 7;
			this.group1.TabStop = false;
			this.group1.Text = "Multiplier Options";
			//
			// btnOK
			//
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(112, 356);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(88, 32);
			this.btnOK.TabIndex = 19;
			this.btnOK.Text = "OK";
			//
			// usemult
			//
			this.usemult.Checked = true;
			this.usemult.CheckState = System.Windows.Forms.CheckState.Checked;
			this.usemult.CheckedChanged += new System.EventHandler(this.mult_enable);
			this.usemult.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.usemult.Location = new System.Drawing.Point(8, 200);
			this.usemult.Name = "usemult";
			this.usemult.Size = new System.Drawing.Size(160, 16);
			this.usemult.TabIndex = 6;
			this.usemult.Text = "Use Multiplier";
			//
			// title
			//
			this.title.Location = new System.Drawing.Point(48, 316);
			this.title.MaxLength = 5;
			this.title.Name = "title";
			this.title.Size = new System.Drawing.Size(45, 21);
			this.title.TabIndex = 17;
			this.title.Text = "";
			//
			// customoffset
			//
			this.customoffset.Location = new System.Drawing.Point(208, 24);
			this.customoffset.MaxLength = 100;
			this.customoffset.Name = "customoffset";
			this.customoffset.Size = new System.Drawing.Size(32, 21);
			this.customoffset.TabIndex = 15;
			this.customoffset.Text = "";
			//
			// multcustom
			//
			this.multcustom.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.multcustom.Location = new System.Drawing.Point(128, 24);
			this.multcustom.Name = "multcustom";
			this.multcustom.Size = new System.Drawing.Size(72, 24);
			this.multcustom.TabIndex = 9;
			this.multcustom.TabStop = true;
			this.multcustom.Text = "Custom:";
			this.multcustom.CheckedChanged += new System.EventHandler(this.custommultiplier_enable);
			//
			// showdetails
			//
			this.showdetails.Checked = true;
			this.showdetails.CheckState = System.Windows.Forms.CheckState.Checked;
			this.showdetails.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.showdetails.Location = new System.Drawing.Point(104, 316);
			this.showdetails.Name = "showdetails";
			this.showdetails.Size = new System.Drawing.Size(160, 24);
			this.showdetails.TabIndex = 18;
			this.showdetails.Text = "Show Details Window";
			//
			// btnCancel
			//
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(208, 356);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(88, 32);
			this.btnCancel.TabIndex = 20;
			this.btnCancel.Text = "Cancel";
			//
			// labelmax
			//
			this.labelmax.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.labelmax.Location = new System.Drawing.Point(96, 64);
			this.labelmax.Name = "labelmax";
			this.labelmax.Size = new System.Drawing.Size(40, 16);
			this.labelmax.TabIndex = 4;
			this.labelmax.Text = "Max:";
			//
			// offdefault
			//
			this.offdefault.Checked = true;
			this.offdefault.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.offdefault.Location = new System.Drawing.Point(8, 24);
			this.offdefault.Name = "offdefault";
			this.offdefault.TabIndex = 13;
			this.offdefault.TabStop = true;
			this.offdefault.Text = "Default (100)";
			//
			// group2
			//
			this.group2.Controls.Add(this.offcustom);
			this.group2.Controls.Add(this.offdefault);
			this.group2.Controls.Add(this.customoffset);
			this.group2.Location = new System.Drawing.Point(8, 128);
			this.group2.Name = "group2";
			this.group2.Size = new System.Drawing.Size(264, 56);
			this.group2.TabIndex = 12;
			this.group2.TabStop = false;
			this.group2.Text = "Offset Options";
			//
			// exp1
			//
			this.exp1.Font = new System.Drawing.Font("Tahoma", 9.75f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.exp1.Location = new System.Drawing.Point(8, 8);
			this.exp1.Name = "exp1";
			this.exp1.Size = new System.Drawing.Size(304, 16);
			this.exp1.TabIndex = 0;
			this.exp1.Text = "Wireless Monitor - by Jordan Vale";
			this.exp1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			//
			// form
			//
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(312, 400);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.showdetails);
			this.Controls.Add(this.labeltitle);
			this.Controls.Add(this.title);
			this.Controls.Add(this.group2);
			this.Controls.Add(this.useoffset);
			this.Controls.Add(this.group1);
			this.Controls.Add(this.usemult);
			this.Controls.Add(this.max);
			this.Controls.Add(this.labelmax);
			this.Controls.Add(this.labelmin);
			this.Controls.Add(this.min);
			this.Controls.Add(this.uselims);
			this.Controls.Add(this.usecaps);
			this.Controls.Add(this.exp1);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "form";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Wireless Monitor Properties";
			this.TopMost = true;
			this.group1.ResumeLayout(false);
			this.group2.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		
		public void limit_enable(System.Object sender, System.EventArgs e)
		{
			if (uselims.Checked)
			{
				labelmin.Enabled = true;
				min.Enabled = true;
				labelmax.Enabled = true;
				max.Enabled = true;
				// While limits are on, the offset and multiplier sections are disabled whatever
				// their own check state.
				useoffset.Enabled = false;
				offdefault.Enabled = false;
				offcustom.Enabled = false;
				customoffset.Enabled = false;
				usemult.Enabled = false;
				multdefault.Enabled = false;
				multcustom.Enabled = false;
				custommultiplier.Enabled = false;
			}
			else
			{
				labelmin.Enabled = false;
				min.Enabled = false;
				labelmax.Enabled = false;
				max.Enabled = false;
				usemult.Enabled = true;
				useoffset.Enabled = true;
				// Re-applies each checked section. For example, Use Offset on with Custom selected
				// enables both offset radios and the offset text box, while an unchecked section
				// stays disabled from the limits branch.
				if (useoffset.Checked) offset_enable(null, null);
				if (usemult.Checked) mult_enable(null, null);
			}
		}
		
		public void offset_enable(System.Object sender, System.EventArgs e)
		{
			// Checks uselims too because this also runs when Use Offset itself is toggled, and it
			// must not enable the section while limits are on.
			if (useoffset.Checked && !uselims.Checked)
			{
				offdefault.Enabled = true;
				offcustom.Enabled = true;
				customoffset_enable(null, null);
			}
			else
			{
				offdefault.Enabled = false;
				offcustom.Enabled = false;
				customoffset.Enabled = false;
			}
		}
		
		public void mult_enable(System.Object sender, System.EventArgs e)
		{
			if (usemult.Checked && !uselims.Checked)
			{
				multdefault.Enabled = true;
				multcustom.Enabled = true;
				custommultiplier_enable(null, null);
			}
			else
			{
				multdefault.Enabled = false;
				multcustom.Enabled = false;
				custommultiplier.Enabled = false;
			}
		}
		
		public void custommultiplier_enable(System.Object sender, System.EventArgs e)
		{
			if (multcustom.Checked) custommultiplier.Enabled = true;
			else custommultiplier.Enabled = false;
		}
		
		public void customoffset_enable(System.Object sender, System.EventArgs e)
		{
			if (offcustom.Checked) customoffset.Enabled = true;
			else customoffset.Enabled = false;
		}
	}
}
