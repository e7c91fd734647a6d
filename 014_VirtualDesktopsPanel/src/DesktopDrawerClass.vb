''' <summary>
''' Formless variant: paints the text on the screen one second after the call and never erases it.
''' </summary>
Public Class DesktopDrawerClass
    'Import the DLL to get device context.
    Public Declare Function GetDC Lib "user32.dll" (ByVal hWnd As Integer) As IntPtr
    'Import the DLL to release the device context. 
    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As IntPtr) As Long
    'Initialize variable for text to display.
    Dim m_text As String

    'Pass the text to display.
    Sub PaintPreviewOnScreen(ByVal myText As String)
        'Save the text.
        m_text = myText
        'Create a timer.
        Dim tmr As New Timer
        'Add an event handler for the timer tick event.
        AddHandler tmr.Tick, AddressOf Timer1_Tick
        'Set the interval for the timer to 1 second.
        tmr.Interval = 1000
        'Enable the timer.
        tmr.Enabled = True
        ' The timer is disposed at its first tick, so each call paints the text once.
        tmr.Start()

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs)
        DirectCast(sender, Timer).Dispose()
        'Initialize variables for pointer to device context.
        Dim hdc As IntPtr
        ' A zero handle makes GetDC return the screen's device context, so the text is drawn at
        ' the top-left above all windows.
        Dim hWnd As IntPtr = IntPtr.Zero
        'Get handle and pointer to the device context.
        hdc = GetDC(hWnd.ToInt32)
        'Create a new Graphics object from the device context.
        Dim MyGraphics As Graphics = Graphics.FromHdc(hdc)
        'Create a font
        Dim newFont As New Font("Verdana", 30, FontStyle.Bold)
        ' ZigZag hatch, with a white foreground on a red background.
        Dim myBrush As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.ZigZag, System.Drawing.Color.White, System.Drawing.Color.Red)
        'Draw the string to the screen.
        MyGraphics.DrawString(m_text, newFont, myBrush, 0, 0)
        myBrush.Dispose()
        newFont.Dispose()
        MyGraphics.Dispose()
        'Release the device context.
        ReleaseDC(hWnd.ToInt32, hdc)
    End Sub


End Class
