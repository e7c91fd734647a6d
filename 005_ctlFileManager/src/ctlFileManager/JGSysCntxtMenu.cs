using System;
using System.Runtime.InteropServices;

namespace ctlFileManager
{
    /// <summary>
    /// Shows the shell's context menu for a set of files: the desktop folder parses each path, the
    /// items' IContextMenu fills a popup menu, and the chosen command is invoked. When the shell
    /// gives no desktop folder or menu, nothing is shown.
    /// </summary>
    public class JGSysCntxtMenu
    {
        [DllImport("shell32.dll")]
        private static extern int SHGetDesktopFolder(out IShellFolder ppshf);

        [DllImport("user32.dll")]
        private static extern IntPtr CreatePopupMenu();

        [DllImport("user32.dll")]
        private static extern int TrackPopupMenu(IntPtr hMenu, uint uFlags, int x, int y, int nReserved, IntPtr hWnd, IntPtr prcRect);

        [DllImport("user32.dll")]
        private static extern bool DestroyMenu(IntPtr hMenu);

        private const uint TPM_RETURNCMD = 0x0100;
        private const int CMD_FIRST = 1;
        private const int CMD_LAST = 0x7FFF;
        private const int SW_SHOWNORMAL = 1;

        /// <summary>
        /// Shows the menu at the screen point x, y for the window hwnd; with bExplore the shell may
        /// add its Explore verbs.
        /// </summary>
        public static void JShowContextMenu(IntPtr hwnd, string[] arrFiles, int x, int y, bool bExplore)
        {
            IShellFolder desktop;
            if (arrFiles == null || arrFiles.Length == 0 || SHGetDesktopFolder(out desktop) != 0 || desktop == null)
                return;

            IntPtr[] pidls = new IntPtr[arrFiles.Length];
            for (int i = 0; i < arrFiles.Length; i++)
            {
                int eaten = 0, attributes = 0;
                if (desktop.ParseDisplayName(hwnd, IntPtr.Zero, arrFiles[i], ref eaten, ref pidls[i], ref attributes) != 0)
                    return;
            }

            IContextMenu menu = null;
            int reserved;
            REFIID iidContextMenu = new REFIID("000214e4-0000-0000-c000-000000000046");
            if (desktop.GetUIObjectOf(hwnd, pidls.Length, ref pidls[0], ref iidContextMenu, out reserved, ref menu) != 0 || menu == null)
                return;

            IntPtr hMenu = CreatePopupMenu();
            if (hMenu == IntPtr.Zero)
                return;
            try
            {
                menu.QueryContextMenu(hMenu, 0, CMD_FIRST, CMD_LAST,
                    bExplore ? QueryContextMenuFlags.CMF_EXPLORE : QueryContextMenuFlags.CMF_NORMAL);
                int command = TrackPopupMenu(hMenu, TPM_RETURNCMD, x, y, 0, hwnd, IntPtr.Zero);
                if (command >= CMD_FIRST)
                {
                    CMINVOKECOMMANDINFO invoke = new CMINVOKECOMMANDINFO();
                    invoke.cbSize = Marshal.SizeOf(typeof(CMINVOKECOMMANDINFO));
                    invoke.hwnd = hwnd;
                    invoke.lpVerb = (IntPtr)(command - CMD_FIRST);
                    invoke.nShow = SW_SHOWNORMAL;
                    menu.InvokeCommand(ref invoke);
                }
            }
            finally
            {
                DestroyMenu(hMenu);
            }
        }
    }
}
