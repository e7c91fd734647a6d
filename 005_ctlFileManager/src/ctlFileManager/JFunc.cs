/*
 * Static helpers for a file manager. Shell copy, move and Recycle Bin deletion go through
 * SHFileOperation, and a file list can be placed on the clipboard as CF_HDROP. Other helpers read
 * volume sizes, format attributes and byte counts as text, and find friendly type names in the
 * registry. The three shell wrappers fill an SHFILEOPSTRUCT the same way and report success only
 * when the call returns 0.
 */
using System;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace ctlFileManager
{
    public class JFunc
    {
        public enum JGSizes
        {
            lowest,
            bytes,
            kb,
            MB,
            GB
        }

        //Shell file operations
        [DllImport("shell32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        public static extern int SHFileOperation(ref SHFILEOPSTRUCT lpFileOp);

        //Read https://docs.microsoft.com/en-us/windows/win32/api/shellapi/ns-shellapi-shfileopstructa?redirectedfrom=MSDN
        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        public struct SHFILEOPSTRUCT
        {
            /// <summary>
            /// Sequential layout maps these fields in order onto the native structure, so their
            /// order and types must not change.
            /// </summary>
            public IntPtr hwnd;
            public int wFunc; //Contains one or more values (FO_COPY, FO_DELETE, FO_MOVE or FO_RENAME) 
            //from File Operation Structure that indicates which file operation to perform. 
            public string pFrom;
            public string pTo;
            public int fFlags; //Flags that control the file operation.   https://docs.microsoft.com/en-us/windows/win32/api/shellapi/ns-shellapi-shfileopstructa?redirectedfrom=MSDN
            public int fAnyOperationsAborted;
            public int hNameMappings;
            public string lpszProgressTitle;
        }

        public const int FO_COPY = 0x2; //COPY
        public const int FO_DELETE = 0x3; //DELETE
        public const int FOF_ALLOWUNDO = 0x40;  //'Preserve undo info.
        public const int FOF_NOCONFIRMATION = 0x10;
        public const int FOF_SILENT = 0x4;
        public const int FOF_SIMPLEPROGRESS = 0x100; //'Show a progress dialog box but don't show individual file names as they are operated on. Combine this with FOF_SILENT to display a progress bar 
        public const int FO_MOVE = 0x1; //MOVE

        public const int CF_TEXT = 1;
        public const int CF_UNICODETEXT = 13;
        public const int CF_HDROP = 15;


        [DllImport("user32.dll")]
        public static extern int CloseClipboard();
        [DllImport("user32.dll")]
        public static extern int EmptyClipboard();
        [DllImport("kernel32.dll", CharSet = CharSet.Auto, SetLastError = true)]
        public static extern int GetDiskFreeSpaceEx(string sDrive, ref ulong lpFreeBytesAvailableToCaller, ref ulong lpTotalNumberOfBytes, ref ulong lpTotalNumberOfFreeBytes);

        //Beeps
        [DllImport("User32", SetLastError = true, CallingConvention = CallingConvention.StdCall)]
        public static extern bool MessageBeep(int SoundType);

        [DllImport("user32.dll")]
        public static extern bool OpenClipboard(IntPtr hwnd);

        [DllImport("user32.dll")]
        public static extern IntPtr SetClipboardData(int wFormat, IntPtr hMem);
        public struct POINT
        {
            public int x;
            public int y;
        }

        /// <summary>
        /// Header placed in front of the path list of a CF_HDROP block. pFiles is the byte offset
        /// from the header's start to the first path, and a nonzero fWide marks the paths as
        /// UTF-16. The bool fNC marshals as a 4-byte BOOL, so the header is 20 bytes.
        /// </summary>
        public struct DROPFILES
        {
            public int pFiles;
            public POINT pt;
            public bool fNC;
            public int fWide;
        }

        private JFunc()
        {
        }

        /// <summary>
        /// Copies the paths in strFileList into strRootDEST through the shell, which shows its
        /// progress dialog and may ask for confirmation. Several sources go in one string,
        /// separated by zero characters. Returns true only when SHFileOperation returns 0; the
        /// nonzero code itself is dropped.
        /// </summary>
        public static bool JCopyFile(System.IntPtr hwnd, string strFileList, string strRootDEST)
        {
            SHFILEOPSTRUCT clsShell = new SHFILEOPSTRUCT();
            int intReturn;
            // One zero ends the last path and the second ends the list, because the shell reads
            // pFrom and pTo as double-zero-terminated lists.
            string strFrom = strFileList + '\0' + '\0';
            string strTo = strRootDEST + '\0' + '\0';

            clsShell.hwnd = hwnd;
            clsShell.wFunc = FO_COPY;
            clsShell.pFrom = strFrom;
            clsShell.pTo = strTo;
            clsShell.fFlags = FOF_ALLOWUNDO | FOF_SIMPLEPROGRESS;

            intReturn = SHFileOperation(ref clsShell);
            if (intReturn == 0)
                return true;
            else
                return false;
        }

        public static bool JMoveFile(System.IntPtr hwnd, string strFileList, string strRootDEST)
        {
            var clsShell = new SHFILEOPSTRUCT();
            int intReturn;
            string strFrom = strFileList + '\0' + '\0';
            string strTo = strRootDEST + '\0' + '\0';

            clsShell.hwnd = hwnd;
            clsShell.wFunc = FO_MOVE;
            clsShell.pFrom = strFrom;
            clsShell.pTo = strTo;
            clsShell.fFlags = FOF_ALLOWUNDO | FOF_SIMPLEPROGRESS;

            intReturn = SHFileOperation(ref clsShell);
            if (intReturn == 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// FO_DELETE together with FOF_ALLOWUNDO sends the paths to the Recycle Bin rather than
        /// erasing them, where the volume has one. pTo is left null because a delete has no
        /// destination.
        /// </summary>
        public static bool JSendToRecycler(System.IntPtr hwnd, string strFileList)
        {
            SHFILEOPSTRUCT clsShell = new SHFILEOPSTRUCT();
            int intReturn;
            // Only one zero is added here. The marshaller appends its own terminator to the
            // string, and that supplies the second zero that ends the list.
            string strFrom = strFileList + '\0';

            clsShell.hwnd = hwnd;
            clsShell.wFunc = FO_DELETE;
            clsShell.pFrom = strFrom;
            clsShell.fFlags = FOF_ALLOWUNDO | FOF_SIMPLEPROGRESS;

            intReturn = SHFileOperation(ref clsShell);

            if (intReturn == 0)
                return true;
            else
                return false;
        }

        /// <summary>
        /// Builds a CF_HDROP block: a DROPFILES header followed by the paths in UTF-16, each ending
        /// in one zero character, with one more zero at the end. Example: "C:\a.txt" and "C:\b" need
        /// (9 + 5 + 1) * 2 = 30 bytes after the header.
        /// </summary>
        public static bool JCopyFilesToClipboard(string[] strFiles, POINT pt)
        {
            bool blnSuccess = false;
            byte[] clipbuffer;
            DROPFILES df = new DROPFILES();

            int intFiles = 0, intLen = 0, intPos = 0;
            IntPtr hGlobal = IntPtr.Zero;

            for (intFiles = 0; intFiles <= strFiles.GetUpperBound(0); intFiles++)
                intLen += strFiles[intFiles].Length + 1;

            // The extra character is the list's closing zero, and doubling turns the character
            // count into a UTF-16 byte count.
            intLen += 1;
            intLen *= 2;

            clipbuffer = new byte[intLen];

            for (intFiles = 0; intFiles <= strFiles.GetUpperBound(0); intFiles++)
            {
                intPos += System.Text.Encoding.Unicode.GetBytes(strFiles[intFiles], 0, strFiles[intFiles].Length, clipbuffer, intPos);

                // Skips two bytes that stay zero, since a new array starts zeroed. These two bytes
                // become this path's terminator.
                intPos += 2;
            }
            clipbuffer[intPos++] = 0;

            // The block size is the 20-byte header plus the path bytes. The summary's two paths
            // give 20 + 30 = 50.
            int dropFilesSize = Marshal.SizeOf(df) + intLen;

            hGlobal = Marshal.AllocHGlobal(dropFilesSize);

            if (hGlobal == IntPtr.Zero)
                return false;

            df.pFiles = Marshal.SizeOf(df);
            df.pt = pt;
            df.fNC = false;
            df.fWide = 1;

            Marshal.StructureToPtr(df, hGlobal, true);
            IntPtr strPtr = new IntPtr(hGlobal.ToInt64() + Marshal.SizeOf(df));
            Marshal.Copy(clipbuffer, 0, strPtr, intLen);

            // If the clipboard cannot be opened, the block still belongs to this method, so it is
            // freed before returning.
            if (!OpenClipboard(IntPtr.Zero))
            {
                Marshal.FreeHGlobal(hGlobal);
                return false;
            }

            EmptyClipboard();

            // After SetClipboardData succeeds, the system owns the block and it must not be freed
            // here. Only a failed call leaves the block for this method to release.
            blnSuccess = SetClipboardData(CF_HDROP, hGlobal) != IntPtr.Zero;

            if (!blnSuccess)
                Marshal.FreeHGlobal(hGlobal);

            CloseClipboard();
            return blnSuccess;
        }

        /// <summary>
        /// Reduces a FileAttributes text, as produced by ToString, to letters in the fixed order R,
        /// H, S, A, D by plain substring search. Example: "ReadOnly, Hidden, Directory" gives
        /// "RHD", and text with none of the five names gives an empty string.
        /// </summary>
        public static string JFormatAttributes(string strAttributesIn)
        {
            string JFormatAttributes = "";

            if (strAttributesIn.IndexOf("ReadOnly") >= 0)
                JFormatAttributes = "R";

            if (strAttributesIn.IndexOf("Hidden") >= 0)
                JFormatAttributes = JFormatAttributes + "H";

            if (strAttributesIn.IndexOf("System") >= 0)
                JFormatAttributes = JFormatAttributes + "S";

            if (strAttributesIn.IndexOf("Archive") >= 0)
                JFormatAttributes = JFormatAttributes + "A";

            if (strAttributesIn.IndexOf("Directory") >= 0)
                JFormatAttributes = JFormatAttributes + "D";

            return JFormatAttributes;
        }

        /// <summary>
        /// Formats a byte count with a unit suffix, using the current culture's number format.
        /// Fixed units divide by 1024 once per step and print whole numbers with "##0": 1792 bytes
        /// as kb is 1.75, which prints as "2 KB".
        /// </summary>
        public static string JFormatSize(double dblSizeInBytes, JGSizes SizeRequired)
        {
            double dblReturn = 0;
            // Keeps the original value, because the lowest branch divides dblSizeInBytes in place
            // and the final check must still see whether the input was above zero.
            double dblActualSize = dblSizeInBytes;
            int intWhereAmI = 0;
            string strFormat = "##0";
            string strSuffix = "";

            if (SizeRequired == JGSizes.lowest) {
                // Divides while the value is strictly above 1024, counting the steps; the count
                // picks the suffix and the number of decimals. Example: 1536 takes one step to 1.5
                // and prints "1.500 KB", while exactly 1024 takes no step and prints "1024 bytes".
                while (dblSizeInBytes > 1024d)
                {
                    dblSizeInBytes = dblSizeInBytes / 1024d;
                    intWhereAmI = intWhereAmI + 1;
                }
            }

            switch (SizeRequired)
            {
                case JGSizes.lowest:

                    switch (intWhereAmI)
                    {
                        case 0:
                            dblReturn = dblSizeInBytes;
                            strSuffix = " bytes";
                            break;
                        case 1:
                            dblReturn = dblSizeInBytes;
                            strSuffix = " KB";
                            strFormat = "F3";
                            break;
                        case 2:
                            dblReturn = dblSizeInBytes;
                            strSuffix = " MB";
                            strFormat = "F2";
                            break;
                        case 3:
                            dblReturn = dblSizeInBytes;
                            strSuffix = " GB";
                            strFormat = "F1";
                            break;
                        default:
                            dblReturn = dblSizeInBytes;
                            strSuffix = " TB";
                            strFormat = "F1";
                            break;
                    }

                    break;
                case JGSizes.bytes:
                    dblReturn = dblSizeInBytes;
                    strSuffix = " bytes";
                    break;
                case JGSizes.kb:
                    dblReturn = dblSizeInBytes / 1024d;
                    strSuffix = " KB";
                    break;
                case JGSizes.MB:
                    dblReturn = dblSizeInBytes / 1024d / 1024d;
                    strSuffix = " MB";
                    break;
                case JGSizes.GB:
                    dblReturn = dblSizeInBytes / 1024d / 1024d / 1024d;
                    strSuffix = " GB";
                    break;
            }

            // A nonzero size that falls under one unit is shown as 1. For example, 100 bytes as MB
            // gives "1 MB" rather than "0 MB"; zero or negative input keeps its value.
            if (dblReturn < 1 & dblActualSize > 0)
            {
                dblReturn = 1;
            }

            return dblReturn.ToString(strFormat) + strSuffix;
        }

        /// <summary>
        /// Returns the total size in bytes of the volume that holds strPath and writes the volume's
        /// total free bytes into dblFree. A failing API call shows a message box with the Win32
        /// error code and returns 0. Any exception, such as one from an invalid path, returns 0
        /// without a message.
        /// </summary>
        public static ulong JGetDriveSize(string strPath, ref ulong dblFree)
        {
            try
            {
                var sDrive = System.IO.Path.GetPathRoot(System.IO.Path.GetFullPath(strPath));
                if (sDrive.EndsWith(@"\"))
                    sDrive = sDrive.Substring(0, sDrive.Length - 1);
                ulong intFreeBytesToCaller = 0;
                ulong intTotalBytes = 0;

                int intSuccessFail = GetDiskFreeSpaceEx(sDrive, ref intFreeBytesToCaller, ref intTotalBytes, ref dblFree);

                if (intSuccessFail != 1)
                {
                    // Read right after the call, since SetLastError = true saves the code for
                    // GetLastWin32Error.
                    int intLastError = Marshal.GetLastWin32Error();
                    MessageBox.Show("GetLastWin32Error() returns: " + intLastError.ToString());
                    return 0;
                }
                else
                    return intTotalBytes;
            }
            catch
            {
                return 0;
            }
        }

        /// <summary>
        /// Looks up an extension's friendly type name in HKEY_CLASSES_ROOT: the extension key's
        /// default value names a class key, and that key's default value is returned. "txt" is
        /// first turned into ".txt", and an empty extension gives "System File". A missing key or
        /// value makes the lookup throw, and the catch returns the extension without dots plus "
        /// File", e.g. "xyz File".
        /// </summary>
        public static string JGetFileType(string strExtension)
        {
            if (strExtension == "")
                return "System File";


            if (!strExtension.StartsWith(@"."))
                strExtension = "." + strExtension;

            try
            {
                var RegCRoot =Registry.ClassesRoot;
                var RegKey = RegCRoot.OpenSubKey(strExtension);

                string strName = RegKey.GetValue("").ToString();

                RegKey.Close();
                RegKey = RegCRoot.OpenSubKey(strName);

                string strReturn = RegKey.GetValue("").ToString();

                RegKey.Close();
                RegCRoot.Close();
                return strReturn;
            }
            catch
            {
                return (strExtension.Replace(".", "") + " File");
            }
        }

    }
}
