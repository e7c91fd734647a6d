/*
 * Registers the NotesEditor panel class with the sidebar when the plugin loads, and creates a
 * Panel when the host asks for that class. Load fills the descriptive out strings, builds an image
 * list from two embedded 16x16 icon resources, and passes its handle to RegisterPanel together
 * with group, revision and the plugin cookie. CreatePanel answers only to the class name that was
 * registered there.
 */
#define OFFICIAL

using System;
using DesktopSidebar;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Reflection;


namespace NotesEditor
{
	public class Plugin : IPlugin, IPanelCreator
	{
		public Plugin()
		{
		}
		#region Implement IPlugin
		public void Unload() 
		{
		}
		public void OnPluginLoaded(string plugin) 
		{
		}
		
		public void Load(
			out string author, out string authorEMail, out string description, 
			out string homepage, int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie) 
		{
			author = "yyy based on DS SDK Sticker Panel";
			authorEMail = "";
			description = "Notes Editor";
			homepage = "";
	 		
			ImageList imagelist = new ImageList();

			// "Icon.ico" is the resource id -- as you have used the
			// default namespace for your resources file, 
			// then it is Icon.ico.

			Icon icon = null;
			Icon icon2 = null;
			// If either icon resource is missing or unreadable, a message box shows the exception
			// text and registration still goes ahead with whatever icons were added.
			try
			{
				Assembly resources = Assembly.GetExecutingAssembly();
				
				Stream IconStream = 
					resources.GetManifestResourceStream("Icon.ico");
				icon = new Icon(IconStream, 16,16);
				IconStream.Close();
				imagelist.Images.Add(icon);

				Stream IconStream2 =  
					resources.GetManifestResourceStream("Plugin.ico");
				icon2 = new Icon(IconStream2, 16,16);
				IconStream2.Close();
				imagelist.Images.Add(icon2);
				
			}
			catch (Exception e2)
			{
				MessageBox.Show(e2.Message,"NotesEditor");
			}
			Sidebar.RegisterPanel("NotesEditor", /* classname */
				"Notes Editor", /* caption */
				"Notes Editor", /* description */
				imagelist.Handle.ToInt32() /* imagelist */, 
				"0", /* compatible build */
				"Accessories", /* group */ 
				"1", /*revision */
				"","", /* link, linkRefresh */
				pluginCookie);
			// The image list and icons are released right after RegisterPanel returns.
			imagelist.Dispose();
			if (icon != null) icon.Dispose();
			if (icon2 != null) icon2.Dispose();
		}
		
		private void InitializeComponent()
		{
		}
		#endregion
		#region Implement IPanelCreator

		/// <summary>
		/// Leaves panel unchanged for any class name other than NotesEditor.
		/// </summary>
		public void CreatePanel(ref IPanel panel, string panelClass) 
		{
			if (panelClass == "NotesEditor")
				panel = new NotesEditor.Panel();
		}
		#endregion
	}
}
