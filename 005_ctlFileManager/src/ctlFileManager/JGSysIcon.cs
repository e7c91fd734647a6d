using System;
using System.Windows.Forms.VisualStyles;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.IO;
using Microsoft.Win32;
using IWshRuntimeLibrary;
using System.Drawing.Design;
using ctlFileManager;

namespace ctlFileManager
{
    /// <summary>
    /// Static helpers over SHGetFileInfo that hand the shell's own image lists and icon indices to
    /// list views.
    /// </summary>
    public class JGSysIcon
    {

        private JGSysIcon()
        {
        }

        /// <summary>
        /// The 260 and 80 sizes fix the native buffer layout; cbFileInfo passes this struct's
        /// marshalled size, so changing them changes what the shell writes.
        /// </summary>
        public struct SHFILEINFO
        {
            public IntPtr hIcon;
            public int iIcon;
            public int dwAttributes;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
            public string szDisplayName;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 80)]
            public string szTypeName;
        }

        [DllImport("user32.dll", SetLastError = true)]
        public static extern int SendMessage(IntPtr hwnd, uint Msg, int wParam, IntPtr lParam);

        [DllImport("user32.dll")]
        public static extern bool DestroyIcon(IntPtr hIcon);

        [DllImport("shell32.dll", SetLastError = true)]
        public static extern int SHGetFileInfo(string pszPath, int dwFileAttributes, ref SHFILEINFO psfi, int cbFileInfo, int uFlags);
        /// <summary>
        /// A second import of the same function, because with SHGFI_SYSICONINDEX the return value
        /// is an image list handle rather than a success flag.
        /// </summary>
        [DllImport("shell32.dll", EntryPoint = "SHGetFileInfo", SetLastError = true)]
        public static extern IntPtr SHGetFileInfoPtr(string pszPath, int dwFileAttributes, ref SHFILEINFO psfi, int cbFileInfo, int uFlags);


        public const int SHGFI_ADDOVERLAYS = 0x20;  //apply the appropriate overlays
        public const int SHGFI_ATTR_SPECIFIED = 0x20000; //get only specified attributes
        public const int SHGFI_ATTRIBUTES = 0x800; //get attributes
        public const int SHGFI_DISPLAYNAME = 0x200; //get display name
        public const int SHGFI_EXETYPE = 0x2000; //return exe type
        public const int SHGFI_ICON = 0x100; //get icon
        public const int SHGFI_ICONLOCATION = 0x1000; //get icon location
        public const int SHGFI_LARGEICON = 0x0; //get large icon
        public const int SHGFI_OVERLAYINDEX = 0x40; //Get the index of the overlay. In order to get the overlay, the iIcon member of the SHGFI structure 
        //is bitwise ORed with SHGFI_OVERLAYINDEX (SHGFI_ICON | SHGFI_OVERLAYINDEX). Returns the icon index in the high byte.
        public const int SHGFI_PIDL = 0x8; //pszPath is a pidl
        public const int SHGFI_SELECTED = 0x10000; //show icon in selected state
        public const int SHGFI_SHELLICONSIZE = 0x4;
        public const int SHGFI_SMALLICON = 0x1; //get small icon
        public const int SHGFI_SYSICONINDEX = 0x4000; //get system icon index
        public const int SHGFI_TYPENAME = 0x400; //get type name
        public const int SHGFI_USEFILEATTRIBUTES = 0x10; //use passed dwFileAttribute
        public const int ShgfiIcon = 0x100;                               // get icon
        public const int ShgfiLargeIcon = 0x0;                            // get large icon
        public const int ShgfiOpenIcon = 0x2;                             // get open icon
        public const int ShgfiSelected = 0x10000;                         // show icon in selected state
        public const int ShgfiShellIconSize = 0x4;
        public const int ShgfiSmallIcon = 0x1;                            // get small icon
        public const int ShgfiSysIconIndex = 0x4000;                      // get system icon index
        public const int ShgfiTypeName = 0x400;                           // get type name
        public const int ShgfiUseFileAttributes = 0x10;                   // use passed dwFileAttribute

        public const int LvsilNormal = 0;
        public const int LvsilSmall = 1;
        public const int LvsilState = 2;

        public const int LvmFirst = 0x1000;
        public const int LvmSetImageList = LvmFirst + 3;

        /// <summary>
        /// Holds the icon handle from the most recent lookup, of either size, or zero when it
        /// failed. Each lookup destroys the icon before it and overwrites it.
        /// </summary>
        public static IntPtr mipSmallIcon;
        public static IntPtr mipLargeIcon;

        /// <summary>
        /// Clear the managed list before sending the message. Setting SmallImageList afterwards
        /// would replace the shell list. After this call, item image indices are shell icon
        /// indices.
        /// </summary>
        public static void AssignSmallSystemImageList(ListView lv)
        {
            lv.SmallImageList = null;
            SendMessage(lv.Handle, LvmSetImageList, LvsilSmall, hSmallSystemImageList());
        }

        public static void AssignLargeSystemImageList(ListView lv)
        {
            lv.LargeImageList = null;
            SendMessage(lv.Handle, LvmSetImageList, LvsilNormal, hLargeSystemImageList());
        }

        /// <summary>
        /// The return value is the shell's small image list handle, not a success code.
        /// </summary>
        public static IntPtr hSmallSystemImageList()
        {
            SHFILEINFO shinfo = new SHFILEINFO();
            return SHGetFileInfoPtr("", 0, ref shinfo, Marshal.SizeOf(shinfo), SHGFI_USEFILEATTRIBUTES | SHGFI_SMALLICON | SHGFI_SYSICONINDEX);
        }

        public static IntPtr hLargeSystemImageList()
        {
            SHFILEINFO shinfo = new SHFILEINFO();
            return SHGetFileInfoPtr("", 0, ref shinfo, Marshal.SizeOf(shinfo), SHGFI_USEFILEATTRIBUTES | SHGFI_SYSICONINDEX);
        }

        public static int GetLargeSystemImageIndex(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon)
        {
            string strDescription;
            return GetLargeSystemImageIndex(strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
        }

        public static int GetSmallSystemImageIndex(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon)
        {
            string strDescription;
            return GetSmallSystemImageIndex(strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
        }

        public static IntPtr GetLargeSystemImageHandle(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon)
        {
            string strDescription;
            GetLargeSystemImageIndex(strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
            return JGSysIcon.mipSmallIcon;
        }

        public static IntPtr GetSmallSystemImageHandle(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon)
        {
            string strDescription;
            GetSmallSystemImageIndex(strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
            return JGSysIcon.mipSmallIcon;
        }


        public static int GetLargeSystemImageIndex(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon, out string strDescription)
        {
            return GetSystemImageIndex(JGSysIcon.ShgfiLargeIcon, strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
        }

        public static int GetSmallSystemImageIndex(string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon, out string strDescription)
        {
            return GetSystemImageIndex(JGSysIcon.ShgfiSmallIcon, strFilename, intAttributes, blnOpenIcon, blnSelectedIcon, out strDescription);
        }

        /// <summary>
        /// Returns the shell icon index, or -1 with an empty description if the shell lookup fails.
        /// It also stores hIcon in mipSmallIcon, zero on failure.
        /// </summary>
        private static int GetSystemImageIndex(int intImageSize, string strFilename, int intAttributes, bool blnOpenIcon, bool blnSelectedIcon, out string strDescription)
        {
            int intIndex = -1;
            strDescription = string.Empty;

            int intSHGFIFlags = intImageSize | JGSysIcon.ShgfiIcon | JGSysIcon.ShgfiTypeName;

            // If intAttributes carries 0x10, the path is checked as a directory; otherwise it is
            // checked as a file. When nothing is found on disk, the shell is told to use
            // intAttributes instead of reading the path.
            if (IsBitSet(intAttributes, JGSysIcon.ShgfiUseFileAttributes))
            {
                //we may have only the filename
                //to guard against missing files being inserted, 
                //we test for the existence of the file
                if (!System.IO.Directory.Exists(strFilename))
                {
                    intSHGFIFlags = intSHGFIFlags | ShgfiUseFileAttributes;
                }
            }
            else
            {
                if (!System.IO.File.Exists(strFilename))
                {
                    intSHGFIFlags = intSHGFIFlags | ShgfiUseFileAttributes;
                }
            }

            intSHGFIFlags = intSHGFIFlags | (blnOpenIcon ? ShgfiOpenIcon : 0);
            intSHGFIFlags = intSHGFIFlags | (blnSelectedIcon ? ShgfiSelected : 0);

            ////the next is required to obtain the icon
            ////pass a zeroed SHFILEINFO
            SHFILEINFO shinfo = new SHFILEINFO();
            // A zero return means failure, and shinfo is then not read.
            int lngSuccess = SHGetFileInfo(strFilename, intAttributes, ref shinfo, Marshal.SizeOf(shinfo), intSHGFIFlags);
            if (JGSysIcon.mipSmallIcon != IntPtr.Zero)
                DestroyIcon(JGSysIcon.mipSmallIcon);
            JGSysIcon.mipSmallIcon = IntPtr.Zero;

            if (lngSuccess != 0)
            {
                strDescription = shinfo.szTypeName;
                JGSysIcon.mipSmallIcon = shinfo.hIcon;
                return shinfo.iIcon;
            }
            else
            {
                return intIndex;
            }
        }

        /// <summary>
        /// True only when every bit of bitMask is set in number. A mask of 0 is always true.
        /// </summary>
        public static bool IsBitSet(long number, long bitMask)
        {
            return ((number & bitMask) == bitMask);
        }


    }


}
