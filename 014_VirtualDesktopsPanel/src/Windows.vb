''' <summary>
''' The top-level windows of the other programs open now, topmost first, as Window items; with
''' includeHidden False only the visible ones, with includeUntitled False only those with a title.
''' The program the panel runs in (the sidebar, its popups, the panel's forms) is never listed.
''' </summary>
Public Class Windows
    Implements IEnumerable

    Private Delegate Function EnumWindowsProc(ByVal hwnd As Integer, ByVal lParam As Integer) As Boolean
    Private Declare Function EnumWindows Lib "user32" (ByVal lpEnumFunc As EnumWindowsProc, ByVal lParam As Integer) As Boolean
    Private Declare Function GetWindowThreadProcessId Lib "user32" (ByVal hwnd As Integer, ByRef lpdwProcessId As IntPtr) As Integer

    Private ReadOnly m_windows As New ArrayList

    Public Sub New(ByVal includeHidden As Boolean, ByVal includeUntitled As Boolean)
        Dim ownProcess As Integer = Process.GetCurrentProcess().Id
        EnumWindows(Function(hwnd As Integer, lParam As Integer)
                        Dim win As New Window(hwnd)
                        Dim processId As IntPtr
                        GetWindowThreadProcessId(hwnd, processId)
                        If processId.ToInt32() <> ownProcess AndAlso (includeHidden OrElse win.Visible) AndAlso (includeUntitled OrElse win.Title <> "") Then
                            m_windows.Add(win)
                        End If
                        Return True
                    End Function, 0)
    End Sub

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return m_windows.GetEnumerator()
    End Function
End Class

''' <summary>
''' One top-level window: its title, whether it is shown, and bringing it to the front. Lists show
''' its title.
''' </summary>
Public Class Window
    Private Declare Function GetWindowText Lib "user32" Alias "GetWindowTextA" (ByVal hwnd As Integer, ByVal lpString As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As Integer) As Boolean

    Private Const SW_HIDE As Integer = 0
    Private Const SW_SHOW As Integer = 5

    Public ReadOnly Handle As Integer

    Public Sub New(ByVal hwnd As Integer)
        Handle = hwnd
    End Sub

    Public ReadOnly Property Title() As String
        Get
            Dim text As New System.Text.StringBuilder(256)
            GetWindowText(Handle, text, text.Capacity)
            Return text.ToString()
        End Get
    End Property

    Public Property Visible() As Boolean
        Get
            Return VirtualDesktopsManager.IsWindowVisible(Handle)
        End Get
        Set(ByVal value As Boolean)
            VirtualDesktopsManager.ShowWindow(Handle, IIf(value, SW_SHOW, SW_HIDE))
        End Set
    End Property

    Public Sub Activate()
        SetForegroundWindow(Handle)
    End Sub

    Public Overrides Function ToString() As String
        Return Title
    End Function
End Class
