/*
 * Turns a hyphenated GUID string without braces into the native GUID layout: one int, two shorts
 * and eight bytes marshalled inline, so it can be passed by value to native code.
 */
using System;
using System.Runtime.InteropServices;

public struct REFIID
{
    public int x;
    public short s1;
    public short s2;
    [MarshalAs(UnmanagedType.ByValArray, SizeConst = 8)]
    public byte[] chars;

    public REFIID(string guid)
    {
        string[] splitGuid = guid.Split(new char[] { '-' });
        System.Diagnostics.Debug.Assert(splitGuid.Length == 5);

        x = Convert.ToInt32(splitGuid[0], 16);
        s1 = Convert.ToInt16(splitGuid[1], 16);
        s2 = Convert.ToInt16(splitGuid[2], 16);

        // The last two groups join into 16 hex digits, read as eight bytes from left to right. Hex
        // shorts above 7fff come back negative but keep their bits.
        string temp = splitGuid[3] + splitGuid[4];
        this.chars = new byte[8] {
        Convert.ToByte(temp.Substring(0, 2), 16),
        Convert.ToByte(temp.Substring(2, 2), 16),
        Convert.ToByte(temp.Substring(4, 2), 16),
        Convert.ToByte(temp.Substring(6, 2), 16),
        Convert.ToByte(temp.Substring(8, 2), 16),
        Convert.ToByte(temp.Substring(10, 2), 16),
        Convert.ToByte(temp.Substring(12, 2), 16),
        Convert.ToByte(temp.Substring(14, 2), 16)
    };
    }
}
