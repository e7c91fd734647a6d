' Registers a shutdown panel with the sidebar host when loaded, then builds that panel when the
' host asks for its class. Load fills in the author details, builds a masked icon list and passes
' its handle with the plugin cookie to RegisterPanel. CreatePanel answers only the same
' "DSShutDown" class string used at registration.
Imports DesktopSidebar
Imports System

Public Class Plugin
    Implements IPlugin, IPanelCreator

    Public Sub a()
    End Sub

    Public Sub Unload() Implements DesktopSidebar.IPlugin.Unload
    End Sub

    Public Sub OnPluginLoaded(ByVal plugin As String) Implements DesktopSidebar.IPlugin.OnPluginLoaded
    End Sub

    Public Sub Load(ByRef author As String, ByRef authorEMail As String, ByRef description As String, ByRef homepage As String, ByVal sidebarBuild As Integer, ByVal Sidebar As DesktopSidebar.Sidebar, ByVal pluginConfig As DesktopSidebar.IXmlNode, ByVal pluginCookie As Integer) Implements DesktopSidebar.IPlugin.Load
        author = "Plugin Author"
        authorEMail = "author@plugins.example"
        homepage = "http://www.plugins.example"
        Dim imageList As ImageList = New ImageList
        Dim icon As System.Drawing.Bitmap
        'Indicate the colors to be taken as the mask for a transparent icon
        icon = New System.Drawing.Bitmap(Me.GetType(), "icon.bmp")
        ' Pure green pixels in the bitmap are treated as transparent.
        imageList.Images.Add(icon, Color.FromArgb(&H0, &HFF, &H0))
        Sidebar.RegisterPanel("DSShutDown", "System Shutdown", "This panel can shutdown your PC.", imageList.Handle.ToInt32(), "", "system_cat", "", "", "", pluginCookie)
        imageList.Dispose()
        icon.Dispose()
    End Sub

    Public Sub CreatePanel(ByRef newPanel As IPanel, ByVal panelClass As String) Implements IPanelCreator.CreatePanel
        ' Any other class name leaves newPanel as the caller passed it.
        If panelClass = "DSShutDown" Then
            newPanel = New Panel

            newPanel.Tick(False)
        End If
    End Sub
End Class
