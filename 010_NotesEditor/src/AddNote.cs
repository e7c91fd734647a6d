/*
 * Collects a new note's text and colour in a modal dialog, and holds the ColorNames helper that
 * all three notes dialogs use to fill their colour lists. The constructor builds the controls,
 * fills the list, which starts on its first colour, and then lets the sidebar's translator relabel
 * the dialog; a caller may then preselect a colour with setdicl. After ShowDialog returns OK,
 * GetNote gives the text and icl the colour name; on Cancel, icl keeps whatever value it had
 * before.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using DesktopSidebar;

namespace NotesEditor
{
	/// <summary>
	/// Dialog that takes a new note's text and colour. The colours are the nine the panel knows, by
	/// their translated names; icl holds the chosen one after OK.
	/// </summary>
	public class AddNote : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label m_lblNote;
		private System.Windows.Forms.TextBox m_txtNote;
		private System.Windows.Forms.Label m_lblColor;
		private System.Windows.Forms.ComboBox m_cboColor;
		private System.Windows.Forms.Button m_btnOK;
		private System.Windows.Forms.Button m_btnCancel;

		/// <summary>
		/// The chosen colour's translated name, set when the dialog closes with OK.
		/// </summary>
		public string icl;

		private System.ComponentModel.Container components = null;

		public AddNote(ISidebar sidebar)
		{
			// Must run first, because Fill and the translator both work on controls that only
			// exist after this call.
			InitializeComponent();
			ColorNames.Fill(m_cboColor, sidebar);
			sidebar.GetTranslator().TranslateDialog2(new DialogTranslator(this), "NotesEditor.AddNote");
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// Selects the default colour, a translated name.
		/// </summary>
		public void setdicl(string dicl)
		{
			m_cboColor.SelectedItem = dicl;
		}

		public string GetNote()
		{
			return m_txtNote.Text;
		}

		private void m_btnOK_Click(object sender, System.EventArgs e)
		{
			icl = (string)m_cboColor.SelectedItem;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// AcceptsReturn on the multiline note box makes Enter add a line there instead of pressing
		/// OK. Escape still cancels through CancelButton.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_lblNote = new System.Windows.Forms.Label();
			this.m_txtNote = new System.Windows.Forms.TextBox();
			this.m_lblColor = new System.Windows.Forms.Label();
			this.m_cboColor = new System.Windows.Forms.ComboBox();
			this.m_btnOK = new System.Windows.Forms.Button();
			this.m_btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// m_lblNote
			// 
			this.m_lblNote.Location = new System.Drawing.Point(8, 8);
			this.m_lblNote.Name = "m_lblNote";
			this.m_lblNote.Size = new System.Drawing.Size(272, 16);
			this.m_lblNote.TabIndex = 0;
			this.m_lblNote.Text = "Note:";
			// 
			// m_txtNote
			// 
			this.m_txtNote.AcceptsReturn = true;
			this.m_txtNote.Location = new System.Drawing.Point(8, 24);
			this.m_txtNote.Multiline = true;
			this.m_txtNote.Name = "m_txtNote";
			this.m_txtNote.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.m_txtNote.Size = new System.Drawing.Size(272, 96);
			this.m_txtNote.TabIndex = 1;
			// 
			// m_lblColor
			// 
			this.m_lblColor.Location = new System.Drawing.Point(8, 131);
			this.m_lblColor.Name = "m_lblColor";
			this.m_lblColor.Size = new System.Drawing.Size(64, 16);
			this.m_lblColor.TabIndex = 2;
			this.m_lblColor.Text = "Color:";
			// 
			// m_cboColor
			// 
			this.m_cboColor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.m_cboColor.Location = new System.Drawing.Point(80, 128);
			this.m_cboColor.Name = "m_cboColor";
			this.m_cboColor.Size = new System.Drawing.Size(200, 21);
			this.m_cboColor.TabIndex = 3;
			// 
			// m_btnOK
			// 
			this.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.m_btnOK.Location = new System.Drawing.Point(120, 160);
			this.m_btnOK.Name = "m_btnOK";
			this.m_btnOK.Size = new System.Drawing.Size(75, 23);
			this.m_btnOK.TabIndex = 4;
			this.m_btnOK.Text = "OK";
			this.m_btnOK.Click += new System.EventHandler(this.m_btnOK_Click);
			// 
			// m_btnCancel
			// 
			this.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_btnCancel.Location = new System.Drawing.Point(205, 160);
			this.m_btnCancel.Name = "m_btnCancel";
			this.m_btnCancel.Size = new System.Drawing.Size(75, 23);
			this.m_btnCancel.TabIndex = 5;
			this.m_btnCancel.Text = "Cancel";
			// 
			// AddNote
			// 
			this.AcceptButton = this.m_btnOK;
			this.CancelButton = this.m_btnCancel;
			this.ClientSize = new System.Drawing.Size(288, 191);
			this.Controls.Add(this.m_lblNote);
			this.Controls.Add(this.m_txtNote);
			this.Controls.Add(this.m_lblColor);
			this.Controls.Add(this.m_cboColor);
			this.Controls.Add(this.m_btnOK);
			this.Controls.Add(this.m_btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "AddNote";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Add a note";
			this.ResumeLayout(false);
		}
		#endregion
	}

	/// <summary>
	/// The nine note colours the panel knows, in its order, by their translated names.
	/// </summary>
	internal class ColorNames
	{
		/// <summary>
		/// Adds the names in a fixed order and selects index 0, so the first colour is the default
		/// until a caller picks another. Calling it twice on one box would append all nine names
		/// again.
		/// </summary>
		public static void Fill(ComboBox box, ISidebar sidebar)
		{
			foreach (string name in new string[] { "Black", "Red", "Green", "Yellow", "Blue", "Purple", "Orange", "White", "Turquoise" })
				box.Items.Add(sidebar.GetTranslator().TranslateCommand(name));
			box.SelectedIndex = 0;
		}
	}
}
