/*
 * Starts the sidebar with the UserTitle plugin, checks that its registration and first panel show
 * the current user name in a visible text output, then closes the host.
 */
using System;
using SidebarHost;
using Xunit;

namespace PluginTests
{
    public class UserTitleTests
    {
        [Fact]
        public void ShowsTheUserName()
        {
            Host host = Sidebar.Start(Sidebar.NewSettings(), typeof(UserTitle.Plugin));
            Assert.Equal("UserTitle", host.Registered[0].PanelClass);
            TextOutput text = Sidebar.Find<TextOutput>(host.Panels[0].Window);
            Assert.Equal(Environment.UserName, text.Text);
            Assert.True(text.Visible);
            host.Close();
        }
    }
}
