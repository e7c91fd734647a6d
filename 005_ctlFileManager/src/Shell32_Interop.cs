using System;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;

/// <summary>
/// Screen or client coordinates in pixels, laid out as the Win32 POINT: two 32-bit integers, x then
/// y.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
public struct POINT
{
    public int x; // Left
    public int y; // Top
}

/// <summary>
/// Win32 RECT layout; the field order must stay Left, Top, Right, Bottom for marshalling.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = System.Runtime.InteropServices.CharSet.Unicode)]
public struct RECT
{
    public int Left;
    public int Top;
    public int Right;
    public int Bottom;
}

/// <summary>
/// Tells which member of STRRET holds the name; only one applies per result.
/// </summary>
[Flags]
public enum STRRETFlags
{
    STRRET_WSTR = 0, //Use STRRET.pOleStr
    STRRET_OFFSET = 0x1, //Use STRRET.uOffset to Ansi
    STRRET_CSTR = 0x2 //Use STRRET.cStr
}

/// <summary>
/// Receives a display name from GetDisplayNameOf. Here the native union is modelled as a fixed
/// 1024-byte buffer after uType; how to read it depends on uType.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
public struct STRRET
{
    public STRRETFlags uType;
    [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1024)]
    public byte[] cStr;
}

/// <summary>
/// Passed to EnumObjects; combine FOLDERS and NONFOLDERS to list both, and add INCLUDEHIDDEN to
/// include hidden items.
/// </summary>
[Flags]
public enum ShellEnumFlags
{
    SHCONTF_FOLDERS = 32, //Only want folders enumerated (SFGAO_FOLDER)
    SHCONTF_NONFOLDERS = 64, //Include non folders
    SHCONTF_INCLUDEHIDDEN = 128, //Show items normally hidden
}

/// <summary>
/// Controls the form of the name returned by GetDisplayNameOf; INFOLDER is combined with the other
/// values, for example INFOLDER | FORPARSING.
/// </summary>
[Flags]
public enum ShellGetDisplayNameOfFlags
{
    SHGDN_NORMAL = 0,// Default
    SHGDN_INFOLDER = 0x1, //To be used with relative IDList FALSE
    SHGDN_INCLUDE_NONFILESYS = 0x2000, //For non-fs include non-fs (technically a drive item)
    SHGDN_FORADDRESSBAR = 0x4000, //Shorter display for nicer view in address bar, etc.
    SHGDN_FORPARSING = 0x8000 //For ParseDisplayName or path
}

[ComImport]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[Guid("00000000-0000-0000-c000-000000000046")]
public interface IUnknown
{
    /// <summary>
    /// PreserveSig keeps the raw HRESULT or count instead of turning failure codes into exceptions,
    /// so callers must check the return value.
    /// </summary>
    [PreserveSig]
    IntPtr QueryInterface(REFIID riid, out IntPtr pVoid);
    [PreserveSig]
    IntPtr AddRef();
    [PreserveSig]
    IntPtr Release();
}

