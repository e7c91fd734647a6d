/*
 * Registers the Start Menu panel type with the sidebar during Load, using an icon list built from
 * an embedded bitmap. It then creates a Panel whenever the sidebar asks for the StartMenu class.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Resources;
using DesktopSidebar;

namespace StartMenu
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

		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild, DesktopSidebar.Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
		{
			author = "Sample Author";
			authorEMail = "";
			description = "A panel to emulate the 'start' button.";
			homepage = "";

			Bitmap icon = new Bitmap(this.GetType(), "icon.bmp");
			ImageList imageList = new ImageList();
			// Pure green pixels in the bitmap are treated as transparent.
			imageList.Images.Add(icon, Color.FromArgb(0, 255, 0));

			Sidebar.RegisterPanel("StartMenu", "Start Menu", "A panel to emulate the 'start' button.", (int)imageList.Handle, "0", "system_cat", "0", "", "", pluginCookie);
			imageList.Dispose();
			icon.Dispose();
		}
		public void CreatePanel(ref IPanel panel, string panelClass)
		{
			// Any other class name leaves panel untouched, so the caller keeps whatever it passed
			// in.
			if (panelClass == "StartMenu")
				panel = new Panel();
		}
	}
}
