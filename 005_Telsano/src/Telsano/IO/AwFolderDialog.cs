/*
 * Shows the Windows shell folder browser through P/Invoke and returns the chosen file-system path.
 * ShowDialog resolves the root folder from StartLocation and fills a BROWSEINFO with flags,
 * description text and a callback. It then runs SHBrowseForFolder and converts the returned item
 * ID list to a path, freeing both ID lists with the shell allocator. The callback applies Title
 * and InitialDirectory once the dialog reports it is initialized, so those fields must be set
 * before ShowDialog runs; GetDirectory sets them and then calls it.
 */
using System;
using System.Drawing.Imaging;
using System.Runtime.InteropServices;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Security;
using System.Security.Permissions;

namespace Telsano.IO
{
	/// <summary><para>フォルダブラウザのダイアログを表示する機能を提供します</para></summary>
	public class AwFolderDialog
	{
		/// <summary>Callback 関数の互換型を定義しています</summary>
		private delegate int BFFCALLBACK(IntPtr hwnd, int uMsg, int lParam, int lpData);

		[DllImport("shell32.dll", EntryPoint="SHGetMalloc")]
		private static extern int apiSHGetMalloc(out IMalloc ppMalloc);

		[DllImport("shell32.dll", EntryPoint="SHGetSpecialFolderLocation")]
		private static extern int apiSHGetSpecialFolderLocation(IntPtr hwndOwner, int nFolder, out IntPtr ppidl);

		[DllImport("shell32.dll", EntryPoint="SHGetPathFromIDList", CharSet=System.Runtime.InteropServices.CharSet.Ansi)]
		private static extern int apiSHGetPathFromIDList(IntPtr pidl, StringBuilder pszPath);

		[DllImport("shell32.dll", EntryPoint="SHBrowseForFolder", CharSet=System.Runtime.InteropServices.CharSet.Ansi)]
		private static extern IntPtr apiSHBrowseForFolder(ref BROWSEINFO lpbi);

		[DllImport("user32.dll", EntryPoint="GetActiveWindow")]
		private static extern IntPtr apiGetActiveWindow();

		[DllImport("user32.dll", EntryPoint="SendMessage", CharSet=System.Runtime.InteropServices.CharSet.Ansi)]
		private static extern int apiSendMessage(IntPtr hWnd, int Msg, int wParam, string lParam);

		[DllImport("user32.dll", EntryPoint="SetWindowText", CharSet=System.Runtime.InteropServices.CharSet.Ansi)]
		private static extern int apiSetWindowText(IntPtr hWnd, string lpString);

		private const int MAX_PATH = 260;
		private const int BFFM_INITIALIZED = 1;
		/// <summary>
		/// WM_USER is 0x400, so this is 0x400 + 102 = 1126; a C# constant may refer to one declared
		/// further down.
		/// </summary>
		private const int BFFM_SETSELECTIONA = WM_USER + 102;
		private const int WM_USER = 0x400;

		/// <summary>
		/// Both option fields are OR-ed together in ShowDialog; setOptionField changes only
		/// _publicOptions.
		/// </summary>
		private int _publicOptions = (int)(BffStyles.RestrictToFilesystem | BffStyles.RestrictToDomain);
		private int _privateOptions = (int)BffStyles.NewDialogStyle;
		private AwFolderId _startLocation = AwFolderId.Desktop;
		private string _title = String.Empty;
		private string _descriptionText = String.Empty;
		private string _initialDirectory = String.Empty;
		private string _selectedDirectory = String.Empty;

		/// <summary>AwFolderDialog クラスの新しいインスタンスの初期化</summary>
		public AwFolderDialog()
		{
		}

		/// <summary>任意のタイトルが設定されるとき、または返されるときのみ使用します</summary>
		public string Title
		{
			get
			{
				return _title;
			}
			set
			{
				_title = value;
			}
		}

		/// <summary>この文字列がダイアログ ボックスに表示される場合、この文字列には<br />最新のユーザー定義の項目の説明が含まれます</summary>
		public string DescriptionText
		{
			get
			{
				return _descriptionText;
			}
			set
			{
				_descriptionText = value;
			}
		}

		/// <summary>この文字列には、初期に選択されたディレクトリが含まれています</summary>
		public string InitialDirectory
		{
			get
			{
				return _initialDirectory;
			}
			set
			{
				_initialDirectory = value;
			}
		}

