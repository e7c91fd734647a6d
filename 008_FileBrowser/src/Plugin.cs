using System.Drawing;
using System.Windows.Forms;
using DesktopSidebar;

namespace FileBrowser
{
	/// <summary>
	/// Plugin entry point. It registers the "FileBrowser" panel class and creates a Panel when
	/// asked.
	/// </summary>
	public class Plugin: IPlugin, IPanelCreator
	{
		public Plugin() { }
        
		// called before the plugin is unloaded.
		public void Unload() { }

		// called when a plugin is loaded.
		public void OnPluginLoaded(string plugin) { }
	
		// called when the plugin is loaded. register your panels etc. here.
		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
		{
			author = "Sample Author";
			authorEMail = "";
			description = "A file browser panel, similar to Windows Explorer.";
			homepage = "";
			
			// Loads the embedded resource icon.bmp from the namespace of the Plugin type.
			Bitmap bitmap = new Bitmap(this.GetType(), "icon.bmp");
			ImageList icons = new ImageList();
			// Pure green pixels become transparent.
			icons.Images.Add(bitmap, Color.FromArgb(0x00, 0xFF, 0x00));

			// The class name "FileBrowser" must match the check in CreatePanel.
			Sidebar.RegisterPanel("FileBrowser", "File Browser", "A file browser panel, similar to Windows Explorer.", icons.Handle.ToInt32(), "0", "Third Party .Net Panels", "0","","",pluginCookie);
			
			icons.Dispose();
			bitmap.Dispose();
		}
		//end Load		
	
		// called when someone tries to create your panel(s).
		public void CreatePanel(ref IPanel panel, string panelClass)
		{
			// Any other class name leaves panel unchanged.
			if (panelClass == "FileBrowser")
				panel = new Panel();
		}
	}
}
