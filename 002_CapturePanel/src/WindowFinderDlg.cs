/*
 * Shows a dialog in which the user drags a finder icon over any on-screen window to choose it,
 * then reads back that window's identity and the capture options set in the dialog's controls.
 * Pressing on the icon turns on mouse capture and searching. Each mouse move onto a new window
 * erases the frame on the previous one, draws a frame on the new one and fills the text boxes, and
 * releasing the button ends the search. The chosen window is kept as a list of WindowInfo entries
 * running from its top-level ancestor down to itself; each entry holds a caption, a class name and
 * an occurrence among same-named siblings. The public properties copy values between controls and
 * backing fields, so callers set them before showing the dialog and read them after it closes.
 */
namespace CapturePanel
{
    using System;
    using System.Drawing;
    using System.Collections;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Diagnostics;
    using System.IO;
    using System.Reflection;
    using System.Text;

    /// <summary>
    /// Dialog that lets the user pick the window to capture.
    /// </summary>
    public class WindowFinderDlg : System.Windows.Forms.Form
    {
		private System.Windows.Forms.PictureBox finderPicture;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Label lblFinderTool;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.TextBox txtCaption;
		private System.Windows.Forms.TextBox txtClass;
		private System.Windows.Forms.TextBox txtFileName;
		private System.Windows.Forms.Label lblFileName;
		private System.Windows.Forms.Label lblCaption;
		private System.Windows.Forms.Label lblClass;
        /// <summary>
        /// Backing fields for the public properties below. Most getters refresh their field from
        /// the matching control before returning it, so a field may be stale until its property is
        /// read.
        /// </summary>
        private string fileName;
        private CheckBox chkCloseApplication;
        private Panel.FileRunningPolicy runFile;
        private CheckBox chkAutoFit;
        private bool autoFit;
        private CheckBox chkShowReleaseCapture;
        private bool showReleaseCapture;
        private bool closeApplication;
        private string arguments;
    private System.Windows.Forms.TextBox txtOccurrence;
    private System.Windows.Forms.Label lblOccurrence;
    private System.Windows.Forms.TabPage tpWindow;
    private System.Windows.Forms.TabPage tpFile;
    private System.Windows.Forms.Label lblArgument;
    private System.Windows.Forms.Label lblExplanation;
    private System.Windows.Forms.TextBox txtArguments;
    private System.Windows.Forms.RadioButton optRunAlways;
    private System.Windows.Forms.RadioButton optRunAuto;
    private System.Windows.Forms.RadioButton optRunNever;
    private System.Windows.Forms.GroupBox grpRunFilePolicy;
    private System.Windows.Forms.Label lblProcessName;
    /// <summary>
    /// Occurrence counter shared by GetPath and enumWindowProc. GetPath resets it to 1 and copies
    /// it into the WindowInfo before recursing, so the nested reset for the parent does not disturb
    /// the child's value.
    /// </summary>
    private int childIndex;
    private System.Windows.Forms.TextBox txtProcessName;
    private System.Windows.Forms.TabControl tabProperties;
        private GroupBox grpSearchTimes;
        private Button btnAbout;
        private Label lblMilliseconds;
        private NumericUpDown numSearchInterval;
        private Label lblSeconds;
        private NumericUpDown numWaitingTime;
        private Label lblSearchInterval;
        private RadioButton optWaitingTime;
        private RadioButton optWaitForever;
        private string processName;
        private int waitingTime;
        private int searchInterval;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// True from a mouse press on the finder picture until the next mouse release; MouseMove
        /// does nothing while it is false.
        /// </summary>
        private bool searching = false;
        /// <summary>
        /// Chain of WindowInfo values from the top-level window down to the chosen window; the last
        /// entry describes the chosen window itself.
        /// </summary>
        private System.Collections.ArrayList path = new System.Collections.ArrayList();
        /// <summary>
        /// Window currently framed by the finder, kept so its frame can be erased when the cursor
        /// moves on or the search ends.
        /// </summary>
        private IntPtr foundWindow = IntPtr.Zero;


