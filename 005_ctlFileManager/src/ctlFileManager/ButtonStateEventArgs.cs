/*
 * Event data carrying a button name and whether that button should be enabled. Both values are
 * fixed at construction and are read-only afterwards.
 */
using System;
using System.Windows.Forms;

namespace ctlFileManager
{
    public class ButtonStateEventArgs : EventArgs
    {
        private string buttonName;
        private bool enabled;

        public ButtonStateEventArgs(string buttonName, bool enabled)
        {
            this.buttonName = buttonName;
            this.enabled = enabled;
        }

        public string ButtonName
        {
            get { return buttonName; }
        }

        public bool Enabled
        {
            get { return enabled; }
        }
    }
}
