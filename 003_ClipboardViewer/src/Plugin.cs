/*
 * Desktop Sidebar plugin entry point. Load returns the author details and registers the
 * "ClipboardViewer" panel class, together with an image list built from two embedded icons. The
 * host then asks CreatePanel for a panel by class name. The plugin keeps only the most recently
 * created panel.
 */
using System;
using System.Drawing;
using System.IO;
using DesktopSidebar;

namespace ClipboardViewer
{
	/// <summary>
	/// ClipboardViewer Plugin for Desktop Sidebar
	/// </summary>
	public class Plugin : IPlugin, IPanelCreator
	{
		private ClipboardPanel m_ClipboardPanel = null;

		public Plugin()
		{
		}

		public void Unload() 
		{
		}

		public void OnPluginLoaded(string plugin) 
		{
		}

		/// <summary>
		/// If an icon resource cannot be loaded, a message box reports the error and registration
		/// still goes ahead with whatever images were added before the failure.
		/// </summary>
		public void Load(out string author, out string authorEMail, out string description, out string homepage, int sidebarBuild, 
			Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie) 
		{
			author = "Plugin Author";
			authorEMail = "author@plugin-maker.example";
			description = "A Windows Clipboard Viewer";
			homepage = "www.plugin-maker.example";

			System.Windows.Forms.ImageList list = new System.Windows.Forms.ImageList();
			System.Drawing.Icon icon = null;
			System.Drawing.Icon icon2 = null;
			try 
			{
				System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
				assembly.GetManifestResourceNames();
				Stream iconStream = assembly.GetManifestResourceStream("ClipboardViewer.Icon.ico"); 
				// GetManifestResourceStream returns null for a missing resource, so the Icon
				// constructor throws and control jumps to the catch.
				icon = new Icon(iconStream, 16, 16);
				iconStream.Close();

				list.Images.Add(icon);

				Stream pluginIconStream = assembly.GetManifestResourceStream("ClipboardViewer.Plugin.ico"); 
				icon2 = new Icon(pluginIconStream, 16, 16);
				pluginIconStream.Close();

				list.Images.Add(icon2);
			}
			catch(Exception e)
			{
				System.Windows.Forms.MessageBox.Show(e.Message, "ClipboardViewer Plugin");
			}

			// The image list handle is passed as an int. Registration must come before
			// list.Dispose, which releases that handle.
			Sidebar.RegisterPanel("ClipboardViewer", "Clipboard Viewer", "A Windows Clipboard Viewer", list.Handle.ToInt32(), 
				"0", "Third Party .Net Panels", "1", "", "", pluginCookie);

			list.Dispose();
			if (icon != null) 
				icon.Dispose();
			if (icon2 != null) 
				icon2.Dispose();
		} 
		public void CreatePanel(ref IPanel panel, string panelClass) 
		{
			// Requests for any other class name leave the panel reference unchanged.
			if (panelClass == "ClipboardViewer") 
			{
				// The earlier panel is disposed before it is replaced, so at most one panel
				// created here stays live.
				if (null != m_ClipboardPanel)
				{
					m_ClipboardPanel.Dispose();
				}
				m_ClipboardPanel = new ClipboardPanel();
				panel = m_ClipboardPanel;
			} 
		}
	}
}