		/// <summary>この文字列には、最後にユーザーが指示したディレクトリが含まれています</summary>
		public string SelectedDirectory
		{
			get
			{
				return _selectedDirectory;
			}
		}

		/// <summary>取得時に使用されます</summary>
		public AwFolderId StartLocation
		{
			get
			{
				return _startLocation;
			}
			set
			{
				// Setting the start location demands permission for all windows; a caller without
				// it gets a SecurityException before the value changes.
				new UIPermission(UIPermissionWindow.AllWindows).Demand();
				_startLocation = value;
			}
		}

		/// <summary>FolderBrowserDialog を実行した値を返します</summary>
		/// <returns>DialogResult 値のいずれか</returns>
		public DialogResult ShowDialog()
		{
			return ShowDialog(null);
		}

		/// <summary>ダイアログと、0 から n の間のユーザーが選択することができるペアレント ウィンドウを<br />実行した値を返します</summary>
		/// <param name="owner">モーダル オーナーになる Form</param>
		/// <returns>DialogResult 値のいずれか</returns>
		public DialogResult ShowDialog(IWin32Window owner)
		{
			IntPtr pidlRoot = IntPtr.Zero;
			IntPtr hwndOwner;
			IntPtr pidlSelected;
			if (owner != null)
			{
				hwndOwner = owner.Handle;
			}
			else
			{
				// Without an owner, the window active on the calling thread becomes the parent.
				hwndOwner = apiGetActiveWindow();
			}
			// The AwFolderId value is passed as the shell folder number. If no ID list comes back,
			// the dialog is never shown and Cancel is returned.
			apiSHGetSpecialFolderLocation(hwndOwner, (int)_startLocation, out pidlRoot);
			if (pidlRoot == IntPtr.Zero)
			{
				return DialogResult.Cancel;
			}
			int options = _publicOptions | _privateOptions;
			if ((options & (int)BffStyles.NewDialogStyle) != 0)
			{
				// The new dialog style needs an STA thread for OLE, so on an MTA thread the flag
				// is cleared and the older dialog is shown instead.
				if (ApartmentState.MTA == Application.OleRequired())
				{
					options &= ~(int)BffStyles.NewDialogStyle;
				}
			}
			pidlSelected = IntPtr.Zero;
			try
			{
				BROWSEINFO bInfo = new BROWSEINFO();
				// This MAX_PATH-byte buffer receives the display name the shell writes back. It is
				// freed right after the call, since only the returned ID list is used afterwards.
				IntPtr pBuf = Marshal.AllocHGlobal(MAX_PATH);
				BFFCALLBACK bffCallback = new BFFCALLBACK(callback);
				bInfo.hwndOwner = hwndOwner;
				bInfo.pidlRoot = pidlRoot;
				bInfo.pszDisplayName = pBuf;
				bInfo.lpszTitle = _descriptionText;
				bInfo.ulFlags = options;
				bInfo.lpfn = bffCallback;
				bInfo.lParam = IntPtr.Zero;
				bInfo.iImage = 0;
				pidlSelected = apiSHBrowseForFolder(ref bInfo);
				Marshal.FreeHGlobal(pBuf);
				if (pidlSelected == IntPtr.Zero)
				{
					return DialogResult.Cancel;
				}
				StringBuilder path = new StringBuilder(MAX_PATH);
				// Zero means the chosen item has no file-system path, for example a virtual
				// folder; that case is also reported as Cancel.
				if (apiSHGetPathFromIDList(pidlSelected, path) == 0)
				{
					return DialogResult.Cancel;
				}
				_selectedDirectory = path.ToString();
			}
			finally
			{
				// Runs on every exit from the try, including the Cancel returns inside it, so both
				// ID lists go back to the shell's allocator.
				IMalloc sMalloc = getSHMalloc();
				sMalloc.Free(pidlRoot);
				if (pidlSelected != IntPtr.Zero)
				{
					sMalloc.Free(pidlSelected);
				}
			}
			return DialogResult.OK;
		}

		/// <summary>ディレクトリのタイトル、説明文、ダイアログの初期フォルダを使って、<br />フォルダーブラウザダイアログを実行した値を返します</summary>
		/// <param name="title">ダイアログのタイトル</param>
		/// <param name="descriptionText">ダイアログの説明文</param>
		/// <param name="initialDirectory">ダイアログの初期フォルダ</param>
		public string GetDirectory(string title, string descriptionText, string initialDirectory)
		{
			return GetDirectory(null, title, descriptionText, initialDirectory);
		}

