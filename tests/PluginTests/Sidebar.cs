using System;
using System.IO;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PluginTests
{
    /// <summary>Starts the stand-in host as the program does, on a settings file of the test's own.</summary>
    public static class Sidebar
    {
        public static string NewSettings()
        {
            return Path.Combine(Path.GetTempPath(), "sidebar-" + Guid.NewGuid().ToString("N") + ".xml");
        }

        /// <summary>Windows an earlier test's plug-ins left open go, as when the program ends.</summary>
        public static void CloseLeftovers()
        {
            foreach (Form form in new System.Collections.ArrayList(Application.OpenForms)) form.Dispose();
        }

        public static Host Start(string settings, params Type[] plugins)
        {
            CloseLeftovers();
            Host host = new Host(settings);
            foreach (Type plugin in plugins) host.LoadPlugin(plugin.Assembly.Location);
            host.Window.Show();
            host.CreatePanels();
            Pump();
            return host;
        }

        /// <summary>Closes the host as on exit (save, close, unload) and starts it again on the same settings.</summary>
        public static Host Restart(Host host, params Type[] plugins)
        {
            host.Close();
            host.Window.Dispose();
            return Start(host.SettingsPath, plugins);
        }

        public static void Pump(int milliseconds = 50)
        {
            DateTime end = DateTime.Now.AddMilliseconds(milliseconds);
            do { Application.DoEvents(); System.Threading.Thread.Sleep(5); } while (DateTime.Now < end);
        }

        /// <summary>Once a form that matches is shown (a modal dialog or message box), acts on it; disposing the timer stops the wait.</summary>
        public static Timer WhenShown(Func<Form, bool> match, Action<Form> act)
        {
            Timer timer = new Timer { Interval = 50 };
            timer.Tick += delegate
            {
                foreach (Form form in Application.OpenForms)
                    if (form.Visible && match(form)) { timer.Dispose(); act(form); return; }
            };
            timer.Start();
            return timer;
        }

        public static void WhenShown<T>(Action<T> act) where T : Form
        {
            WhenShown(form => form is T, form => act((T)form));
        }

        /// <summary>Opens the panel's Properties from its menu, acts on the dialog and leaves it with the button named answer.</summary>
        public static void Properties<T>(Host host, string answer, Action<T> act) where T : Form
        {
            WhenShown<T>(dialog => { act(dialog); Click(dialog, answer); });
            Choose(host.Panels[0], "Properties...");
        }

        /// <summary>Answers the message box that shows text by clicking its button named answer.</summary>
        public static Timer AnswerMessage(string text, string answer, Action<string> seen = null)
        {
            return WhenShown(form => form.GetType().Name == "MessageBoxForm" && Texts(form).Contains(text), form =>
            {
                if (seen != null) seen(Texts(form));
                Click(form, answer);
            });
        }

        static string Texts(Control control)
        {
            string text = control.Text + "\n";
            foreach (Control child in control.Controls) text += Texts(child);
            return text + GetMessageText(control);
        }

        static string GetMessageText(Control control)
        {
            System.Reflection.FieldInfo field = control.GetType().GetField("msgbox_text", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance);
            return field == null ? "" : (string)field.GetValue(control);
        }

        /// <summary>Clicks the button whose text (an ampersand aside) or name is text.</summary>
        public static void Click(Control root, string text)
        {
            Button button = Find<Button>(root, b => b.Text.Replace("&", "") == text || b.Name == text);
            Assert.NotNull(button);
            button.PerformClick();
        }

        /// <summary>A left click on the control, as the user makes it.</summary>
        public static void ClickOn(Control control) { Raise(control, "OnClick", EventArgs.Empty); }

        /// <summary>Raises one of the control's events (OnClick, OnMouseHover, ...) as Windows Forms does.</summary>
        public static void Raise(Control control, string method, EventArgs args)
        {
            control.GetType().GetMethod(method, System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                .Invoke(control, new object[] { args });
        }

        /// <summary>Right-click on the panel's caption (or at a point on the screen), then the menu item named text.</summary>
        public static void Choose(PanelSite site, string text, System.Drawing.Point at = default(System.Drawing.Point))
        {
            foreach (ToolStripItem item in site.Menu(at).Items)
                if (item.Text == text) { item.PerformClick(); return; }
            Assert.Fail("no menu item " + text);
        }

        /// <summary>What the screen shows in the area.</summary>
        public static System.Drawing.Bitmap FromScreen(System.Drawing.Rectangle area)
        {
            System.Drawing.Bitmap shot = new System.Drawing.Bitmap(area.Width, area.Height);
            using (System.Drawing.Graphics graphics = System.Drawing.Graphics.FromImage(shot))
                graphics.CopyFromScreen(area.Location, System.Drawing.Point.Empty, area.Size);
            return shot;
        }

        /// <summary>What the control shows on the screen, once the window has painted.</summary>
        public static System.Drawing.Bitmap Shot(Control control)
        {
            Pump(300);
            return FromScreen(control.RectangleToScreen(control.ClientRectangle));
        }

        public static T Find<T>(Control root, Func<T, bool> match) where T : Control
        {
            if (root is T && match((T)root)) return (T)root;
            foreach (Control child in root.Controls)
            {
                T found = Find<T>(child, match);
                if (found != null) return found;
            }
            return null;
        }

        public static T Named<T>(Control root, string name) where T : Control
        {
            return Find<T>(root, c => c.Name == name);
        }

        public static T Find<T>(Control root) where T : Control
        {
            if (root is T) return (T)root;
            foreach (Control child in root.Controls)
            {
                T found = Find<T>(child);
                if (found != null) return found;
            }
            return null;
        }
    }
}
