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

        public static Host Start(string settings, params Type[] plugins)
        {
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
