/*
 * Modal text prompt: the constructor puts the caption in the title bar, the instructions in a
 * centred label and a default value into the text box. OK, or Enter through AcceptButton, copies
 * the box text into strReturn, which Result exposes. The buttons' DialogResult values end a
 * ShowDialog call.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

public class JGInput : System.Windows.Forms.Form
{
    #region " Windows Forms Designer generated code "

    public JGInput(string Caption, string Instructions, string Default) : base()
    {
        //This call is required by the Windows Forms Designer.
        InitializeComponent();

        //Add any constructor code after InitializeComponent call
        Text = Caption;
        lblInstructions.Text = Instructions;
        txtReturn.Text = Default;
    }

    //Form overrides dispose to clean up the component list.
    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }
    private System.Windows.Forms.Label lblInstructions;
    private System.Windows.Forms.Button btnOK;
    private System.Windows.Forms.Button btnCancel;
    private System.Windows.Forms.TextBox txtReturn;


    //Required by the Windows Form Designer
    private System.ComponentModel.Container components = null;

    //NOTE: The following procedure is required by the Windows Form Designer
    //It can be modified using the Windows Form Designer.  
    //Do not modify it using the code editor.
    private void InitializeComponent()
    {
        this.lblInstructions = new System.Windows.Forms.Label();
        this.txtReturn = new System.Windows.Forms.TextBox();
        this.btnOK = new System.Windows.Forms.Button();
        this.btnCancel = new System.Windows.Forms.Button();
        this.SuspendLayout();
        //
        //lblInstructions
        //
        this.lblInstructions.Location = new System.Drawing.Point(0, 8);
        this.lblInstructions.Name = "lblInstructions";
        this.lblInstructions.Size = new System.Drawing.Size(296, 24);
        this.lblInstructions.TabIndex = 0;
        this.lblInstructions.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        //
        //txtReturn
        //
        this.txtReturn.Location = new System.Drawing.Point(6, 40);
        this.txtReturn.Name = "txtReturn";
        this.txtReturn.Size = new System.Drawing.Size(282, 20);
        this.txtReturn.TabIndex = 1;
        this.txtReturn.Text = "";
        //
        //btnOK
        //
        this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
        this.btnOK.Location = new System.Drawing.Point(120, 72);
        this.btnOK.Name = "btnOK";
        this.btnOK.Size = new System.Drawing.Size(80, 24);
        this.btnOK.TabIndex = 2;
        this.btnOK.Text = "OK";
        this.btnOK.Click += new System.EventHandler(btnOK_Click);
        //
        //btnCancel
        //
        this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
        this.btnCancel.Location = new System.Drawing.Point(208, 72);
        this.btnCancel.Name = "btnCancel";
        this.btnCancel.Size = new System.Drawing.Size(80, 24);
        this.btnCancel.TabIndex = 3;
        this.btnCancel.Text = "Cancel";
        this.btnCancel.Click += new System.EventHandler(btnCancel_Click);
        //
        //JGInput
        //
        this.AcceptButton = this.btnOK;
        this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
        this.CancelButton = this.btnCancel;
        this.ClientSize = new System.Drawing.Size(298, 104);
        this.ControlBox = false;
        this.Controls.Add(this.btnCancel);
        this.Controls.Add(this.btnOK);
        this.Controls.Add(this.txtReturn);
        this.Controls.Add(this.lblInstructions);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MinimizeBox = false;
        this.Name = "JGInput";
        this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
        this.Text = "JGInput";
        this.ResumeLayout(false);

    }
    #endregion

    private string strReturn;

    private void btnOK_Click(System.Object sender, System.EventArgs e)
    {
        // Only this handler sets strReturn. After Cancel or Escape, Result is null; after OK it
        // holds the text, which may be empty.
        strReturn = txtReturn.Text;
    }

    private void btnCancel_Click(System.Object sender, System.EventArgs e)
    {
        Close();
    }

    /// <summary>
    /// Read this after ShowDialog returns. Test for null, not for an empty string, to tell a
    /// cancelled prompt from an empty answer.
    /// </summary>
    public string Result
    {
        get { return strReturn; }
    }

}
