' Registers a system uptime panel with the sidebar host and builds it on request. The host calls
' Load first, which registers the class name "DSSystemUpTime" with an icon; CreatePanel later
' receives that name and must match it exactly.
Imports System.Drawing

Public Class Plugin
    Implements DesktopSidebar.IPlugin, DesktopSidebar.IPanelCreator

    Public Sub UnloadPlugin() Implements DesktopSidebar.IPlugin.Unload
    End Sub
    Public Sub Unload()
    End Sub
    Public Sub OnPluginLoaded(ByVal plugin As String) Implements DesktopSidebar.IPlugin.OnPluginLoaded

    End Sub
    Public Sub Load(ByRef author As String, ByRef authorEMail As String, ByRef description As String, ByRef homepage As String, ByVal sidebarBuild As Integer, ByVal Sidebar As DesktopSidebar.Sidebar, ByVal pluginConfig As DesktopSidebar.IXmlNode, ByVal pluginCookie As Integer) Implements DesktopSidebar.IPlugin.Load
        'General info
        author = "Plugin Author"
        authorEMail = "author@mail.example"
        homepage = "http://www.plugin-author.example"
        'Add the spiffy little icon
        Dim ilIcons As New System.Windows.Forms.ImageList
        ' The bitmap is read as an embedded resource scoped to this type's namespace, so renaming
        ' the namespace or resource breaks loading.
        Dim bmpIcon As New Bitmap(Me.GetType, "icon.bmp")
        ' Pure green pixels become the icon's transparent color.
        ilIcons.Images.Add(bmpIcon, Color.FromArgb(0, 255, 0))
        Sidebar.RegisterPanel("DSSystemUpTime", "System Up Time", "This panel monitors system uptime.", ilIcons.Handle.ToInt32, "", "system_cat", "", "", "", pluginCookie)
        ilIcons.Dispose()
        bmpIcon.Dispose()
    End Sub

    Public Sub CreatePanel(ByRef panel As DesktopSidebar.IPanel, ByVal panelClass As String) Implements DesktopSidebar.IPanelCreator.CreatePanel
        ' Any other class name leaves panel as the host passed it.
        If panelClass = "DSSystemUpTime" Then
            panel = New Panel
            panel.Tick(False)
        End If
    End Sub

End Class
