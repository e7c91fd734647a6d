''' <summary>
''' Draws text straight onto the screen. About two seconds later it closes itself and flashes a
''' DrawingDeleter over the drawn area.
''' </summary>
Public Class DesktopDrawer

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    Dim g As System.Drawing.Graphics
    Dim MyGDISurface As System.Drawing.Graphics
    Dim myText As String


    ''' <summary>
    ''' Drawing waits for Timer2 (200 ms) and reads myText only then, so a second call before the
    ''' tick replaces the text.
    ''' </summary>
    Public Sub PaintPreviewOnScreen(ByVal myLocalText As String)


        myText = myLocalText

        'Instantizes the timer delay...
        Me.Timer2.Enabled = True
        Me.Timer2.Start()
        

    End Sub
    'Declares the Windows 32 API GetDC function...
    Public Declare Function GetDC Lib "user32.dll" (ByVal hWnd As Integer) As IntPtr
    'Declares the Windows 32 API ReleaseDC function...
    Public Declare Function ReleaseDC Lib "user32" (ByVal hwnd As Integer, ByVal hdc As IntPtr) As Long


    ''' <summary>
    ''' Every layout pins the form to the top-left corner at 200x50, overriding the maximized size
    ''' set in the designer.
    ''' </summary>
    Private Sub mainPanel_Layout(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout

        Dim MyLocation As New System.Drawing.Point(0, 0)
        Dim MySize As New System.Drawing.Size(200, 50)

        Me.Location = MyLocation
        Me.Size = MySize

    End Sub

    ''' <summary>
    ''' Timer1 is started only by Timer2_Tick, so g already exists here. Showing and closing the
    ''' topmost DrawingDeleter repaints the screen area the text covered.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        
        g.Dispose()
        MyGDISurface.Dispose()

        Dim deleter As New DrawingDeleter

        deleter.Show()
        deleter.Close()
        Me.Close()

    End Sub

    
    Private Sub Timer2_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer2.Tick

        ' Stopped first so the text is drawn only once per PaintPreviewOnScreen call.
        Me.Timer2.Enabled = False
        Me.Timer2.Stop()

        'Initialize variables for pointer to device context.
        Dim hdc As IntPtr
        ' A zero window handle makes GetDC return the device context of the whole screen, so the
        ' text lands above every window.
        Dim hWnd As IntPtr = IntPtr.Zero
        'Get handle and pointer to the device context.
        hdc = GetDC(hWnd.ToInt32)
        'Create a new Graphics object from the device context.
        g = Graphics.FromHdc(hdc)
        'Get a graphics object for the form
        MyGDISurface = Me.CreateGraphics

        'Create a font
        Dim newFont As New Font("Verdana", 30, FontStyle.Bold)
        Dim newFontFamily As New FontFamily("Verdana")
        Dim myPen As New Pen(Color.White, 2)

        'Draw the string to the screen.
        Dim myBrush As New System.Drawing.Drawing2D.HatchBrush(System.Drawing.Drawing2D.HatchStyle.LightUpwardDiagonal, Color.Red, Color.Red)
        ' The text is filled with a red hatch at 30 pt bold, then outlined by a 2 px white path
        ' with em size 40, both at the origin.
        g.DrawString(myText, newFont, myBrush, 0, 0, StringFormat.GenericTypographic)

        'Create a path.
        Dim myPath As New System.Drawing.Drawing2D.GraphicsPath(System.Drawing.Drawing2D.FillMode.Alternate)
        'add the text to the path
        myPath.AddString(myText, newFontFamily, 1, 40, New PointF(0, 0), StringFormat.GenericTypographic)
        'draw the path
        g.DrawPath(myPen, myPath)
        myPath.Dispose()
        myBrush.Dispose()
        myPen.Dispose()
        newFontFamily.Dispose()
        newFont.Dispose()


        'Release the device context, once the graphics on it is done with.
        g.Dispose()
        ReleaseDC(hWnd.ToInt32, hdc)

        ' Started only after drawing, so the two-second erase always follows a draw.
        Me.Timer1.Enabled = True
        Me.Timer1.Start()

    End Sub
End Class