/// <summary>
/// Declared methods must stay in native vtable order; reordering or removing one shifts every later
/// call to the wrong slot.
/// </summary>
[ComImport]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[Guid("000214E6-0000-0000-c000-000000000046")]
public interface IShellFolder
{
    [PreserveSig]
    int ParseDisplayName(IntPtr hwnd, IntPtr pbc, [MarshalAs(UnmanagedType.LPWStr)]
    string pszDisplayName, ref Int32 pchEaten, ref IntPtr ppidl, ref Int32 pdwAttributes);
    /// <summary>
    /// Returns an HRESULT; on success enumList receives the enumerator. It can succeed without
    /// giving one, so check for null before use.
    /// </summary>
    [PreserveSig]
    Int32 EnumObjects(IntPtr hWnd, ShellEnumFlags flags, ref IEnumIDList enumList);
    [PreserveSig]
    Int32 BindToObject(IntPtr idList, IntPtr bindingContext, ref REFIID refiid, ref IShellFolder folder);
    [PreserveSig]
    Int32 BindToStorage(ref IntPtr idList, IntPtr bindingContext, ref REFIID riid, IntPtr pVoid);
    [PreserveSig]
    Int32 CompareIDs(Int32 lparam, IntPtr idList1, IntPtr idList2);
    [PreserveSig]
    Int32 CreateViewObject(IntPtr hWnd, ref REFIID riid, out IntPtr pVoid);
    [PreserveSig]
    Int32 GetAttributesOf(Int32 count, ref IntPtr idList, ref GetAttributeOfFlags attributes);
    /// <summary>
    /// Used to obtain an IContextMenu for cidl items whose pointers start at apidl.
    /// </summary>
    [PreserveSig]
    Int32 GetUIObjectOf(IntPtr hwnd, Int32 cidl, ref IntPtr apidl, ref REFIID riid, out Int32 rgfReserved, ref IContextMenu ppv);
    [PreserveSig]
    Int32 GetDisplayNameOf(IntPtr idList, ShellGetDisplayNameOfFlags flags, ref STRRET strRet);
    [PreserveSig]
    Int32 SetNameOf(IntPtr hWnd, ref IntPtr idList, IntPtr pOLEString,
    Int32 flags, ref IntPtr pItemIDList);
}

/// <summary>
/// Values for QueryContextMenu. Native code takes a 32-bit UINT, as the uint base type passes it.
/// </summary>
public enum QueryContextMenuFlags : uint
{
    CMF_NORMAL = 0x00000000,
    CMF_DEFAULTONLY = 0x00000001,
    CMF_VERBSONLY = 0x00000002,
    CMF_EXPLORE = 0x00000004,
    CMF_NOVERBS = 0x00000008,
    CMF_CANRENAME = 0x00000010,
    CMF_NODEFAULT = 0x00000020,
    CMF_INCLUDESTATIC = 0x00000040,
    CMF_RESERVED = 0xffff0000,
}

/// <summary>
/// Method order must match the native vtable, as with IShellFolder.
/// </summary>
[ComImport]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[Guid("000214e4-0000-0000-c000-000000000046")]
public interface IContextMenu
{
    [PreserveSig]
    Int32 QueryContextMenu(IntPtr hMenu, int indexMenu, int idFirstCommand, int idLastCommand, QueryContextMenuFlags flags);
    /// <summary>
    /// ici.cbSize must hold the size of the marshalled structure before the call.
    /// </summary>
    [PreserveSig]
    Int32 InvokeCommand(ref CMINVOKECOMMANDINFO ici);
    [PreserveSig]
    Int32 GetCommandString(IntPtr idCommand, int type, IntPtr reserved, StringBuilder commandName, int cchMax);
}

/// <summary>
/// Field order and sizes must match the native structure; IntPtr fields make the size differ
/// between 32-bit and 64-bit processes, which is why cbSize is set at run time.
/// </summary>
[StructLayout(LayoutKind.Sequential, CharSet = CharSet.Auto)]
public struct CMINVOKECOMMANDINFO
{
    public int cbSize;
    public int fMask;
    public IntPtr hwnd;
    public IntPtr lpVerb;
    public IntPtr lpParameters;
    public IntPtr lpDirectory;
    public int nShow;
    public int dwHotKey;
    public IntPtr hIcon;
}

/// <summary>
/// Returned by EnumObjects; each Next call hands out item ID list pointers that the caller then
/// owns and must free.
/// </summary>
[ComImport]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[Guid("000214f2-0000-0000-c000-000000000046")]
public interface IEnumIDList
{
    /// <summary>
    /// Returns 0 when count items were fetched and a nonzero success code when fewer were fetched,
    /// so the loop should stop on any nonzero result or when fetched is 0.
    /// </summary>
    [PreserveSig]
    int Next(int count, ref IntPtr idList, out int fetched);
    [PreserveSig]
    int Skip(int count);
    [PreserveSig]
    int Reset();
    [PreserveSig]
    int Clone(ref IEnumIDList list);
}

