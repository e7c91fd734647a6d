/*
 * Declares Windows shell and COM interop: interface id strings, popup and context menu flags, the
 * CMINVOKECOMMANDINFO structure, the IUnknown, IContextMenu and IShellFolder interfaces, and
 * P/Invoke entries in shell32, ole32 and user32. In the usual shell sequence, SHGetDesktopFolder
 * gives the root IShellFolder, and GetUIObjectOf asks an item for IContextMenu. QueryContextMenu
 * then fills a menu made by CreatePopupMenu, TrackPopupMenu returns the chosen command, and
 * InvokeCommand runs it.
 */
using System;
using System.Text;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace FileBrowser
{
	public class Win32
	{
		/// <summary>
		/// These strings equal the Guid attributes below and can be turned into a Guid for the riid
		/// arguments.
		/// </summary>
		public static string IID_IShellFolder			= "000214E6-0000-0000-C000-000000000046";
		public static string IID_IContextMenu			= "000214E4-0000-0000-C000-000000000046";

		// Constants
		public static ushort CMF_EXPLORE	= 0x00000004;
		/// <summary>
		/// TrackPopupMenu flags are combined with OR; TPM_RETURNCMD makes the call return the
		/// chosen item id instead of sending a command message.
		/// </summary>
		public static int TPM_LEFTBUTTON	= 0x0000;
		public static int TPM_RIGHTBUTTON	= 0x0002;
		public static int TPM_RETURNCMD		= 0x0100;
		public static int TPM_LEFTALIGN		= 0x0000;
		
		// GetCommandString specifics
		public static ushort GCS_VERBW					= 0x00000004;
	
		// Types of structures needed for interop. 
		public struct CMINVOKECOMMANDINFO {
			/// <summary>
			/// Must be set to the marshalled size of this structure before InvokeCommand is called.
			/// </summary>
			public int cbSize;
			public int fMask;
			public IntPtr hwnd;
			/// <summary>
			/// These strings are marshalled as ANSI.
			/// </summary>
			[MarshalAs(UnmanagedType.LPStr)]
			public string lpVerb;
			[MarshalAs(UnmanagedType.LPStr)]
			public string lpParameters;
			[MarshalAs(UnmanagedType.LPStr)]
			public string lpDirectory;
			public int  nShow;
			public int dwHotKey;
			public IntPtr hIcon;
		}

		// COM interface defns for interop
		// Required for the IContextMenu interface
		//--------------------------------------------------------------------
		[ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown),
			Guid("00000000-0000-0000-C000-000000000046")]

		public interface IUnknown
		{
			/// <summary>
			/// PreserveSig returns the raw HRESULT instead of throwing on failure.
			/// </summary>
			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			IntPtr QueryInterface(ref Guid riid, out IntPtr pVoid);
			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			IntPtr AddRef();
			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			IntPtr Release();
		};

		/// <summary>
		/// Members of these ComImport interfaces are bound by vtable position, so their order must
		/// match the native interface.
		/// </summary>
		[ComImport, 
			InterfaceType(ComInterfaceType.InterfaceIsIUnknown), 
			Guid("000214e4-0000-0000-c000-000000000046")]
		public interface IContextMenu 
		{
			/// <summary>
			/// In a successful HRESULT from QueryContextMenu, the code part counts the menu items
			/// added.
			/// </summary>
			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			Int32 QueryContextMenu(
				Int32 hmenu,
				UInt16 indexMenu,
				UInt16 idCmdFirst,
				UInt16 idCmdLast,
				UInt16 uFlags);

			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			Int32 InvokeCommand(ref CMINVOKECOMMANDINFO lpici);

			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			Int32 GetCommandString(
				UIntPtr idCmd,
				UInt16 uType,
				UIntPtr pwReserved,
				StringBuilder pszName,
				UInt16 cchMax);
		};

		// Required for the IShellFolder interface
		//--------------------------------------------------------------------
		[ComImport, 
			Guid("000214E6-0000-0000-C000-000000000046"),
			InterfaceType(ComInterfaceType.InterfaceIsIUnknown)] 
		public interface IShellFolder 
		{
			/// <summary>
			/// Methods without PreserveSig throw a COMException when the returned HRESULT signals
			/// failure.
			/// </summary>
			void ParseDisplayName(
				IntPtr hwndOwner, 
				IntPtr pbcReserved, 
				[MarshalAs(UnmanagedType.LPWStr)] 
				string lpszDisplayName, 
				out int pchEaten, 
				out IntPtr ppidl, 
				out int pdwAttributes);
			void EnumObjects(
				IntPtr hwndOwner,
				[MarshalAs(UnmanagedType.U4)] 
				int grfFlags, 
				ref IntPtr ppenumIDList);
			void BindToObject(
				IntPtr pidl, 
				IntPtr pbcReserved, 
				ref Guid riid,
				out IShellFolder ppvOut);
			void BindToStorage(
				IntPtr pidl, 
				IntPtr pbcReserved, 
				ref Guid riid, 
				IntPtr ppvObj);
			[MethodImplAttribute(MethodImplOptions.PreserveSig)]
			Int32 CompareIDs(IntPtr lParam, IntPtr pidl1, IntPtr pidl2);
			void CreateViewObject(
				IntPtr hwndOwner, 
				ref Guid riid, 
				IntPtr ppvOut);
			void GetAttributesOf(
				Int32 cidl, 
				[MarshalAs(UnmanagedType.LPArray, 
				SizeParamIndex=0)] 
				IntPtr[] apidl, 
				[MarshalAs(UnmanagedType.U4)] 
				ref int rgfInOut);

			/// <summary>
			/// apidl is a single IntPtr passed by reference, which fits a call with a cidl of 1.
			/// </summary>
			void GetUIObjectOf(
				IntPtr hwndOwner, 
				int cidl, 
				ref IntPtr apidl,
				ref Guid riid,
				out int prgfInOut, 
				ref IUnknown ppvOut);
			void GetDisplayNameOf(
				IntPtr pidl,
				[MarshalAs(UnmanagedType.U4)] 
				int uFlags,
				ref IntPtr lpName);
			void SetNameOf(
				IntPtr hwndOwner, 
				IntPtr pidl, 
				[MarshalAs(UnmanagedType.LPWStr)]
				string lpszName,
				[MarshalAs(UnmanagedType.U4)]
				int uFlags,
				ref IntPtr ppidlOut
				);
		}

		[DllImport("shell32.dll")]
		public static extern int SHGetDesktopFolder(out IShellFolder ppshf);

		/// <summary>
		/// OleInitialize and OleUninitialize are called in pairs on the same thread.
		/// </summary>
		[DllImport("ole32.dll")]
		public static extern int OleInitialize(IntPtr pvReserved);

		[DllImport("ole32.dll")]
		public static extern void OleUninitialize();

		[DllImport("user32.dll")]
		public static extern IntPtr CreatePopupMenu();

		[DllImport("user32.dll")]
		public static extern int TrackPopupMenu(
			IntPtr hMenu,
			UInt32 uFlags,
			int x,
			int y,
			int nReserved,
			IntPtr hWnd,
			IntPtr prcRect);
	}
}
