' Stand-in for the outside counter control library 007 uses (no registry serves it): a control that
' draws its value as a row of digits in the colours of one of fifteen themes. The previews of the
' themes are embedded as CounterLib.n01.gif .. n15.gif.

Public Enum CounterNumbersTheme
    Summer = 1
    Theme02 = 2
    Theme03 = 3
    Theme04 = 4
    Theme05 = 5
    Theme06 = 6
    Theme07 = 7
    Theme08 = 8
    Theme09 = 9
    Theme10 = 10
    Theme11 = 11
    Theme12 = 12
    Theme13 = 13
    Theme14 = 14
    Theme15 = 15
End Enum

Public Enum CounterAnimationSpeed
    None = 0
    NoAnimation = 0
    Slow = 40
    Normal = 60
    Fast = 100
End Enum

''' <summary>
''' Shows Value as DigitCount digits, zero padded, each DigitWidth pixels wide; the control's width
''' follows the digit count.
''' </summary>
Public Class Counter
    Inherits Control

    Public Const DigitWidth As Integer = 15

    Private m_digitCount As Integer = 1
    Private m_value As Long
    Private m_toValue As Long
    Private m_theme As CounterNumbersTheme = CounterNumbersTheme.Summer
    Private m_speed As CounterAnimationSpeed = CounterAnimationSpeed.None

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.ResizeRedraw, True)
        Size = New Size(DigitWidth, 20)
    End Sub

    Public Property DigitCount() As Integer
        Get
            Return m_digitCount
        End Get
        Set(ByVal value As Integer)
            m_digitCount = Math.Max(value, 1)
            Width = m_digitCount * DigitWidth
            Invalidate()
        End Set
    End Property

    Public Property Value() As Long
        Get
            Return m_value
        End Get
        Set(ByVal value As Long)
            m_value = value
            Invalidate()
        End Set
    End Property

    Public Property ToValue() As Long
        Get
            Return m_toValue
        End Get
        Set(ByVal value As Long)
            m_toValue = value
        End Set
    End Property

    Public Property NumbersTheme() As CounterNumbersTheme
        Get
            Return m_theme
        End Get
        Set(ByVal value As CounterNumbersTheme)
            m_theme = value
            Invalidate()
        End Set
    End Property

    Public Property AnimationSpeed() As CounterAnimationSpeed
        Get
            Return m_speed
        End Get
        Set(ByVal value As CounterAnimationSpeed)
            m_speed = value
        End Set
    End Property

    ''' <summary>The digits drawn: Value, zero padded to DigitCount.</summary>
    Public ReadOnly Property Digits() As String
        Get
            Return m_value.ToString().PadLeft(m_digitCount, "0"c)
        End Get
    End Property

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim hue As Single = (CInt(m_theme) - 1) * 24
        Dim back As Color = ColorFromHue(hue, 0.25F)
        Dim fore As Color = ColorFromHue(hue, 0.9F)
        Dim text As String = Digits
        Using font As New Font(FontFamily.GenericMonospace, Height * 0.6F, FontStyle.Bold, GraphicsUnit.Pixel)
            For i As Integer = 0 To text.Length - 1
                Dim cell As New Rectangle(i * DigitWidth, 0, DigitWidth - 1, Height - 1)
                Using brush As New SolidBrush(back)
                    e.Graphics.FillRectangle(brush, cell)
                End Using
                TextRenderer.DrawText(e.Graphics, text.Substring(i, 1), font, cell, fore, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter)
            Next
        End Using
    End Sub

    Private Shared Function ColorFromHue(ByVal hue As Single, ByVal lightness As Single) As Color
        Dim c As Single = (1 - Math.Abs(2 * lightness - 1))
        Dim x As Single = c * (1 - Math.Abs((hue / 60) Mod 2 - 1))
        Dim r, g, b As Single
        Select Case CInt(Math.Floor(hue / 60)) Mod 6
            Case 0 : r = c : g = x
            Case 1 : r = x : g = c
            Case 2 : g = c : b = x
            Case 3 : g = x : b = c
            Case 4 : r = x : b = c
            Case Else : r = c : b = x
        End Select
        Dim m As Single = lightness - c / 2
        Return Color.FromArgb(CInt((r + m) * 255), CInt((g + m) * 255), CInt((b + m) * 255))
    End Function
End Class
