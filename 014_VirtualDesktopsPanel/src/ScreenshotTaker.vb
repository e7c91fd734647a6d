' Copies the primary screen into a Bitmap through GDI BitBlt, either at full size into a bitmap
' the caller supplies or as a 265x200 grey thumbnail. The screen size is read once in the
' constructor, and both capture methods use it as the copy extent.
Imports System.Drawing.Imaging
Public Class ScreenshotTaker
    ''' <summary>
    ''' Raster operation that copies source pixels unchanged.
    ''' </summary>
    Private Const SRCCOPY As Int32 = &HCC0020
    Private sWidth, sHeight As Int32
    Public Sub New()
        sWidth = Screen.PrimaryScreen.Bounds.Size.Width
        sHeight = Screen.PrimaryScreen.Bounds.Size.Height
    End Sub
    Private Declare Function BitBlt Lib "gdi32" (ByVal hDestDC As Int32, ByVal x As Int32, ByVal y As Int32, ByVal nWidth As Int32, ByVal nHeight As Int32, ByVal hSrcDC As Int32, ByVal xSrc As Int32, ByVal ySrc As Int32, ByVal dwRop As Int32) As Int32
    Private Declare Function GetDC Lib "user32" (ByVal hwnd As IntPtr) As Int32
    Private Declare Function ReleaseDC Lib "user32" (ByVal hwnd As IntPtr, ByVal hdc As Int32) As Int32
    Private hwnd As IntPtr
    Private imageFilename As String
    Public Function GetDesktopScreenshot(ByRef bitbuffer As Bitmap) As Bitmap
        ' The caller's bitmap must not be Nothing; it is disposed, and ByRef points the caller's
        ' variable at the new one.
        bitbuffer.Dispose()
        bitbuffer = New Bitmap(Screen.PrimaryScreen.Bounds.Size.Width, Screen.PrimaryScreen.Bounds.Size.Height)
        Dim g As Graphics = Graphics.FromImage(bitbuffer)
        ' A zero window handle gives a device context for the whole screen.
        Dim screenDC As Int32 = GetDC(New IntPtr)
        Dim bufferDC As IntPtr = g.GetHdc
        BitBlt(bufferDC.ToInt32, 0, 0, sWidth, sHeight, screenDC, 0, 0, SRCCOPY)
        ReleaseDC(hwnd, screenDC)
        ' The HDC must be released before Graphics is disposed, because the Graphics cannot draw
        ' while its HDC is held out.
        g.ReleaseHdc(bufferDC)
        g.Dispose()
        GC.Collect()
        Return bitbuffer
    End Function
 
    Public Function GetGrayscaleDesktopScreenshot() As Bitmap
        Dim bmp As New Bitmap(sWidth, sHeight)
        Dim g As Graphics = Graphics.FromImage(bmp)
        Dim screenDC As Int32 = GetDC(New IntPtr())
        Dim bufferDC As IntPtr = g.GetHdc
        BitBlt(bufferDC.ToInt32, 0, 0, sWidth, sHeight, screenDC, 0, 0, SRCCOPY)
        ReleaseDC(hwnd, screenDC)
        g.ReleaseHdc(bufferDC)
        g.Dispose()

        ' 265x200 keeps roughly the 4:3 shape of a 1024x768 screen (1.325 against 1.333).
        Dim thumbnail As Bitmap = CType(bmp.GetThumbnailImage(265, 200, New Image.GetThumbnailImageAbort(AddressOf ThumbnailCallback), New IntPtr()), Bitmap)
        bmp.Dispose()
        GC.Collect()

        ' Greys the thumbnail in place, so the return value is not needed.
        ConvertToGrayscale(thumbnail)

        Return thumbnail
    End Function

    Public Function ConvertToGrayscale(ByRef source As Bitmap) As Bitmap
        Dim x As Integer
        Dim y As Integer

        For y = 0 To source.Height - 1
            For x = 0 To source.Width - 1
                Dim pixelColor As Color = source.GetPixel(x, y)
                ' The weights add up to 1, so the result stays within 0 to 255. Pure red gives
                ' 255*0.3 = 76.5, and CInt rounds to even, giving 76.
                Dim nPixelColor As Integer = CInt(pixelColor.R * 0.3 + pixelColor.G * 0.59 + pixelColor.B * 0.11)
                source.SetPixel(x, y, Color.FromArgb(nPixelColor, nPixelColor, nPixelColor))
            Next
        Next
        Return source
    End Function


    ''' <summary>
    ''' Supplies the delegate that GetThumbnailImage requires; the empty body returns False.
    ''' </summary>
    Private Function ThumbnailCallback() As Boolean

    End Function
End Class
