using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class IPPanelTests
    {
        /// <summary>
        /// Being static, this runs once for the whole class, so every test shares one responder on
        /// port 18079 and the same proxy variable.
        /// </summary>
        static IPPanelTests()
        {
            // The external address comes from the stand-in responder, through Mono's http_proxy.
            CheckIp.Responder.Background(18079);
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:18079");
        }

        /// <summary>
        /// Takes the first panel as the plug-in's panel and returns the first ListOutput found
        /// depth-first in its window, or null if there is none.
        /// </summary>
        static ListOutput List(Host host) { return Sidebar.Find<ListOutput>(host.Panels[0].Window); }

        /// <summary>The row tagged tag (1 local IP, 2 external IP, 3 caption, 4 host name, ...).</summary>
        static ListRow Row(Host host, int tag) { return List(host).Rows.FirstOrDefault(r => r.GetUserData(0) == tag); }

        /// <summary>
        /// Choosing "rr" right after start lets the tests read rows at once; without it the list
        /// starts empty, as TheConnectivityCheckFillsTheListWithinFiveSeconds shows.
        /// </summary>
        static Host Refreshed(string settings)
        {
            Host host = Sidebar.Start(settings, typeof(IPpanel.Plugin));
            Sidebar.Choose(host.Panels[0], "rr");
            return host;
        }

        /// <summary>
        /// Returns inside the loop, so only the first adapter WMI reports counts; array-valued
        /// properties such as IPAddress are joined with ", ", and null means no IP-enabled adapter
        /// was found.
        /// </summary>
        static string FirstAdapter(string property = "Caption")
        {
            foreach (System.Management.ManagementObject adapter in new System.Management.ManagementObjectSearcher("SELECT * FROM Win32_NetworkAdapterConfiguration WHERE IPEnabled = 'TRUE'").Get())
                return adapter[property] is string[] values ? string.Join(", ", values) : (string)adapter[property];
            return null;
        }

        [Fact]
        public void RegistersThePanel()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(IPpanel.Plugin));
            Assert.Equal("IPpanel", host.Registered[0].PanelClass);
            host.Close();
        }

        [Fact]
        public void RefreshListsTheAddressesAndTheChosenAdapter()
        {
            Host host = Refreshed(Sidebar.NewSettings());
            // Only the first four characters are compared, since the local address itself varies
            // from machine to machine.
            Assert.Equal("ipa\n", Row(host, 1).Text.Substring(0, 4));
            Assert.Equal("eip\n127.0.0.1", Row(host, 2).Text);
            string caption = FirstAdapter();
            Assert.NotNull(caption);
            // The row shows the caption's name part first and its bracketed index last, separated
            // by two spaces; for "[00000007] Ethernet Adapter", IndexOf("] ") is 9, so the name
            // starts at 11, and IndexOf("]") + 1 is 10, giving "cap\nEthernet Adapter
            // [00000007]".
            Assert.Equal("cap\n" + caption.Substring(caption.IndexOf("] ") + 2) + "  " + caption.Substring(0, caption.IndexOf("]") + 1), Row(host, 3).Text);
            Assert.Equal("hn\n" + Dns.GetHostName(), Row(host, 4).Text);
            Assert.Equal("naip\n" + FirstAdapter("IPAddress"), Row(host, 10).Text); // all the adapter's addresses, IPv6 too
            Assert.Equal("sn\n" + FirstAdapter("IPSubnet"), Row(host, 6).Text);
            // After a Tick, the holder must be at least as tall as the list needs at the holder's
            // width, so that no row is cut off.
            host.Tick();
            Assert.True(host.Panels[0].Holder.Height >= List(host).GetFitHeight(host.Panels[0].Holder.Width));
            host.Close();
        }

        [Fact]
        public void ClickingARowCopiesItsValue()
        {
            Host host = Refreshed(Sidebar.NewSettings());
            // Row 4 should copy the host name and row 2 the external address; the clipboard is
            // cleared first so an earlier value cannot satisfy the check, and the click lands 2
            // pixels inside the row's rectangle.
            foreach (int tag in new[] { 4, 2 })
            {
                DesktopSidebar.tagRECT rect = List(host).GetRowRect(Row(host, tag));
                Clipboard.Clear();
                Sidebar.Raise(List(host), "OnMouseClick", new MouseEventArgs(MouseButtons.Left, 1, rect.left + 2, rect.top + 2, 0));
                Assert.Equal(tag == 4 ? Dns.GetHostName() : "127.0.0.1", Clipboard.GetText());
            }
            host.Close();
        }

        [Fact]
        public void HoveringTheCaptionShowsTheAdapterDetails()
        {
            Host host = Refreshed(Sidebar.NewSettings());
            List(host).Hover(Row(host, 3));
            // Messages are pumped for 800 ms so the details window can appear; Assert.Single then
            // requires exactly one open details window.
            Sidebar.Pump(800);
            TextDetailsWnd details = (TextDetailsWnd)Assert.Single(host.Factory.OpenDetails);
            Assert.Equal(FirstAdapter(), details.Caption.Text);
            // In the details body, label and value run together with no newline, unlike the rows.
            Assert.Contains("hn" + Dns.GetHostName(), details.Body.Text);
            Assert.Contains("naip" + FirstAdapter("IPAddress"), details.Body.Text);
            host.Close();
        }

        [Fact]
        public void TheConnectivityCheckFillsTheListWithinFiveSeconds()
        {
            // With no "rr" choice, the list must be empty at start and filled by the plug-in
            // itself within 5.5 seconds.
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(IPpanel.Plugin));
            Assert.Empty(List(host).Rows);
            Sidebar.Pump(5500);
            Assert.NotNull(Row(host, 1));
            host.Close();
        }

        [Fact]
        public void TheAdapterMenuTogglesAnAdapter()
        {
            Host host = Refreshed(Sidebar.NewSettings());
            // "nade" is checked and saved with OK before the adapter's caption is chosen from the
            // menu; the first choice removes the caption row (tag 3), and the second brings it
            // back.
            Sidebar.Properties<IPPanel.CPropertiesDlg>(host, "OK", dialog => Sidebar.Find<CheckBox>(dialog, c => c.Name == "nade").Checked = true);
            string caption = FirstAdapter();
            Sidebar.Choose(host.Panels[0], caption);
            Assert.Null(Row(host, 3));
            Sidebar.Choose(host.Panels[0], caption);
            Assert.NotNull(Row(host, 3));
            host.Close();
        }

        [Fact]
        public void PropertiesApplyResetAndAreSavedAndReadBack()
        {
            Host host = Refreshed(Sidebar.NewSettings());
            string reset = null;
            // AnswerMessage is registered before Reset is clicked so the "rq" box is answered with
            // OK while Reset waits on it; reset records the label after resetting, and Cancel then
            // leaves the settings unchanged.
            Sidebar.Properties<IPPanel.CPropertiesDlg>(host, "Cancel", dialog =>
            {
                dialog.hn = "Host: ";
                Sidebar.AnswerMessage("rq", "OK");
                Sidebar.Click(dialog, "Reset");
                reset = dialog.hn;
            });
            Assert.Equal("hn", reset);

            // OK applies the new label at once, so row 4 shows "Host: " before the host name.
            Sidebar.Properties<IPPanel.CPropertiesDlg>(host, "OK", dialog => dialog.hn = "Host: ");
            Assert.Equal("Host: \n" + Dns.GetHostName(), Row(host, 4).Text);
            // Restart saves, closes and reopens on the same file, which must hold sHN; "rr" is
            // chosen again because the list starts empty, and the caption row must still be
            // present.
            host = Sidebar.Restart(host, typeof(IPpanel.Plugin));
            Assert.Contains("sHN=\"Host: \"", File.ReadAllText(host.SettingsPath));
            Sidebar.Choose(host.Panels[0], "rr");
            Assert.Equal("Host: \n" + Dns.GetHostName(), Row(host, 4).Text);
            Assert.NotNull(Row(host, 3));
            host.Close();
        }
    }
}
