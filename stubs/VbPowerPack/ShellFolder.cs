// Stand-in for the outside shell-folder library 005 uses (no registry serves it): the Desktop is
// the items of the user's desktop folder, My Computer the mounted drives.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace VbPowerPack
{
    public class ShellFolder
    {
        public class FolderItemInfo
        {
            public string Name { get; private set; }
            public string FullPath { get; private set; }
            internal FolderItemInfo(string name, string fullPath) { Name = name; FullPath = fullPath; }
        }

        readonly Func<IEnumerable<FileSystemInfo>> items;
        ShellFolder(Func<IEnumerable<FileSystemInfo>> items) { this.items = items; }

        public static ShellFolder DesktopFolder()
        {
            string desktop = Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory);
            return new ShellFolder(() => Directory.Exists(desktop) ? new DirectoryInfo(desktop).GetFileSystemInfos() : new FileSystemInfo[0]);
        }

        /// <summary>The mounted drives: disks, removable media, network shares and optical drives.</summary>
        public static ShellFolder MyComputerFolder()
        {
            DriveType[] drives = { DriveType.Fixed, DriveType.Removable, DriveType.Network, DriveType.CDRom };
            return new ShellFolder(() => DriveInfo.GetDrives().Where(d => drives.Contains(d.DriveType)).Select(d => (FileSystemInfo)d.RootDirectory));
        }

        /// <summary>The folder's items: folders, other items, and hidden ones (a leading dot) as asked.</summary>
        public FolderItemInfo[] EnumerateContents(bool folders, bool nonFolders, bool hidden, bool unused)
        {
            return items()
                .Where(i => (i is DirectoryInfo ? folders : nonFolders) && (hidden || !i.Name.StartsWith(".") || i.Name == "/"))
                .Select(i => new FolderItemInfo(i.Name, i.FullName))
                .ToArray();
        }
    }
}
