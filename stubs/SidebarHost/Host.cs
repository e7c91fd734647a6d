// Stand-in for the sidebar host program, the project's start: it loads the plug-ins named on its
// command line, creates every registered panel in one sidebar window, ticks them, offers their
// context menus and Properties, and keeps their settings in settings.xml (../shared/DESIGN.md).
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using System.Xml;
using DesktopSidebar;

namespace SidebarHost
{
    public class Registration
    {
        public string PanelClass, Caption, Description, Category;
        public IPanelCreator Creator;
    }

    public class Host : Sidebar
    {
        public readonly List<Registration> Registered = new List<Registration>();
        public readonly List<PanelSite> Panels = new List<PanelSite>();
        public readonly List<IPlugin> Plugins = new List<IPlugin>();
        public readonly List<string> LogLines = new List<string>();
        public readonly Form Window = new Form();
        public readonly ControlFactory Factory;
        public readonly SkinManager Skins = new SkinManager();
        public readonly GlobalSettings Settings = new GlobalSettings();
        public readonly Translator Translator = new Translator();
        public readonly XmlDocument Document = new XmlDocument();
        public readonly string SettingsPath;
        readonly Timer timer = new Timer();
        int ticks;

        public Host(string settingsPath)
        {
            SettingsPath = Path.GetFullPath(settingsPath);
            // The host's own application-data folder, named as the host names itself (its interop
            // namespace in words); plug-ins keep files there.
            Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                System.Text.RegularExpressions.Regex.Replace(typeof(ISidebar).Namespace, "(?<=[a-z])(?=[A-Z])", " ")));
            Factory = new ControlFactory(this);
            if (File.Exists(SettingsPath)) Document.Load(SettingsPath);
            else Document.AppendChild(Document.CreateElement("sidebar"));
            // Windows always has the user's desktop settings key; Mono's registry starts without it.
            Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Control Panel\\Desktop").Close();
            SetClipboardFilesCallback(filesSet);
            Window.Text = "Sidebar";
            Window.AutoScroll = true;
            Window.ClientSize = new Size(220, 400);
            Window.StartPosition = FormStartPosition.Manual;
            Window.Location = new Point(Math.Max(Screen.PrimaryScreen.WorkingArea.Right - Window.Width, 0), 0);
            Window.Resize += delegate { ArrangePanels(); };
            Window.FormClosing += delegate { Close(); };
            timer.Interval = 1000;
            timer.Tick += delegate { Tick(); };
            UpdateUpTime();
        }

        /// <summary>
        /// Windows' "System Up Time" performance counter, which Mono lacks: a custom category of
        /// this process whose counter holds the seconds from /proc/uptime. Made once; each tick sets it.
        /// </summary>
        PerformanceCounter upTime;

        void UpdateUpTime()
        {
            if (upTime == null)
            {
                const string category = "System", counter = "System Up Time";
                if (!PerformanceCounterCategory.Exists(category))
                {
                    CounterCreationDataCollection counters = new CounterCreationDataCollection();
                    counters.Add(new CounterCreationData(counter, "", PerformanceCounterType.NumberOfItems64));
                    PerformanceCounterCategory.Create(category, "", PerformanceCounterCategoryType.SingleInstance, counters);
                }
                upTime = new PerformanceCounter(category, counter, false);
            }
            string seconds = File.ReadAllText("/proc/uptime").Split(' ')[0];
            upTime.RawValue = (long)double.Parse(seconds, System.Globalization.CultureInfo.InvariantCulture);
        }

        delegate void FilesSet(IntPtr files, bool wide);

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        static extern void SetClipboardFilesCallback(FilesSet callback);

        /// <summary>
        /// Windows has one clipboard: the files a plug-in sets as CF_HDROP through the win32
        /// stand-in (UTF-16 when wide, else one byte a character, each path ended by a zero, the
        /// list by another) go on Windows Forms' clipboard as a FileDrop.
        /// </summary>
        static readonly FilesSet filesSet = delegate(IntPtr files, bool wide)
        {
            List<string> paths = new List<string>();
            for (string path = ""; ; files += wide ? 2 : 1)
            {
                char character = wide ? (char)System.Runtime.InteropServices.Marshal.ReadInt16(files) : (char)System.Runtime.InteropServices.Marshal.ReadByte(files);
                if (character != 0) path += character;
                else if (path == "") break;
                else { paths.Add(path); path = ""; }
            }
            Clipboard.SetDataObject(new DataObject(DataFormats.FileDrop, paths.ToArray()));
        };

        /// <summary>Creates and loads every IPlugin of the assembly at path.</summary>
        public void LoadPlugin(string path)
        {
            Assembly assembly = Assembly.LoadFrom(Path.GetFullPath(path));
            foreach (Type type in assembly.GetTypes())
            {
                if (!typeof(IPlugin).IsAssignableFrom(type) || type.IsAbstract || type.IsInterface) continue;
                IPlugin plugin = (IPlugin)Activator.CreateInstance(type);
                Plugins.Add(plugin);
                string author, email, description, homepage;
                plugin.Load(out author, out email, out description, out homepage, 1, this,
                    new XmlNodeWrapper(Document.CreateElement("plugin")), Plugins.Count);
                foreach (IPlugin other in Plugins) other.OnPluginLoaded(Path.GetFileNameWithoutExtension(path));
            }
        }

        /// <summary>Creates one panel of each registered class, in order, and shows the window.</summary>
        public void CreatePanels()
        {
            foreach (Registration registration in Registered)
            {
                IPanel panel = null;
                registration.Creator.CreatePanel(ref panel, registration.PanelClass);
                if (panel != null) AddPanel(registration, panel);
            }
            ArrangePanels();
            timer.Start();
        }

        public PanelSite AddPanel(Registration registration, IPanel panel)
        {
            PanelSite site = new PanelSite(this, registration, panel, Panels.Count + 1);
            Panels.Add(site);
            Window.Controls.Add(site);
            XmlElement saved = SavedSettings(registration.PanelClass, Panels.FindAll(p => p.Registration == registration).Count);
            panel.Create((int)site.Holder.Handle, this, site, site, null,
                new XmlNodeWrapper(Document.CreateElement("config")), new XmlNodeWrapper(Document.CreateElement("panelConfig")),
                new XmlNodeWrapper(SettingsRoot()), saved == null ? null : new XmlNodeWrapper(saved), site.Cookie);
            site.Embed();
            return site;
        }

        XmlElement SettingsRoot()
        {
            XmlElement root = Document.DocumentElement.SelectSingleNode("root") as XmlElement;
            return root ?? (XmlElement)Document.DocumentElement.AppendChild(Document.CreateElement("root"));
        }

        XmlElement SavedSettings(string panelClass, int occurrence)
        {
            XmlNodeList found = Document.DocumentElement.SelectNodes("panel[@class='" + panelClass + "']");
            return occurrence <= found.Count ? (XmlElement)found[occurrence - 1] : null;
        }

        /// <summary>Stacks the panels, each as high as it asks for its width.</summary>
        public void ArrangePanels()
        {
            int top = 0;
            foreach (PanelSite site in Panels)
            {
                site.SetBounds(0, top, Window.ClientSize.Width, site.Arrange(Window.ClientSize.Width));
                top += site.Height;
            }
        }

        /// <summary>Each second, then the panels are laid out again for what they now hold; every 60th tick is a minute tick.</summary>
        public void Tick()
        {
            ticks++;
            UpdateUpTime();
            foreach (PanelSite site in Panels.ToArray()) site.Panel.Tick(ticks % 60 == 0);
            ArrangePanels();
        }

        /// <summary>Writes every panel's settings to the settings file.</summary>
        public void Save()
        {
            XmlElement top = Document.DocumentElement;
            top.RemoveAll();
            XmlBuilder root = new XmlBuilder(SettingsRoot());
            foreach (PanelSite site in Panels)
            {
                XmlElement element = (XmlElement)top.AppendChild(Document.CreateElement("panel"));
                element.SetAttribute("class", site.Registration.PanelClass);
                site.Panel.Save(new XmlBuilder(element), root);
            }
            Document.Save(SettingsPath);
        }

        bool closed;

        /// <summary>Saves, then closes every panel (destroying its window) and unloads every plug-in.</summary>
        public void Close()
        {
            if (closed) return;
            closed = true;
            timer.Stop();
            Save();
            Factory.HideAllDetails(); // open popups close with the host
            foreach (PanelSite site in Panels)
            {
                site.Panel.Close();
                if (site.Window != null) site.Window.Dispose(); // the panel's window goes with the host's
            }
            foreach (IPlugin plugin in Plugins) plugin.Unload();
        }

        public void RegisterPanel(string panelClass, string caption, string description, int imageList,
            string arg5, string group, string arg7, string arg8, string arg9, int pluginCookie)
        {
            Registered.Add(new Registration
            {
                PanelClass = panelClass, Caption = caption, Description = description, Category = group,
                Creator = (IPanelCreator)Plugins[pluginCookie - 1]
            });
        }

        public IControlFactory GetControlFactory() { return Factory; }
        public ISkinManager GetSkinManager() { return Skins; }
        public IGlobalSettings GetGlobalSettings() { return Settings; }
        public ITranslator GetTranslator() { return Translator; }
        public ICommandManager GetCommandManager() { return null; }
        public IGraphics CreateGraphics(int hdc) { return new Graphics(); }
        public void Log(string message) { LogLines.Add(message); Console.Error.WriteLine(message); }

        [STAThread]
        public static void Main(string[] args)
        {
            Application.EnableVisualStyles();
            Host host = new Host("settings.xml");
            foreach (string path in args) host.LoadPlugin(path);
            host.Window.Show();
            host.CreatePanels();
            Application.Run(host.Window);
        }
    }

    /// <summary>One panel in the sidebar: its caption, and the container its window lives in.</summary>
    public class PanelSite : Control, IPanelParent, IPanelConfig
    {
        public readonly Host Host;
        public readonly Registration Registration;
        public readonly IPanel Panel;
        public readonly int Cookie;
        public readonly Label CaptionLabel = new Label();
        public readonly System.Windows.Forms.Panel Holder = new System.Windows.Forms.Panel();
        public Control Window;
        int height;

        public PanelSite(Host host, Registration registration, IPanel panel, int cookie)
        {
            Host = host;
            Registration = registration;
            Panel = panel;
            Cookie = cookie;
            CaptionLabel.Text = registration.Caption;
            CaptionLabel.Font = new Font(Font, FontStyle.Bold);
            CaptionLabel.BackColor = SystemColors.ControlDark;
            CaptionLabel.ForeColor = Color.White;
            CaptionLabel.SetBounds(0, 0, 220, 18);
            CaptionLabel.MouseUp += delegate(object sender, MouseEventArgs e) { if (e.Button == MouseButtons.Right) Menu(CaptionLabel.PointToScreen(e.Location)).Show(CaptionLabel, e.Location); };
            Controls.Add(CaptionLabel);
            Controls.Add(Holder);
        }

        /// <summary>After Create: the panel's window fills the container.</summary>
        public void Embed()
        {
            Window = Control.FromHandle(Panel.GetHwnd());
            if (Window != null) Window.Visible = true;
        }

        /// <summary>Lays the caption and container out for width; returns the whole height.</summary>
        public int Arrange(int width)
        {
            int fit = height > 0 ? height : Panel.GetFitHeight(width);
            if (Panel is IPerfmonTicket) fit = Math.Max(fit, ((IPerfmonTicket)Panel).GetMinimalSize().cy);
            fit = Math.Max(fit, 8);
            CaptionLabel.Width = width;
            Holder.SetBounds(0, CaptionLabel.Height, width, fit);
            if (Window != null && Window != Holder) Window.SetBounds(0, 0, width, fit);
            return CaptionLabel.Height + fit;
        }

        /// <summary>The panel's own items for a right-click at location (screen coordinates), then the host's.</summary>
        public ContextMenuStrip Menu(Point location)
        {
            ContextMenuStrip menu = new ContextMenuStrip();
            IPanelContextMenu items = Panel as IPanelContextMenu;
            if (items != null)
            {
                IntPtr handle = items.GetContextMenu(new tagPOINT { x = location.X, y = location.Y });
                List<KeyValuePair<int, string>> entries;
                if (Host.Factory.Menus.TryGetValue((int)handle, out entries))
                    foreach (KeyValuePair<int, string> entry in entries)
                    {
                        if (entry.Value == null) { menu.Items.Add(new ToolStripSeparator()); continue; }
                        int id = entry.Key;
                        menu.Items.Add(entry.Value, null, delegate { ((ICommandTarget)Panel).OnPrivateCommand(id); });
                    }
                menu.Items.Add(new ToolStripSeparator());
            }
            if (Panel is IPanelNotification)
                menu.Items.Add("Reload skin", null, delegate { ((IPanelNotification)Panel).SettingsChanged(2); });
            if (Panel is IPanelProperties)
                menu.Items.Add("Properties...", null, delegate { ((IPanelProperties)Panel).ShowProperties((int)Holder.Handle); });
            return menu;
        }

        public void SetCaption(int cookie, string caption) { CaptionLabel.Text = caption.Replace('\t', ' '); }
        public void DrawPanelBackground(IGraphics graphics, int cookie) { }
        public void DrawControlBackground(IGraphics graphics, int cookie, int hwnd) { }
        public void ArrangePanels() { Host.ArrangePanels(); }
        public tagSIZE GetDetailsSize() { return new tagSIZE { cx = 300, cy = 150 }; }
        public int GetHeight() { return height; }
        public void SetHeight(int height) { this.height = height; }
    }
}
