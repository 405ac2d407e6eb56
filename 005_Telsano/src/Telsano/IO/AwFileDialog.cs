using System;
using System.Windows.Forms;
using System.Security;
using System.Security.Permissions;

namespace Telsano.IO
{
	/// <summary>ファイルダイアログの取り扱いクラス</summary>
	public class AwFileDialog
	{
		/// <summary>開くファイルのパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string GetOpenFileName(string title, string initialDirectory, string filter)
		{
			return GetOpenFileName(null, title, initialDirectory, filter);
		}

		/// <summary>開くファイルのパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="owner">モーダル オーナーになる Form</param>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string GetOpenFileName(IWin32Window owner, string title, string initialDirectory, string filter)
		{
			string result = "";

			// ダイアログクラス用意
			OpenFileDialog dlg = new OpenFileDialog();

			// 各種項目初期化設定
			if (title != "")
			{
				dlg.Title = title;
			}
			if (initialDirectory != "")
			{
				dlg.InitialDirectory = initialDirectory;
			}
			if (filter != "")
			{
				dlg.Filter = filter;
			}
			else
			{
				dlg.Filter = "All files (*.*)|*.*";
			}

			// ダイアログオープン
			DialogResult dr;
			if (owner != null)
			{
				dr = dlg.ShowDialog(owner);
			}
			else
			{
				dr = dlg.ShowDialog();
			}
			if (dr == DialogResult.OK)
			{
				result = dlg.FileName;
			}

			return result;
		}

		/// <summary>開くファイル(複数)のパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string[] GetOpenFileNames(string title, string initialDirectory, string filter)
		{
			return GetOpenFileNames(null, title, initialDirectory, filter);
		}

		/// <summary>開くファイル(複数)のパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="owner">モーダル オーナーになる Form</param>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string[] GetOpenFileNames(IWin32Window owner, string title, string initialDirectory, string filter)
		{
			string[] fileList = null;

			// ダイアログクラス用意
			OpenFileDialog dlg = new OpenFileDialog();

			// 各種項目初期化設定
			if (title != "")
			{
				dlg.Title = title;
			}
			if (initialDirectory != "")
			{
				dlg.InitialDirectory = initialDirectory;
			}
			if (filter != "")
			{
				dlg.Filter = filter;
			}
			else
			{
				dlg.Filter = "All files (*.*)|*.*";
			}

			// 複数指定可
			dlg.Multiselect = true;

			// ダイアログオープン
			try
			{
				DialogResult dr;
				if (owner != null)
				{
					dr = dlg.ShowDialog(owner);
				}
				else
				{
					dr = dlg.ShowDialog();
				}
				if (dr == DialogResult.OK)
				{
					fileList = dlg.FileNames;
				}
			}
			catch (Exception e)
			{
				string msg = e.Message + "    ";
				MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
			}

			return fileList;
		}

		/// <summary>保存ファイルのパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="fileName">ファイル ダイアログの初期ディレクトリでの表示ファイル名を作成するのに使う<br />ファイル名</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string GetSaveFileName(string title, string initialDirectory, string fileName, string filter)
		{
			return GetSaveFileName(null, title, initialDirectory, fileName, filter);
		}

		/// <summary>保存ファイルのパス名を取得するために、このメソッドを呼び出します</summary>
		/// <param name="owner">モーダル オーナーになる Form</param>
		/// <param name="title">ファイル ダイアログのタイトル</param>
		/// <param name="initialDirectory">ファイル ダイアログの初期ディレクトリ</param>
		/// <param name="fileName">ファイル ダイアログの初期ディレクトリでの表示ファイル名を作成するのに使う<br />ファイル名</param>
		/// <param name="filter">ファイル フィルタのパターン</param>
		/// <remarks>ファイル フィルタを設定するときは、ファイル パターンの "*" を使わず、
		/// ("テキスト ファイル (*.txt)|*.txt|すべてのファイル (*.*)|*.*")のようにその説明も含めて設定します。</remarks>
		public static string GetSaveFileName(IWin32Window owner, string title, string initialDirectory, string fileName, string filter)
		{
			string result = "";

			// ダイアログクラス用意
			SaveFileDialog dlg = new SaveFileDialog();

			// 各種項目初期化設定
			if (title != "")
			{
				dlg.Title = title;
			}
			if (initialDirectory != "")
			{
				dlg.InitialDirectory = initialDirectory;
			}
			if (fileName != "")
			{
				dlg.FileName = fileName;
			}
			if (filter != "")
			{
				dlg.Filter = filter;
			}
			else
			{
				dlg.Filter = "All files (*.*)|*.*";
			}

			// ダイアログオープン
			DialogResult dr;
			if (owner != null)
			{
				dr = dlg.ShowDialog(owner);
			}
			else
			{
				dr = dlg.ShowDialog();
			}
			if (dr == DialogResult.OK)
			{
				result = dlg.FileName;
			}

			return result;
		}

		private AwFileDialog()
		{
		}
	}
}
