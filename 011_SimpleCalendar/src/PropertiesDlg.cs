/*
 * Modal settings form that Panel fills through three properties, shows, and reads back after OK.
 * The constructor builds the controls, then fills the first-day list with eight DayWithName
 * entries, starting with "System Default". OK and Cancel close the form through their DialogResult
 * values, and Enter and Escape map to them.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace SimpleCalendar
{
	public class PropertiesDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Label lblFirstDay;
		private System.Windows.Forms.ComboBox cboFirstDay;
		private System.Windows.Forms.CheckBox chkShowToday;
		private System.Windows.Forms.Button btnAbout;
		private System.Windows.Forms.CheckBox chkShowWeekNumbers;

		private System.ComponentModel.Container components = null;

		public PropertiesDlg()
		{
			InitializeComponent();

			// The combo box exists only after InitializeComponent. FromName("System Default")
			// reaches its default case and yields Day.Default.
			cboFirstDay.Items.AddRange(new object[] {
														DayWithName.FromName("System Default"),
														DayWithName.FromName("Sunday"),
														DayWithName.FromName("Monday"),
														DayWithName.FromName("Tuesday"),
														DayWithName.FromName("Wednesday"),
														DayWithName.FromName("Thursday"),
														DayWithName.FromName("Friday"),
														DayWithName.FromName("Saturday")});

		}

		protected override void Dispose(bool disposing)
		{
			if (disposing)
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnOK = new System.Windows.Forms.Button();
			this.lblFirstDay = new System.Windows.Forms.Label();
			this.cboFirstDay = new System.Windows.Forms.ComboBox();
			this.chkShowToday = new System.Windows.Forms.CheckBox();
			this.btnAbout = new System.Windows.Forms.Button();
			this.chkShowWeekNumbers = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnCancel.Location = new System.Drawing.Point(208, 240);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.TabIndex = 1;
			this.btnCancel.Text = "Cancel";

			// 
			// btnOK
			// 
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnOK.Location = new System.Drawing.Point(128, 240);
			this.btnOK.Name = "btnOK";
			this.btnOK.TabIndex = 0;
			this.btnOK.Text = "OK";

			// 
			// lblFirstDay
			// 
			this.lblFirstDay.Location = new System.Drawing.Point(8, 16);
			this.lblFirstDay.Name = "lblFirstDay";
			this.lblFirstDay.Size = new System.Drawing.Size(100, 24);
			this.lblFirstDay.TabIndex = 2;
			this.lblFirstDay.Text = "First day of week:";
			this.lblFirstDay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;

			// 
			// cboFirstDay
			// 
			this.cboFirstDay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboFirstDay.Location = new System.Drawing.Point(112, 16);
			this.cboFirstDay.Name = "cboFirstDay";
			this.cboFirstDay.Size = new System.Drawing.Size(121, 21);
			this.cboFirstDay.TabIndex = 3;

			// 
			// chkShowToday
			// 
			this.chkShowToday.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.chkShowToday.Location = new System.Drawing.Point(8, 48);
			this.chkShowToday.Name = "chkShowToday";
			this.chkShowToday.Size = new System.Drawing.Size(128, 24);
			this.chkShowToday.TabIndex = 4;
			this.chkShowToday.Text = "Show today caption.";

			// 
			// btnAbout
			// 
			this.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnAbout.Location = new System.Drawing.Point(8, 240);
			this.btnAbout.Name = "btnAbout";
			this.btnAbout.Size = new System.Drawing.Size(72, 24);
			this.btnAbout.TabIndex = 5;
			this.btnAbout.Text = "About...";
			this.btnAbout.Click += new System.EventHandler(this.btnAbout_Click);

			// 
			// chkShowWeekNumbers
			// 
			this.chkShowWeekNumbers.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.chkShowWeekNumbers.Location = new System.Drawing.Point(8, 72);
			this.chkShowWeekNumbers.Name = "chkShowWeekNumbers";
			this.chkShowWeekNumbers.Size = new System.Drawing.Size(128, 24);
			this.chkShowWeekNumbers.TabIndex = 6;
			this.chkShowWeekNumbers.Text = "Show week numbers.";

			// 
			// PropertiesDlg
			// 
			this.AcceptButton = this.btnOK;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(292, 266);
			this.Controls.Add(this.chkShowWeekNumbers);
			this.Controls.Add(this.btnAbout);
			this.Controls.Add(this.chkShowToday);
			this.Controls.Add(this.cboFirstDay);
			this.Controls.Add(this.lblFirstDay);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "PropertiesDlg";
			this.Text = "PropertiesDlg";
			this.ResumeLayout(false);

		}

		/// <summary>
		/// The setter selects the list item whose fields equal the value, using the struct's
		/// default value equality. The getter unboxes the selected item.
		/// </summary>
		public DayWithName FirstDayOfWeek
		{
			get{ return (DayWithName)cboFirstDay.SelectedItem; }
			set { cboFirstDay.SelectedItem = value; }
		}

		public bool ShowToday
		{
			get { return chkShowToday.Checked; }
			set { chkShowToday.Checked = value; }
		}

		public bool ShowWeekNumbers
		{
			get { return chkShowWeekNumbers.Checked; }
			set { chkShowWeekNumbers.Checked = value; }
		}

		/// <summary>
		/// Shows version and credit text in an information message box.
		/// </summary>
		private void btnAbout_Click(object sender, System.EventArgs e)
		{
			MessageBox.Show("SimpleCalendar panel version 1.\nDesigner and programmer: Solneza.", "About SimpleCalendar", MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
	}
}
