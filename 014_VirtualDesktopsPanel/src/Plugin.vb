' Registers one panel type with the sidebar host and later builds it on request. Load fills the
' ByRef description fields and passes an image list built from an embedded bitmap to RegisterPanel
' by handle. CreatePanel then matches the same class string to construct a Panel.
Imports DesktopSidebar

Public Class Plugin
    Implements DesktopSidebar.IPlugin
    Implements DesktopSidebar.IPanelCreator

    Public Sub Help()

    End Sub

    Public Sub Unload() Implements IPlugin.Unload

    End Sub

    Public Sub OnPluginLoaded(ByVal plugin As String) Implements IPlugin.OnPluginLoaded

    End Sub

    Public Sub Load(ByRef author As String, ByRef authorEMail As String, ByRef description As String, ByRef homepage As String, ByVal sidebarBuild As Integer, ByVal Sidebar As Sidebar, ByVal pluginConfig As IXmlNode, ByVal pluginCookie As Integer) Implements IPlugin.Load
        author = "Alex Sample"
        authorEMail = "alex.sample@mail.example"
        description = "Virtual Desktops Manager for Desktop Sidebar"
        homepage = "http://www.desktopsidebar.com"

        Dim PanelIcon As New System.Drawing.Bitmap(Me.GetType(), "icon.bmp")
        Dim PanelImageList As New ImageList
        ' Pure green pixels in the bitmap are treated as transparent when the icon is added.
        PanelImageList.Images.Add(PanelIcon, Color.FromArgb(0, 255, 0))
        Sidebar.RegisterPanel("VirtualDesktopsPanel", "Virtual Desktops Panel", "This panel puts 4 Virtual Desktops under your command!!!", PanelImageList.Handle.ToInt32, "0", "Third Party .Net Panels", "0", "", "", pluginCookie)
        PanelImageList.Dispose()
        PanelIcon.Dispose()
    End Sub

    Sub CreatePanel(ByRef panel As IPanel, ByVal panelClass As String) Implements IPanelCreator.CreatePanel
        ' The string must equal the class name registered in Load; for any other value, panel
        ' keeps whatever the caller passed in.
        If panelClass = "VirtualDesktopsPanel" Then panel = New Panel()
    End Sub
End Class
