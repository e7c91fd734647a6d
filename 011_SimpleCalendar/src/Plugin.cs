/*
 * Entry point the sidebar host loads. Load reports descriptive strings and registers one panel
 * class, "SimpleCalendar", under an icon. CreatePanel then builds a Panel whenever the host asks
 * for that class; the other lifecycle methods do nothing.
 */
using System.Drawing;
using System.Windows.Forms;

namespace SimpleCalendar
{
	public class Plugin : DesktopSidebar.IPlugin, DesktopSidebar.IPanelCreator
	{
		#region Constructor

		public Plugin()
		{
		}

		#endregion

		#region IPlugin implementation

		public void Unload()
		{
		}

		public void OnPluginLoaded(string plugin)
		{
		}

		public void Load(out string author, out string authorEMail, out string description,
						 out string homepage, int sidebarBuild, DesktopSidebar.Sidebar Sidebar,
						 DesktopSidebar.IXmlNode pluginConfig, int pluginCookie)
		{			
			author = "SolvaDor";
			authorEMail = "";
			description = "A simple calendar.";
			homepage = "";

			// Loads the bitmap as a resource found through this type's namespace; pure green
			// becomes the transparent mask colour.
			Bitmap icon = new Bitmap(this.GetType(), "icon.bmp");
			ImageList imageList = new ImageList();
			imageList.Images.Add(icon, Color.FromArgb(0, 255, 0));
			Sidebar.RegisterPanel("SimpleCalendar", "Simple Calendar", "A simple calendar.", (int)imageList.Handle,
				"0", "Third Party .Net Panels", "0", "", "", pluginCookie);

			// Both are freed as soon as RegisterPanel returns, so the image list handle is live
			// only during that call.
			imageList.Dispose();
			icon.Dispose();
		}

		#endregion
		#region IPanelCreator implementation

		public void CreatePanel(ref DesktopSidebar.IPanel panel, string panelClass)
		{
			// Any other class name leaves panel unchanged.
			if (panelClass == "SimpleCalendar")
				panel = new SimpleCalendar.Panel();
		}

		#endregion
	}
}
