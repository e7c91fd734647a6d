/*
 * Hosts a hidden, borderless window that relays clipboard changes to the owning ClipboardPanel.
 * When the form loads, it creates a clipboard change notifier, attaches it to the form's window
 * handle and installs it. Each change it reports is passed on to the panel's ClipboardChanged.
 * ClearClipboard works only after Load has run, because the notifier is null until then.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ClipboardViewer
{
	/// <summary>
	/// Summary description for ClipboardNotificationForm.
	/// </summary>
    public class ClipboardNotificationForm : System.Windows.Forms.Form
    {
        private ClipboardPanel m_Parent;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// Stays null until the form's Load handler runs, so code must not reach it earlier.
        /// </summary>
        private SelsalioConsultancy.Components.Clipboard.ClipboardChangeNotifier m_clipChange = null;

        public ClipboardNotificationForm(ClipboardPanel parent)
        {
            m_Parent = parent;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(104, 0);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ClipboardNotificationForm";
            this.ShowInTaskbar = false;
            this.Text = "ClipboardNotificationForm";
            this.Load += new System.EventHandler(this.ClipboardNotificationForm_Load);

        }
        #endregion

        private void ClipboardNotificationForm_Load(object sender, System.EventArgs e)
        {
            // Create clipboard change notifier
            m_clipChange = new SelsalioConsultancy.Components.Clipboard.ClipboardChangeNotifier();
            m_clipChange.ClipboardChanged += new System.EventHandler(clipChange_ClipboardChanged);
            m_clipChange.AssignHandle(this.Handle);
            m_clipChange.Install();
        }

        protected override void OnHandleCreated(EventArgs e)
        {
            base.OnHandleCreated(e);

            // The first handle is created before Load, when the notifier does not exist yet, so
            // nothing happens then. If the handle is recreated later, the notifier is attached to
            // the new handle and installed again.
            if (m_clipChange != null)
            {
                m_clipChange.AssignHandle(this.Handle);
                m_clipChange.Install();
            }
        }

        private void clipChange_ClipboardChanged(object sender, EventArgs e)
        {
            // Pending window messages are processed before the panel is told that the clipboard
            // changed.
            Application.DoEvents();
            m_Parent.ClipboardChanged();
        }

        public void ClearClipboard()
        {
            m_clipChange.ClearClipboard();
        }
    }
}