/// <summary>
/// Values in and out of GetAttributesOf; the caller sets the bits it wants to query and reads back
/// the ones the shell confirms. Several names share a value, so a value cannot be mapped back to a
/// single name.
/// </summary>
[Flags]
public enum GetAttributeOfFlags : uint
{
    DROPEFFECT_NONE = 0, //The drop target cannot accept the dropped data.
    DROPEFFECT_COPY = 1, //Drop results in a copy.
    DROPEFFECT_MOVE = 2, //Drop results in a move.
    DROPEFFECT_LINK = 4, //Drop results in a link to the dropped data.
    DROPEFFECT_SCROLL = 0x80000000, //Drag source should scroll within the target. Used only with extended drag and drop.
    SFGAO_CANCOPY = DROPEFFECT_COPY, //Allows objects to be copied. Note that Windows 2000, Windows XP, Windows Server 2003, and Windows Vista use the DROPEFFECT_COPY constant instead.
    SFGAO_CANMOVE = DROPEFFECT_MOVE, //Allows objects to be moved. Note that Windows 2000, Windows XP, Windows Server 2003, and Windows Vista use the DROPEFFECT_MOVE constant instead.
    SFGAO_CANLINK = DROPEFFECT_LINK, //Allows objects to be linked. Note that Windows 2000, Windows XP, Windows Server 2003, and Windows Vista use the DROPEFFECT_LINK constant instead.
    SFGAO_CANRENAME = 0x00000010, //Objects can be renamed.
    SFGAO_CANDELETE = 0x00000020, //Objects can be deleted.
    SFGAO_HASPROPSHEET = 0x00000040, //Objects have property sheets.
    SFGAO_DROPTARGET = 0x00000100, //Objects are drop targets.
    SFGAO_CAPABILITYMASK = 0x00000177,
    SFGAO_LINK = 0x00010000, //Shortcut (link)
    SFGAO_SHARE = 0x00020000, //Shared
    SFGAO_READONLY = 0x00040000, //Read-only
    SFGAO_GHOSTED = 0x00008000, //Ghosted icon
    SFGAO_HIDDEN = 0x00080000, //Hidden object
    SFGAO_DISPLAYATTRMASK = 0x000F0000,
    SFGAO_FILESYSANCESTOR = 0x10000000, //May contain children with SFGAO_FILESYSTEM
    SFGAO_FOLDER = 0x20000000, //Support BindToObject(IID_IShellFolder)
    SFGAO_FILESYSTEM = 0x40000000, //Is a win32 file system object (file/folder/root)
    SFGAO_HASSUBFOLDER = 0x80000000, //May contain children with SFGAO_FOLDER
    SFGAO_CONTENTSMASK = 0x80000000,
    SFGAO_VALIDATE = 0x1000000, //Invalidate cached information
    SFGAO_REMOVABLE = 0x2000000, //Is this removeable media?
    SFGAO_COMPRESSED = 0x4000000, //Object is compressed (use alt color)
    SFGAO_BROWSABLE = 0x8000000, //Supports IShellFolder, but only implements CreateViewObject() (non-folder view)
    SFGAO_NONENUMERATED = 0x100000, //Is a nonenumerated object
    SFGAO_NEWCONTENT = 0x200000, //Should show bold in explorer tree
}

/// <summary>
/// One element of an item ID list: cb counts its own two bytes plus the data. A list ends with an
/// element whose cb is 0.
/// </summary>
public struct SHITEMID
{
    public short cb;
    [MarshalAs(UnmanagedType.ByValArray, SizeConst = 1)]
    public byte[] abID;
}

/// <summary>
/// Only the first SHITEMID is declared; later ones are reached by stepping cb bytes from the start
/// of each element.
/// </summary>
public struct ITEMIDLIST
{
    public SHITEMID mkid;
}
