// Stand-in for the outside clipboard change notifier 003 uses (no registry serves it). Windows
// sends a clipboard-change message to the window it is assigned; Mono sends none, so Install polls
// the clipboard on a Windows Forms timer and raises ClipboardChanged when its content changes.
using System;
using System.Drawing;
using System.Text;
using System.Windows.Forms;

namespace SelsalioConsultancy.Components.Clipboard
{
    public class ClipboardChangeNotifier : NativeWindow
    {
        public event EventHandler ClipboardChanged;

        readonly Timer poll = new Timer { Interval = 250 };
        string last;
        Form owner;

        public ClipboardChangeNotifier()
        {
            poll.Tick += delegate
            {
                // No window, no notifications: polling ends with the form it was assigned.
                if (owner != null && owner.IsDisposed) { poll.Stop(); return; }
                string now = Snapshot();
                if (now == last) return;
                last = now;
                if (ClipboardChanged != null) ClipboardChanged(this, EventArgs.Empty);
            };
        }

        /// <summary>Starts watching from the clipboard's present content.</summary>
        public void Install()
        {
            foreach (Form form in Application.OpenForms)
                if (form.IsHandleCreated && form.Handle == Handle) owner = form;
            last = Snapshot();
            poll.Start();
        }

        public void ClearClipboard()
        {
            System.Windows.Forms.Clipboard.Clear();
        }

        /// <summary>What tells one clipboard content from another: its formats and their data.</summary>
        static string Snapshot()
        {
            IDataObject data;
            try { data = System.Windows.Forms.Clipboard.GetDataObject(); }
            catch (Exception) { return null; }
            if (data == null) return "";
            StringBuilder text = new StringBuilder(string.Join("|", data.GetFormats()));
            foreach (string format in new[] { DataFormats.UnicodeText, DataFormats.Rtf, DataFormats.FileDrop, DataFormats.Bitmap })
            {
                object value = data.GetDataPresent(format) ? data.GetData(format) : null;
                Bitmap bitmap = value as Bitmap;
                if (bitmap != null) text.Append('|').Append(bitmap.Width).Append('x').Append(bitmap.Height).Append(bitmap.GetHashCode());
                else if (value is string[]) text.Append('|').Append(string.Join("|", (string[])value));
                else if (value != null) text.Append('|').Append(value);
            }
            return text.ToString();
        }
    }
}