        /// <summary>
        /// Constructor of WindowFinderDlg
        /// </summary>
		public WindowFinderDlg()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            // Shows the idle finder image from the embedded resource; the mouse handlers later
            // dispose this bitmap and replace it.
            Assembly assembly = this.GetType().Assembly;
            Stream stream = assembly.GetManifestResourceStream("CapturePanel.finderf.bmp");
            this.finderPicture.BackgroundImage = new Bitmap(stream);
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
		private void InitializeComponent()
		{
            this.btnOK = new System.Windows.Forms.Button();
            this.finderPicture = new System.Windows.Forms.PictureBox();
            this.lblFinderTool = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.lblCaption = new System.Windows.Forms.Label();
            this.txtCaption = new System.Windows.Forms.TextBox();
            this.txtClass = new System.Windows.Forms.TextBox();
            this.lblClass = new System.Windows.Forms.Label();
            this.txtFileName = new System.Windows.Forms.TextBox();
            this.lblFileName = new System.Windows.Forms.Label();
            this.chkCloseApplication = new System.Windows.Forms.CheckBox();
            this.chkAutoFit = new System.Windows.Forms.CheckBox();
            this.chkShowReleaseCapture = new System.Windows.Forms.CheckBox();
            this.txtOccurrence = new System.Windows.Forms.TextBox();
            this.lblOccurrence = new System.Windows.Forms.Label();
            this.tabProperties = new System.Windows.Forms.TabControl();
            this.tpWindow = new System.Windows.Forms.TabPage();
            this.grpSearchTimes = new System.Windows.Forms.GroupBox();
            this.lblMilliseconds = new System.Windows.Forms.Label();
            this.numSearchInterval = new System.Windows.Forms.NumericUpDown();
            this.lblSeconds = new System.Windows.Forms.Label();
            this.numWaitingTime = new System.Windows.Forms.NumericUpDown();
            this.lblSearchInterval = new System.Windows.Forms.Label();
            this.lblExplanation = new System.Windows.Forms.Label();
            this.tpFile = new System.Windows.Forms.TabPage();
            this.lblProcessName = new System.Windows.Forms.Label();
            this.txtProcessName = new System.Windows.Forms.TextBox();
            this.grpRunFilePolicy = new System.Windows.Forms.GroupBox();
            this.optRunAlways = new System.Windows.Forms.RadioButton();
            this.optRunAuto = new System.Windows.Forms.RadioButton();
            this.optRunNever = new System.Windows.Forms.RadioButton();
            this.txtArguments = new System.Windows.Forms.TextBox();
            this.lblArgument = new System.Windows.Forms.Label();
            this.btnAbout = new System.Windows.Forms.Button();
            this.optWaitingTime = new System.Windows.Forms.RadioButton();
            this.optWaitForever = new System.Windows.Forms.RadioButton();
            this.tabProperties.SuspendLayout();
            this.tpWindow.SuspendLayout();
            this.grpSearchTimes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.numSearchInterval)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWaitingTime)).BeginInit();
            this.tpFile.SuspendLayout();
            this.grpRunFilePolicy.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnOK.Location = new System.Drawing.Point(200, 424);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 24);
            this.btnOK.TabIndex = 0;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // finderPicture
            // 
            this.finderPicture.Location = new System.Drawing.Point(120, 56);
            this.finderPicture.Name = "finderPicture";
            this.finderPicture.Size = new System.Drawing.Size(32, 32);
            this.finderPicture.TabIndex = 1;
            this.finderPicture.TabStop = false;
            this.finderPicture.MouseDown += new System.Windows.Forms.MouseEventHandler(this.finderPicture_MouseDown);
            // 
            // lblFinderTool
            // 
            this.lblFinderTool.Location = new System.Drawing.Point(8, 64);
            this.lblFinderTool.Name = "lblFinderTool";
            this.lblFinderTool.Size = new System.Drawing.Size(72, 24);
            this.lblFinderTool.TabIndex = 3;
            this.lblFinderTool.Text = "Finder Tool:";
            this.lblFinderTool.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnCancel.Location = new System.Drawing.Point(280, 424);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 24);
            this.btnCancel.TabIndex = 4;
            this.btnCancel.Text = "Cancel";
            // 
            // lblCaption
            // 
            this.lblCaption.Location = new System.Drawing.Point(8, 120);
            this.lblCaption.Name = "lblCaption";
            this.lblCaption.Size = new System.Drawing.Size(100, 24);
            this.lblCaption.TabIndex = 6;
            this.lblCaption.Text = "Window Caption:";
            this.lblCaption.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtCaption
            // 
            this.txtCaption.BackColor = System.Drawing.Color.White;
            this.txtCaption.Enabled = false;
            this.txtCaption.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtCaption.Location = new System.Drawing.Point(112, 120);
            this.txtCaption.Name = "txtCaption";
            this.txtCaption.Size = new System.Drawing.Size(208, 20);
            this.txtCaption.TabIndex = 7;
            this.txtCaption.Text = "";
            // 
            // txtClass
            // 
            this.txtClass.BackColor = System.Drawing.Color.White;
            this.txtClass.Enabled = false;
            this.txtClass.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtClass.Location = new System.Drawing.Point(112, 96);
            this.txtClass.Name = "txtClass";
            this.txtClass.Size = new System.Drawing.Size(208, 20);
            this.txtClass.TabIndex = 8;
            this.txtClass.Text = "";
            // 
            // lblClass
            // 
            this.lblClass.Location = new System.Drawing.Point(8, 96);
            this.lblClass.Name = "lblClass";
            this.lblClass.Size = new System.Drawing.Size(80, 24);
            this.lblClass.TabIndex = 5;
            this.lblClass.Text = "Window Class:";
            this.lblClass.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtFileName
            // 
            this.txtFileName.BackColor = System.Drawing.Color.White;
            this.txtFileName.Enabled = false;
            this.txtFileName.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtFileName.Location = new System.Drawing.Point(96, 16);
            this.txtFileName.Name = "txtFileName";
            this.txtFileName.Size = new System.Drawing.Size(232, 20);
            this.txtFileName.TabIndex = 10;
            this.txtFileName.Text = "";
            // 
            // lblFileName
            // 
            this.lblFileName.Location = new System.Drawing.Point(8, 16);
            this.lblFileName.Name = "lblFileName";
            this.lblFileName.Size = new System.Drawing.Size(64, 24);
            this.lblFileName.TabIndex = 9;
            this.lblFileName.Text = "File Name:";
            this.lblFileName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chkCloseApplication
            // 
            this.chkCloseApplication.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.chkCloseApplication.Location = new System.Drawing.Point(8, 184);
            this.chkCloseApplication.Name = "chkCloseApplication";
            this.chkCloseApplication.Size = new System.Drawing.Size(296, 32);
            this.chkCloseApplication.TabIndex = 13;
            this.chkCloseApplication.Text = "Close the captured window when the panel closes or the capture changes.";
            // 
            // chkAutoFit
            // 
            this.chkAutoFit.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.chkAutoFit.Location = new System.Drawing.Point(8, 216);
            this.chkAutoFit.Name = "chkAutoFit";
            this.chkAutoFit.Size = new System.Drawing.Size(144, 24);
            this.chkAutoFit.TabIndex = 15;
            this.chkAutoFit.Text = "Autofit window.";
            // 
            // chkShowReleaseCapture
            // 
            this.chkShowReleaseCapture.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.chkShowReleaseCapture.Location = new System.Drawing.Point(8, 240);
            this.chkShowReleaseCapture.Name = "chkShowReleaseCapture";
            this.chkShowReleaseCapture.Size = new System.Drawing.Size(240, 24);
            this.chkShowReleaseCapture.TabIndex = 16;
            this.chkShowReleaseCapture.Text = "Show \'Release Capture\' / \'Recapture\' buttons.";
            // 
            // txtOccurrence
            // 
            this.txtOccurrence.BackColor = System.Drawing.Color.White;
            this.txtOccurrence.Enabled = false;
            this.txtOccurrence.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtOccurrence.Location = new System.Drawing.Point(112, 144);
            this.txtOccurrence.Name = "txtOccurrence";
            this.txtOccurrence.Size = new System.Drawing.Size(208, 20);
            this.txtOccurrence.TabIndex = 18;
            this.txtOccurrence.Text = "";
            // 
            // lblOccurrence
            // 
            this.lblOccurrence.Location = new System.Drawing.Point(8, 144);
            this.lblOccurrence.Name = "lblOccurrence";
            this.lblOccurrence.Size = new System.Drawing.Size(100, 24);
            this.lblOccurrence.TabIndex = 17;
            this.lblOccurrence.Text = "Occurrence:";
            this.lblOccurrence.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // tabProperties
            // 
            this.tabProperties.Controls.Add(this.tpWindow);
            this.tabProperties.Controls.Add(this.tpFile);
            this.tabProperties.Location = new System.Drawing.Point(8, 8);
            this.tabProperties.Name = "tabProperties";
            this.tabProperties.SelectedIndex = 0;
            this.tabProperties.Size = new System.Drawing.Size(344, 408);
            this.tabProperties.TabIndex = 19;
            // 
            // tpWindow
            // 
            this.tpWindow.Controls.Add(this.grpSearchTimes);
            this.tpWindow.Controls.Add(this.chkShowReleaseCapture);
            this.tpWindow.Controls.Add(this.lblExplanation);
            this.tpWindow.Controls.Add(this.lblFinderTool);
            this.tpWindow.Controls.Add(this.lblClass);
            this.tpWindow.Controls.Add(this.lblCaption);
            this.tpWindow.Controls.Add(this.lblOccurrence);
            this.tpWindow.Controls.Add(this.txtClass);
            this.tpWindow.Controls.Add(this.txtCaption);
            this.tpWindow.Controls.Add(this.txtOccurrence);
            this.tpWindow.Controls.Add(this.chkCloseApplication);
            this.tpWindow.Controls.Add(this.chkAutoFit);
            this.tpWindow.Controls.Add(this.finderPicture);
            this.tpWindow.Location = new System.Drawing.Point(4, 22);
            this.tpWindow.Name = "tpWindow";
            this.tpWindow.Size = new System.Drawing.Size(336, 382);
            this.tpWindow.TabIndex = 0;
            this.tpWindow.Text = "Window";
            // 
            // grpSearchTimes
            // 
            this.grpSearchTimes.Controls.Add(this.optWaitForever);
            this.grpSearchTimes.Controls.Add(this.optWaitingTime);
            this.grpSearchTimes.Controls.Add(this.lblMilliseconds);
            this.grpSearchTimes.Controls.Add(this.numSearchInterval);
            this.grpSearchTimes.Controls.Add(this.lblSeconds);
            this.grpSearchTimes.Controls.Add(this.numWaitingTime);
            this.grpSearchTimes.Controls.Add(this.lblSearchInterval);
            this.grpSearchTimes.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.grpSearchTimes.Location = new System.Drawing.Point(8, 272);
            this.grpSearchTimes.Name = "grpSearchTimes";
            this.grpSearchTimes.Size = new System.Drawing.Size(320, 104);
            this.grpSearchTimes.TabIndex = 20;
            this.grpSearchTimes.TabStop = false;
            this.grpSearchTimes.Text = "Window Searching Times";
            // 
            // lblMilliseconds
            // 
            this.lblMilliseconds.Location = new System.Drawing.Point(216, 24);
            this.lblMilliseconds.Name = "lblMilliseconds";
            this.lblMilliseconds.Size = new System.Drawing.Size(72, 23);
            this.lblMilliseconds.TabIndex = 23;
            this.lblMilliseconds.Text = "milliseconds.";
            this.lblMilliseconds.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // numSearchInterval
            // 
            this.numSearchInterval.Location = new System.Drawing.Point(160, 24);
            this.numSearchInterval.Maximum = new decimal(new int[] {
            5000,
            0,
            0,
            0});
            this.numSearchInterval.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numSearchInterval.Name = "numSearchInterval";
            this.numSearchInterval.Size = new System.Drawing.Size(48, 20);
            this.numSearchInterval.TabIndex = 22;
            this.numSearchInterval.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numSearchInterval.Validating += new System.ComponentModel.CancelEventHandler(this.TimeNumUpDowns_Validating);
            // 
            // lblSeconds
            // 
            this.lblSeconds.Location = new System.Drawing.Point(216, 48);
            this.lblSeconds.Name = "lblSeconds";
            this.lblSeconds.Size = new System.Drawing.Size(56, 23);
            this.lblSeconds.TabIndex = 21;
            this.lblSeconds.Text = "seconds.";
            this.lblSeconds.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // numWaitingTime
            // 
            this.numWaitingTime.Location = new System.Drawing.Point(160, 48);
            this.numWaitingTime.Maximum = new decimal(new int[] {
            120,
            0,
            0,
            0});
            this.numWaitingTime.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numWaitingTime.Name = "numWaitingTime";
            this.numWaitingTime.Size = new System.Drawing.Size(48, 20);
            this.numWaitingTime.TabIndex = 18;
            this.numWaitingTime.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.numWaitingTime.Validating += new System.ComponentModel.CancelEventHandler(this.TimeNumUpDowns_Validating);
            // 
            // lblSearchInterval
            // 
            this.lblSearchInterval.Location = new System.Drawing.Point(8, 24);
            this.lblSearchInterval.Name = "lblSearchInterval";
            this.lblSearchInterval.Size = new System.Drawing.Size(144, 24);
            this.lblSearchInterval.TabIndex = 20;
            this.lblSearchInterval.Text = "Interval between searches:";
            this.lblSearchInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblExplanation
            // 
            this.lblExplanation.Location = new System.Drawing.Point(8, 16);
            this.lblExplanation.Name = "lblExplanation";
            this.lblExplanation.Size = new System.Drawing.Size(320, 40);
            this.lblExplanation.TabIndex = 19;
            this.lblExplanation.Text = "Drag the finder tool over the window you wish to capture and release the mouse bu" +
                "tton.";
            // 
            // tpFile
            // 
            this.tpFile.Controls.Add(this.lblProcessName);
            this.tpFile.Controls.Add(this.txtProcessName);
            this.tpFile.Controls.Add(this.grpRunFilePolicy);
            this.tpFile.Controls.Add(this.txtArguments);
            this.tpFile.Controls.Add(this.lblArgument);
            this.tpFile.Controls.Add(this.lblFileName);
            this.tpFile.Controls.Add(this.txtFileName);
            this.tpFile.Location = new System.Drawing.Point(4, 22);
            this.tpFile.Name = "tpFile";
            this.tpFile.Size = new System.Drawing.Size(336, 382);
            this.tpFile.TabIndex = 1;
            this.tpFile.Text = "File";
            // 
            // lblProcessName
            // 
            this.lblProcessName.Location = new System.Drawing.Point(8, 40);
            this.lblProcessName.Name = "lblProcessName";
            this.lblProcessName.Size = new System.Drawing.Size(88, 24);
            this.lblProcessName.TabIndex = 19;
            this.lblProcessName.Text = "Process Name:";
            this.lblProcessName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtProcessName
            // 
            this.txtProcessName.BackColor = System.Drawing.Color.White;
            this.txtProcessName.Enabled = false;
            this.txtProcessName.ForeColor = System.Drawing.SystemColors.WindowText;
            this.txtProcessName.Location = new System.Drawing.Point(96, 40);
            this.txtProcessName.Name = "txtProcessName";
            this.txtProcessName.Size = new System.Drawing.Size(232, 20);
            this.txtProcessName.TabIndex = 20;
            this.txtProcessName.Text = "";
            // 
            // grpRunFilePolicy
            // 
            this.grpRunFilePolicy.Controls.Add(this.optRunAlways);
            this.grpRunFilePolicy.Controls.Add(this.optRunAuto);
            this.grpRunFilePolicy.Controls.Add(this.optRunNever);
            this.grpRunFilePolicy.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.grpRunFilePolicy.Location = new System.Drawing.Point(8, 120);
            this.grpRunFilePolicy.Name = "grpRunFilePolicy";
            this.grpRunFilePolicy.Size = new System.Drawing.Size(320, 104);
            this.grpRunFilePolicy.TabIndex = 18;
            this.grpRunFilePolicy.TabStop = false;
            this.grpRunFilePolicy.Text = "File Running Policy";
            // 
            // optRunAlways
            // 
            this.optRunAlways.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.optRunAlways.Location = new System.Drawing.Point(8, 24);
            this.optRunAlways.Name = "optRunAlways";
            this.optRunAlways.Size = new System.Drawing.Size(224, 24);
            this.optRunAlways.TabIndex = 15;
            this.optRunAlways.Text = "Always run the file before capturing.";
            // 
            // optRunAuto
            // 
            this.optRunAuto.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.optRunAuto.Location = new System.Drawing.Point(8, 48);
            this.optRunAuto.Name = "optRunAuto";
            this.optRunAuto.Size = new System.Drawing.Size(224, 24);
            this.optRunAuto.TabIndex = 16;
            this.optRunAuto.Text = "Run the file only if it is not already running.";
            // 
            // optRunNever
            // 
            this.optRunNever.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.optRunNever.Location = new System.Drawing.Point(8, 72);
            this.optRunNever.Name = "optRunNever";
            this.optRunNever.Size = new System.Drawing.Size(200, 24);
            this.optRunNever.TabIndex = 17;
            this.optRunNever.Text = "Never run the file before capturing.";
            // 
            // txtArguments
            // 
            this.txtArguments.Location = new System.Drawing.Point(144, 64);
            this.txtArguments.Name = "txtArguments";
            this.txtArguments.Size = new System.Drawing.Size(184, 20);
            this.txtArguments.TabIndex = 14;
            this.txtArguments.Text = "";
            // 
            // lblArgument
            // 
            this.lblArgument.Location = new System.Drawing.Point(8, 64);
            this.lblArgument.Name = "lblArgument";
            this.lblArgument.Size = new System.Drawing.Size(144, 24);
            this.lblArgument.TabIndex = 13;
            this.lblArgument.Text = "Command Line Arguments:";
            this.lblArgument.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnAbout
            // 
            this.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
            this.btnAbout.Location = new System.Drawing.Point(8, 424);
            this.btnAbout.Name = "btnAbout";
            this.btnAbout.TabIndex = 20;
            this.btnAbout.Text = "About...";
            this.btnAbout.Click += new System.EventHandler(this.btnAbout_Click);
            // 
            // optWaitingTime
            // 
            this.optWaitingTime.Location = new System.Drawing.Point(8, 48);
            this.optWaitingTime.Name = "optWaitingTime";
            this.optWaitingTime.Size = new System.Drawing.Size(144, 24);
            this.optWaitingTime.TabIndex = 24;
            this.optWaitingTime.Text = "Maximum waiting time:";
            // 
            // optWaitForever
            // 
            this.optWaitForever.Location = new System.Drawing.Point(8, 72);
            this.optWaitForever.Name = "optWaitForever";
            this.optWaitForever.TabIndex = 25;
            this.optWaitForever.Text = "Wait forever.";
            this.optWaitForever.CheckedChanged += new System.EventHandler(this.optWaitForever_CheckedChanged);
            // 
            // WindowFinderDlg
            // 
            this.AcceptButton = this.btnOK;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(362, 456);
            this.Controls.Add(this.btnAbout);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.tabProperties);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "WindowFinderDlg";
            this.Text = "Capture Panel";
            this.MouseUp += new System.Windows.Forms.MouseEventHandler(this.WindowFinderDlg_MouseUp);
            this.MouseMove += new System.Windows.Forms.MouseEventHandler(this.WindowFinderDlg_MouseMove);
            this.tabProperties.ResumeLayout(false);
            this.tpWindow.ResumeLayout(false);
            this.grpSearchTimes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.numSearchInterval)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.numWaitingTime)).EndInit();
            this.tpFile.ResumeLayout(false);
            this.grpRunFilePolicy.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion


        /// <summary>
        /// Path to the actual window sellected.
        /// </summary>
		public ArrayList SelectedWindowPath
		{
			get
			{
				return path;
			}
			set
			{
				path = value;
				// make sure not to load window information if
				// the path is empty.
				if (path.Count > 0)
				{
					// The last entry is the innermost window, so its caption, class and occurrence
					// are what the boxes show.
					this.txtCaption.Text = ((WindowInfo)path[path.Count - 1]).Caption;
					this.txtClass.Text = ((WindowInfo)path[path.Count - 1]).ClassName;
					this.txtOccurrence.Text = ((WindowInfo)path[path.Count - 1]).Occurrence.ToString();
				}
			}
		}


        /// <summary>
        /// The file name of the file that contains the actual window sellected. 
        /// </summary>
        public string SelectedWindowFileName
        {
			get
			{
                return fileName;
            }
			set
			{
                fileName = value;
                this.txtFileName.Text = value;
            }
		}
        public Panel.FileRunningPolicy RunFile
		{
			get
			{
                // The three radio buttons share a group box, so at most one is checked; when none
                // is checked the policy falls back to RunFileAuto.
                if(this.optRunAlways.Checked)
                    runFile = Panel.FileRunningPolicy.RunFileAlways;
                else if(this.optRunNever.Checked)
                    runFile = Panel.FileRunningPolicy.RunFileNever;
                else runFile = Panel.FileRunningPolicy.RunFileAuto;
                return runFile;
            }
			set
			{
                runFile = value;
				// Any value other than RunFileAlways or RunFileNever selects the auto option.
				if(runFile == Panel.FileRunningPolicy.RunFileAlways)
                    this.optRunAlways.Checked = true;
				else if(runFile == Panel.FileRunningPolicy.RunFileNever)
                    this.optRunNever.Checked = true;
                else
                    this.optRunAuto.Checked = true;
			}
        }
        /// <summary>
        /// AutoFit, ShowReleaseCapture and CloseApplication mirror their check boxes: the getter
        /// reads the box, and the setter writes both the field and the box.
        /// </summary>
        public bool AutoFit
		{
			get
			{
                autoFit = chkAutoFit.Checked;
                return autoFit;
            }
			set
			{
                autoFit = value;
                this.chkAutoFit.Checked = value;
            }
        }
        public bool ShowReleaseCapture
		{
			get
			{
                showReleaseCapture = chkShowReleaseCapture.Checked;
                return showReleaseCapture;
            }
			set
			{
                showReleaseCapture = value;
                this.chkShowReleaseCapture.Checked = value;
            }
		}
        public bool CloseApplication
		{
			get
			{
                closeApplication = chkCloseApplication.Checked;
                return closeApplication;
            }
			set
			{
                closeApplication = value;
                this.chkCloseApplication.Checked = value;
            }
		}
        /// <summary>
        /// CommandLineArgs and ProcessName follow the same pattern with text boxes. ProcessName's
        /// box is read-only and is filled only by DisplayWindowInfo or this setter.
        /// </summary>
        public string CommandLineArgs
        {
			get
			{
                arguments = this.txtArguments.Text;
                return arguments;
            }
            set
			{
                arguments = value;
                this.txtArguments.Text = value;
            }
        }
        public string ProcessName
        {
            get
			{
                processName = this.txtProcessName.Text;
                return processName;
            }
			set
			{
                processName = value;
                this.txtProcessName.Text = value;
            }
        }
        public int WaitingTime
        {
            get
            {
                // A disabled waiting-time box marks the wait-forever choice, which is reported as
                // -1; otherwise seconds become milliseconds, e.g. 30 gives 30000.
                if (this.numWaitingTime.Enabled)
                    waitingTime = (int)this.numWaitingTime.Value * 1000;
                else
                    waitingTime = -1;
                return waitingTime;
            }
            set
            {
                // -1 selects wait forever, whose CheckedChanged handler disables the box. Any
                // other value checks the timed option, which unchecks the other option and so
                // re-enables the box.
                if(value == -1)
                    this.optWaitForever.Checked = true;
                else
                {
                    this.optWaitingTime.Checked = true;
                    // Integer division drops the remainder, so 2500 shows 2 and reads back as
                    // 2000. The result must fall in the control's 1 to 120 range, which
                    // NumericUpDown enforces by throwing.
                    this.numWaitingTime.Value = value / 1000;
                }
                waitingTime = value;
            }
        }
        public int SearchInterval
        {
            get
            {
                // Taken as milliseconds, as its label says, within the control's 1 to 5000 range.
                // The setter writes the control directly, so it is bound by the same range.
                searchInterval = (int)this.numSearchInterval.Value;
                return searchInterval;
            }
            set
            {
                this.numSearchInterval.Value = value;
                searchInterval = value;
            }
        }

        private void WindowFinderDlg_MouseMove
			(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (searching)
			{
				// The form holds mouse capture during the search, so moves keep arriving while the
				// cursor is over other windows; WindowFromPoint resolves the window under that
				// screen position.
				IntPtr newFoundWindow = Win32.WindowFromPoint(Cursor.Position);

				// Skips the window already framed, any window belonging to this dialog, and the
				// window found by class name in CheckWindowValidity.
				if (CheckWindowValidity(newFoundWindow) == false)
					return;

                if (foundWindow != IntPtr.Zero)
				{
					// Erases the frame on the previous window before the new one is framed.
					RefreshWindow(foundWindow);
				}

				foundWindow = newFoundWindow;

				HighlightWindow(foundWindow);
				DisplayWindowInfo(foundWindow);
			}
		}

        /// <summary>
        /// Draws a frame around the specified window.
        /// </summary>
		private void HighlightWindow(IntPtr hWnd)
		{
			// The frame is drawn in window DC coordinates, whose origin is the window's top-left
			// corner including its non-client area, so 0,0,width,height outlines the whole window;
			// e.g. left 100 and right 400 give a rectangle 300 wide.
			Win32.RECT rectOld = new Win32.RECT();

		    // retrieve the dimensions of the specified window boundaries
		    Win32.GetWindowRect(hWnd, out rectOld);

			// get the DC for the specified window, including title and scroll bar if not client area window.
			IntPtr dc = Win32.GetWindowDC(hWnd);

			// Black pen 5 pixels wide. The pen and the stock object are selected into the DC, and
			// the objects they replace are saved for restoring.
			IntPtr hPen        = Win32.CreatePen(0, 5, (uint)Color.Black.ToArgb());
			IntPtr nullBrush   = Win32.GetStockObject(5);
			IntPtr hPenOld     = Win32.SelectObject(dc, hPen);
			IntPtr hBrushOld   = Win32.SelectObject(dc, nullBrush);
			int width  = rectOld.right - rectOld.left;
			int height = rectOld.bottom - rectOld.top;

			Win32.Rectangle(dc, 0, 0, width, height);

			//restore states
			Win32.SelectObject(dc, hPenOld);
			// The prior objects go back into the DC before the pen is deleted, so the pen is no
			// longer selected when it is freed; the DC is then released.
			Win32.SelectObject(dc, hBrushOld);
			Win32.DeleteObject(hPen);
			Win32.ReleaseDC(hWnd, dc);
		}

		private void DisplayWindowInfo(IntPtr hWnd)
		{
			// Rebuilds the stored path for every newly found window, so the dialog reports the
			// last window the cursor passed over.
			path = GetPath(hWnd);

            IntPtr processID;
            // The out value is the process id, while the return value is the thread id and is only
            // tested for zero; on zero, file and process name are cleared instead of looked up.
            if(Win32.GetWindowThreadProcessId(hWnd, out processID) == 0)
            {
                fileName = "";
                processName = "";
            }
            else
            {
                Process process = Process.GetProcessById(processID.ToInt32());
                // The main module of a process this one may not read gives an empty file name.
                try
                {
                    fileName = process.MainModule.FileName;
                }
                catch(Win32Exception)
                {
                    fileName = "";
                }
                processName = process.ProcessName;
            }
			// The boxes are filled from the last path entry, which is the window itself.
			this.txtFileName.Text = fileName;
			this.txtCaption.Text  = ((WindowInfo)path[path.Count - 1]).Caption;
			this.txtClass.Text    = ((WindowInfo)path[path.Count - 1]).ClassName;
			this.txtOccurrence.Text  = ((WindowInfo)path[path.Count - 1]).Occurrence.ToString();
            this.txtProcessName.Text = processName;
		}

		/// <summary>
		/// Builds the path by recursion on GetParent. The window's own entry is added first; unless
		/// it has no parent, the parent's whole path is then inserted in front, so the list runs
		/// from the top-level window down. Class names and captions are read into 100-character
		/// buffers, so longer ones are cut to 99 characters.
		/// </summary>
		private ArrayList GetPath(IntPtr hWnd)
		{
			ArrayList path = new ArrayList();

			string className;
		    StringBuilder lpClassName = new StringBuilder(100);
			if(Win32.GetClassName(hWnd, lpClassName, 100) == 0)
        		className = "";
			else
			    className = lpClassName.ToString();


			string windowText;
			StringBuilder lpWindowText = new StringBuilder(100);
			if(Win32.GetWindowText(hWnd, lpWindowText, 100) == 0)
        		windowText = "";
			else
				windowText = lpWindowText.ToString();

			IntPtr parentWindow = Win32.GetParent(hWnd);
            // Occurrence counts this window among siblings sharing its parent, class and caption.
            // FindWindowEx returns the first such sibling: if that is the window itself the count
            // stays 1, otherwise enumWindowProc counts the earlier matches. E.g. for the third of
            // three identical Edit siblings, two matches precede it and the count ends at 3.
            childIndex = 1;			
            if (Win32.FindWindowEx(parentWindow, IntPtr.Zero, className, windowText) != hWnd)
				Win32.EnumChildWindows(parentWindow, new Win32.EnumWindowsProc(enumWindowProc), hWnd);

			WindowInfo info;
			info.Caption   = windowText;
			info.ClassName = className;
			info.Occurrence= childIndex;

			path.Add(info);

			// make the top of the window heirachy at the beginning of list			
			if (!IsTopLevel(hWnd))
			{
				path.InsertRange(0, GetPath(parentWindow));
			}

			return path;
		}

		private bool IsTopLevel(IntPtr hWnd)
		{
			// A window with no parent counts as top level and ends the recursion in GetPath.
			return Win32.GetParent(hWnd) == IntPtr.Zero ? true : false;
		}

		private void FindParentInfo(IntPtr hWnd)
		{
		}

		
		/// <summary>
		/// Callback for EnumChildWindows, with the target window passed as lParam. Enumeration also
		/// reaches grandchildren, so only windows sharing the target's parent are compared.
		/// Returning false on reaching the target stops the enumeration, so only siblings before it
		/// are counted.
		/// </summary>
		private bool enumWindowProc(IntPtr hWnd, IntPtr lParam)
		{			
			if(Win32.GetParent(hWnd) == Win32.GetParent(lParam))
			{
				if(hWnd == lParam)
					return false;
					
				string className1;
				StringBuilder lpClassName1 = new StringBuilder(100);
				if(Win32.GetClassName(hWnd, lpClassName1, 100) == 0)
        			className1 = "";
				else 
					className1 = lpClassName1.ToString();

			
				string windowText1;
				StringBuilder lpWindowText1 = new StringBuilder(100);
				if(Win32.GetWindowText(hWnd, lpWindowText1, 100) == 0)
					windowText1 = "";
				else
					windowText1 = lpWindowText1.ToString();


				string className2;
				StringBuilder lpClassName2 = new StringBuilder(100);
				if(Win32.GetClassName(lParam, lpClassName2, 100) == 0)
					className2 = "";
				else 
					className2 = lpClassName2.ToString();

			
				string windowText2;
				StringBuilder lpWindowText2 = new StringBuilder(100);
				if(Win32.GetWindowText(lParam, lpWindowText2, 100) == 0)
					windowText2 = "";
				else
					windowText2 = lpWindowText2.ToString();

				// A sibling with the same caption and class as the target raises the occurrence by
				// one.
				if(windowText1 == windowText2 && className1 == className2)
					childIndex++;
			}

			return true;
		}	


		private bool CheckWindowValidity(IntPtr newFoundWindow)
		{
			// Returning false for the current window avoids redrawing the frame on every move
			// within the same window.
			if (newFoundWindow == foundWindow)
				return false;

			// if the finder tool, it ignored of course.
			if (Win32.GetAncestor(newFoundWindow, Win32.GA_ROOT) == this.Handle)
				return false;

			// whereas, if the window is sidebar's window, it is ignored for sure.
			if (newFoundWindow == Win32.FindWindow("SidebarWndv10", null))
				return false;

			return true;
		}

        /// <summary>
        /// Refresh repaints the previously found window to its original drawing
        /// </summary>
		private void RefreshWindow(IntPtr hWnd)
		{
			Win32.InvalidateRect(hWnd, IntPtr.Zero, true);// this should always be used with
			Win32.UpdateWindow(hWnd);                     // this two functions in pair.

			// RDW_FRAME | RDW_UPDATENOW | RDW_ALLCHILDREN | RDW_INVALIDATE
			uint flags = 0x0400 | 0x0100 | 0x0080 | 0x0001;
			// A second pass that also repaints the non-client frame and every child, so a
			// highlight drawn over the title bar and child windows is cleared.
			Win32.RedrawWindow(hWnd, IntPtr.Zero, IntPtr.Zero, flags);
		}
		private void finderPicture_MouseDown
			(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			this.searching = true;
			// Capturing the mouse routes later moves and the release to this form, whose handlers
			// carry on the search.
			this.Capture = true;
            // Centres the cursor on the 32-pixel finder icon. The icon sits inside tpWindow, so
            // its location is converted to screen coordinates through that page.
            Cursor.Position = this.tpWindow.PointToScreen(new Point(this.finderPicture.Location.X + 15,
                                                                  this.finderPicture.Location.Y + 18));
            Assembly assembly = this.GetType().Assembly;
            Stream stream = assembly.GetManifestResourceStream("CapturePanel.BullsEyeCursor.cur");
            this.Cursor = new Cursor(stream);
            stream = assembly.GetManifestResourceStream("CapturePanel.findere.bmp");
            // The idle bitmap is disposed before the busy image replaces it; MouseUp swaps them
            // back the same way.
            this.finderPicture.BackgroundImage.Dispose();
            this.finderPicture.BackgroundImage = new Bitmap(stream);
        }

		private void WindowFinderDlg_MouseUp
			(object sender, System.Windows.Forms.MouseEventArgs e)
		{
            if (this.searching)
            {
                this.searching = false;
                this.Capture = false;
                // The bullseye cursor is detached from the form before it is disposed.
                Cursor bullsEye = this.Cursor;
                this.Cursor = Cursors.Default;
                bullsEye.Dispose();
                Assembly assembly = this.GetType().Assembly;
                Stream stream = assembly.GetManifestResourceStream("CapturePanel.finderf.bmp");
                this.finderPicture.BackgroundImage.Dispose();
                this.finderPicture.BackgroundImage = new Bitmap(stream);
                // Clears the frame left on the last found window; the handle and path stay set for
                // the caller to read.
                this.RefreshWindow(this.foundWindow);
            }
        }

        private void btnOK_Click(object sender, System.EventArgs e)
        {
                
        }

        private void btnAbout_Click(object sender, System.EventArgs e)
        {
            MessageBox.Show("Application Capture Panel version 3.\nDesigner and programmer: Solneza.",
                "About Application Capture Panel", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Cancels leaving either time box while its value lies outside that box's own minimum and
        /// maximum.
        /// </summary>
        private void TimeNumUpDowns_Validating(object sender, CancelEventArgs e)
        {
            NumericUpDown numUpDown = (NumericUpDown)sender;
            if(numUpDown.Value > numUpDown.Maximum || numUpDown.Value < numUpDown.Minimum)
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// The WaitingTime getter reads this enabled state to tell a timed wait from waiting
        /// forever.
        /// </summary>
        private void optWaitForever_CheckedChanged(object sender, EventArgs e)
        {
            if(this.optWaitForever.Checked)
                this.numWaitingTime.Enabled = false;
            else
                this.numWaitingTime.Enabled = true;
        }
    }
}
