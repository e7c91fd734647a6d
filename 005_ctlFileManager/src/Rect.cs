/// <summary>
/// Rectangle edges in Win32 RECT order, with width and height derived from them.
/// </summary>
public struct Rect
{
    public int left;
    public int top;
    public int right;
    public int bottom;

    public int Width => right - left;
    public int Height => bottom -top;

}
