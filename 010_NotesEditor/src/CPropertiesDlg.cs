/*
 * Settings dialog whose state the caller pushes in through setters before ShowDialog and reads
 * back through getters afterwards. The colour list comes from ColorNames.Fill, so it starts on the
 * first colour until setdicl picks another translated name. Only the colour is copied out, into
 * dicl, and only by the OK click handler. The getters for the three check boxes read the controls
 * directly, so they report the state the dialog closed with even after Cancel; the caller has to
 * check DialogResult before using them.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using DesktopSidebar;

namespace NotesEditor
{
	/// <summary>
	/// Settings dialog of the notes panel: the counter line, the Delete button when editing, the
	/// default colour of new notes and text wrapping. dicl holds the chosen default colour after OK.
	/// </summary>
	public class CPropertiesDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.CheckBox m_chkShowNotesCounter;
		private System.Windows.Forms.CheckBox m_chkDeleteNote;
		private System.Windows.Forms.CheckBox m_chkWrapText;
		private System.Windows.Forms.Label m_lblDefaultColor;
		private System.Windows.Forms.ComboBox m_cboDefaultColor;
		private System.Windows.Forms.Button m_btnOK;
		private System.Windows.Forms.Button m_btnCancel;

		/// <summary>
		/// The default colour's translated name, set when the dialog closes with OK.
		/// </summary>
		public string dicl;

		private System.ComponentModel.Container components = null;

		public CPropertiesDlg(ISidebar sidebar)
		{
			InitializeComponent();
			ColorNames.Fill(m_cboDefaultColor, sidebar);
			sidebar.GetTranslator().TranslateDialog2(new DialogTranslator(this), "NotesEditor.CPropertiesDlg");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		public void SetShowNotesCounter(bool show)
		{
			m_chkShowNotesCounter.Checked = show;
		}

		public bool GetShowNotesCounter()
		{
			return m_chkShowNotesCounter.Checked;
		}

		public void setdn(bool dn)
		{
			m_chkDeleteNote.Checked = dn;
		}

		public bool dn()
		{
			return m_chkDeleteNote.Checked;
		}

		/// <summary>
		/// The combo box holds translated names, so the match is by exact string. An untranslated
		/// colour name selects nothing from the list.
		/// </summary>
		public void setdicl(string color)
		{
			m_cboDefaultColor.SelectedItem = color;
		}

		public void settw(bool tw)
		{
			m_chkWrapText.Checked = tw;
		}

		public bool twt()
		{
			return m_chkWrapText.Checked;
		}

		/// <summary>
		/// Runs on a click or on Enter through AcceptButton, before the OK DialogResult closes the
		/// form. Cancel skips this handler, so dicl keeps its earlier value, null if it was never
		/// set.
		/// </summary>
		private void m_btnOK_Click(object sender, System.EventArgs e)
		{
			dicl = (string)m_cboDefaultColor.SelectedItem;
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.m_chkShowNotesCounter = new System.Windows.Forms.CheckBox();
			this.m_chkDeleteNote = new System.Windows.Forms.CheckBox();
			this.m_chkWrapText = new System.Windows.Forms.CheckBox();
			this.m_lblDefaultColor = new System.Windows.Forms.Label();
			this.m_cboDefaultColor = new System.Windows.Forms.ComboBox();
			this.m_btnOK = new System.Windows.Forms.Button();
			this.m_btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// m_chkShowNotesCounter
			// 
			this.m_chkShowNotesCounter.Location = new System.Drawing.Point(8, 8);
			this.m_chkShowNotesCounter.Name = "m_chkShowNotesCounter";
			this.m_chkShowNotesCounter.Size = new System.Drawing.Size(272, 20);
			this.m_chkShowNotesCounter.TabIndex = 0;
			this.m_chkShowNotesCounter.Text = "Show the notes counter";
			// 
			// m_chkDeleteNote
			// 
			this.m_chkDeleteNote.Location = new System.Drawing.Point(8, 32);
			this.m_chkDeleteNote.Name = "m_chkDeleteNote";
			this.m_chkDeleteNote.Size = new System.Drawing.Size(272, 20);
			this.m_chkDeleteNote.TabIndex = 1;
			this.m_chkDeleteNote.Text = "Offer Delete when editing a note";
			// 
			// m_chkWrapText
			// 
			this.m_chkWrapText.Location = new System.Drawing.Point(8, 56);
			this.m_chkWrapText.Name = "m_chkWrapText";
			this.m_chkWrapText.Size = new System.Drawing.Size(272, 20);
			this.m_chkWrapText.TabIndex = 2;
			this.m_chkWrapText.Text = "Wrap text";
			// 
			// m_lblDefaultColor
			// 
			this.m_lblDefaultColor.Location = new System.Drawing.Point(8, 87);
			this.m_lblDefaultColor.Name = "m_lblDefaultColor";
			this.m_lblDefaultColor.Size = new System.Drawing.Size(88, 16);
			this.m_lblDefaultColor.TabIndex = 3;
			this.m_lblDefaultColor.Text = "Default color:";
			// 
			// m_cboDefaultColor
			// 
			this.m_cboDefaultColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.m_cboDefaultColor.Location = new System.Drawing.Point(104, 84);
			this.m_cboDefaultColor.Name = "m_cboDefaultColor";
			this.m_cboDefaultColor.Size = new System.Drawing.Size(176, 21);
			this.m_cboDefaultColor.TabIndex = 4;
			// 
			// m_btnOK
			// 
			this.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.m_btnOK.Location = new System.Drawing.Point(120, 120);
			this.m_btnOK.Name = "m_btnOK";
			this.m_btnOK.Size = new System.Drawing.Size(75, 23);
			this.m_btnOK.TabIndex = 5;
			this.m_btnOK.Text = "OK";
			this.m_btnOK.Click += new System.EventHandler(this.m_btnOK_Click);
			// 
			// m_btnCancel
			// 
			this.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_btnCancel.Location = new System.Drawing.Point(205, 120);
			this.m_btnCancel.Name = "m_btnCancel";
			this.m_btnCancel.Size = new System.Drawing.Size(75, 23);
			this.m_btnCancel.TabIndex = 6;
			this.m_btnCancel.Text = "Cancel";
			// 
			// CPropertiesDlg
			// 
			this.AcceptButton = this.m_btnOK;
			this.CancelButton = this.m_btnCancel;
			this.ClientSize = new System.Drawing.Size(288, 151);
			this.Controls.Add(this.m_chkShowNotesCounter);
			this.Controls.Add(this.m_chkDeleteNote);
			this.Controls.Add(this.m_chkWrapText);
			this.Controls.Add(this.m_lblDefaultColor);
			this.Controls.Add(this.m_cboDefaultColor);
			this.Controls.Add(this.m_btnOK);
			this.Controls.Add(this.m_btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CPropertiesDlg";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Notes Editor Properties";
			this.ResumeLayout(false);
		}
		#endregion
	}
}
