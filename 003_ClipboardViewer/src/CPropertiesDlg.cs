/*
 * Settings dialog for the clipboard viewer, laid out in InitializeComponent as a "General" tab of
 * options and a "Help" tab of static text. Each public property reads or writes one control, or
 * one pair of radio buttons, so values set before the dialog is shown become its initial
 * selections, and the same properties report the user's choices afterwards. The OK and Cancel
 * buttons close the form with DialogResult.OK or DialogResult.Cancel. A failure while building the
 * controls is logged through the sidebar and does not stop construction.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ClipboardViewer
{
	public class CPropertiesDlg : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button m_btnOK;
		private System.Windows.Forms.Button m_btnCancel;
		private System.Windows.Forms.TabPage m_ppGeneral;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.NumericUpDown m_MaxItemsUpDown;
		private System.Windows.Forms.TabControl m_PropPages;
		private System.Windows.Forms.TabPage m_HelpPage;
		private System.Windows.Forms.TextBox textBox1;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.RadioButton m_DisplayMultiLineRadioButton;
		private System.Windows.Forms.RadioButton m_DisplaySingleLineRadioButton;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.RadioButton m_ClearWindowsClipboard;
		private System.Windows.Forms.RadioButton m_ClearClipboardViewerOnly;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.RadioButton m_ExtendedMode;
		private System.Windows.Forms.RadioButton m_SimpleMode;
		private System.Windows.Forms.CheckBox m_PreventDuplicates;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.NumericUpDown m_MaxItemsToDisplayUpDown;
		private System.Windows.Forms.CheckBox m_SerializeToFile;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// If InitializeComponent throws, the message is logged with a class prefix and the form is
		/// still returned, with any controls not yet created left null.
		/// </summary>
		public CPropertiesDlg(DesktopSidebar.ISidebar sidebar)
		{
			//
			// Required for Windows Form Designer support
			//
			try
			{
				InitializeComponent();
			}
			catch (Exception e)
			{
				sidebar.Log("ClipboardViewer::CPropertiesDlg - " + e.Message);
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		public int MaxItemsUpDown
		{
			get
			{
				return (int)m_MaxItemsUpDown.Value;
			}
			set
			{
				// NumericUpDown.Value rejects values outside Minimum..Maximum, set to 1..99 below,
				// with ArgumentOutOfRangeException.
				m_MaxItemsUpDown.Value = value;
			}
		}

		public int MaxItemsToDisplayUpDown
		{
			get
			{
				// The display count is capped by the stored count without changing either control:
				// with 10 stored and 25 to display, the getter returns 10.
				if (m_MaxItemsToDisplayUpDown.Value > m_MaxItemsUpDown.Value)
				{
					return (int)m_MaxItemsUpDown.Value;
				}
				return (int)m_MaxItemsToDisplayUpDown.Value;
			}
			set
			{
				// No cap is applied here; the cap is applied only when the value is read.
				m_MaxItemsToDisplayUpDown.Value = value;
			}
		}

		public bool ShowSingleLineText
		{
			get
			{
				return m_DisplaySingleLineRadioButton.Checked;
			}
			set
			{
				// Both buttons sit in panel1, so checking one clears the other, and false selects
				// the multi-line option.
				if (value)
				{
					m_DisplaySingleLineRadioButton.Checked = true;
				}
				else
				{
					m_DisplayMultiLineRadioButton.Checked = true;
				}
			}
		}

		public bool EmptyWindowsClipboard
		{
			get
			{
				return m_ClearWindowsClipboard.Checked;
			}
			set
			{
				if (value)
				{
					m_ClearWindowsClipboard.Checked = true;
				}
				else
				{
					m_ClearClipboardViewerOnly.Checked = true;
				}
			}
		}

		public bool SimpleMode
		{
			get
			{
				return m_SimpleMode.Checked;
			}
			set
			{
				if (value)
				{
					m_SimpleMode.Checked = true;
				}
				else
				{
					m_ExtendedMode.Checked = true;
				}
			}
		}

		public bool SerializeToFile
		{
			get
			{
				return m_SerializeToFile.Checked;
			}
			set
			{
				m_SerializeToFile.Checked = value;
			}
		}

		public bool PreventDuplicates
		{
			get
			{
				return m_PreventDuplicates.Checked;
			}
			set
			{
				m_PreventDuplicates.Checked = value;
			}
		}

		/// <summary>
		/// SuspendLayout and BeginInit defer layout and up-down range checks until the matching
		/// ResumeLayout and EndInit calls at the end. The defaults are 1 item stored, 1 displayed,
		/// the first line only, clear the viewer only, simple mode, and saving and duplicate
		/// prevention on.
		/// </summary>
		private void InitializeComponent()
		{
			this.m_btnOK = new System.Windows.Forms.Button();
			this.m_btnCancel = new System.Windows.Forms.Button();
			this.m_PropPages = new System.Windows.Forms.TabControl();
			this.m_ppGeneral = new System.Windows.Forms.TabPage();
			this.label5 = new System.Windows.Forms.Label();
			this.m_MaxItemsToDisplayUpDown = new System.Windows.Forms.NumericUpDown();
			this.m_PreventDuplicates = new System.Windows.Forms.CheckBox();
			this.panel3 = new System.Windows.Forms.Panel();
			this.m_ExtendedMode = new System.Windows.Forms.RadioButton();
			this.m_SimpleMode = new System.Windows.Forms.RadioButton();
			this.label3 = new System.Windows.Forms.Label();
			this.panel2 = new System.Windows.Forms.Panel();
			this.m_ClearWindowsClipboard = new System.Windows.Forms.RadioButton();
			this.m_ClearClipboardViewerOnly = new System.Windows.Forms.RadioButton();
			this.label2 = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.m_DisplayMultiLineRadioButton = new System.Windows.Forms.RadioButton();
			this.m_DisplaySingleLineRadioButton = new System.Windows.Forms.RadioButton();
			this.label4 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.m_MaxItemsUpDown = new System.Windows.Forms.NumericUpDown();
			this.m_HelpPage = new System.Windows.Forms.TabPage();
			this.textBox1 = new System.Windows.Forms.TextBox();
			this.m_SerializeToFile = new System.Windows.Forms.CheckBox();
			this.m_PropPages.SuspendLayout();
			this.m_ppGeneral.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_MaxItemsToDisplayUpDown)).BeginInit();
			this.panel3.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panel1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.m_MaxItemsUpDown)).BeginInit();
			this.m_HelpPage.SuspendLayout();
			this.SuspendLayout();
			// 
			// m_btnOK
			// 
			this.m_btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.m_btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_btnOK.Location = new System.Drawing.Point(200, 430);
			this.m_btnOK.Name = "m_btnOK";
			this.m_btnOK.TabIndex = 0;
			this.m_btnOK.Text = "OK";
			// 
			// m_btnCancel
			// 
			this.m_btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.m_btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.m_btnCancel.Location = new System.Drawing.Point(284, 430);
			this.m_btnCancel.Name = "m_btnCancel";
			this.m_btnCancel.TabIndex = 1;
			this.m_btnCancel.Text = "Cancel";
			// 
			// m_PropPages
			// 
			this.m_PropPages.Controls.Add(this.m_ppGeneral);
			this.m_PropPages.Controls.Add(this.m_HelpPage);
			this.m_PropPages.Location = new System.Drawing.Point(8, 8);
			this.m_PropPages.Name = "m_PropPages";
			this.m_PropPages.SelectedIndex = 0;
			this.m_PropPages.Size = new System.Drawing.Size(352, 408);
			this.m_PropPages.TabIndex = 2;
			// 
			// m_ppGeneral
			// 
			this.m_ppGeneral.Controls.Add(this.m_SerializeToFile);
			this.m_ppGeneral.Controls.Add(this.label5);
			this.m_ppGeneral.Controls.Add(this.m_MaxItemsToDisplayUpDown);
			this.m_ppGeneral.Controls.Add(this.m_PreventDuplicates);
			this.m_ppGeneral.Controls.Add(this.panel3);
			this.m_ppGeneral.Controls.Add(this.panel2);
			this.m_ppGeneral.Controls.Add(this.panel1);
			this.m_ppGeneral.Controls.Add(this.label1);
			this.m_ppGeneral.Controls.Add(this.m_MaxItemsUpDown);
			this.m_ppGeneral.Location = new System.Drawing.Point(4, 22);
			this.m_ppGeneral.Name = "m_ppGeneral";
			this.m_ppGeneral.Size = new System.Drawing.Size(344, 382);
			this.m_ppGeneral.TabIndex = 0;
			this.m_ppGeneral.Text = "General";
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(16, 48);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(252, 16);
			this.label5.TabIndex = 2;
			this.label5.Text = "Number of clipboard entries to display (in Autofit):";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// m_MaxItemsToDisplayUpDown
			// 
			this.m_MaxItemsToDisplayUpDown.Location = new System.Drawing.Point(276, 48);
			this.m_MaxItemsToDisplayUpDown.Maximum = new System.Decimal(new int[] {
																				 99,
																				 0,
																				 0,
																				 0});
			this.m_MaxItemsToDisplayUpDown.Minimum = new System.Decimal(new int[] {
																				 1,
																				 0,
																				 0,
																				 0});
			this.m_MaxItemsToDisplayUpDown.Name = "m_MaxItemsToDisplayUpDown";
			this.m_MaxItemsToDisplayUpDown.Size = new System.Drawing.Size(48, 20);
			this.m_MaxItemsToDisplayUpDown.TabIndex = 3;
			this.m_MaxItemsToDisplayUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.m_MaxItemsToDisplayUpDown.Value = new System.Decimal(new int[] {
																					1,
																					0,
																					0,
																					0});
			// 
			// m_PreventDuplicates
			// 
			this.m_PreventDuplicates.Checked = true;
			this.m_PreventDuplicates.CheckState = System.Windows.Forms.CheckState.Checked;
			this.m_PreventDuplicates.Location = new System.Drawing.Point(20, 96);
			this.m_PreventDuplicates.Name = "m_PreventDuplicates";
			this.m_PreventDuplicates.Size = new System.Drawing.Size(312, 16);
			this.m_PreventDuplicates.TabIndex = 5;
			this.m_PreventDuplicates.Text = "Attempt to prevent duplicate entries";
			// 
			// panel3
			// 
			this.panel3.Controls.Add(this.m_ExtendedMode);
			this.panel3.Controls.Add(this.m_SimpleMode);
			this.panel3.Controls.Add(this.label3);
			this.panel3.Location = new System.Drawing.Point(8, 295);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(328, 80);
			this.panel3.TabIndex = 8;
			// 
			// m_ExtendedMode
			// 
			this.m_ExtendedMode.Location = new System.Drawing.Point(28, 48);
			this.m_ExtendedMode.Name = "m_ExtendedMode";
			this.m_ExtendedMode.Size = new System.Drawing.Size(288, 16);
			this.m_ExtendedMode.TabIndex = 2;
			this.m_ExtendedMode.Text = "Extended mode - support all formats (beta)";
			// 
			// m_SimpleMode
			// 
			this.m_SimpleMode.Checked = true;
			this.m_SimpleMode.Location = new System.Drawing.Point(28, 28);
			this.m_SimpleMode.Name = "m_SimpleMode";
			this.m_SimpleMode.Size = new System.Drawing.Size(288, 16);
			this.m_SimpleMode.TabIndex = 1;
			this.m_SimpleMode.TabStop = true;
			this.m_SimpleMode.Text = "Simple mode - support limited formats";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(12, 8);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(108, 16);
			this.label3.TabIndex = 0;
			this.label3.Text = "Mode (refer to Help):";
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.m_ClearWindowsClipboard);
			this.panel2.Controls.Add(this.m_ClearClipboardViewerOnly);
			this.panel2.Controls.Add(this.label2);
			this.panel2.Location = new System.Drawing.Point(8, 207);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(328, 80);
			this.panel2.TabIndex = 7;
			// 
			// m_ClearWindowsClipboard
			// 
			this.m_ClearWindowsClipboard.Location = new System.Drawing.Point(28, 48);
			this.m_ClearWindowsClipboard.Name = "m_ClearWindowsClipboard";
			this.m_ClearWindowsClipboard.Size = new System.Drawing.Size(288, 16);
			this.m_ClearWindowsClipboard.TabIndex = 2;
			this.m_ClearWindowsClipboard.Text = "Clear clipboard viewer and Windows clipboard";
			// 
			// m_ClearClipboardViewerOnly
			// 
			this.m_ClearClipboardViewerOnly.Checked = true;
			this.m_ClearClipboardViewerOnly.Location = new System.Drawing.Point(28, 28);
			this.m_ClearClipboardViewerOnly.Name = "m_ClearClipboardViewerOnly";
			this.m_ClearClipboardViewerOnly.Size = new System.Drawing.Size(288, 16);
			this.m_ClearClipboardViewerOnly.TabIndex = 1;
			this.m_ClearClipboardViewerOnly.TabStop = true;
			this.m_ClearClipboardViewerOnly.Text = "Clear clipboard viewer only";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(12, 8);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(80, 16);
			this.label2.TabIndex = 0;
			this.label2.Text = "When clearing:";
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.m_DisplayMultiLineRadioButton);
			this.panel1.Controls.Add(this.m_DisplaySingleLineRadioButton);
			this.panel1.Controls.Add(this.label4);
			this.panel1.Location = new System.Drawing.Point(8, 119);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(328, 80);
			this.panel1.TabIndex = 6;
			// 
			// m_DisplayMultiLineRadioButton
			// 
			this.m_DisplayMultiLineRadioButton.Location = new System.Drawing.Point(28, 54);
			this.m_DisplayMultiLineRadioButton.Name = "m_DisplayMultiLineRadioButton";
			this.m_DisplayMultiLineRadioButton.Size = new System.Drawing.Size(288, 16);
			this.m_DisplayMultiLineRadioButton.TabIndex = 2;
			this.m_DisplayMultiLineRadioButton.Text = "Show all lines";
			// 
			// m_DisplaySingleLineRadioButton
			// 
			this.m_DisplaySingleLineRadioButton.Checked = true;
			this.m_DisplaySingleLineRadioButton.Location = new System.Drawing.Point(28, 32);
			this.m_DisplaySingleLineRadioButton.Name = "m_DisplaySingleLineRadioButton";
			this.m_DisplaySingleLineRadioButton.Size = new System.Drawing.Size(288, 16);
			this.m_DisplaySingleLineRadioButton.TabIndex = 1;
			this.m_DisplaySingleLineRadioButton.TabStop = true;
			this.m_DisplaySingleLineRadioButton.Text = "Show first line only - show all lines in details window";
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(12, 14);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(222, 16);
			this.label4.TabIndex = 0;
			this.label4.Text = "When displaying multi-line text in the panel:";
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(16, 22);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(187, 16);
			this.label1.TabIndex = 0;
			this.label1.Text = "Number of clipboard entries to store:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			// 
			// m_MaxItemsUpDown
			// 
			this.m_MaxItemsUpDown.Location = new System.Drawing.Point(276, 20);
			this.m_MaxItemsUpDown.Maximum = new System.Decimal(new int[] {
																			 99,
																			 0,
																			 0,
																			 0});
			this.m_MaxItemsUpDown.Minimum = new System.Decimal(new int[] {
																			 1,
																			 0,
																			 0,
																			 0});
			this.m_MaxItemsUpDown.Name = "m_MaxItemsUpDown";
			this.m_MaxItemsUpDown.Size = new System.Drawing.Size(48, 20);
			this.m_MaxItemsUpDown.TabIndex = 1;
			this.m_MaxItemsUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.m_MaxItemsUpDown.Value = new System.Decimal(new int[] {
																			1,
																			0,
																			0,
																			0});
			// 
			// m_HelpPage
			// 
			this.m_HelpPage.Controls.Add(this.textBox1);
			this.m_HelpPage.Location = new System.Drawing.Point(4, 22);
			this.m_HelpPage.Name = "m_HelpPage";
			this.m_HelpPage.Size = new System.Drawing.Size(344, 366);
			this.m_HelpPage.TabIndex = 1;
			this.m_HelpPage.Text = "Help";
			// 
			// textBox1
			// 
			this.textBox1.BackColor = System.Drawing.SystemColors.Control;
			this.textBox1.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.textBox1.Location = new System.Drawing.Point(8, 16);
			this.textBox1.Multiline = true;
			this.textBox1.Name = "textBox1";
			this.textBox1.Size = new System.Drawing.Size(328, 336);
			this.textBox1.TabIndex = 0;
			this.textBox1.Text = "Clipboard Viewer Version 2.1\r\n\r\nThe Clipboard Viewer stores items copied to the Windows Clipboard in a panel within Desktop Sidebar.\r\n\r\nIn Simple Mode, the following formats are currently supported:\r\n\t- Text\r\n\t- Rich Text (rtf)\r\n\t- Bitmap\r\n\t- Files (copied from Windows Explorer)\r\n\r\nIn Extended Mode, all clipboard formats are supported.\r\nNOTE: this DOES NOT work for all applications and should be considered as beta functionality.\r\n\r\nClicking an item in the Clipboard Viewer list copies that item back onto the Windows Clipboard (and also puts it at the top of the list). The item can then be pasted as normal.";
			// 
			// m_SerializeToFile
			// 
			this.m_SerializeToFile.Checked = true;
			this.m_SerializeToFile.CheckState = System.Windows.Forms.CheckState.Checked;
			this.m_SerializeToFile.Location = new System.Drawing.Point(20, 72);
			this.m_SerializeToFile.Name = "m_SerializeToFile";
			this.m_SerializeToFile.Size = new System.Drawing.Size(312, 16);
			this.m_SerializeToFile.TabIndex = 4;
			this.m_SerializeToFile.Text = "Save clipboard items to disk";
			// 
			// CPropertiesDlg
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(370, 463);
			this.Controls.Add(this.m_PropPages);
			this.Controls.Add(this.m_btnCancel);
			this.Controls.Add(this.m_btnOK);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "CPropertiesDlg";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Clipboard Viewer";
			this.m_PropPages.ResumeLayout(false);
			this.m_ppGeneral.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_MaxItemsToDisplayUpDown)).EndInit();
			this.panel3.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.m_MaxItemsUpDown)).EndInit();
			this.m_HelpPage.ResumeLayout(false);
			this.ResumeLayout(false);

		}
	}
}
