/*
 * Registers one sidebar panel type with the host and builds it on request. Load fills the
 * descriptive out parameters, loads two embedded 16x16 icons into an image list, registers the
 * "IPpanel" class with that list's handle, and then disposes the list and icons. The host later
 * calls CreatePanel with a class name, and only "IPpanel" produces a MyIPPanel.
 */
using System;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;
using DesktopSidebar;
using System.Runtime.InteropServices;
using System.Net.NetworkInformation;
using System.Net.Sockets;
using System.Management;
using System.Net.Configuration;



namespace IPpanel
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
            //
            // This is called when any other plugin has been
            // successsfully loaded. In this example we dont
            // do anything.
            //
        }

        public void Load(out string author, out string authorEMail, out string description, out string homepage,
           int sidebarBuild, Sidebar Sidebar, IXmlNode pluginConfig, int pluginCookie)
        {
            author = "yyy thanks to Desktop Sidebar forum members";
            authorEMail = "";
            description = "Shows the IP address and related information";
            homepage = "";

            ImageList icons = new ImageList();
            Icon icon = null;
            Icon icon1 = null;

            try
            {
                // Icon2.ico is added first and Icon1.ico second, so they sit at image list indexes
                // 0 and 1.
                Assembly assembly = Assembly.GetExecutingAssembly();
                
                System.IO.Stream strm = assembly.GetManifestResourceStream("Icon2.ico");
                icon = new Icon(strm, 16, 16);
                strm.Close();
                icons.Images.Add(icon);

                System.IO.Stream strm1 = assembly.GetManifestResourceStream("Icon1.ico");
                icon1 = new Icon(strm1, 16, 16);
                strm1.Close();
                icons.Images.Add(icon1);

            }
            catch (Exception ex) { MessageBox.Show(ex.Message,"IPpanel Plugin")  ;
            }

            // The image list's handle is cast to int for the host, so this call must come before
            // the list is disposed below.
            Sidebar.RegisterPanel("IPpanel", "IP Address v.4", "Shows the IP address and related information", (int)icons.Handle, "0", "Network", "1", "", "", pluginCookie);


            icons.Dispose();
            // The null checks are needed because the catch can leave either icon unset.
            if (icon != null)
                icon.Dispose();
            if (icon1 != null)
                icon1.Dispose();
        }

        private void InitializeComponent()
        {
        }

        #region IPanelCreator Members

        public void CreatePanel(ref IPanel panel, string panelClass)
        {
            //
            // This is called when panel is being loaded
            // you need to check panel "clazz" and create
            // appropriate panel into "panel" variable.
            // If "clazz" is not recognized, you just leave
            // panel variable intact.
            //

            if (panelClass == "IPpanel")
                panel = new IPPanel.MyIPPanel();
        }

        #endregion
    }
}