		/// <summary>ディレクトリのタイトル、説明文、ダイアログの初期フォルダを使って、<br />フォルダーブラウザダイアログを実行した値を返します</summary>
		/// <param name="owner">モーダル オーナーになる Form</param>
		/// <param name="title">ダイアログのタイトル</param>
		/// <param name="descriptionText">ダイアログの説明文</param>
		/// <param name="initialDirectory">ダイアログの初期フォルダ</param>
		public string GetDirectory(IWin32Window owner, string title, string descriptionText, string initialDirectory)
		{
			string result = "";

			_title = title;
			_descriptionText = descriptionText;
			_initialDirectory = initialDirectory;

			DialogResult dr = ShowDialog(owner);
			if (dr == DialogResult.OK)
			{
				result = _selectedDirectory;
			}

			return result;
		}

		/// <summary>
		/// The shell allocator is fetched anew on each call, and the HRESULT from SHGetMalloc is
		/// ignored.
		/// </summary>
		private static IMalloc getSHMalloc()
		{
			IMalloc sMalloc = null;
			apiSHGetMalloc(out sMalloc);
			return sMalloc;
		}

		/// <summary>
		/// Sets or clears the mask bits in _publicOptions; for example, mask 0x10 with turnOn true
		/// adds that bit and leaves the others as they are.
		/// </summary>
		private void setOptionField(int mask, bool turnOn)
		{
			if (turnOn)
			{
				_publicOptions |= mask;
			}
			else
			{
				_publicOptions &= ~mask;
			}
		}

		private int callback(IntPtr hwnd, int uMsg, int lParam, int lpData)
		{
			// Acts only on the initialization message. The title replaces the window caption, and
			// wParam 1 tells BFFM_SETSELECTIONA that lParam is a path string; 0 is returned for
			// every message.
			if (uMsg == BFFM_INITIALIZED)
			{
				if (_title != String.Empty)
				{
					apiSetWindowText(hwnd, _title);
				}
				if (_initialDirectory != String.Empty)
				{
					apiSendMessage(hwnd, BFFM_SETSELECTIONA, 1, _initialDirectory);
				}
			}
			return 0;
		}

		/// <summary>
		/// Bit values for BROWSEINFO.ulFlags, combined with bitwise OR.
		/// </summary>
		[Flags]
		private enum BffStyles
		{
			RestrictToFilesystem = 0x1,
			RestrictToDomain = 0x2,
			RestrictToSubfolders = 0x8,
			ShowTextBox = 0x10,
			ValidateSelection = 0x20,
			NewDialogStyle = 0x40,
			BrowseForComputer = 0x1000,
			BrowseForPrinter = 0x2000,
			BrowseForEverything = 0x4000
		}

		/// <summary>[ IMalloc Interface ]</summary>
		[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
		[Guid("00000002-0000-0000-C000-000000000046")]
		private interface IMalloc
		{
			/// <summary>
			/// Methods are declared in the COM vtable order of IMalloc after IUnknown, under the
			/// GUID IID_IMalloc; reordering them would call the wrong slots.
			/// </summary>
			[PreserveSig]
			IntPtr Alloc([In] int cb);

			[PreserveSig]
			IntPtr Realloc([In] IntPtr pv, [In] int cb);

			[PreserveSig]
			void Free([In] IntPtr pv);

			[PreserveSig]
			int GetSize([In] IntPtr pv);

			[PreserveSig]
			int DidAlloc(IntPtr pv);

			[PreserveSig]
			void HeapMinimize();
		}

		/// <summary>[ BROWSEINFO Structure ]</summary>
		[StructLayout(LayoutKind.Sequential, Pack=8)]
		private struct BROWSEINFO
		{
			/// <summary>
			/// Field order and sizes must match the native BROWSEINFO layout. lpszTitle is
			/// marshaled as an ANSI string and lpfn as a function pointer, matching the ANSI entry
			/// points declared above.
			/// </summary>
			public IntPtr hwndOwner;
			public IntPtr pidlRoot;
			public IntPtr pszDisplayName;
			[MarshalAs(UnmanagedType.LPStr)]
			public string lpszTitle;
			public int ulFlags;
			[MarshalAs(UnmanagedType.FunctionPtr)]
			public BFFCALLBACK lpfn;
			public IntPtr lParam;
			public int iImage;
		}
	}
}
