''' <summary>
''' Empty topmost form. Showing and closing it briefly repaints the screen area beneath it.
''' </summary>
Public Class DrawingDeleter

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

End Class
