' Sets the desktop wallpaper by writing the picture path and sizing values under the current
' user's Control Panel\Desktop registry key, then calling SystemParametersInfo. setWallpaper
' stores the path and mode in fields, and the private changeWallpaper reads them, so the two must
' run in that order. A path to a file that does not exist is replaced by an empty string before
' either step runs. Each registry write is wrapped on its own, so one failed write does not stop
' the others.
Imports Microsoft.Win32
Imports System.Runtime.InteropServices
Public Class WallpaperChanger : Inherits System.ComponentModel.Component
    Private wallpaperPath As String
    Private m_sizingMode As String
    
#Region " Win32 API Declarations "

    Private Const SPI_SETDESKWALLPAPER As Integer = 20
    ''' <summary>
    ''' The two flags combined with Or give 3: the setting is saved to the user profile and the
    ''' change is broadcast to running programs.
    ''' </summary>
    Private Const SPIF_SENDWININICHANGE As Integer = &H2
    Private Const SPIF_UPDATEINIFILE As Integer = &H1

    Private Declare Function SystemParametersInfo Lib "user32" Alias "SystemParametersInfoA" (ByVal uAction As Long, ByVal uParam As Long, ByVal lpvParam As String, ByVal fuWinIni As Long) As Long


#End Region

#Region " Component Designer generated code "
    ''' <summary>
    ''' Adding itself to the container lets the container dispose this component along with its
    ''' other members.
    ''' </summary>
    Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        MyClass.New()
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container()
    End Sub
#End Region


    Public Function setWallpaper(ByVal myPicturePath As String, ByVal sizingMode As String)


        ' The check happens here, so the registry write and the API call both receive the same
        ' path.
        If System.IO.File.Exists(myPicturePath) = True Then
            wallpaperPath = myPicturePath
        Else
            wallpaperPath = ""
        End If

        m_sizingMode = sizingMode

        changeWallpaper()

    End Function


    Private Function changeWallpaper() As Boolean

        'Stores the pic in the registry...
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim controlPanelKey As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("Control Panel", True)
        regKey = controlPanelKey.OpenSubKey("Desktop", True)

        Try
            regKey.SetValue("Wallpaper", wallpaperPath)
        Catch ex As Exception
        End Try

        ' The modes map to WallpaperStyle/TileWallpaper as Stretch 2/0, Center 0/0 and Tile 0/1;
        ' the match is exact and case-sensitive, and any other string leaves both values
        ' unchanged.
        Select Case m_sizingMode
            Case "Stretch"
                Try
                    regKey.SetValue("WallpaperStyle", "2")
                Catch ex As Exception
                End Try
                Try
                    regKey.SetValue("TileWallpaper", "0")
                Catch ex As Exception
                End Try
            Case "Center"
                Try
                    regKey.SetValue("WallpaperStyle", "0")
                Catch ex As Exception
                End Try
                Try
                    regKey.SetValue("TileWallpaper", "0")
                Catch ex As Exception
                End Try
            Case "Tile"
                Try
                    regKey.SetValue("WallpaperStyle", "0")
                Catch ex As Exception
                End Try
                Try
                    regKey.SetValue("TileWallpaper", "1")
                Catch ex As Exception
                End Try
        End Select
        regKey.Close()
        controlPanelKey.Close()

        'Sets the wallpaper to be updated...
        If SystemParametersInfo(SPI_SETDESKWALLPAPER, 0, wallpaperPath, SPIF_UPDATEINIFILE Or SPIF_SENDWININICHANGE) Then
            ' The result is set only when the API returns nonzero; otherwise it stays at the
            ' default, False.
            changeWallpaper = True
        End If

    End Function

End Class
