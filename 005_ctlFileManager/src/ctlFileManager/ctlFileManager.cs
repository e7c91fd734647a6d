/*
 * A user control for browsing the Desktop, the My Computer drive list and ordinary folders. A
 * folder tree and a detail list take turns filling the area below a path box. Every navigation
 * ends in PShowFiles, which does four things: it picks one of three list layouts (desktop, drive
 * list or normal folder), records m_strCurrentFolder and the Up target in m_parentPath, fills the
 * list from disk or shell data, and raises ButtonStateChanged and E_FolderChanged so a host can
 * update its toolbar. lvMain.Tag names the current layout, and the selection helpers read it to
 * decide whether item Tags are taken as drive-style strings or as file and folder paths. Copy,
 * move, delete, paste, drag and drop and shortcut creation all start from full paths held in item
 * Tags, joined by PCreateFileList into the null-separated list the shell file calls take. An
 * optional FileSystemWatcher plus timer1 reloads the list when the shown folder changes on disk.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Text;
using System.IO;

namespace ctlFileManager
{
    /// <summary>
    /// File browser control with a folder tree and a list of the current folder's contents.
    /// </summary>
    public class ctlFileManager : System.Windows.Forms.UserControl
    {

        #region W API DECLARATIONS

        // Some constants we need in interop calls...
        const int LVM_FIRST = 0x1000; // ListView messages
        /// <summary>
        /// LVM_GETHEADER asks a list view for the window handle of its column header; PSetSortIcon
        /// sends the HDM_ messages below to that handle, not to lvMain.
        /// </summary>
        const int LVM_GETHEADER = LVM_FIRST + 31;
        /// <summary>
        /// HDI_ values go into HDITEM.mask and tell the header which HDITEM fields to read; the
        /// HDF_ values go into HDITEM.fmt.
        /// </summary>
        const int HDI_IMAGE = 0x0020;
        const int HDI_FORMAT = 0x0004;
        const int HDF_BITMAP_ON_RIGHT = 0x1000;
        /// <summary>
        /// PSetSortIcon sets HDF_IMAGE only on the sorted column, so every other column is written
        /// without it and its image is removed.
        /// </summary>
        const int HDF_IMAGE = 0x0800;
        const int HDF_STRING = 0x4000;
        const int HDM_FIRST = 0x1200; // Header messages
        /// <summary>
        /// HDM_SETITEM applies one HDITEM to the column whose index is passed in wParam.
        /// </summary>
        const int HDM_SETITEM = HDM_FIRST + 4;
        const int HDF_LEFT = 0x0000;
        const int HDF_RIGHT = 0x0001;
        const int HDF_CENTER = 0x0002;
        /// <summary>
        /// HDM_SETIMAGELIST attaches the image list whose indices HDITEM.iImage refers to.
        /// </summary>
        const int HDM_SETIMAGELIST = HDM_FIRST + 8;

        #endregion

        /// <summary>
        /// These are the values stored in lvMain.Tag to record which column layout the list has.
        /// The designer starts the Tag at a different string, so the first PShowFiles rebuilds the
        /// columns whatever the layout.
        /// </summary>
        private const string m_cstrNormal = "NORMAL";
        private const string m_cstrTopNode = "TOPNODE";
        private const string m_cstrDesktop = "DESKTOP";

        /// <summary>
        /// These are the shell operation codes. PPasteFromClipboard puts FO_COPY into
        /// SHFILEOPSTRUCT.wFunc, and PDropFiles compares its intAction with FO_MOVE and FO_COPY to
        /// choose between a move and a copy.
        /// </summary>
        const int FO_MOVE = 0x1;
        const int FO_COPY = 0x2;
        const int FO_DELETE = 0x3;

        #region Properties

        /// <summary>
        /// String array of the names of all drives in the ListView
        /// </summary>
        [Description("String array of the names of all drives in the ListView"),
        Category("Data")]
        public string[] P_AllDriveNames
        {
            // Collects the Tag of each list item whose Tag is three characters long, such as
            // "C:\". The result is null when the list is empty or no Tag matches.
            get
            {
                return (PGetAllDriveNames());
            }
        }
        /// <summary>
        /// String array of the paths of all drives in the ListView
        /// </summary>
        [Description("String array of the paths of all drives in the ListView"),
        Category("Data")]
        public string[] P_AllDrivePaths
        {
            // Returns the same three-character Tags as P_AllDriveNames; for a root such as "C:\"
            // the name and the path are one string.
            get
            {
                return (PGetAllDriveNames());
            }
        }
        /// <summary>
        /// String array of the names of all files in the ListView
        /// </summary>
        [Description("String array of the names of all files in the ListView"),
        Category("Data")]
        public string[] P_AllFileNames
        {
            // Names come from m_alFileData, the cache filled by the last refreshing load of a
            // normal folder, not from the visible items. The result is null when the cache is
            // empty.
            get
            {
                return (PGetAllFileNames());
            }
        }
        /// <summary>
        /// String array of the paths of all files in the ListView
        /// </summary>
        [Description("String array of the paths of all files in the ListView"),
        Category("Data")]
        public string[] P_AllFilePaths
        {
            // Full paths from the same file cache, in cache order, which after a load is the order
            // the list shows them in.
            get
            {
                return (PGetAllFilePaths());
            }
        }
        /// <summary>
        /// String array of the names of all the folders in the ListView
        /// </summary>
        [Description("String array of the names of all the folders in the ListView"),
        Category("Data")]
        public string[] P_AllFolderNames
        {
            // Folder names come from m_alFolderData, filled and sorted by the same normal-folder
            // load as the file cache.
            get
            {
                return (PGetAllFolderNames());
            }
        }
        /// <summary>
        /// String array of the paths of all folders in the ListView
        /// </summary>
        [Description("String array of the paths of all folders in the ListView"),
        Category("Data")]
        public string[] P_AllFolderPaths
        {
            get
            {
                return (PGetAllFolderPaths());
            }
        }
        /// <summary>
        /// String array of the names of all items in the ListView
        /// </summary>
        [Description("String array of the names of all items in the ListView"),
        Category("Data")]
        public string[] P_AllItemsNames
        {
            get
            {
                // In the drive or desktop layout this returns the three-character Tags instead. In
                // the normal layout, folder names come first and file names follow, matching the
                // list.
                return (PGetAllItemNames());
            }
        }
        /// <summary>
        /// String array of the paths of all items in the ListView
        /// </summary>
        [Description("String array of the paths of all items in the ListView"),
        Category("Data")]
        public string[] P_AllItemsPaths
        {
            get
            {
                // Same layout rule as P_AllItemsNames, with full paths; with neither folders nor
                // files it is null.
                return (PGetAllItemPaths());
            }
        }
        /// <summary>
        /// Name of the currently selected folder
        /// </summary>
        [Description("Name of the currently selected folder"),
        Category("Data")]
        public string P_CurrentFolder
        {
            get
            {
                // Returns the path or pseudo-name ("Desktop", "My Computer") recorded by the last
                // PShowFiles.
                return (m_strCurrentFolder);
            }
            set
            {
                // Ignored until the Load handler has run and for null or empty values; otherwise
                // the folder is shown at once.
                PSetCurrentFolder(value);
            }
        }
        /// <summary>
        /// Number of drives showing in the ListView
        /// </summary>
        [Description("Number of drives showing in the ListView"),
        Category("Data")]
        public int P_DriveCount
        {
            get
            {
                String[] astrDrives = PGetAllDriveNames();
                if (astrDrives == null)
                    return (0);
                // GetUpperBound(0) + 1 is the array length: a three-element array has upper bound
                // 2, giving 3. The null test above covers helpers that return null for an empty
                // result.
                return (astrDrives.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// Number of files showing in the ListView
        /// </summary>
        [Description("Number of files showing in the ListView"),
        Category("Data")]
        public int P_FileCount
        {
            get
            {
                // Counts the entries in the cached file list of the last normal-folder load.
                String[] astrFiles = PGetAllFileNames();
                if (astrFiles == null)
                    return (0);
                return (astrFiles.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// The current file specification
        /// </summary>
        [Description("The current file specification"),
        Category("Data")]
        public string P_FileSpec
        {
            get
            {
                // m_strFileSpec starts as "*.*"; PGetFileData passes it to GetFiles and
                // PSetFileWatch uses it as the watcher Filter.
                return (m_strFileSpec);
            }
            set
            {
                PSetFileSpec(value);
            }
        }
        /// <summary>
        /// The colour to be shown in the focus bar when the control has focus
        /// </summary>
        [Description("The colour to be shown in the focus bar when the control has focus"),
        Category("Data")]
        public System.Drawing.Color P_FocusedColour
        {
            get
            {
                return (m_colFocused);
            }
            set
            {
                m_colFocused = value;
            }
        }
        /// <summary>
        /// The number of folders displayed in the ListView
        /// </summary>
        [Description("The number of folders displayed in the ListView"),
        Category("Data")]
        public int P_FolderCount
        {
            get
            {
                String[] astrFolders = PGetAllFolderNames();
                if (astrFolders == null)
                    return (0);
                return (astrFolders.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// Sets the MultiSelect state of the ListView
        /// </summary>
        [Description("Sets the MultiSelect state of the ListView"),
        Category("Data")]
        public bool P_MultiSelect
        {
            get
            {
                // Passes straight through to lvMain; with MultiSelect off, the selection helpers
                // return at most one entry.
                return (lvMain.MultiSelect);
            }
            set
            {
                lvMain.MultiSelect = value;
            }
        }
        /// <summary>
        /// The number of drives selected in the ListView
        /// </summary>
        [Description("The number of drives selected in the ListView"),
        Category("Data")]
        public int P_SelectedDriveCount
        {
            get
            {
                // PGetSelectedDriveNames adds the Tag of each selected item without testing its
                // length. This count is therefore the number of selected items, or 0 when none are
                // selected.
                String[] astrDrives = PGetSelectedDriveNames();
                if (astrDrives == null)
                    return (0);
                return (astrDrives.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// The number of files selected in the ListView
        /// </summary>
        [Description("The number of files selected in the ListView"),
        Category("Data")]
        public int P_SelectedFileCount
        {
            get
            {
                // Counts the selected items whose Tag names an existing file at the time of the
                // call.
                String[] astrFiles = PGetSelectedFileNames();
                if (astrFiles == null)
                    return (0);
                return (astrFiles.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// The paths of files selected in the ListView
        /// </summary>
        [Description("The paths of files selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedFileNames
        {
            get
            {
                // Returns the file names, without folder, of selected items whose Tags are
                // existing files; null when there are none.
                return (PGetSelectedFileNames());
            }
        }
        /// <summary>
        /// The paths of files selected in the ListView
        /// </summary>
        [Description("The paths of files selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedFilePaths
        {
            get
            {
                // Returns the full paths of the selected items that exist as files, as
                // FileInfo.FullName gives them.
                return (PGetSelectedFilePaths());
            }
        }
        /// <summary>
        /// The names of folders selected in the ListView
        /// </summary>
        [Description("The names of folders selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedFolderNames
        {
            get
            {
                // Returns the names of the selected items whose Tags are existing directories.
                return (PGetSelectedFolderNames());
            }
        }
        /// <summary>
        /// The paths of folders selected in the ListView
        /// </summary>
        [Description("The paths of folders selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedFolderPaths
        {
            get
            {
                return (PGetSelectedFolderPaths());
            }
        }
        /// <summary>
        /// The number of folders selected in the ListView
        /// </summary>
        [Description("The number of folders selected in the ListView"),
        Category("Data")]
        public int P_SelectedFolderCount
        {
            get
            {
                String[] astrFolders = PGetSelectedFolderNames();
                if (astrFolders == null)
                    return (0);
                return (astrFolders.GetUpperBound(0) + 1);
            }
        }
        /// <summary>
        /// The names of all items selected in the ListView
        /// </summary>
        [Description("The names of all items selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedItemsNames
        {
            get
            {
                // In the normal layout, folder names come before file names. In the other layouts
                // this is each selected item's Tag.
                return (PGetSelectedItemsNames());
            }
        }
        /// <summary>
        /// The paths of all items selected in the ListView
        /// </summary>
        [Description("The paths of all items selected in the ListView"),
        Category("Data")]
        public string[] P_SelectedItemsPaths
        {
            get
            {
                // This is the list that copy, move, delete and the context menu act on; null when
                // nothing usable is selected.
                return (PGetSelectedItemsPaths());
            }
        }
        /// <summary>
        /// The number of items selected in the ListView
        /// </summary>
        [Description("The number of items selected in the ListView"),
        Category("Data")]
        public int P_SelectedItemsCount
        {
            get
            {
                // Counts every selected list item, whatever its kind, straight from lvMain.
                return (lvMain.SelectedItems.Count);
            }
        }
        /// <summary>
        /// The text of the folder selected in the TreeView
        /// </summary>
        [Description("The text of the folder selected in the TreeView"),
        Category("Data")]
        public string P_Text
        {
            get
            {
                // Setting this only changes the path box. The list follows when the user presses
                // Enter there, and the next PShowFiles overwrites the text.
                return (txtCurrentFolder.Text);
            }
            set
            {
                txtCurrentFolder.Text = value;
            }
        }
        /// <summary>
        /// The colour to be shown in the focus bar when the control does not have the focus
        /// </summary>
        [Description("The colour to be shown in the focus bar when the control does not have the focus"),
        Category("Data")]
        public System.Drawing.Color P_UnFocusedColour
        {
            get
            {
                return (m_colNotFocused);
            }
            set
            {
                m_colNotFocused = value;
            }
        }
        /// <summary>
        /// The View to be used by the ListView
        /// </summary>
        [Description("The View to be used by the ListView"),
        Category("Data")]
        public View P_View
        {
            get
            {
                // The View also decides whether PShowFiles asks for large or small system icon
                // indices. Items already shown keep theirs until the next load.
                return (lvMain.View);
            }
            set
            {
                lvMain.View = value;
            }
        }
        /// <summary>
        /// The View used by the ListView
        /// </summary>
        public View View
        {
            get
            {
                // Same as P_View, without the designer attributes.
                return (lvMain.View);
            }
            set
            {
                lvMain.View = value;
            }
        }
        /// <summary>
        /// The refresh time for the file watcher on the current folder, set to zero to disable
        /// </summary>
        [Description("The refresh time for the file watcher on the current folder, set to zero to disable"),
        Category("Data")]
        public int P_WatchInterval
        {
            get
            {
                // PShowFiles reads this value. A positive value, in milliseconds as
                // timer1.Interval, starts the watcher and the timer for the folder shown next;
                // zero or less leaves both off. Changing it does not touch the folder already
                // shown.
                return (m_intWatchInterval);
            }
            set
            {
                m_intWatchInterval = value;
            }
        }
        #endregion Properties

        #region Helper Functions

        /// <summary>
        /// Converts an ArrayList to a string array
        /// </summary>
        /// <param name="al">the ArrayList to be converted</param>
        /// <returns>the string array containing the contents of the ArrayList. If the ArrayList is empty then the function returns null</returns>
        private String[] PArrayListToStringArray(ArrayList al)
        {
            int i = 0;
            string[] strRetVal = null;
            // An empty list gives null rather than an empty array, which is why the count
            // properties and item helpers test for null.
            if (al.Count > 0)
            {
                strRetVal = new string[al.Count];
                IEnumerator myEnumerator = al.GetEnumerator();
                while (myEnumerator.MoveNext())
                    strRetVal[i++] = myEnumerator.Current.ToString();
            }
            return (strRetVal);
        }
        /// <summary>
        /// Joins two arrays, treating null as empty. When one side is empty, the other array itself
        /// is returned, not a copy; two empty sides give null. Example: {"A","B"} and {"c.txt"}
        /// give {"A","B","c.txt"}.
        /// </summary>
        private String[] PConcatStringArrays(String[] str1, String[] str2)
        {
            int intCount1 = 0;
            int intCount2 = 0;
            int x;
            int intNext = 0;

            if (str1 != null)
                intCount1 = str1.GetUpperBound(0) + 1;
            if (str2 != null)
                intCount2 = str2.GetUpperBound(0) + 1;

            if (intCount1 == 0 && intCount2 == 0)
                return (null);
            if (intCount1 == 0)
                return (str2);
            if (intCount2 == 0)
                return (str1);

            // The first array's entries keep their order and the second's follow, so folder
            // entries stay ahead of file entries as in the list.
            String[] strRetVal = new string[intCount1 + intCount2];
            for (x = 0; x < intCount1; x++)
                strRetVal[intNext++] = str1[x];
            for (x = 0; x < intCount2; x++)
                strRetVal[intNext++] = str2[x];

            return (strRetVal);
        }
        /// <summary>
        /// Copies the selected items into an existing folder through JFunc.JCopyFile and reports a
        /// count on success; the list is not reloaded here.
        /// </summary>
        private void PCopySelectedObjectsTo(string strDestFolder)
        {
            DirectoryInfo dInfo = new DirectoryInfo(strDestFolder);

            // A destination that does not exist as a directory is reported, and nothing is copied.
            if (!dInfo.Exists)
                PSetMessage(strDestFolder + " is not a valid target", true);
            else
            {
                string[] strSource = PGetSelectedItemsPaths();
                if (strSource == null)
                    PSetMessage("No Items Selected To Copy", true);
                else
                {
                    // The count is taken before the call so the message can read, for three
                    // selected paths, "3 Objects Copied".
                    int iCount = strSource.GetUpperBound(0) + 1;
                    string strFileList = PCreateFileList(strSource);
                    // The control's window handle goes with the list and the destination, and the
                    // bool result picks the message.
                    if (JFunc.JCopyFile(base.Handle, strFileList, strDestFolder))
                        PSetMessage(iCount.ToString() + " Objects Copied", false);
                    else
                        PSetMessage("Unable to Copy Objects", true);
                }
            }
        }
        /// <summary>
        /// Builds the menu that lvMain_DragDrop shows after a drop; each item's handler acts on the
        /// drag data saved in m_dea. The Load handler creates it, and lvMain_DragDrop shows it
        /// without a null test.
        /// </summary>
        private void PCreateContextMenus()
        {
            MenuItem[] arrMIs = {  new MenuItem("Copy",new EventHandler(mnuDropCopy_Click))
                                       , new MenuItem("Move",new EventHandler(mnuDropMove_Click))
                                       , new MenuItem("Create Shortcut",new EventHandler(mnuCreateShortcut_Click))
                                       , new MenuItem("Cancel",new EventHandler(mnuCancelAction_Click))};
            mnuLVCtx = new ContextMenu(arrMIs);
        }
        /// <summary>
        /// Joins paths in the list format of the shell file calls: each path ends with a null
        /// character, and one more null ends the list. Example: {"C:\a.txt","C:\b"} becomes
        /// "C:\a.txt\0C:\b\0\0". strSource must not be null.
        /// </summary>
        private string PCreateFileList(string[] strSource)
        {
            string strFileList = "";
            for (int i = 0; i <= strSource.GetUpperBound(0); i++)
                strFileList += strSource[i] + (char)0;
            // The extra null leaves a double null after the last path, which marks the end of the
            // list.
            strFileList += (char)0;
            return (strFileList);
        }
        private void PCreateFolder(string strRoot)
        {
            if (strRoot == "Desktop")    // special case required
                strRoot = System.Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);

            DirectoryInfo dInfo;
            string strDest = "";
            // Asks for the new name in a JGInput dialog; any result other than OK creates nothing.
            JGInput infrm = new JGInput("Create New Folder", "Enter name of folder to create in " + strRoot, "");
            if (infrm.ShowDialog(this) != System.Windows.Forms.DialogResult.OK)
                return;
            // A name with characters invalid in a path, on which Path.Combine throws, is refused.
            if (infrm.Result.IndexOfAny(Path.GetInvalidPathChars()) >= 0)
            {
                PSetMessage("Invalid folder name: " + infrm.Result, true);
                return;
            }
            // The folder is created under strRoot, which for the Desktop pseudo-name is now the
            // desktop directory.
            strDest = Path.Combine(strRoot, infrm.Result);
            dInfo = new DirectoryInfo(strDest);
            // An existing folder of that name is reported. Otherwise the folder is created, but
            // the list is not reloaded here, so it appears after a refresh or a watcher-triggered
            // update.
            if (dInfo.Exists)
                PSetMessage(strDest + " Already Exists", true);
            else
                Directory.CreateDirectory(strDest);
        }
        /// <summary>
        /// Writes a .lnk file in strDestRoot for each dropped path that exists as a folder or file,
        /// using the Windows Script Host shell object, then shows strDestRoot.
        /// </summary>
        private void PCreateShortcut(DragEventArgs dea, string strDestRoot)
        {
            DirectoryInfo dInfo;
            FileInfo fInfo;
            int intCntr;
            string[] arrSrce;

            // Create IWshShell object
            IWshRuntimeLibrary.IWshShell_Class oShell = new IWshRuntimeLibrary.IWshShell_ClassClass();

            // Create the shortcut
            IWshRuntimeLibrary.IWshShortcut_Class oST;

            // A file drop gives a string array directly. Text data is split on null characters, so
            // a null-separated path list also works.
            if (dea.Data.GetDataPresent(DataFormats.FileDrop))
                arrSrce = (string[])dea.Data.GetData(DataFormats.FileDrop);
            else if (dea.Data.GetDataPresent(DataFormats.Text))
            {
                string strSrce = dea.Data.GetData(DataFormats.Text, true).ToString();
                arrSrce = strSrce.Split(new char[] { '\0' });
            }
            else
                return;

            for (intCntr = 0; intCntr <= arrSrce.GetUpperBound(0); intCntr++)
            {
                // Empty pieces, such as the one after a trailing null in text data, are skipped.
                if (arrSrce[intCntr] != "")
                {
                    // A path is tried as a folder first, then as a file; a path that is neither is
                    // skipped.
                    dInfo = new DirectoryInfo(arrSrce[intCntr]);
                    if (dInfo.Exists)
                    {
                        // Example: dropping "C:\Data" into "D:\Links" writes "D:\Links\Shortcut to
                        // Data.lnk".
                        oST = oShell.CreateShortcut(strDestRoot + "\\Shortcut to " + dInfo.Name + ".lnk") as IWshRuntimeLibrary.IWshShortcut_Class;
                        oST.Description = "Shortcut to " + dInfo.Name;
                        oST.TargetPath = dInfo.FullName;
                        // The shortcut takes icon 0 of the target folder.
                        oST.IconLocation = dInfo.FullName + ", 0";
                        oST.Save();
                    }
                    else
                    {
                        fInfo = new FileInfo(arrSrce[intCntr]);

                        if (fInfo.Exists)
                        {
                            // create the shortcut pointing at the target file
                            oST = oShell.CreateShortcut(strDestRoot + "\\Shortcut to " + fInfo.Name + ".lnk") as IWshRuntimeLibrary.IWshShortcut_Class;
                            oST.Description = "Shortcut to " + fInfo.Name;
                            oST.TargetPath = fInfo.FullName;

                            // assign the icon of the target file to the shortcut
                            oST.IconLocation = fInfo.FullName + ", 0";
                            oST.Save();
                        }
                    }
                }
            }
            // The destination is shown afterwards, which moves the list into a hovered subfolder
            // when the drop targeted one.
            PShowFiles(strDestRoot, true);
        }
        /// <summary>
        /// Opens a command prompt whose working directory is strFolder. Callers map "Desktop" to
        /// the real desktop directory first, as btnDOSHere_Click does.
        /// </summary>
        private void PDOSHere(string strFolder)
        {
            if (strFolder == "")
                PSetMessage("No folder selected", true);
            else
            {
                System.Diagnostics.ProcessStartInfo PSI = new System.Diagnostics.ProcessStartInfo();
                PSI.FileName = "CMD.EXE";
                PSI.WorkingDirectory = strFolder;
                PSI.RedirectStandardInput = false;
                // Nothing is redirected, so the prompt runs in its own console window, independent
                // of the control.
                PSI.RedirectStandardOutput = false;
                PSI.UseShellExecute = false;
                System.Diagnostics.Process.Start(PSI);
            }
        }
        /// <summary>
        /// Sends the selected items to the Recycle Bin through JFunc.JSendToRecycler, then reloads
        /// the folder whether the call succeeded or not.
        /// </summary>
        private void PDeleteMarkedFiles()
        {
            // The My Computer view lists drives, which are never sent to the recycler.
            if (m_strCurrentFolder == "My Computer")
                return;
            string[] strFiles = PGetSelectedItemsPaths();
            if (strFiles == null)
                PSetMessage("No marked objects to delete", true);
            else
            {
                // The recycler call takes the same null-separated list as the copy and move calls.
                string strList = PCreateFileList(strFiles);
                if (JFunc.JSendToRecycler(base.Handle, strList))
                    PSetMessage("Files Sent to Recycler", false);
                else
                    PSetMessage("Unable to Delete Files", true);
                PShowFiles(m_strCurrentFolder, true);
            }
        }
        /// <summary>
        /// Copies the files named on the clipboard into the current folder with the shell's
        /// SHFileOperation. It uses the desktop folder path when the current folder is "Desktop".
        /// </summary>
        private void PPasteFromClipboard()
        {
            IDataObject d = Clipboard.GetDataObject();
            // My Computer is no folder to paste into, as its disabled Paste button shows.
            if (!d.GetDataPresent(DataFormats.FileDrop) || m_strCurrentFolder == "My Computer")
                return;
            JFunc.SHFILEOPSTRUCT fileop;
            fileop = new JFunc.SHFILEOPSTRUCT();
            // The clipboard's file list is turned into the double-null form that pFrom requires.
            string strSrceFiles = PCreateFileList((string[])d.GetData(DataFormats.FileDrop));
            // The control's window becomes the owner of the progress and confirmation dialogs the
            // shell shows.
            fileop.hwnd = this.Handle;
            fileop.wFunc = FO_COPY;
            fileop.pFrom = strSrceFiles;
            if (m_strCurrentFolder == "Desktop")
                fileop.pTo = Environment.GetFolderPath(System.Environment.SpecialFolder.Desktop);
            else
                fileop.pTo = m_strCurrentFolder;
            // Every paste keeps undo information and shows a simple progress dialog; the call
            // returns nonzero on failure.
            fileop.fFlags = JFunc.FOF_ALLOWUNDO | JFunc.FOF_SIMPLEPROGRESS;
            if (JFunc.SHFileOperation(ref fileop) != 0)
                PSetMessage("Unable to paste files", true);
            // The folder is reloaded even after a failure, so the list shows whatever the copy
            // left on disk.
            PShowFiles(m_strCurrentFolder, true);
        }
        /// <summary>
        /// Checks that the current folder exists
        /// </summary>
        /// <returns>true for success</returns>
        private bool PDirSelectedInLV()
        {
            DirectoryInfo diSelectedDir;
            string strDest = m_strCurrentFolder;
            // Only m_strCurrentFolder is tested, not the list selection. A pseudo-name fails
            // unless a directory of that name exists relative to the working directory.
            diSelectedDir = new DirectoryInfo(strDest);
            if (!diSelectedDir.Exists)
            {
                PSetMessage("Please select a folder", true);
                return (false);
            }
            else
                return (true);
        }
        /// <summary>
        /// Checks the dragevent for its available data, then calls relevant shell function to copy or move the file
        /// </summary>
        /// <param name="dea">the event args passed in from the listview event</param>
        /// <param name="intAction">1 for move, 2 for copy</param>
        /// <param name="strDestRoot">the current folder in the listview</param>
        private void PDropFiles(DragEventArgs dea, int intAction, string strDestRoot)
        {
            string[] arrSrce;

            // Same two data sources as PCreateShortcut: a file-drop array, or text split on null
            // characters.
            if (dea.Data.GetDataPresent(DataFormats.FileDrop))
                arrSrce = (string[])dea.Data.GetData(DataFormats.FileDrop);
            else if (dea.Data.GetDataPresent(DataFormats.Text))
            {
                string strSrce = dea.Data.GetData(DataFormats.Text, true).ToString();
                arrSrce = strSrce.Split(new char[] { '\0' });
            }
            else
                return;
            // All pieces, in their order, go into one list for the shell call.
            string strSrcePaths = PCreateFileList(arrSrce);

            // now we have data, check for move or copy
            if (intAction == FO_MOVE)
                JFunc.JMoveFile(base.Handle, strSrcePaths, strDestRoot);
            // An intAction other than FO_MOVE or FO_COPY does no file work but still reloads
            // strDestRoot.
            if (intAction == FO_COPY)
                JFunc.JCopyFile(base.Handle, strSrcePaths, strDestRoot);
            // The results of the move or copy are not tested; the reload shows what arrived.
            PShowFiles(strDestRoot, true);
        }
        /// <summary>
        /// Fills the top level of the TreeView
        /// </summary>
        private void PFillDirectoryTree()
        {
            // Resets m_alDriveData to its single "C:\" entry before the tree is rebuilt.
            PGetDriveData();

            // Top Node is always Desktop
            tvMain.Nodes.Clear();
            // Tree nodes draw their images from imlDriveIcons, while the list uses the system
            // image lists.
            tvMain.ImageList = imlDriveIcons;
            TreeNode tnTop = new TreeNode("Desktop", 14, 14);
            tnTop.Tag = "Desktop";
            tvMain.Nodes.Add(tnTop);

            // next level is always My Computer
            TreeNode tnComputer = new TreeNode("My Computer", 10, 10);
            tnComputer.Tag = "My Computer";
            tnTop.Nodes.Add(tnComputer);

            // fill from here using the Power Pack library function
            VbPowerPack.ShellFolder.FolderItemInfo[] objDrives;
            VbPowerPack.ShellFolder objShellFold = VbPowerPack.ShellFolder.MyComputerFolder();
            // The contents of My Computer come from the shell. Entries whose path starts with "::"
            // or ";;" are skipped, leaving those with a file-system path.
            objDrives = objShellFold.EnumerateContents(true, true, true, false);
            if (objDrives != null && objDrives.Length > 0)
            {
                TreeNode tvChild;
                int intType;
                for (int cnt = 0; cnt < objDrives.Length; cnt++)
                {
                    if (!(objDrives[cnt].FullPath.StartsWith("::") ||
                          objDrives[cnt].FullPath.StartsWith(";;")))
                    {
                        // The GetDriveType result doubles as the node's image index in
                        // imlDriveIcons, with a result of 1 replaced by index 7.
                        intType = GetDriveType(objDrives[cnt].FullPath);
                        if (intType == 1)
                            intType = 7;
                        tvChild = new TreeNode(objDrives[cnt].Name, intType, intType);
                        // The Tag holds the shell path. PSetTVToTag later compares it with a
                        // DirectoryInfo root, and PRefreshDirectoryTree opens it as a directory.
                        tvChild.Tag = objDrives[cnt].FullPath;
                        tnComputer.Nodes.Add(tvChild);
                    }
                }
            }
            // Expanding raises BeforeExpand, where PRefreshDirectoryTree keeps the My Computer
            // children as they are but adds one level below each drive so they show expand marks.
            tnComputer.Expand();
        }
        private void PFlipSelection()
        {
            // Every item's selection is flipped, then the Delete and Copy button states are
            // updated and E_SelCountChanged is raised.
            foreach (ListViewItem lviTemp in lvMain.Items)
                if (lviTemp.Selected)
                    lviTemp.Selected = false;
                else
                    lviTemp.Selected = true;

            PSetSelectedObjectStatus();
        }
        private string[] PGetAllDriveNames()
        {
            // An empty list returns null at once; a list with no three-character Tags also ends in
            // null through PArrayListToStringArray.
            if (lvMain.Items.Count < 1)
                return (null);
            ArrayList al = new ArrayList();
            string strTag = "";

            foreach (ListViewItem lvItem in lvMain.Items)
            {
                strTag = lvItem.Tag.ToString();
                if (strTag.Length == 3)
                    al.Add(strTag);
            }
            return (PArrayListToStringArray(al));
        }
        private string[] PGetAllFileNames()
        {
            // Reads the cache of the last normal-folder load; an empty cache gives null, as
            // PArrayListToStringArray would.
            if (m_alFileData.Count < 1)
                return (null);
            int i = 0;
            String[] astrFiles = new string[m_alFileData.Count];
            foreach (JFileData jFileData in m_alFileData)
                astrFiles[i++] = jFileData.fInfo.Name;
            return (astrFiles);
        }
        private string[] PGetAllFilePaths()
        {
            if (m_alFileData.Count < 1)
                return (null);
            int i = 0;
            String[] astrFiles = new string[m_alFileData.Count];
            foreach (JFileData jFileData in m_alFileData)
                astrFiles[i++] = jFileData.fInfo.FullName;
            return (astrFiles);
        }
        private string[] PGetAllFolderNames()
        {
            if (m_alFolderData.Count < 1)
                return (null);
            int i = 0;
            String[] astrFolders = new string[m_alFolderData.Count];
            foreach (JFolderData jFolderData in m_alFolderData)
                astrFolders[i++] = jFolderData.dInfo.Name;
            return (astrFolders);
        }
        private string[] PGetAllFolderPaths()
        {
            if (m_alFolderData.Count < 1)
                return (null);
            int i = 0;
            String[] astrFolders = new string[m_alFolderData.Count];
            foreach (JFolderData jFolderData in m_alFolderData)
                astrFolders[i++] = jFolderData.dInfo.FullName;
            return (astrFolders);
        }
        private string[] PGetAllItemNames()
        {
            // lvMain.Tag gives the layout. Outside the normal layout, drive-style Tags are
            // returned; inside it, the folder and file caches are joined.
            if (lvMain.Tag.ToString() != m_cstrNormal)
                return (PGetAllDriveNames());

            string[] astrFolders = PGetAllFolderNames();
            string[] astrFiles = PGetAllFileNames();
            string[] astrItems = PConcatStringArrays(astrFolders, astrFiles);
            return (astrItems);
        }
        private string[] PGetAllItemPaths()
        {
            if (lvMain.Tag.ToString() != m_cstrNormal)
                return (PGetAllDriveNames());

            string[] astrFolders = PGetAllFolderPaths();
            string[] astrFiles = PGetAllFilePaths();
            string[] astrItems = PConcatStringArrays(astrFolders, astrFiles);
            return (astrItems);
        }
        /// <summary>
        /// Loads the ArrayList m_alDriveData with the drives on the system. In our case there is only one drive
        /// </summary>
        private void PGetDriveData()
        {
            // A new list on each call, so repeated calls replace the entry rather than add
            // another.
            m_alDriveData = new ArrayList();
            // The drive list is always the single entry "C:\".
            m_alDriveData.Add("C:\\");
        }
        /// <summary>
        /// Fills m_alFileData with JFileData items for each file in the specified directory. File specification is found in field m_strFileSpec
        /// </summary>
        /// <param name="dInfo">DirectoryInfo object of the selected folder</param>
        private void PGetFileData(DirectoryInfo dInfo)
        {
            // The cache is replaced, not appended to, so it holds only the folder being loaded.
            m_alFileData = new ArrayList();
            JFileData jFileData;

            // GetFiles applies m_strFileSpec, so with "*.*" every file is listed. The pattern is
            // not applied to folders.
            FileInfo[] fInfo = dInfo.GetFiles(m_strFileSpec);
            if (fInfo.Length > 0)
            {
                foreach (FileInfo fileInfo in fInfo)
                {
                    jFileData = new JFileData();
                    jFileData.fInfo = fileInfo;
                    // The attribute text starts from the flags enum's ToString, such as "ReadOnly,
                    // Archive", and is shaped by JFunc.JFormatAttributes; the type text comes from
                    // the extension.
                    jFileData.strFileAttributes = JFunc.JFormatAttributes(fileInfo.Attributes.ToString());
                    jFileData.strFileType = JFunc.JGetFileType(fileInfo.Extension);
                    m_alFileData.Add(jFileData);
                }
            }
        }
        /// <summary>
        /// Fills m_alFolderData with JFolderData items for each folder in the specified path
        /// </summary>
        /// <param name="strPath">full path for the folder</param>
        /// <param name="dInfo">the DirectoryInfo object constructed for the folder, used by PGetFileData() to immediately get the Files too</param>
        private void PGetFolderData(string strPath, ref DirectoryInfo dInfo)
        {
            m_alFolderData = new ArrayList();
            // dInfo is handed back by ref so PGetFileData can list the same folder's files.
            // GetDirectories throws for a missing or unreadable folder, and PShowNormalFiles
            // catches that.
            dInfo = new DirectoryInfo(strPath);
            JFolderData jFolderData;
            DirectoryInfo[] dirInfo = dInfo.GetDirectories();
            if (dirInfo.Length > 0)
            {
                foreach (DirectoryInfo directoryInfo in dirInfo)
                {
                    jFolderData = new JFolderData();
                    jFolderData.dInfo = directoryInfo;
                    // Every folder row gets the fixed type text "File Folder".
                    jFolderData.strFolderType = "File Folder";
                    jFolderData.strFolderAttributes = JFunc.JFormatAttributes(directoryInfo.Attributes.ToString());
                    m_alFolderData.Add(jFolderData);
                }
            }
        }
        /// <summary>
        /// Returns the Tag of each selected item as text, in selection order; null when nothing is
        /// selected, through PArrayListToStringArray.
        /// </summary>
        private string[] PGetSelectedDriveNames()
        {
            if (lvMain.SelectedItems.Count < 0)
                return (null);
            ArrayList al = new ArrayList();
            string strTag = "";

            foreach (ListViewItem lvItem in lvMain.SelectedItems)
            {
                strTag = lvItem.Tag.ToString();
                al.Add(strTag);
            }
            return (PArrayListToStringArray(al));
        }
        /// <summary>
        /// Builds a FileInfo from each selected Tag and keeps only the names of files that exist
        /// now, so folders and pseudo-items drop out.
        /// </summary>
        private string[] PGetSelectedFileNames()
        {
            if (lvMain.SelectedItems.Count < 0)
                return (null);

            ArrayList al = new ArrayList();
            FileInfo fInfo = null;
            foreach (ListViewItem lvItem in lvMain.SelectedItems)
            {
                fInfo = new FileInfo(lvItem.Tag.ToString());
                if (fInfo.Exists)
                    al.Add(fInfo.Name);
            }

            return (PArrayListToStringArray(al));
        }
        /// <summary>
        /// Same filter as PGetSelectedFileNames, keeping full paths instead of names.
        /// </summary>
        private string[] PGetSelectedFilePaths()
        {
            ArrayList al = new ArrayList();
            FileInfo fInfo = null;
            foreach (ListViewItem lvItem in lvMain.SelectedItems)
            {
                fInfo = new FileInfo(lvItem.Tag.ToString());
                if (fInfo.Exists)
                    al.Add(fInfo.FullName);
            }
            return (PArrayListToStringArray(al));
        }
        /// <summary>
        /// Keeps only the Tags that are existing directories, so files and pseudo-items normally
        /// drop out.
        /// </summary>
        private string[] PGetSelectedFolderNames()
        {
            if (lvMain.SelectedItems.Count < 0)
                return (null);

            ArrayList al = new ArrayList();
            DirectoryInfo dInfo = null;
            foreach (ListViewItem lvItem in lvMain.SelectedItems)
            {
                dInfo = new DirectoryInfo(lvItem.Tag.ToString());
                if (dInfo.Exists)
                    al.Add(dInfo.Name);
            }

            return (PArrayListToStringArray(al));
        }
        private string[] PGetSelectedFolderPaths()
        {
            ArrayList al = new ArrayList();
            DirectoryInfo dInfo = null;
            foreach (ListViewItem lvItem in lvMain.SelectedItems)
            {
                dInfo = new DirectoryInfo(lvItem.Tag.ToString());
                if (dInfo.Exists)
                    al.Add(dInfo.FullName);
            }
            return (PArrayListToStringArray(al));
        }
        private string[] PGetSelectedItemsNames()
        {
            // Outside the normal layout, each selected Tag is returned as is; inside it, folder
            // names precede file names.
            if (lvMain.Tag.ToString() != m_cstrNormal)
                return (PGetSelectedDriveNames());

            string[] astrFolders = PGetSelectedFolderNames();
            string[] astrFiles = PGetSelectedFileNames();
            string[] astrItems = PConcatStringArrays(astrFolders, astrFiles);
            return (astrItems);
        }
        /// <summary>
        /// In the drive or desktop layout, each selected Tag is returned unchecked. In the normal
        /// layout, folder paths come first, then file paths, and null means no selected item exists
        /// on disk.
        /// </summary>
        private string[] PGetSelectedItemsPaths()
        {
            if (lvMain.Tag.ToString() != m_cstrNormal)
                return (PGetSelectedDriveNames());
            else if (lvMain.SelectedItems.Contains(new ListViewItem("My Computer")))
                return (null);

            string[] astrFolders = PGetSelectedFolderPaths();
            string[] astrFiles = PGetSelectedFilePaths();
            string[] astrItems = PConcatStringArrays(astrFolders, astrFiles);
            return (astrItems);
        }
        /// <summary>
        /// Adds subdirectories of the Parent node passed into the function
        /// </summary>
        /// <param name="tnParent">the top node of the structure</param>
        private void PGetSubDirectoryNodes(TreeNode tnParent)
        {
            string strParent = "";
            DirectoryInfo dir;
            DirectoryInfo[] dirs;
            TreeNode tnChild;
            TreeNode tnExceptionNode;

            try
            {
                // the MyComputer list is not filled here because expanding it would take too long. The structure is Desktop at top, then MyComputer, then Drives.
                strParent = tnParent.Tag.ToString();
                if (strParent == "My Computer")
                    return;
                else if (strParent == "Desktop")
                    MessageBox.Show("Desktop");
                else
                {

                    // Lists the folder in tnParent.Tag and adds its subfolders as children sorted
                    // by JSorts.SortDirsAlpha. PRefreshDirectoryTree uses this to prefill
                    // grandchildren so each child shows an expand mark.
                    dir = new DirectoryInfo(strParent);
                    dirs = dir.GetDirectories();
                    JSorts.SortDirsAlpha(ref dirs);
                    foreach (DirectoryInfo di in dirs)
                    {
                        // Folder nodes use image 7 when not selected and image 8 when selected.
                        tnChild = new TreeNode(di.Name, 7, 8);
                        // Tags are full paths from Path.Combine: "C:\" and "Windows" give
                        // "C:\Windows", which PSetTVToTag and later expansions open.
                        tnChild.Tag = Path.Combine(strParent, di.Name);
                        tnParent.Nodes.Add(tnChild);
                    }
                }
            }
            catch
            {
                // If the folder cannot be listed, one child carrying the parent's own path is
                // added, so the node still shows an expand mark.
                tnExceptionNode = new TreeNode(strParent, 7, 8);
                tnExceptionNode.Tag = strParent;
                tnParent.Nodes.Add(tnExceptionNode);
            }
        }
        /// <summary>
        /// Returns the first node in the collection whose Tag equals strDrive exactly, case
        /// included, or null. PSetTVToTag calls it with the My Computer children and a root such as
        /// "C:\".
        /// </summary>
        private TreeNode PGetTopNode(TreeNodeCollection tvMain, string strDrive)
        {
            TreeNode tvChild = null;

            foreach (TreeNode tv in tvMain)
                if (tv.Tag.ToString() == strDrive)
                {
                    tvChild = tv;
                    break;
                }
            return (tvChild);
        }
        /// <summary>
        /// Function calls the GetVolumeInformation API function to get the volume information for the specified drive
        /// </summary>
        /// <param name="strDrive">drive ot obtain information for, e.g. "C:"</param>
        /// <param name="DriveData">reference to JDriveData structure which is reloaded on completion</param>
        private void PGetVolumeInfo(string strDrive, ref JDriveData DriveData)
        {
            int m_DriveType = 0;
            int intLen = 100;
            int intRC;
            string strHoldDrive = strDrive;
            // strHoldDrive drops backslashes for the label: "C:\" becomes "C:".
            strHoldDrive = strHoldDrive.Replace("\\", "");

            // first get DRIVETYPE
            string strPath = strDrive;
            StringBuilder objVoln = new StringBuilder(intLen);
            int lngRetVal = intLen;
            int lngDummy = 0;
            int lngDummy2 = 0;
            int lngDummy3 = 0;
            StringBuilder objSystemName = new StringBuilder(intLen);
            int lngSystLen = intLen;
            // Both tables are indexed by the GetDriveType result, 0 to 6. arrDriveTypes gives
            // strDriveType, and arrDriveNames gives the fallback label when a volume has no name.
            string[] arrDriveTypes = {"Unknown"       // 0
            , "Unknown"                               // 1
            , "3½-Inch Floppy Disk"                   // 2        
            , "Local Disk"                            // 3
            , "Network Drive"                         // 4
            , "Compact Disk"                          // 5
            , "RAM Disk"                              // 6
            };
            string[] arrDriveNames = {"Unknown"       // 0
                , "Unknown"                           // 1
                , "3½ Floppy"                         // 2        
                , "Local Disk"                        // 3
                , "Network Drive"                     // 4
                , "Compact Disk"                      // 5
                , "RAM Disk"                          // 6
            };

            // The volume call takes a root with a trailing backslash, so "C:" becomes "C:\" here.
            if (!strPath.EndsWith("\\"))
                strPath += "\\";

            DriveData.strDrive = strDrive;
            try
            {
                // GetDriveType receives strDrive as the caller gave it, not the
                // backslash-terminated strPath. An exception counts as type 0.
                m_DriveType = GetDriveType(strDrive);
            }
            catch
            {
                m_DriveType = 0;
            }

            try
            {
                // Call GetVolumeInformation function in Windows API to get volume information.
                intRC = GetVolumeInformation(strPath, objVoln, lngRetVal, ref lngDummy,
                  ref lngDummy2, ref lngDummy3, objSystemName, lngSystLen);

                // A volume label takes priority: label "DATA" on "C:\" gives "DATA (C:)". With no
                // label the name table is used, so type 3 gives "Local Disk (C:)".
                if (objVoln.ToString() != "")
                    DriveData.strVolName = objVoln.ToString() + " (" + strHoldDrive + ")";
                else
                    DriveData.strVolName = arrDriveNames[m_DriveType] + " (" + strHoldDrive + ")";
            }
            catch
            {
                // Any failure of the volume call also falls back to the table label.
                DriveData.strVolName = arrDriveNames[m_DriveType] + " (" + strHoldDrive + ")";
            }
            DriveData.intType = m_DriveType;
            DriveData.strDriveType = arrDriveTypes[m_DriveType];
        }
        /// <summary>
        /// Moves the TreeView panel off the visible area on the control and brings the ListView back into focus
        /// </summary>
        private void PHideTreeView()
        {
            // hide the treeview
            panTV.Dock = DockStyle.None;
            // Only one of panTV and panLV is docked and visible at a time; PShowTreeView does the
            // mirror image.
            panTV.Visible = false;

            // and show the listview
            panLV.BringToFront();
            panLV.Dock = DockStyle.Fill;
            panLV.Visible = true;
            // Focus goes back to the list so the shortcuts in lvMain_KeyUp apply at once.
            lvMain.Focus();
        }
        /// <summary>
        /// Handles the MouseUp and KeyUp events for the ListView to check whether the selection has changed and to display a context menu if required
        /// </summary>
        /// <param name="blnMouse">indicates whether this is a mouse or keyboard event</param>
        /// <param name="e">the mouse event arguments, null for a keyboard event</param>
        private void PKeyOrMouseUp(bool blnMouse, MouseEventArgs e)
        {
            if (m_blnDropping)    // in the process of a drag/drop session
            {
                // The flag is used up here, so the mouse-up that ends a drag started in
                // lvMain_ItemDrag neither updates the status nor opens a context menu. The next
                // key or mouse release is handled normally.
                m_blnDropping = false;
                return;
            }

            PSetSelectedObjectStatus();
            switch (blnMouse)
            {
                case true:      // if it's a right click in here we need a context menu
                    if (e.Button == MouseButtons.Right)
                    {
                        // e.X and e.Y are relative to the list; the shell menu is placed in screen
                        // coordinates.
                        Point p = new Point(e.X, e.Y);
                        p = lvMain.PointToScreen(p);
                        string[] strFiles = PGetSelectedItemsPaths();

                        // No menu appears when nothing usable is selected.
                        if (strFiles != null)
                        {
                            JGSysCntxtMenu.JShowContextMenu(base.Handle, strFiles, p.X, p.Y, true);
                        }
                    }
                    break;
                default:        // the only reason to pass in false is for a key up, so do nothing
                    break;
            }
        }
        private void PLVItemActivate()
        {
            if (lvMain.SelectedItems.Count != 1)     // user shouldn't be able to do this, but just in case they do
                return;

            string strPath = lvMain.SelectedItems[0].Tag.ToString();
            // The "My Computer" Tag, which PShowDesktop gives the shell's My Computer entry,
            // switches to the drive list.
            if (strPath == "My Computer")
                PShowFiles(strPath, true);
            else
            {
                // check for folder
                DirectoryInfo dInfo = new DirectoryInfo(strPath);
                if (dInfo.Exists)
                {
                    // The folder's full path becomes the current folder and is shown.
                    strPath = dInfo.FullName;
                    PShowFiles(strPath, true);
                }
                else
                {
                    FileInfo fInfo = new FileInfo(strPath);
                    if (fInfo.Exists)
                    {
                        try
                        {
                            // Any other existing file goes to Process.Start, which opens it with
                            // its associated program; failures are shown as an error.
                            System.Diagnostics.Process.Start(fInfo.FullName);
                        }
                        catch (Exception e)
                        {
                            PSetMessage(e.Message, true);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Moves the selection with JFunc.JMoveFile. On success the current folder is reloaded so
        /// the moved items leave the list.
        /// </summary>
        private void PMoveSelectedObjectsTo(string strDestFolder)
        {
            DirectoryInfo dInfo = new DirectoryInfo(strDestFolder);

            if (!dInfo.Exists)
                PSetMessage(strDestFolder + " is not a valid target", true);
            else
            {
                bool fCopyWorked = false;
                string[] strSource = PGetSelectedItemsPaths();
                if (strSource == null)
                    PSetMessage("No Items Selected To Move", true);
                else
                {
                    int iCount = strSource.GetUpperBound(0) + 1;
                    string strFileList = PCreateFileList(strSource);
                    fCopyWorked = JFunc.JMoveFile(base.Handle, strFileList, strDestFolder);
                    if (fCopyWorked)
                    {
                        PShowFiles(m_strCurrentFolder, true);
                        PSetMessage(iCount.ToString() + " Objects Moved", false);
                    }
                    else
                        PSetMessage("Unable to Move Objects", true);
                }
            }
        }
        /// <summary>
        /// Reloads the subdirectories of the node and fills in the next level below them
        /// </summary>
        /// <param name="tnStartNode">The node to expand; the top node and My Computer are not reloaded</param>
        private bool PRefreshDirectoryTree(TreeNode tnStartNode)
        {
            // Runs from BeforeExpand, before the node opens.
            TreeView tvCurrentTV = tnStartNode.TreeView;
            // TreeView.TopNode is the first visible node; that node and the one titled "My
            // Computer" keep their children. Any other node is cleared and refilled from disk,
            // sorted by name, so folders made since the last expand appear.
            if (tnStartNode != tvCurrentTV.TopNode && tnStartNode.Text != "My Computer")
            {
                try
                {
                    tnStartNode.Nodes.Clear();
                    DirectoryInfo dInfo = new DirectoryInfo(tnStartNode.Tag.ToString());
                    DirectoryInfo[] directoryInfoList = dInfo.GetDirectories();
                    JSorts.SortDirsAlpha(ref directoryInfoList);
                    TreeNode tnChild;

                    foreach (DirectoryInfo di in directoryInfoList)
                    {
                        tnChild = new TreeNode(di.Name, 7, 8);
                        tnChild.Tag = Path.Combine(tnStartNode.Tag.ToString(), di.Name);
                        tnStartNode.Nodes.Add(tnChild);
                    }
                }
                catch
                {
                    // When the folder cannot be listed, false is returned and the node is left
                    // with no children.
                    return (false);
                }
            }
            // Each child is filled one level deeper so that it shows an expand mark when it has
            // subfolders, unless it has its children already.
            foreach (TreeNode tn in tnStartNode.Nodes)
                if (tn.Nodes.Count == 0)
                    PGetSubDirectoryNodes(tn);
            // Children that already have nodes are not filled again.
            return (true);
        }
        /// <summary>
        /// Remembers the selected names, reloads the current folder, then reselects the items whose
        /// text matches, so a watcher-triggered reload keeps the user's selection. Items renamed or
        /// removed meanwhile stay unselected.
        /// </summary>
        private void PRefreshListView()
        {
            string[] strSelected = PGetSelectedItemsNames();
            PShowFiles(m_strCurrentFolder, true);
            if (strSelected != null)
            {
                // Passing false leaves the scroll position alone instead of jumping to each
                // reselected item.
                for (int i = 0; i <= strSelected.GetUpperBound(0); i++)
                    PSelectItemByName(strSelected[i], false);
            }
        }
        private void PResizeLables()
        {
        }
        /// <summary>
        /// Searches a node collection for a node with the given text, ignoring case.
        /// </summary>
        /// <param name="tncNodes">the node collection of the parent node</param>
        /// <param name="strText">the node text to search for</param>
        private TreeNode PSearchTV(TreeNodeCollection tncNodes, string strText)
        {
            // Lower-cased texts are compared, so "windows" finds "Windows". Only the given
            // collection is searched, not deeper levels.
            TreeNode tnFound = null;

            foreach (TreeNode currNode in tncNodes)
                if (currNode.Text.ToLower() == strText.ToLower())
                {
                    tnFound = currNode;
                    break;
                }
            return (tnFound);
        }
        /// <summary>
        /// Select all items in the listview
        /// </summary>
        private void PSelectAll()
        {
            // Selects every item, then updates the button states and raises E_SelCountChanged.
            foreach (ListViewItem lviTemp in lvMain.Items)
                lviTemp.Selected = true;
            PSetSelectedObjectStatus();
        }
        /// <summary>
        /// Selects the first item whose text matches exactly, without clearing other selections, so
        /// repeated calls can build up a multiple selection.
        /// </summary>
        private void PSelectItemByName(String strName, bool blnEnsureVisible)
        {
            foreach (ListViewItem lvItem in lvMain.Items)
            {
                if (lvItem.Text == strName)
                {
                    lvItem.Selected = true;
                    if (blnEnsureVisible)
                        lvItem.EnsureVisible();
                    break;
                }
            }
            PSetSelectedObjectStatus();
        }
        /// <summary>
        /// Shows the contents of the specified folder
        /// </summary>
        /// <param name="strPath">the folder to set as current</param>
        private void PSetCurrentFolder(string strPath)
        {
            // m_blnLoading stays true from the constructor until the Load handler, so a value set
            // before then is dropped.
            if (m_blnLoading)
                return;
            if (strPath != null && strPath != "")
            {
                m_strCurrentFolder = strPath;
                PShowFiles(m_strCurrentFolder, true);
            }
        }
        /// <summary>
        /// empty function - we don't use it
        /// </summary>
        /// <param name="strDrive"></param>
        /// <param name="dblDiskFree"></param>
        /// <param name="dblDiskTotal"></param>
        private void PSetDriveStatus(string strDrive, ulong dblDiskFree, ulong dblDiskTotal)
        {
        }
        private void PSetFileSpec(string strSpec)
        {
        }
        /// <summary>
        /// Sets up a file watcher on the current folder
        /// </summary>
        private void PSetFileWatch()
        {
            // Watches the folder now shown; PShowFiles calls this only when P_WatchInterval is
            // positive.
            DirectoryInfo dInfo;
            // Name, attribute, size, time and folder changes all count.
            NotifyFilters nfFilters = NotifyFilters.FileName | NotifyFilters.DirectoryName | NotifyFilters.Attributes
                | NotifyFilters.Size | NotifyFilters.LastWrite | NotifyFilters.LastAccess | NotifyFilters.CreationTime;
            // The previous watcher is disposed first, so at most one folder is watched.
            if (m_fsWatcher != null)
                m_fsWatcher.Dispose();
            // A pseudo-name with no matching directory leaves the folder unwatched.
            if (m_strCurrentFolder != "")
            {
                dInfo = new DirectoryInfo(m_strCurrentFolder);
                if (dInfo.Exists)
                {
                    // Any error setting up the watcher is ignored; the folder then stays unwatched
                    // while timer1 still ticks.
                    try
                    {
                        m_fsWatcher = new FileSystemWatcher();
                        m_fsWatcher.Path = dInfo.FullName;
                        m_fsWatcher.NotifyFilter = nfFilters;
                        // The watcher uses the same pattern as the file list.
                        m_fsWatcher.Filter = m_strFileSpec;
                        m_fsWatcher.IncludeSubdirectories = false;
                        m_fsWatcher.EnableRaisingEvents = true;
                        // Created, Changed and Deleted share one handler, which only sets
                        // m_blnNeedsUpdate.
                        m_fsWatcher.Created += new FileSystemEventHandler(PWatcher_Changed);
                        m_fsWatcher.Changed += new FileSystemEventHandler(PWatcher_Changed);
                        m_fsWatcher.Deleted += new FileSystemEventHandler(PWatcher_Changed);
                    }
                    catch
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Rebuilds the five folder columns (Name, Size, Type, Date Modified, Attributes) with
        /// Size, Date Modified and Attributes right-aligned. The Tag is set so later loads of any
        /// folder skip the rebuild.
        /// </summary>
        private void PSetListViewToNormal()
        {
            // BeginUpdate and EndUpdate hold off repainting while the items and columns are
            // replaced.
            lvMain.BeginUpdate();
            lvMain.Items.Clear();
            lvMain.Columns.Clear();
            lvMain.Columns.Add(m_strNormalHeadings[0], 180, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strNormalHeadings[1], 80, HorizontalAlignment.Right);
            lvMain.Columns.Add(m_strNormalHeadings[2], 100, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strNormalHeadings[3], 120, HorizontalAlignment.Right);
            lvMain.Columns.Add(m_strNormalHeadings[4], 50, HorizontalAlignment.Right);
            lvMain.Sorting = SortOrder.None;
            lvMain.Tag = m_cstrNormal;
            lvMain.EndUpdate();
        }
        /// <summary>
        /// The drive layout has four columns: Name and Type left-aligned, and Total Size and Free
        /// Space right-aligned.
        /// </summary>
        private void PSetListViewToTopNode()
        {
            lvMain.BeginUpdate();
            lvMain.Items.Clear();
            lvMain.Columns.Clear();
            lvMain.Columns.Add(m_strTopNodeHeadings[0], 200, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strTopNodeHeadings[1], 100, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strTopNodeHeadings[2], 80, HorizontalAlignment.Right);
            lvMain.Columns.Add(m_strTopNodeHeadings[3], 100, HorizontalAlignment.Right);
            lvMain.Sorting = SortOrder.None;
            lvMain.Tag = m_cstrTopNode;
            lvMain.EndUpdate();
        }
        /// <summary>
        /// Same columns as the normal layout but a different Tag. Switching between Desktop and a
        /// folder still rebuilds them, and the selection helpers treat Desktop items as drive-style
        /// Tags.
        /// </summary>
        private void PSetListViewToDesktop()
        {
            lvMain.BeginUpdate();
            lvMain.Items.Clear();
            lvMain.Columns.Clear();
            lvMain.Columns.Add(m_strNormalHeadings[0], 180, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strNormalHeadings[1], 80, HorizontalAlignment.Right);
            lvMain.Columns.Add(m_strNormalHeadings[2], 100, HorizontalAlignment.Left);
            lvMain.Columns.Add(m_strNormalHeadings[3], 120, HorizontalAlignment.Right);
            lvMain.Columns.Add(m_strNormalHeadings[4], 50, HorizontalAlignment.Right);
            lvMain.Sorting = SortOrder.None;
            lvMain.Tag = m_cstrDesktop;
            lvMain.EndUpdate();
        }
        /// <summary>
        /// Shows an error message with a beep, other messages are ignored
        /// </summary>
        /// <param name="strMes">the message text</param>
        /// <param name="blnBeep">true for an error</param>
        private void PSetMessage(string strMes, bool blnBeep)
        {
            if (blnBeep)
            {
                // Only calls with blnBeep true reach the user; status texts passed with false are
                // dropped here.
                JFunc.MessageBeep(-1);
                // The box is modal, so the operation that reported the error waits until it is
                // closed.
                MessageBox.Show(strMes, "File Browser Error");
            }
        }
        /// <summary>
        /// Enables SelectAll, UnSelectAll and InvertSelection when the list has any items and
        /// disables them when it is empty. The host gets one ButtonStateChanged per button.
        /// </summary>
        private void PSetObjectStatus(double dblSize)
        {
            int intCount = lvMain.Items.Count;
            if (intCount > 0)
            {
                OnButtonStateChanged(new ButtonStateEventArgs("SelectAll", true));
                OnButtonStateChanged(new ButtonStateEventArgs("UnSelectAll", true));
                OnButtonStateChanged(new ButtonStateEventArgs("InvertSelection", true));
            }
            else
            {
                OnButtonStateChanged(new ButtonStateEventArgs("SelectAll", false));
                OnButtonStateChanged(new ButtonStateEventArgs("UnSelectAll", false));
                OnButtonStateChanged(new ButtonStateEventArgs("InvertSelection", false));
            }
        }
        /// <summary>
        /// Delete and Copy are enabled when more than zero items are selected. E_SelCountChanged is
        /// then raised, so hosts hear of each selection change this control makes.
        /// </summary>
        private void PSetSelectedObjectStatus()
        {
            int intCount = lvMain.SelectedItems.Count;
            if (intCount > 0)
            {
                OnButtonStateChanged(new ButtonStateEventArgs("Delete", true));
                OnButtonStateChanged(new ButtonStateEventArgs("Copy", true));
            }
            else
            {
                OnButtonStateChanged(new ButtonStateEventArgs("Delete", false));
                OnButtonStateChanged(new ButtonStateEventArgs("Copy", false));
            }
            OnE_SelCountChanged();
        }
        /// <summary>
        /// Shows the sort direction icon in the header of the sorted column
        /// </summary>
        /// <param name="intWhichColumn">the sorted column</param>
        private void PSetSortIcon(int intWhichColumn)
        {
            // Marks the sorted column with an arrow image from imlSortIcons.
            HDITEM hdItem;
            hdItem = new HDITEM();
            int intCol;
            // The list's header is a separate window; its handle comes from LVM_GETHEADER.
            IntPtr hHeader = SendMessage(lvMain.Handle, (uint)LVM_GETHEADER, 0, IntPtr.Zero);
            // The header's image list is set on each call, so the iImage below indexes
            // imlSortIcons.
            SendMessage(hHeader, (uint)HDM_SETIMAGELIST, 0, imlSortIcons.Handle);

            // clear the icon from all columns
            hdItem.mask = HDI_IMAGE | HDI_FORMAT;
            // The mask makes the header read only fmt and iImage. A format without HDF_IMAGE
            // removes any image and keeps the text.
            hdItem.fmt = HDF_STRING | HDF_BITMAP_ON_RIGHT;
            for (intCol = 0; intCol < lvMain.Columns.Count; intCol++)
                SendMessage(hHeader, (uint)HDM_SETITEM, intCol, ref hdItem);

            // and set it on the sorted one
            hdItem.mask = HDI_IMAGE | HDI_FORMAT;
            hdItem.fmt = HDF_STRING | HDF_BITMAP_ON_RIGHT;
            hdItem.fmt = hdItem.fmt | HDF_IMAGE;
            // The sort order doubles as the image index: 0 (ascending) shows image 0, and 1
            // (descending) shows image 1.
            hdItem.iImage = m_intSortOrder;
            SendMessage(hHeader, (uint)HDM_SETITEM, intWhichColumn, ref hdItem);
        }
        /// <summary>
        /// Selects the TreeView node for the given path, expanding the tree down to it
        /// </summary>
        /// <param name="strTag">the path to select</param>
        private void PSetTVToTag(string strTag)
        {
            // An empty path leaves the tree as it is.
            if (strTag == "")
                return;
            // Nothing happens while the tree has no selection yet.
            if (tvMain.SelectedNode == null)
                return;
            DirectoryInfo dInfo = new DirectoryInfo(strTag);
            // Paths that do not exist and the "Desktop" pseudo-name select the root Desktop node.
            if (!dInfo.Exists || strTag == "Desktop")
                tvMain.SelectedNode = tvMain.Nodes[0];
            else
            {
                // Nodes[0].Nodes[0] is My Computer under Desktop. The drive node is the one whose
                // Tag equals the path's root, such as "C:\".
                TreeNode tnDrive = PGetTopNode(tvMain.Nodes[0].Nodes[0].Nodes, dInfo.Root.ToString());
                if (tnDrive == null)
                    tvMain.SelectedNode = tvMain.Nodes[0];
                else
                {
                    tnDrive.Expand();
                    string strPart;
                    TreeNode tnCurrent = tnDrive;
                    // Example: "C:\Windows\System32" splits into "C:", "Windows" and "System32".
                    // Index 0 is the drive, so the walk starts at 1. Expanding each level fills
                    // its children through BeforeExpand before the next search.
                    string[] arrParts = strTag.Split(new char[] { Path.DirectorySeparatorChar });
                    for (int i = 1; i < arrParts.Length && tnCurrent != null; i++)
                    {
                        strPart = arrParts[i];
                        tnCurrent = PSearchTV(tnCurrent.Nodes, strPart);
                        if (tnCurrent != null)
                        {
                            tnCurrent.Expand();
                            tnCurrent.EnsureVisible();
                        }
                    }
                    // If a part is not found, the drive node is selected instead. Changing
                    // SelectedNode raises AfterSelect, which hides the tree and reloads the list;
                    // it does not fire when the node was already selected.
                    if (tnCurrent != null)
                        tvMain.SelectedNode = tnCurrent;
                    else
                        tvMain.SelectedNode = tnDrive;
                }
            }
        }
        private void PSetupToolTips()
        {
        }
        /// <summary>
        /// Shows the contents of the desktop, My Computer or a folder in the ListView
        /// </summary>
        /// <param name="strPath">the folder to show</param>
        /// <param name="blnRefresh">true to reload the folder and file data</param>
        private void PShowFiles(string strPath, bool blnRefresh)
        {
            // The timer and watcher for the previous folder are stopped and the pending-change
            // flag cleared, so changes seen in the old folder do not reload the new one.
            timer1.Enabled = false;
            if (m_fsWatcher != null)
                m_fsWatcher.Dispose();
            m_blnNeedsUpdate = false;
            // Drive data is loaded here if nothing has loaded it yet.
            if (m_alDriveData.Count < 1)
                PGetDriveData();
            // The path picks the layout. The two pseudo-names are matched exactly, case included,
            // so "desktop" would go to PShowNormalFiles; txtCurrentFolder_KeyUp corrects the case
            // first.
            if (strPath == "Desktop")
                PShowDesktop();
            else if (strPath == "My Computer")
                PShowTopLevel(strPath);
            else
                PShowNormalFiles(strPath, blnRefresh);
            // The current folder is recorded after the layout call; PShowNormalFiles also sets it
            // at its start.
            m_strCurrentFolder = strPath;
            // The path box mirrors the folder shown, overwriting anything typed.
            txtCurrentFolder.Text = m_strCurrentFolder;
            // Each tick of timer1 checks m_blnNeedsUpdate, which the watcher sets, and reloads
            // only when something changed.
            if (m_intWatchInterval > 0)
            {
                PSetFileWatch();
                timer1.Enabled = true;
                timer1.Interval = m_intWatchInterval;
            }
            // E_FolderChanged is raised on each call that gets this far, even when the same folder
            // is reloaded.
            OnE_FolderChanged();
        }
        private void PShowDesktop()
        {
            // Columns are rebuilt only when coming from another layout.
            if (lvMain.Tag.ToString() != m_cstrDesktop)
                PSetListViewToDesktop();
            // An empty m_parentPath makes Up (the button, F_UpOneLevel and Backspace) do nothing
            // at the Desktop.
            m_parentPath = "";
            OnButtonStateChanged(new ButtonStateEventArgs("DirUp", false));
            OnButtonStateChanged(new ButtonStateEventArgs("Paste", true));
            // The image lists are cleared and reassigned from the system image lists, so the icon
            // indices requested below match them.
            lvMain.SmallImageList = null;
            lvMain.LargeImageList = null;
            JGSysIcon.AssignSmallSystemImageList(lvMain);
            JGSysIcon.AssignLargeSystemImageList(lvMain);
            lvMain.Items.Clear();
            lvMain.BeginUpdate();

            VbPowerPack.ShellFolder.FolderItemInfo[] objItems;
            VbPowerPack.ShellFolder objShellFold = VbPowerPack.ShellFolder.DesktopFolder();
            objItems = objShellFold.EnumerateContents(true, true, true, false);
            if (objItems != null && objItems.Length > 0)
            {
                ListViewItem lvItem;
                int intIcon = 0;
                for (int cnt = 0; cnt < objItems.Length; cnt++)
                {
                    // Shell-only entries, whose paths begin with "::" or ";;", are skipped. The
                    // one named "My Computer" is the exception, so the user can reach the drive
                    // list.
                    if (!(objItems[cnt].FullPath.StartsWith("::") || objItems[cnt].FullPath.StartsWith(";;"))
                        || objItems[cnt].Name == "My Computer")
                    {
                        // The attribute only tells the icon lookup whether to treat the path as a
                        // folder or a file.
                        FileAttributes faAttributes = FileAttributes.Normal;
                        if (Directory.Exists(objItems[cnt].FullPath))
                            faAttributes = FileAttributes.Directory;
                        if (lvMain.View == View.LargeIcon)
                            intIcon = JGSysIcon.GetLargeSystemImageIndex(objItems[cnt].FullPath, (int)faAttributes, false, false);
                        else
                            intIcon = JGSysIcon.GetSmallSystemImageIndex(objItems[cnt].FullPath, (int)faAttributes, false, false);
                        lvItem = new ListViewItem(objItems[cnt].Name, intIcon);
                        lvItem.Tag = objItems[cnt].FullPath;
                        // Entries whose path begins with "::" keep their display name as Tag. The
                        // My Computer item's Tag is therefore "My Computer", the value
                        // PLVItemActivate tests for.
                        if (objItems[cnt].FullPath.StartsWith("::"))
                            lvItem.Tag = objItems[cnt].Name;
                        if (Directory.Exists(objItems[cnt].FullPath))
                        {
                            DirectoryInfo dInfo = new DirectoryInfo(objItems[cnt].FullPath);
                            // Folder rows leave Size blank. Both row kinds fill Size, Type, Date
                            // Modified and Attributes in column order.
                            lvItem.SubItems.Add("");
                            lvItem.SubItems.Add("File Folder");
                            string strDate;
                            // If the modified time cannot be read, the date cell is left blank.
                            try
                            {
                                DateTime dtModified = dInfo.LastWriteTime;
                                strDate = dtModified.ToShortDateString() + " " + dtModified.ToShortTimeString();
                            }
                            catch
                            {
                                strDate = "";
                            }
                            lvItem.SubItems.Add(strDate);
                            lvItem.SubItems.Add(JFunc.JFormatAttributes(dInfo.Attributes.ToString()));
                        }
                        else if (File.Exists(objItems[cnt].FullPath))
                        {
                            FileInfo fInfo = new FileInfo(objItems[cnt].FullPath);
                            lvItem.SubItems.Add(JFunc.JFormatSize(fInfo.Length, JFunc.JGSizes.lowest));
                            lvItem.SubItems.Add(JFunc.JGetFileType(fInfo.Extension));
                            string strDate;
                            try
                            {
                                DateTime dtModified = fInfo.LastWriteTime;
                                strDate = dtModified.ToShortDateString() + " " + dtModified.ToShortTimeString();
                            }
                            catch
                            {
                                strDate = "";
                            }
                            lvItem.SubItems.Add(strDate);
                            lvItem.SubItems.Add(JFunc.JFormatAttributes(fInfo.Attributes.ToString()));
                        }
                        lvMain.Items.Add(lvItem);
                    }
                }
            }
            // The status updates run after the items are added, so the counts reflect the new
            // contents.
            PSetDriveStatus("Desktop", 0, 0);
            PSetObjectStatus(0);
            PSetSelectedObjectStatus();
            // NewFolder and DOSHere stay on here because both actions map "Desktop" to the real
            // desktop directory.
            OnButtonStateChanged(new ButtonStateEventArgs("NewFolder", true));
            OnButtonStateChanged(new ButtonStateEventArgs("DOSHere", true));
            lvMain.EndUpdate();
        }
        private void PShowNormalFiles(string strPath, bool blnRefresh)
        {
            DateTime dtModified;
            DirectoryInfo dInfo = null;
            DirectoryInfo dCurrent = null;
            double dblTotalSize = 0;
            ulong ulTotal = 0;
            ulong ulFree = 0;
            int intIcon = 0;
            ListViewItem lvItem;
            string strTypeName = "";
            string strDate = "";
            string strRoot = "";
            string strParentName = "";
            string strParentPath = "";

            m_strCurrentFolder = strPath;
            // Columns are rebuilt only when coming from another layout, so reloading a folder
            // keeps the existing columns and their widths.
            if (lvMain.Tag.ToString() != m_cstrNormal)
                PSetListViewToNormal();
            lvMain.SmallImageList = null;
            lvMain.LargeImageList = null;
            JGSysIcon.AssignSmallSystemImageList(lvMain);
            JGSysIcon.AssignLargeSystemImageList(lvMain);
            lvMain.Items.Clear();
            lvMain.BeginUpdate();
            PSetMessage("", false);
            if (strPath != "")
            {
                try
                {
                    // With blnRefresh false, the cached m_alFolderData and m_alFileData are only
                    // sorted and redrawn. This is how lvMain_ColumnClick changes the order without
                    // reading the disk.
                    if (blnRefresh)
                    {
                        PGetFolderData(strPath, ref dInfo);
                        PGetFileData(dInfo);
                    }
                    if (strPath == "My Computer")
                    {
                        strParentPath = "Desktop";
                        strParentName = "Desktop";
                    }
                    else
                    {
                        // The parent gives the Up target: "C:\Temp" has parent "C:\". A root such
                        // as "C:\" has no parent, so the access throws and Up leads to "My
                        // Computer" instead.
                        dCurrent = new DirectoryInfo(strPath);
                        strRoot = dCurrent.Root.ToString();
                        try
                        {
                            strParentPath = dCurrent.Parent.FullName;
                            strParentName = dCurrent.Parent.Name;
                        }
                        catch
                        {
                            strParentName = "My Computer";
                            strParentPath = strParentName;
                        }
                    }
                    m_parentPath = strParentPath;
                    // DirUp is enabled for each folder, since even a drive root has My Computer
                    // above it.
                    OnButtonStateChanged(new ButtonStateEventArgs("DirUp", true));

                    if (m_alFolderData.Count > 0)
                    {
                        // Folders are sorted and listed before files, both by the same column and
                        // order. The sorted lists stay in the caches for the next resort.
                        JSorts.SortDirsSwitch(ref m_alFolderData, m_intSortOrder, m_intSortColumn);
                        foreach (JFolderData jFolderData in m_alFolderData)
                        {
                            // The size of the icon lookup follows the current View.
                            if (lvMain.View == View.LargeIcon)
                                intIcon = JGSysIcon.GetLargeSystemImageIndex(jFolderData.dInfo.FullName, (int)FileAttributes.Directory, false, false, out strTypeName);
                            else
                                intIcon = JGSysIcon.GetSmallSystemImageIndex(jFolderData.dInfo.FullName, (int)FileAttributes.Directory, false, false, out strTypeName);
                            lvItem = new ListViewItem(jFolderData.dInfo.Name, intIcon);
                            // The Tag carries the full path, which the selection, rename and drag
                            // code reads back.
                            lvItem.Tag = jFolderData.dInfo.FullName;
                            lvItem.SubItems.Add("");
                            lvItem.SubItems.Add(jFolderData.strFolderType);
                            try
                            {
                                dtModified = jFolderData.dInfo.LastWriteTime;
                                strDate = dtModified.ToShortDateString() + " " + dtModified.ToShortTimeString();
                            }
                            catch
                            {
                                strDate = "";
                            }
                            lvItem.SubItems.Add(strDate);
                            lvItem.SubItems.Add(jFolderData.strFolderAttributes);
                            lvMain.Items.Add(lvItem);
                        }
                    }
                    if (m_alFileData.Count > 0)
                    {
                        JSorts.SortFilesSwitch(ref m_alFileData, m_intSortOrder, m_intSortColumn);
                        foreach (JFileData jFileData in m_alFileData)
                        {
                            if (lvMain.View == View.LargeIcon)
                                intIcon = JGSysIcon.GetLargeSystemImageIndex(jFileData.fInfo.FullName, (int)FileAttributes.Normal, false, false, out strTypeName);
                            else
                                intIcon = JGSysIcon.GetSmallSystemImageIndex(jFileData.fInfo.FullName, (int)FileAttributes.Normal, false, false, out strTypeName);
                            lvItem = new ListViewItem(jFileData.fInfo.Name, intIcon);
                            lvItem.Tag = jFileData.fInfo.FullName;
                            lvItem.SubItems.Add(JFunc.JFormatSize(jFileData.fInfo.Length, JFunc.JGSizes.lowest));
                            lvItem.SubItems.Add(jFileData.strFileType);
                            dtModified = jFileData.fInfo.LastWriteTime;
                            strDate = dtModified.ToShortDateString() + " " + dtModified.ToShortTimeString();
                            lvItem.SubItems.Add(strDate);
                            lvItem.SubItems.Add(jFileData.strFileAttributes);
                            lvMain.Items.Add(lvItem);
                            // dblTotalSize adds up the file lengths; folders add nothing.
                            dblTotalSize += jFileData.fInfo.Length;
                        }
                    }
                }
                catch (Exception e)
                {
                    // Any error while listing, such as access being denied, is shown. Items added
                    // before the error stay in the list.
                    PSetMessage(e.Message, true);
                }
                // Drive size and status still run after an error, using whatever root was found
                // before it; the root is empty if the failure came earlier.
                ulTotal = JFunc.JGetDriveSize(strRoot, ref ulFree);
                PSetDriveStatus(strRoot, ulFree, ulTotal);
                PSetObjectStatus(dblTotalSize);
                PSetSelectedObjectStatus();
                OnButtonStateChanged(new ButtonStateEventArgs("NewFolder", true));
                OnButtonStateChanged(new ButtonStateEventArgs("DOSHere", true));
                OnButtonStateChanged(new ButtonStateEventArgs("Paste", true));
                lvMain.EndUpdate();
                // The sort arrow is set once the header has its columns for this layout.
                PSetSortIcon(m_intSortColumn);
            }
        }
        private void PShowTopLevel(string strPath)
        {
            if (lvMain.Tag.ToString() != m_cstrTopNode)
                PSetListViewToTopNode();
            // Up from the drive list goes to the Desktop.
            m_parentPath = "Desktop";
            OnButtonStateChanged(new ButtonStateEventArgs("DirUp", true));
            // Paste is off because the drive list is not a folder; PPasteFromClipboard refuses it
            // too.
            OnButtonStateChanged(new ButtonStateEventArgs("Paste", false));
            lvMain.SmallImageList = null;
            lvMain.LargeImageList = null;
            JGSysIcon.AssignSmallSystemImageList(lvMain);
            JGSysIcon.AssignLargeSystemImageList(lvMain);
            lvMain.Items.Clear();
            lvMain.BeginUpdate();

            ListViewItem lvItem;
            VbPowerPack.ShellFolder.FolderItemInfo[] objDrives;
            VbPowerPack.ShellFolder objShellFold = VbPowerPack.ShellFolder.MyComputerFolder();
            objDrives = objShellFold.EnumerateContents(true, true, true, false);
            if (objDrives != null && objDrives.Length > 0)
            {
                int intIcon = 0;
                for (int cnt = 0; cnt < objDrives.Length; cnt++)
                {
                    // As in the tree, only entries with a file-system path are listed.
                    if (!(objDrives[cnt].FullPath.StartsWith("::") || objDrives[cnt].FullPath.StartsWith(";;")))
                    {
                        ulong ulFree, ulTotal;
                        // This table is indexed by the GetDriveType result. Types 1 and 5 read
                        // "File Folder" and "CD Drive" here, unlike the table in PGetVolumeInfo.
                        string[] arrDriveTypes = {"Unknown"
                            , "File Folder"
                            , "3½-Inch Floppy Disk"
                            , "Local Disk"
                            , "Network Drive"
                            , "CD Drive"
                            , "RAM Disk"
                        };
                        if (lvMain.View == View.LargeIcon)
                            intIcon = JGSysIcon.GetLargeSystemImageIndex(objDrives[cnt].FullPath, (int)FileAttributes.Directory, false, false);
                        else
                            intIcon = JGSysIcon.GetSmallSystemImageIndex(objDrives[cnt].FullPath, (int)FileAttributes.Directory, false, false);
                        lvItem = new ListViewItem(objDrives[cnt].Name, intIcon);
                        lvItem.SubItems.Add(arrDriveTypes[GetDriveType(objDrives[cnt].FullPath)]);
                        // Only type 3 rows get the size columns: the result of JFunc.JGetDriveSize
                        // goes to Total Size and the ref value to Free Space. Other rows keep only
                        // Name and Type.
                        if (GetDriveType(objDrives[cnt].FullPath) == 3)     // fixed drive
                        {
                            ulFree = 0;
                            ulTotal = JFunc.JGetDriveSize(objDrives[cnt].FullPath, ref ulFree);
                            lvItem.SubItems.Add(JFunc.JFormatSize(ulTotal, JFunc.JGSizes.lowest));
                            lvItem.SubItems.Add(JFunc.JFormatSize(ulFree, JFunc.JGSizes.lowest));
                        }
                        // The Tag is the shell path; for a root like "C:\" its length of three is
                        // what PGetAllDriveNames looks for.
                        lvItem.Tag = objDrives[cnt].FullPath;
                        lvMain.Items.Add(lvItem);
                    }
                }
            }
            PSetDriveStatus(strPath, 0, 0);
            PSetObjectStatus(0);
            PSetSelectedObjectStatus();
            // NewFolder and DOSHere are off because the drive list has no folder to act in.
            OnButtonStateChanged(new ButtonStateEventArgs("NewFolder", false));
            OnButtonStateChanged(new ButtonStateEventArgs("DOSHere", false));
            lvMain.EndUpdate();
        }
        /// <summary>
        /// Brings the TreeView panel into view in place of the ListView
        /// </summary>
        private void PShowTreeView()
        {
            // The tree is matched to the path shown in the box before it appears. A selection
            // change there runs AfterSelect, which hides the tree, but the panels are swapped
            // again below, so the tree ends up visible.
            if (txtCurrentFolder.Text != "")
                PSetTVToTag(txtCurrentFolder.Text);

            // hide the listview
            panLV.Dock = DockStyle.None;
            panLV.Visible = false;

            // and show the treeview
            panTV.BringToFront();
            panTV.Dock = DockStyle.Fill;
            panTV.Visible = true;
            // The matched node is scrolled into view.
            if (tvMain.SelectedNode != null)
                tvMain.SelectedNode.EnsureVisible();
            tvMain.Focus();
        }
        private void PUnSelectAll()
        {
            // Clears every selection, then updates the Delete and Copy states and raises
            // E_SelCountChanged.
            foreach (ListViewItem lviTemp in lvMain.Items)
                lviTemp.Selected = false;
            PSetSelectedObjectStatus();
        }
        /// <summary>
        /// Runs on the watcher's thread, so it only sets the flag. The reload happens later in
        /// timer1_Tick, which a Windows Forms timer raises on the UI thread.
        /// </summary>
        private void PWatcher_Changed(object sender, FileSystemEventArgs e)
        {
            m_blnNeedsUpdate = true;
        }
        /// <summary>
        /// The F_ methods are public entry points for a host's toolbar or menus; each one forwards
        /// to the private helper for its action.
        /// </summary>
        public void F_DeleteSelectedFiles()
        {
            PDeleteMarkedFiles();
        }
        /// <summary>
        /// DestinationFolder must be an existing folder; otherwise an error is shown.
        /// </summary>
        public void F_CopySelectedObjectsTo(string DestinationFolder)
        {
            PCopySelectedObjectsTo(DestinationFolder);
        }
        public void F_FlipSelection()
        {
            PFlipSelection();
        }
        public void F_MoveSelectedObjectsTo(string DestinationFolder)
        {
            PMoveSelectedObjectsTo(DestinationFolder);
        }
        /// <summary>
        /// Reloads the drives into the TreeView
        /// </summary>
        public void F_RefreshDriveData()
        {
            // The control is disabled while the tree is rebuilt and enabled again afterwards.
            this.Enabled = false;
            PFillDirectoryTree();
            // Selecting the Desktop node raises AfterSelect when the selection changes, which
            // shows the Desktop in the list.
            tvMain.SelectedNode = tvMain.Nodes[0];
            tvMain.SelectedNode.Expand();
            this.Enabled = true;
        }
        public int F_SelectAll()
        {
            // The count returned is read after PSelectAll has selected every item.
            PSelectAll();
            return (lvMain.SelectedItems.Count);
        }
        public void F_SelectItem(String Name, bool EnsureVisible)
        {
            PSelectItemByName(Name, EnsureVisible);
        }
        public void F_UnSelectAll()
        {
            PUnSelectAll();
        }
        public void F_Refresh()
        {
            // Reloads the current folder from disk; lvMain_KeyUp also calls this on F5.
            PShowFiles(m_strCurrentFolder, true);
        }
        public void F_CreateFolder()
        {
            // PCreateFolder maps "Desktop" to the desktop directory; other pseudo-names are passed
            // on as they are.
            PCreateFolder(m_strCurrentFolder);
        }
        public void F_PasteFromClipboard()
        {
            PPasteFromClipboard();
        }
        /// <summary>
        /// Puts the selected paths on the clipboard as a file drop. The true argument keeps the
        /// data available after the application exits.
        /// </summary>
        public void F_CopySelectedFiles()
        {
            string[] strSelectedFiles = PGetSelectedItemsPaths();
            if (strSelectedFiles != null)
            {
                DataObject dtoCopySource = new DataObject(DataFormats.FileDrop, strSelectedFiles);
                Clipboard.SetDataObject(dtoCopySource, true);
            }
        }
        public void F_UpOneLevel()
        {
            // m_parentPath was set by the last PShowFiles and is empty at the Desktop, so nothing
            // happens there.
            if (m_parentPath == "")
                return;
            else
            {
                string strCurrDir = m_parentPath;
                PShowFiles(strCurrDir, true);
            }
        }
        #endregion Helper Functions

        #region Event Handling
        /// <summary>
        /// Same clipboard file drop as F_CopySelectedFiles.
        /// </summary>
        private void btnCopyFilePath_Click(object sender, System.EventArgs e)
        {
            string[] strFiles = PGetSelectedItemsPaths();
            if (strFiles != null)
            {
                DataObject dtoSavePath = new DataObject(DataFormats.FileDrop, strFiles);
                Clipboard.SetDataObject(dtoSavePath, true);
            }
        }
        private void btnDOSHere_Click(object sender, System.EventArgs e)
        {
            // The Desktop pseudo-name becomes the real desktop directory before the prompt starts.
            if (m_strCurrentFolder == "Desktop")
                PDOSHere(Environment.GetFolderPath(System.Environment.SpecialFolder.DesktopDirectory));
            else
                PDOSHere(m_strCurrentFolder);
        }
        private void btnDeleteMarked_Click(object sender, System.EventArgs e)
        {
            PDeleteMarkedFiles();
        }
        private void btnDrop_Click(object sender, System.EventArgs e)
        {
            // tvMain is visible only while its panel is, so this toggles between the tree and the
            // list.
            if (tvMain.Visible)
                PHideTreeView();
            else
                PShowTreeView();
        }
        private void btnFlipSelection_Click(object sender, System.EventArgs e)
        {
            PFlipSelection();
        }
        private void btnNewFolder_Click(object sender, System.EventArgs e)
        {
            PCreateFolder(m_strCurrentFolder);
        }
        private void btnRefresh_Click(object sender, System.EventArgs e)
        {
            PShowFiles(m_strCurrentFolder, true);
        }
        private void btnSelectAll_Click(object sender, System.EventArgs e)
        {
            PSelectAll();
        }
        private void btnUnSelectAll_Click(object sender, System.EventArgs e)
        {
            PUnSelectAll();
        }
        private void btnUpOne_Click(object sender, System.EventArgs e)
        {
            if (m_parentPath == "")
                return;
            else
            {
                string strCurrDir = m_parentPath;
                PShowFiles(strCurrDir, true);
            }
        }
        private void ctlFileManager_Layout(object sender, System.Windows.Forms.LayoutEventArgs e)
        {
            // PResizeLables runs on each Layout event of the control.
            PResizeLables();
        }
        private void ctlFileManager_Load(object sender, System.EventArgs e)
        {
            // The list panel is shown first, at design time as well.
            PHideTreeView();
            // At design time the rest is skipped, so the designer does not read the disk or shell.
            if (!DesignMode)
            {
                PSetFileSpec(m_strFileSpec);
                PSetupToolTips();
                PFillDirectoryTree();
                PCreateContextMenus();
                // Clearing m_blnLoading lets P_CurrentFolder take effect from here on.
                m_blnLoading = false;
                // Selecting the Desktop node raises AfterSelect, which shows the Desktop as the
                // first folder.
                tvMain.SelectedNode = tvMain.Nodes[0];
                tvMain.SelectedNode.Expand();
            }
        }
        private void ctlFileManager_Resize(object sender, System.EventArgs e)
        {
            PResizeLables();
        }
        private void lblSelected_TextChanged(object sender, System.EventArgs e)
        {
        }
        private void lvMain_AfterLabelEdit(object sender, System.Windows.Forms.LabelEditEventArgs e)
        {
            int intItemNum = e.Item;
            string strPath = "";
            // The item's Tag, not its text, gives the path to rename.
            string strItemToEdit = lvMain.Items[intItemNum].Tag.ToString();
            string strCurrDir = m_strCurrentFolder;
            DirectoryInfo dInfo = new DirectoryInfo(strItemToEdit);
            try
            {
                if (dInfo.Exists)       // it's a folder so rename as normal
                {
                    // Folders are renamed inside their parent: "C:\Temp\Old" with the label "New"
                    // moves to "C:\Temp\New".
                    if (e.Label != "")
                        dInfo.MoveTo(Path.Combine(dInfo.Parent.FullName, e.Label));
                }
                else
                {
                    FileInfo fInfo = new FileInfo(strItemToEdit);
                    if (fInfo.Exists)   // it's a file so we'll rename using MoveTo
                    {
                        // Files are renamed the same way inside their own folder.
                        strPath = fInfo.DirectoryName;
                        if (e.Label != "")
                        {
                            string strDest = Path.Combine(strPath, e.Label);
                            fInfo.MoveTo(strDest);
                        }
                    }
                    else
                        e.CancelEdit = true;
                }
            }
            catch
            {
                e.CancelEdit = true;
            }
            // The edit is cancelled in every case and the folder reloaded, so the item text comes
            // from disk: the new name on success, the old one on failure.
            e.CancelEdit = true;
            PShowFiles(strCurrDir, true);
        }
        private void lvMain_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            if (lvMain.Tag.ToString() != m_cstrNormal)     // if this is the treenode view then we've not got a reached a folder/file yet and column sorts do not apply
                return;
            // A new column starts ascending (0), and clicking the same column again switches
            // between 0 and 1. Example: clicking Name, Name, then Size gives ascending,
            // descending, ascending.
            if (m_intSortColumn != e.Column)
                m_intSortOrder = 0;
            else
                if (m_intSortOrder == 0)
                m_intSortOrder = 1;
            else
                m_intSortOrder = 0;
            m_intSortColumn = e.Column;
            // Passing false reuses the cached data, so the reorder does not read the folder again.
            PShowFiles(m_strCurrentFolder, false);
            PSetSortIcon(m_intSortColumn);
        }
        private void lvMain_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // Desktop is mapped to the real desktop by the menu handlers, so only other folders
            // are checked to exist.
            if (m_strCurrentFolder != "Desktop")
            {
                // check the current folder is valid
                if (!PDirSelectedInLV())
                    return;
            }
            // The event args are kept because the chosen action runs later, from a menu item's
            // Click handler.
            m_dea = e;

            // display a menu just below the mouse pointer
            Point p = this.PointToClient(Cursor.Position);
            // The menu appears at the cursor in control coordinates. Its items act on m_dea and on
            // the folder under the cursor held in m_lviCurrent.
            mnuLVCtx.Show(this, p);
        }
        private void lvMain_DragEnter(object sender, System.Windows.Forms.DragEventArgs e)
        {
            // All three effects are offered for file or text data; the menu shown on drop decides
            // which action happens.
            if (e.Data.GetDataPresent(DataFormats.FileDrop) ||
                 e.Data.GetDataPresent(DataFormats.Text)) // from clipboard
                e.Effect = DragDropEffects.Copy | DragDropEffects.Move | DragDropEffects.Link;
            else
                e.Effect = DragDropEffects.None;
        }
        private void lvMain_DragLeave(object sender, System.EventArgs e)
        {
            // Deselects and forgets the folder highlighted during the drag, so a drop afterwards
            // targets the current folder. DragOver also calls this over empty space.
            if (m_lviPrevious != null)
                m_lviPrevious.Selected = false;
            m_lviPrevious = null;
            m_lviCurrent = null;
        }
        private void lvMain_DragOver(System.Object sender, System.Windows.Forms.DragEventArgs e)
        {
            // This is all to support dropping onto individual folders in the same window, not hard to modify for different windows
            DirectoryInfo dInfo;
            ListViewItem lvItem = null;
            string strTag = "";
            // e.X and e.Y are screen coordinates and must be converted before hit testing.
            Point position = this.lvMain.PointToClient(new Point(e.X, e.Y));

            // Positions outside the list's client area are ignored.
            if (position.Y > 0)
            {
                if (position.Y < this.lvMain.ClientSize.Height && position.X > 0)
                    if (position.X < this.lvMain.ClientSize.Width)
                    {
                        lvItem = this.lvMain.GetItemAt(position.X, position.Y);
                        // Over empty space the drop goes to the current folder again.
                        if (lvItem == null)
                            lvMain_DragLeave(sender, e);
                        // Work is done only when the item under the cursor changes, not on each
                        // move over the same item.
                        if (lvItem != null && lvItem != m_lviPrevious)
                        {
                            strTag = lvItem.Tag.ToString();
                            dInfo = new DirectoryInfo(strTag);
                            m_lviCurrent = null;
                            // A folder under the cursor becomes the drop target: it is selected,
                            // the previous one is deselected, and m_lviCurrent is set for the menu
                            // handlers.
                            if (dInfo.Exists)
                            {
                                if (m_lviPrevious != null)
                                    m_lviPrevious.Selected = false;
                                lvItem.Selected = true;
                                m_lviPrevious = lvItem;
                                m_lviCurrent = lvItem;
                            }
                            else if (m_lviCurrent != null)
                            {
                                m_lviCurrent.BackColor = lvMain.BackColor;
                                m_lviCurrent.ForeColor = lvMain.ForeColor;
                                m_lviCurrent = null;
                            }
                        }
                        if (lvItem != null)
                        {
                            Rectangle lvItemRect = lvItem.GetBounds(ItemBoundsPortion.ItemOnly);
                            int intItemCount = lvMain.Items.Count;
                            // Auto-scroll: with a list 200 pixels high and rows 17 high, 200/17 -
                            // 1 = 10 rows count as visible. Over item 3, which is below 10/2, item
                            // 2 is scrolled into view; over a lower item, the next one is.
                            // Dragging near an edge therefore keeps the list moving.
                            int intItemsVisible = (lvMain.Height / lvItemRect.Height) - 1;
                            if (intItemCount > intItemsVisible)
                            {
                                int itmIndex = lvItem.Index;
                                if (itmIndex < intItemsVisible / 2)
                                {
                                    if (itmIndex > 1)
                                        lvMain.Items[itmIndex - 1].EnsureVisible();
                                    else
                                        lvMain.Items[0].EnsureVisible();
                                }
                                else
                                {
                                    // At the last item there is no next one, so the item before it
                                    // is used.
                                    if (itmIndex < intItemCount - 1)
                                        lvMain.Items[itmIndex + 1].EnsureVisible();
                                    else
                                        lvMain.Items[intItemCount - 2].EnsureVisible();
                                }
                            }
                        }
                    }
            }
        }
        private void lvMain_ItemActivate(object sender, System.EventArgs e)
        {
            PLVItemActivate();
        }
        private void lvMain_ItemDrag(object sender, System.Windows.Forms.ItemDragEventArgs e)
        {
            // the selected files are put on the clipboard through the API so that dropping works on the desktop too
            string[] strFiles = PGetSelectedItemsPaths();
            if (strFiles == null)
                return;

            // The top-left corner of the first selected item, in screen coordinates, goes along
            // with the file list.
            Rectangle ibounds = lvMain.GetItemRect(lvMain.SelectedIndices[0]);
            Point location = new Point(ibounds.Left, ibounds.Top);
            location = lvMain.PointToScreen(location);
            JFunc.POINT pt;
            pt.x = location.X;
            pt.y = location.Y;
            JFunc.JCopyFilesToClipboard(strFiles, pt);
            IDataObject dto = Clipboard.GetDataObject();
            // Marks the drag so PKeyOrMouseUp ignores the mouse-up that ends it.
            m_blnDropping = true;
            // DoDragDrop returns when the drop ends; a drop back onto this list goes through
            // lvMain_DragDrop and its menu.
            lvMain.DoDragDrop(dto, DragDropEffects.Copy | DragDropEffects.Move | DragDropEffects.Link);
        }
        private void lvMain_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Ctrl+A selects all, Ctrl+C copies the selection to the clipboard and Ctrl+V pastes
            // into the current folder.
            if (e.Control)
            {
                if (e.KeyCode == Keys.A)
                    PSelectAll();
                else if (e.KeyCode == Keys.C)
                    F_CopySelectedFiles();
                else if (e.KeyCode == Keys.V)
                    F_PasteFromClipboard();
            }
            else
            {
                // Delete recycles the selection, Backspace goes up a level and F5 reloads.
                switch (e.KeyCode)
                {
                    case Keys.Delete:
                        PDeleteMarkedFiles();
                        break;
                    case Keys.Back:
                        F_UpOneLevel();
                        break;
                    case Keys.F5:
                        F_Refresh();
                        break;
                }
            }
            // Each key release, handled or not, refreshes the selection status, since arrow keys
            // can change the selection.
            PKeyOrMouseUp(false, null);
        }
        private void lvMain_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            PKeyOrMouseUp(true, e);
        }
        private void mnuCancelAction_Click(object sender, System.EventArgs e)
        {
            m_dea = null;     // all our data has been destroyed
            // Clearing the drag flag lets the next mouse-up be processed normally.
            m_blnDropping = false;
        }
        /// <summary>
        /// The target folder follows the same rule in all three drop-menu handlers: the current
        /// folder, the desktop directory for "Desktop", or the item the cursor was over at the
        /// drop.
        /// </summary>
        private void mnuCreateShortcut_Click(object sender, System.EventArgs e)
        {
            DirectoryInfo dInfo;
            string strRoot = m_strCurrentFolder;
            if (strRoot == "Desktop")
                strRoot = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);

            if (m_lviCurrent != null)
            {
                // we're in a drag session, so check whether we're dropping on a directory or not.
                strRoot = m_lviCurrent.Tag.ToString();
                dInfo = new DirectoryInfo(strRoot);
                // A hovered item that is not an existing folder has its Tag used as it is.
                if (dInfo.Exists)
                    strRoot = dInfo.FullName;
            }

            PCreateShortcut(m_dea, strRoot);
        }
        private void mnuDropCopy_Click(object sender, System.EventArgs e)
        {
            DirectoryInfo dInfo;
            string strRoot = m_strCurrentFolder;
            if (strRoot == "Desktop")
                strRoot = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);

            if (m_lviCurrent != null)
            {
                // we're in a drag session, so check whether we're dropping on a directory or not.
                strRoot = m_lviCurrent.Tag.ToString();
                dInfo = new DirectoryInfo(strRoot);
                if (dInfo.Exists)
                    strRoot = dInfo.FullName;
            }
            // PDropFiles copies into strRoot and then shows it.
            PDropFiles(m_dea, FO_COPY, strRoot);
        }
        private void mnuDropMove_Click(object sender, System.EventArgs e)
        {
            DirectoryInfo dInfo;
            string strRoot = m_strCurrentFolder;
            if (strRoot == "Desktop")
                strRoot = System.Environment.GetFolderPath(Environment.SpecialFolder.Desktop);

            if (m_lviCurrent != null)
            {
                // we're in a drag session, so check whether we're dropping on a directory or not.
                strRoot = m_lviCurrent.Tag.ToString();
                dInfo = new DirectoryInfo(strRoot);
                if (dInfo.Exists)
                    strRoot = dInfo.FullName;
            }
            // PDropFiles moves into strRoot and then shows it.
            PDropFiles(m_dea, FO_MOVE, strRoot);
        }
        private void panFocusIndicator_Click(object sender, System.EventArgs e)
        {
        }
        private void timer1_Tick(object sender, System.EventArgs e)
        {
            // PRefreshListView reloads and restores the selection, and PShowFiles clears the flag
            // again.
            if (m_blnNeedsUpdate)
                PRefreshListView();
        }
        private void tvMain_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
        {
            // Picking a node hides the tree and shows that node's Tag, which is a path, "Desktop"
            // or "My Computer".
            PHideTreeView();
            m_strCurrentFolder = tvMain.SelectedNode.Tag.ToString();
            PShowFiles(m_strCurrentFolder, true);
        }
        private void tvMain_BeforeExpand(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
        {
            // we need to refresh the child nodes of the item expanded
            PRefreshDirectoryTree(e.Node);
        }
        private void tvMain_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
        {
            // A right-click shows the shell context menu for the node under the cursor. This
            // happens only when its Tag is an existing folder, which the pseudo-nodes normally are
            // not.
            if (e.Button == MouseButtons.Right)
            {
                string[] arrSelected = new string[1];
                Point p = new Point(e.X, e.Y);
                TreeNode tvNode = tvMain.GetNodeAt(p);
                if (tvNode != null)
                {
                    arrSelected[0] = tvNode.Tag.ToString();
                    DirectoryInfo dInfo = new DirectoryInfo(arrSelected[0]);
                    if (dInfo.Exists)
                    {
                        // The menu is placed in screen coordinates.
                        p = tvMain.PointToScreen(p);
                        if (arrSelected != null)
                            JGSysCntxtMenu.JShowContextMenu(base.Handle, arrSelected, p.X, p.Y, true);
                    }
                }
            }
        }
        private void btnPasteFile_Click(object sender, System.EventArgs e)
        {
            PPasteFromClipboard();
        }
        private void txtCurrentFolder_KeyUp(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            // Only the Enter key acts.
            if (e.KeyCode != Keys.Enter)
                return;
            // The box accepts the two pseudo-names in any case, or an existing directory path.
            // Anything else gets a message and leaves the list unchanged.
            if (txtCurrentFolder.Text.ToLower() == "my computer"
                || txtCurrentFolder.Text.ToLower() == "desktop"
                || Directory.Exists(txtCurrentFolder.Text))
            {
                // A pseudo-path is shown under its own name, which the rest of the control compares.
                if (txtCurrentFolder.Text.ToLower() == "my computer")
                    txtCurrentFolder.Text = "My Computer";
                else if (txtCurrentFolder.Text.ToLower() == "desktop")
                    txtCurrentFolder.Text = "Desktop";
                // The tree is hidden first, so the user sees the list with the new folder.
                PHideTreeView();
                PShowFiles(txtCurrentFolder.Text, true);
            }
            else
            {
                MessageBox.Show("Path not found.");
                return;
            }
            // The key is marked handled only after a successful navigation.
            e.Handled = true;
        }
        #endregion Event Handling

        #region Component Designer Code
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// The drop menu built by PCreateContextMenus and shown by lvMain_DragDrop.
        /// </summary>
        private System.Windows.Forms.ContextMenu mnuLVCtx;
        private System.Windows.Forms.Panel panTextBox;
        private System.Windows.Forms.Button btnDrop;
        /// <summary>
        /// panTV and panLV take turns filling the space below the path box.
        /// </summary>
        private System.Windows.Forms.Panel panTV;
        /// <summary>
        /// Watcher for the folder shown; PSetFileWatch replaces it and PShowFiles disposes it when
        /// the folder changes.
        /// </summary>
        private System.IO.FileSystemWatcher m_fsWatcher;
        private System.Windows.Forms.Panel panLV;
        private System.Windows.Forms.TreeView tvMain;
        private System.Windows.Forms.ListView lvMain;
        /// <summary>
        /// Image list for the tree nodes, indexed by drive type and the folder images 7 and 8.
        /// </summary>
        private ImageList imlDriveIcons;
        /// <summary>
        /// Polls m_blnNeedsUpdate while P_WatchInterval is positive.
        /// </summary>
        private System.Windows.Forms.Timer timer1;
        private Panel panControl;
        /// <summary>
        /// Sort arrow images for the column header, indexed by m_intSortOrder in PSetSortIcon.
        /// </summary>
        private ImageList imlSortIcons;
        private System.Windows.Forms.TextBox txtCurrentFolder;
        #endregion Component Designer Code

        #region Data Strucures

        /// <summary>
        /// A drive description filled by PGetVolumeInfo. strVolName reads like "DATA (C:)", intType
        /// holds the GetDriveType value and strDriveType its table text.
        /// </summary>
        internal struct JDriveData
        {
            internal string strDrive;
            internal int intType;
            internal string strDriveType;
            internal string strVolName;
        }
        /// <summary>
        /// One cached file row: the FileInfo plus its formatted type and attribute texts, filled by
        /// PGetFileData and read by PShowNormalFiles and the file-name helpers.
        /// </summary>
        internal struct JFileData
        {
            internal FileInfo fInfo;
            internal string strFileType;
            internal string strFileAttributes;
        }
        /// <summary>
        /// One cached folder row, filled by PGetFolderData, with the fixed type text and formatted
        /// attributes.
        /// </summary>
        internal struct JFolderData
        {
            internal DirectoryInfo dInfo;
            internal string strFolderType;
            internal string strFolderAttributes;
        }
        /// <summary>
        /// Managed form of the header item passed by ref to SendMessage with HDM_SETITEM. The
        /// fields are in the order the header control expects, and only those named in mask are
        /// read.
        /// </summary>
        internal struct HDITEM
        {
            internal int mask;
            internal int cxy;
            internal string pszText;
            internal int hbm;
            internal int cchTextMax;
            internal int fmt;
            internal int lParam;
            internal int iImage;
            internal int iOrder;
        }
        #endregion Data Structures

        #region Delegates and Events
        /// <summary>
        /// Raised at the end of PShowFiles with m_strCurrentFolder, which can be a path, "Desktop"
        /// or "My Computer".
        /// </summary>
        public delegate void LVFolderChanged(String SelectedFolder);
        [Description("Raised when the current folder changes"), Category("Data")]
        public event LVFolderChanged E_FolderChanged;
        /// <summary>
        /// The null test skips raising the event when no handler is attached.
        /// </summary>
        protected virtual void OnE_FolderChanged()
        {
            if (E_FolderChanged != null)
                E_FolderChanged(m_strCurrentFolder);
        }
        /// <summary>
        /// Raised from PSetSelectedObjectStatus after each selection change the control makes;
        /// handlers read the counts through the P_Selected properties.
        /// </summary>
        public delegate void LVSelCountChanged();
        [Description("Raised when the number of selected items changes"), Category("Data")]
        public event LVSelCountChanged E_SelCountChanged;
        protected virtual void OnE_SelCountChanged()
        {
            if (E_SelCountChanged != null)
                E_SelCountChanged();
        }
        /// <summary>
        /// Tells a host which of its buttons to enable: SelectAll, UnSelectAll, InvertSelection,
        /// Delete, Copy, DirUp, Paste, NewFolder and DOSHere, each named by text in
        /// ButtonStateEventArgs.
        /// </summary>
        public event ButtonStateEventHandler ButtonStateChanged;
        protected virtual void OnButtonStateChanged(ButtonStateEventArgs bsea)
        {
            if (ButtonStateChanged != null)
                ButtonStateChanged(this, bsea);
        }
        #endregion Delegates and Events

        #region Class Variables
        /// <summary>
        /// Set by lvMain_ItemDrag, used up by the next key or mouse release, or cleared by the
        /// Cancel menu item.
        /// </summary>
        private bool m_blnDropping = false;
        /// <summary>
        /// True from construction until the Load handler finishes its setup; PSetCurrentFolder does
        /// nothing meanwhile.
        /// </summary>
        private bool m_blnLoading = true;
        /// <summary>
        /// Set on the watcher's thread, then read and cleared on the UI thread.
        /// </summary>
        private bool m_blnNeedsUpdate = false;
        private Color m_colFocused = SystemColors.Control;
        private Color m_colNotFocused = SystemColors.InactiveBorder;
        /// <summary>
        /// The args of the last drop, held until a drop-menu item runs.
        /// </summary>
        private DragEventArgs m_dea = null;
        /// <summary>
        /// Drive entries from PGetDriveData; PShowFiles loads them when empty.
        /// </summary>
        private ArrayList m_alDriveData = new ArrayList();
        /// <summary>
        /// Caches of the shown folder's files and folders; a refreshing load rebuilds them and a
        /// non-refreshing one only reorders them.
        /// </summary>
        private ArrayList m_alFileData = new ArrayList();
        private ArrayList m_alFolderData = new ArrayList();
        /// <summary>
        /// Column index in the normal layout, from 0 (Name) to 4 (Attributes). Together with
        /// m_intSortOrder it drives JSorts and the header arrow.
        /// </summary>
        private int m_intSortColumn = 0;
        private int m_intSortOrder = 0;    // 0 = ascending, 1 = descending
        private int m_intWatchInterval = 0;
        /// <summary>
        /// m_lviPrevious is the folder item highlighted during a drag; m_lviCurrent is that same
        /// item as the drop target read by the menu handlers.
        /// </summary>
        private ListViewItem m_lviPrevious = null;
        private ListViewItem m_lviCurrent = null;
        /// <summary>
        /// Column texts for the folder and desktop layouts; the next line holds those for the drive
        /// layout.
        /// </summary>
        private string[] m_strNormalHeadings = { "Name", "Size", "Type", "Date Modified", "Attributes" };
        private string[] m_strTopNodeHeadings = { "Name", "Type", "Total Size", "Free Space" };
        private string m_strFileSpec = "*.*";
        /// <summary>
        /// Starts as "Desktop", matching the node the Load handler selects first.
        /// </summary>
        private string m_strCurrentFolder = "Desktop";
        /// <summary>
        /// The target of the Up actions; an empty value disables them.
        /// </summary>
        private string m_parentPath = "";
        #endregion Class Variables
        public ctlFileManager()
        {
            // InitializeComponent builds and wires the child controls; disk and shell access waits
            // for the Load handler.
            InitializeComponent();
            m_blnLoading = true;
        }
        #region Dispose
        protected override void Dispose(bool disposing)
        {
            // The components container holds the image lists and timer1, so disposing it releases
            // them together with the control.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion Dispose
        #region InitializeComponent
        /// <summary>
        /// Builds the layout: a path box with a toggle button on top, and the tree and list panels
        /// filling the rest, each wired to its handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ctlFileManager));
            this.panTextBox = new System.Windows.Forms.Panel();
            this.txtCurrentFolder = new System.Windows.Forms.TextBox();
            this.btnDrop = new System.Windows.Forms.Button();
            this.panTV = new System.Windows.Forms.Panel();
            this.tvMain = new System.Windows.Forms.TreeView();
            this.panLV = new System.Windows.Forms.Panel();
            this.lvMain = new System.Windows.Forms.ListView();
            this.imlDriveIcons = new System.Windows.Forms.ImageList(this.components);
            this.timer1 = new System.Windows.Forms.Timer(this.components);
            this.panControl = new System.Windows.Forms.Panel();
            this.imlSortIcons = new System.Windows.Forms.ImageList(this.components);
            this.panTextBox.SuspendLayout();
            this.panTV.SuspendLayout();
            this.panLV.SuspendLayout();
            this.panControl.SuspendLayout();
            this.SuspendLayout();
            // 
            // panTextBox
            // 
            this.panTextBox.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panTextBox.Controls.Add(this.txtCurrentFolder);
            this.panTextBox.Controls.Add(this.btnDrop);
            this.panTextBox.Dock = System.Windows.Forms.DockStyle.Top;
            this.panTextBox.Location = new System.Drawing.Point(0, 0);
            this.panTextBox.Name = "panTextBox";
            this.panTextBox.Size = new System.Drawing.Size(472, 22);
            this.panTextBox.TabIndex = 0;
            // 
            // txtCurrentFolder
            // 
            this.txtCurrentFolder.AutoSize = false;
            this.txtCurrentFolder.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.txtCurrentFolder.Dock = System.Windows.Forms.DockStyle.Fill;
            this.txtCurrentFolder.Location = new System.Drawing.Point(0, 0);
            this.txtCurrentFolder.Name = "txtCurrentFolder";
            this.txtCurrentFolder.Size = new System.Drawing.Size(452, 18);
            this.txtCurrentFolder.TabIndex = 5;
            this.txtCurrentFolder.Text = "";
            this.txtCurrentFolder.KeyUp += new System.Windows.Forms.KeyEventHandler(this.txtCurrentFolder_KeyUp);
            // 
            // btnDrop
            // 
            this.btnDrop.Dock = System.Windows.Forms.DockStyle.Right;
            this.btnDrop.Image = ((System.Drawing.Image)(resources.GetObject("btnDrop.Image")));
            this.btnDrop.Location = new System.Drawing.Point(452, 0);
            this.btnDrop.Name = "btnDrop";
            this.btnDrop.Size = new System.Drawing.Size(16, 18);
            this.btnDrop.TabIndex = 1;
            this.btnDrop.Click += new System.EventHandler(this.btnDrop_Click);
            // 
            // panTV
            // 
            this.panTV.Controls.Add(this.tvMain);
            this.panTV.Location = new System.Drawing.Point(8, 40);
            this.panTV.Name = "panTV";
            this.panTV.Size = new System.Drawing.Size(192, 72);
            this.panTV.TabIndex = 1;
            // 
            // tvMain
            // 
            this.tvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tvMain.HideSelection = false;
            this.tvMain.ImageIndex = -1;
            this.tvMain.Location = new System.Drawing.Point(0, 0);
            this.tvMain.Name = "tvMain";
            this.tvMain.SelectedImageIndex = -1;
            this.tvMain.Size = new System.Drawing.Size(192, 72);
            this.tvMain.TabIndex = 0;
            this.tvMain.MouseUp += new System.Windows.Forms.MouseEventHandler(this.tvMain_MouseUp);
            this.tvMain.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.tvMain_AfterSelect);
            this.tvMain.BeforeExpand += new System.Windows.Forms.TreeViewCancelEventHandler(this.tvMain_BeforeExpand);
            // 
            // panLV
            // 
            this.panLV.Controls.Add(this.lvMain);
            this.panLV.Location = new System.Drawing.Point(16, 120);
            this.panLV.Name = "panLV";
            this.panLV.Size = new System.Drawing.Size(192, 72);
            this.panLV.TabIndex = 2;
            // 
            // lvMain
            // 
            this.lvMain.AllowDrop = true;
            this.lvMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvMain.HideSelection = false;
            this.lvMain.LabelEdit = true;
            this.lvMain.Location = new System.Drawing.Point(0, 0);
            this.lvMain.Name = "lvMain";
            this.lvMain.Size = new System.Drawing.Size(192, 72);
            this.lvMain.TabIndex = 0;
            this.lvMain.Tag = "\"\"";
            this.lvMain.ItemActivate += new System.EventHandler(this.lvMain_ItemActivate);
            this.lvMain.MouseUp += new System.Windows.Forms.MouseEventHandler(this.lvMain_MouseUp);
            this.lvMain.DragOver += new System.Windows.Forms.DragEventHandler(this.lvMain_DragOver);
            this.lvMain.KeyUp += new System.Windows.Forms.KeyEventHandler(this.lvMain_KeyUp);
            this.lvMain.DragDrop += new System.Windows.Forms.DragEventHandler(this.lvMain_DragDrop);
            this.lvMain.AfterLabelEdit += new System.Windows.Forms.LabelEditEventHandler(this.lvMain_AfterLabelEdit);
            this.lvMain.DragEnter += new System.Windows.Forms.DragEventHandler(this.lvMain_DragEnter);
            this.lvMain.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvMain_ColumnClick);
            this.lvMain.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.lvMain_ItemDrag);
            this.lvMain.DragLeave += new System.EventHandler(this.lvMain_DragLeave);
            // 
            // imlDriveIcons
            // 
            this.imlDriveIcons.ImageSize = new System.Drawing.Size(16, 16);
            this.imlDriveIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlDriveIcons.ImageStream")));
            this.imlDriveIcons.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // timer1
            // 
            this.timer1.Tick += new System.EventHandler(this.timer1_Tick);
            // 
            // panControl
            // 
            this.panControl.Controls.Add(this.panTextBox);
            this.panControl.Controls.Add(this.panTV);
            this.panControl.Controls.Add(this.panLV);
            this.panControl.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panControl.Location = new System.Drawing.Point(0, 0);
            this.panControl.Name = "panControl";
            this.panControl.Size = new System.Drawing.Size(472, 408);
            this.panControl.TabIndex = 8;
            // 
            // imlSortIcons
            // 
            this.imlSortIcons.ImageSize = new System.Drawing.Size(8, 7);
            this.imlSortIcons.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imlSortIcons.ImageStream")));
            this.imlSortIcons.TransparentColor = System.Drawing.Color.Transparent;
            //
            // ctlFileManager
            //
            this.Controls.Add(this.panControl);
            this.Name = "ctlFileManager";
            this.Size = new System.Drawing.Size(472, 408);
            this.Resize += new System.EventHandler(this.ctlFileManager_Resize);
            this.Load += new System.EventHandler(this.ctlFileManager_Load);
            this.Layout += new System.Windows.Forms.LayoutEventHandler(this.ctlFileManager_Layout);
            this.panTextBox.ResumeLayout(false);
            this.panTV.ResumeLayout(false);
            this.panLV.ResumeLayout(false);
            this.panControl.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion InitializeComponent
        #region Helper Declarations
        /// <summary>
        /// Gets the type of the specified drive
        /// </summary>
        /// <param name="nDrive">root path of the drive</param>
        /// <returns>the drive type</returns>
        [System.Runtime.InteropServices.DllImport("kernel32.dll")]
        private static extern int GetDriveType(string nDrive);
        /// <summary>
        /// Include volume information for drives
        /// </summary>
        /// <param name="lpRootPathName">root drive to get information for</param>
        /// <param name="lpVolumeNameBuffer">buffer for the volume name</param>
        /// <param name="nVolumeNameSize">size of this buffer</param>
        /// <param name="lpVolumeSerialNumber">buffer for the volume serial number</param>
        /// <param name="lpMaximumComponentLength">buffer for the maximum component length</param>
        /// <param name="lpFileSystemFlags">buffer for the file system flags</param>
        /// <param name="lpFileSystemNameBuffer">buffer for the file system name</param>
        /// <param name="nFileSystemNameSize">size of this buffer</param>
        [System.Runtime.InteropServices.DllImport("kernel32.dll", SetLastError = true)]
        public static extern int GetVolumeInformation(
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)]
			string lpRootPathName,
            StringBuilder lpVolumeNameBuffer,
            int nVolumeNameSize,
            ref int lpVolumeSerialNumber,
            ref int lpMaximumComponentLength,
            ref int lpFileSystemFlags,
            StringBuilder lpFileSystemNameBuffer,
            int nFileSystemNameSize
            );
        /// <summary>
        /// The SendMessage overload for HDM_SETITEM, which passes an HDITEM by reference.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32", SetLastError = true)]
        private static extern IntPtr SendMessage(IntPtr hwnd, uint Msg, int wParam, ref HDITEM HD);

        /// <summary>
        /// The overload for messages whose lParam is a handle or zero, used for LVM_GETHEADER and
        /// HDM_SETIMAGELIST.
        /// </summary>
        [System.Runtime.InteropServices.DllImport("user32", SetLastError = true)]
        private static extern IntPtr SendMessage(IntPtr hwnd, uint Msg, int wParam, IntPtr lParam);
        #endregion Helper Declarations
    }
}
