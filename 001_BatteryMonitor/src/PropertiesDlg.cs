/*
 * Modal dialog for editing the refresh interval in whole seconds, between 1 and 10000. It converts
 * to and from the milliseconds the panel timer uses. OK and Cancel close it through their
 * DialogResult values, which the caller checks.
 */
namespace BatteryMonitor
{
    using System;
    using System.Drawing;
    using System.ComponentModel;
    using System.Windows.Forms;
    using DesktopSidebar;

    public class PropertiesDlg : System.Windows.Forms.Form
    {
        private System.Windows.Forms.NumericUpDown nudInterval;
        private System.Windows.Forms.Label lblUpdateInterval;
        private System.Windows.Forms.Label lblSeconds;
        private System.Windows.Forms.Button btnAbout;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnOK;


        private System.ComponentModel.Container components = null;

        public PropertiesDlg()
        {

            InitializeComponent();
        }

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

        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.nudInterval = new System.Windows.Forms.NumericUpDown();
            this.lblUpdateInterval = new System.Windows.Forms.Label();
            this.lblSeconds = new System.Windows.Forms.Label();
            this.btnAbout = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.nudInterval)).BeginInit();
            this.SuspendLayout();
            // 
            // nudInterval
            // 
            this.nudInterval.Location = new System.Drawing.Point(96, 8);
            this.nudInterval.Maximum = new System.Decimal(new int[] {
																		10000,
																		0,
																		0,
																		0});
            this.nudInterval.Minimum = new System.Decimal(new int[] {
																		1,
																		0,
																		0,
																		0});
            this.nudInterval.Name = "nudInterval";
            this.nudInterval.Size = new System.Drawing.Size(64, 20);
            this.nudInterval.TabIndex = 1;
            this.nudInterval.Value = new System.Decimal(new int[] {
																	  1,
																	  0,
																	  0,
																	  0});
            // 
            // lblUpdateInterval
            // 
            this.lblUpdateInterval.Location = new System.Drawing.Point(8, 8);
            this.lblUpdateInterval.Name = "lblUpdateInterval";
            this.lblUpdateInterval.Size = new System.Drawing.Size(88, 24);
            this.lblUpdateInterval.TabIndex = 2;
            this.lblUpdateInterval.Text = "Update interval:";
            this.lblUpdateInterval.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblSeconds
            // 
            this.lblSeconds.Location = new System.Drawing.Point(160, 8);
            this.lblSeconds.Name = "lblSeconds";
            this.lblSeconds.Size = new System.Drawing.Size(56, 23);
            this.lblSeconds.TabIndex = 3;
            this.lblSeconds.Text = "seconds.";
            this.lblSeconds.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnAbout
            // 
            this.btnAbout.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnAbout.Location = new System.Drawing.Point(8, 136);
            this.btnAbout.Name = "btnAbout";
            this.btnAbout.TabIndex = 4;
            this.btnAbout.Text = "About...";
            this.btnAbout.Click += new System.EventHandler(this.btnAbout_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnCancel.Location = new System.Drawing.Point(208, 136);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.TabIndex = 5;
            this.btnCancel.Text = "Cancel";
            // 
            // btnOK
            // 
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnOK.Location = new System.Drawing.Point(128, 136);
            this.btnOK.Name = "btnOK";
            this.btnOK.TabIndex = 6;
            this.btnOK.Text = "OK";
            // 
            // PropertiesDlg
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(292, 166);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAbout);
            this.Controls.Add(this.lblSeconds);
            this.Controls.Add(this.lblUpdateInterval);
            this.Controls.Add(this.nudInterval);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Name = "PropertiesDlg";
            this.Text = "PropertiesDlg";
            ((System.ComponentModel.ISupportInitialize)(this.nudInterval)).EndInit();
            this.ResumeLayout(false);

        }
        #endregion

        private void btnAbout_Click(object sender, System.EventArgs e)
        {
            MessageBox.Show("Battery Monitor Performance Ticket version 1.\nDesigner and programmer: SolvaDor.", 
                "About Battery Monitor", MessageBoxButtons.OK, MessageBoxIcon.Information);
        }

        /// <summary>
        /// Milliseconds. Reading multiplies the seconds shown by 1000, so 30 becomes 30000. Writing
        /// divides by 1000 and drops the remainder, so 30500 shows as 30. A value below 1000 gives
        /// 0, which is below the spinner's Minimum of 1, and NumericUpDown rejects out-of-range
        /// values.
        /// </summary>
        public int UpdateInterval
        {
            get {return 1000 * (int)nudInterval.Value;}
            set {nudInterval.Value = value/1000;}
        }
    }
}
