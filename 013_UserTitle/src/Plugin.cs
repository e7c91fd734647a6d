using System;

namespace UserTitle
{
	/// <summary>
	/// The sidebar calls Load once to register the panel type, then calls CreatePanel for each
	/// panel it builds.
	/// </summary>
	public class Plugin : DesktopSidebar.IPlugin, DesktopSidebar.IPanelCreator
	{
		/// <summary>
		/// Constructor
		/// </summary>
		public Plugin()
		{
		}

		/// <summary>
		/// Called when the sidebar is shutting down. Use this opportunity
		/// to unload any resources you are using.
		/// </summary>
		public void Unload() {
		}

		/// <summary>
		/// Called by the sidebar when another plugin has been loaded
		/// </summary>
		/// <param name="plugin">The DLL name of the plugin that has just been loaded (without extension)</param>
		public void OnPluginLoaded(string plugin) {
		}

		/// <summary>
		/// Called by the sidebar after construction to load the plugin
		/// </summary>
		/// <param name="author">The name of the author of the plugin</param>
		/// <param name="authorEMail">The email of the author of the plugin</param>
		/// <param name="description">A description of the plugin</param>
		/// <param name="homepage">The plugin's homepage or download URL</param>
		/// <param name="Sidebar"></param>
		/// <param name="pluginConfig">The plugin configuration object</param>
		/// <param name="pluginCookie">The private cookie used to identify this plugin</param>
		/// <param name="sidebarBuild">The sidebar build number</param>
		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild,
			DesktopSidebar.Sidebar Sidebar,
			DesktopSidebar.IXmlNode pluginConfig, int pluginCookie)
		{
			// These are shown in the Plugin interface
			author = "Sample Author";
			// Out parameters must be assigned before Load returns, so the unused ones are set to
			// empty strings.
			authorEMail = "";
			description = "A panel to show the user's name and image.";
			homepage = "";
			
			// Get icon for the Panel selector tabs
			System.Drawing.Bitmap res_icon = new System.Drawing.Bitmap(GetType(), "icon.bmp");
			System.Windows.Forms.ImageList resPanelIcons = new System.Windows.Forms.ImageList();
			// Pixels of pure green (0, 255, 0) in the icon become transparent.
			resPanelIcons.Images.Add(res_icon, System.Drawing.Color.FromArgb(0, 255, 0));
			
			// Register this panel
			Sidebar.RegisterPanel("UserTitle"/* InternalName */, "User Title"/* DisplayName */, "A panel to show the user's name and image."/* Description */,
				resPanelIcons.Handle.ToInt32()/* Icon handle */, "0"/* Version */, "system_cat"/* Category ID*/,
				"-1"/* Minimum config build */, ""/* Copyright */, ""/* Website */, pluginCookie/* Cookie*/);
			resPanelIcons.Dispose();
			res_icon.Dispose();
		}

		/// <summary>
		/// Called by the sidebar as it tries to create a panel of the specified class
		/// </summary>
		/// <param name="panel">Set this to a new instance of your control if you can create it</param>
		/// <param name="panelClass">The name of the panel window class</param>
		public void CreatePanel(ref DesktopSidebar.IPanel panel, string panelClass) {
			// Attempt to create the 'UserTitle panel
			if (panelClass == "UserTitle") { 
				// This name must match the internal name registered in Load. For any other class,
				// panel is left unchanged.
				panel = new UserTitle.Panel();
			}
		}
	}
}
