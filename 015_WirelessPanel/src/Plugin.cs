/*
 * Registers the WirelessPanel panel class with the sidebar on load and builds a Panel when the
 * sidebar asks for that class.
 */
using DesktopSidebar;

namespace WirelessPanel
{
	public class Plugin : IPlugin, IPanelCreator
	{
		public Plugin()
		{
		}
		public void Unload()
		{
		}
		
		public void OnPluginLoaded(string plugin)
		{
		}

		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
		{
			author = "gardarex";
			authorEMail = "";
			description = "Shows current SSID and Signal Strength.";
			homepage = "";
			
			// This class name must match the string that CreatePanel tests.
			Sidebar.RegisterPanel("WirelessPanel", "Wireless Monitor", "Shows 802.11 SSID and Signal Strength.", 0, null, 
				"PERFORMANCE_TICKET", null, "", "", pluginCookie);
		}

		private void InitializeComponent()
		{
		}

		public void CreatePanel(ref IPanel panel, string panelClass)
		{
			// For any other class name, panel is left unchanged.
			if (panelClass == "WirelessPanel")
				panel = new Panel();
		}
	}
}
