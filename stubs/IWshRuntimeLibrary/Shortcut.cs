// Stand-in for the Windows Script Host object library 005 uses (no COM here): a shortcut is saved
// as a symbolic link to its target.
using System;
using System.Runtime.InteropServices;

namespace IWshRuntimeLibrary
{
    public interface IWshShell_Class
    {
        object CreateShortcut(string pathLink);
    }

    public class IWshShell_ClassClass : IWshShell_Class
    {
        public object CreateShortcut(string pathLink) { return new IWshShortcut_Class(pathLink); }
    }

    public class IWshShortcut_Class
    {
        public string Description { get; set; }
        public string TargetPath { get; set; }
        public string IconLocation { get; set; }
        public string FullName { get; private set; }

        public IWshShortcut_Class(string pathLink) { FullName = pathLink.Replace('\\', '/'); }

        [DllImport("libc", SetLastError = true)]
        static extern int symlink(string target, string linkPath);
        [DllImport("libc")]
        static extern int unlink(string path);

        /// <summary>Writes the link, replacing one of the same name.</summary>
        public void Save()
        {
            unlink(FullName);
            if (symlink(TargetPath.Replace('\\', '/'), FullName) != 0)
                throw new System.IO.IOException("Cannot create " + FullName + " (errno " + Marshal.GetLastWin32Error() + ")");
        }
    }
}
