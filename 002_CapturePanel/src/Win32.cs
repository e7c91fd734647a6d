/*
 * Declares the user32, gdi32 and psapi functions, flag constants and structs that Panel uses to
 * find, reparent, restyle, move and redraw the windows of other processes. The structs use
 * sequential layout so that native calls can fill them directly.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using System.Drawing;
	
namespace CapturePanel
{
	/// <summary>
	/// Contains functions from the Windows API.
	/// </summary>
	public class Win32
	{
		public const int SW_HIDE = 0;
		public const int SW_SHOW = 5;
		public const int GW_CHILD = 5;
		/// <summary>
		/// SWP values are bit flags combined with |, as in ReleaseCapture, where NOSIZE | NOMOVE |
		/// SHOWWINDOW changes only visibility.
		/// </summary>
		public const int SWP_HIDEWINDOW = 128;
		public const int SWP_NOSIZE = 1;
		public const int SWP_NOMOVE = 2;
		public const int SWP_SHOWWINDOW = 64;
		/// <summary>
		/// CaptureWindow clears WS_POPUP and sets WS_CHILD, because a window cannot be both a child
		/// and a popup.
		/// </summary>
		public const uint WS_POPUP = 0x80000000;
		public const uint WS_CHILD = 0x40000000;
		public const uint WS_OVERLAPPED = 0x00000000;
		public const uint WS_EX_TOOLWINDOW = 0x00000080;
		public const uint WS_EX_LAYERED = 0x00080000;
		/// <summary>
		/// Negative indices passed to GetWindowLong and SetWindowLong select the style or the
		/// extended style.
		/// </summary>
		public const int GWL_STYLE = -16;
		public const int GWL_EXSTYLE = -20;
		/// <summary>
		/// CaptureWindow uses PREV to find the z-order neighbour and NEXT to confirm it.
		/// </summary>
		public const int GW_HWNDNEXT = 2;
		public const int GW_HWNDPREV = 3;
		public const uint GA_ROOT = 2;
			
		/// <summary>
		/// Field order matches the native RECT (left, top, right, bottom), so GetWindowRect can
		/// fill it through the out parameter.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)]
		public struct RECT 
		{
			public int left;
			public int top;
			public int right;
			public int bottom;
			/// <summary>
			/// The setter moves only left and top, so the width changes; for example, left 10 and
			/// right 110 give a width of 100, and setting x to 50 leaves 60.
			/// </summary>
			public POINT topLeft
			{
				get { return new POINT { x = left, y = top }; }
				set { left = value.x; top = value.y; }
			}
			/// <summary>
			/// Width and height are derived from the edges, so a rect from 10 to 110 gives a width
			/// of 100.
			/// </summary>
			public int Width { get { return right - left; } }
			public int Height { get { return bottom - top; } }
		}

		[StructLayout(LayoutKind.Sequential)]
		public struct POINT
		{
			public int x;
			public int y;
		}
		
		/// <summary>
		/// Returning false from the callback stops the enumeration.
		/// </summary>
		public delegate bool EnumWindowsProc(IntPtr hWnd, IntPtr lParam);

		[DllImport("user32.dll")]
		public static extern int ShowWindow(IntPtr hwnd, int nCmdShow);
		[DllImport("user32.dll")]
		public static extern IntPtr FindWindow (string strClassName, string strWindowName);
		[DllImport("user32.dll")]
		public static extern IntPtr SetParent(IntPtr hWndChild, IntPtr hWndNewParent);
		[DllImport("user32.dll")]
		public static extern int LockWindowUpdate(IntPtr hWnd);
		/// <summary>
		/// The return value is the thread id; the process id arrives in the out parameter, which
		/// Panel reads with ToInt32.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern uint GetWindowThreadProcessId(IntPtr hWnd, out IntPtr lpdwProcessId);
		[DllImport("psapi.dll")]
		public static extern bool GetProcessImageFileName(IntPtr hProcess, StringBuilder lpImageFileName, uint nSize);
		[DllImport("user32.dll")]
		public static extern IntPtr SetCapture(IntPtr hWnd);
		[DllImport("user32.dll")]
		public static extern bool GetCursorPos(out Point lpPoint);
		[DllImport("user32.dll")]
		public static extern bool GetWindowRect(IntPtr hWnd, out RECT lpRect);
		[DllImport("user32.dll")]
		public static extern IntPtr WindowFromPoint (Point Point);
		[DllImport("user32.dll")] 
		public static extern IntPtr GetWindowDC(IntPtr hWnd);
		[DllImport("gdi32.dll")]
		public static extern bool Rectangle(IntPtr hdc, int nLeftRect, int nTopRect, int nRightRect, int nBottomRect);
		[DllImport("user32.dll")] 
		public static extern int ReleaseDC(IntPtr hWnd, IntPtr hDC);
		[DllImport("gdi32.dll")]
		public static extern IntPtr SelectObject(IntPtr hdc, IntPtr hgdiobj);
		[DllImport("gdi32.dll")]
		public static extern IntPtr CreatePen(int fnPenStyle, int nWidth, uint crColor);
		[DllImport("gdi32.dll")]
		public static extern bool DeleteObject(IntPtr hObject);
		[DllImport("gdi32.dll")]
		public static extern IntPtr GetStockObject(int fnObject);
		[DllImport("user32.dll")]
		public static extern bool InvalidateRect(IntPtr hWnd, IntPtr lpRect, bool bErase);
		[DllImport("user32.dll")]
		public static extern bool UpdateWindow(IntPtr hWnd);
		[DllImport("user32.dll")]
		public static extern bool RedrawWindow(IntPtr hWnd, IntPtr lprcUpdate, IntPtr hrgnUpdate, uint flags);
		/// <summary>
		/// SetLastError lets Marshal.GetLastWin32Error report why a call returned zero.
		/// </summary>
		[DllImport("user32.dll", SetLastError=true)]
		public static extern IntPtr GetParent(IntPtr hWnd);
		[DllImport("user32.dll")]
		public static extern IntPtr GetAncestor(IntPtr hwnd, uint gaFlags);
		[DllImport("user32.dll")]
		public static extern int GetClassName(IntPtr hWnd, StringBuilder lpClassName, int nMaxCount);
		[DllImport("user32.dll")]
		public static extern int GetWindowText(IntPtr hWnd, StringBuilder lpString, int nMaxCount);
		[DllImport("user32.dll")]
		public static extern int GetWindowTextLength(IntPtr hWnd);
		/// <summary>
		/// A zero parent searches top-level windows, and a zero child-after starts from the first
		/// child; GetWindowByPath relies on both when it repeats a step.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern IntPtr FindWindowEx (IntPtr hwndParent, IntPtr hwndChildAfter, string lpszClass, string lpszWindow);
		/// <summary>
		/// A zero insert-after handle means top of the z-order, which is how Panel moves windows
		/// without reordering intent.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern bool SetWindowPos(IntPtr hWnd, IntPtr hWndInsertAfter, int X, int Y, int cx, int cy, uint uFlags);
		[DllImport("user32.dll")]
		public static extern uint GetWindowLong(IntPtr hWnd, int nIndex);
		[DllImport("user32.dll")]
		public static extern int SetWindowLong(IntPtr hWnd, int nIndex, uint dwNewLong);
		[DllImport("user32.dll")]
		public static extern bool SetForegroundWindow(IntPtr hWnd);
		[DllImport("user32.dll")]
		public static extern IntPtr GetWindow(IntPtr hWnd, uint uCmd);
		/// <summary>
		/// The point is converted in place through ref.
		/// </summary>
		[DllImport("user32.dll")]
		public static extern bool ScreenToClient(IntPtr hWnd, ref POINT lpPoint);
		[DllImport("user32.dll")]
		public static extern bool EnumChildWindows(IntPtr hwndParent, EnumWindowsProc lpEnumFunc, IntPtr lParam);
	}
}
