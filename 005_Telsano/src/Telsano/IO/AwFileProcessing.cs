/*
 * Static helpers for whole-file reads and writes, for copy, move and delete, and for file
 * metadata, plus two functions that turn names into usable paths. Read and write methods report
 * failure through their return value: null for a failed read and false for a failed write or file
 * operation. A missing source file gives an empty string, null or false depending on the method.
 * Each method that reads, writes, moves, copies or deletes ends by forcing a garbage collection
 * and waiting for pending finalizers before returning.
 */
using System;
using System.IO;
using System.Text;

namespace Telsano.IO
{
	/// <summary>ファイル処理クラス</summary>
	public class AwFileProcessing
	{
		/// <summary>ファイルを指定文字エンコードで読み込む</summary>
		/// <param name="path">対象ファイル</param>
		/// <param name="enc">ファイルを読み込むのに使用する文字エンコーディング</param>
		/// <returns>読み込んだテキスト</returns>
		public static string ReadText(string path, Encoding enc)
		{
			if (!File.Exists(path))
			{
				return "";
			}

			string text = "";
			// The reader is created before the try, so an error opening the file reaches the
			// caller; only failures while reading turn into null. An empty file yields an empty
			// string.
			StreamReader str = new StreamReader(path, enc);
			try
			{
				text = str.ReadToEnd();	// ファイルを最後まで読み込む
				str.Close();
			}
			catch
			{
				text = null;
			}

			str = null;

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			// 読み込んだファイルの内容を返す
			return text;
		}

		/// <summary>ファイルをバイナリデータとして読み込む</summary>
		/// <param name="path">対象ファイル</param>
		/// <returns>読み込んだバイナリデータ</returns>
		public static byte[] ReadBytes(string path)
		{
			byte[] fdata = null;

			if (!File.Exists(path))
			{
				return null;
			}

			FileStream fio;
			try
			{
				// バイナリファイルをオープンする
				fio = File.OpenRead(path);

				// ファイル内容をすべて読み込む
				int fsize = (int)fio.Length;
				fdata = new byte[fsize];
				int offset = 0;
				// Read may return fewer bytes than requested, so the loop continues from offset
				// until the array is full. A zero return before that means the stream ended early;
				// the thrown exception is caught and turns the result into null. An empty file
				// gives a zero-length array.
				while (offset < fsize)
				{
					int count = fio.Read(fdata, offset, fsize - offset);
					if (count == 0)
					{
						throw new EndOfStreamException();
					}
					offset += count;
				}

				// ファイルを閉じる
				fio.Close();
			}
			catch
			{
				fdata = null;
			}

			fio = null;

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			// 読み込んだファイルの内容を返す
			return fdata;
		}

		/// <summary>ファイルを指定文字エンコードで書き込む</summary>
		/// <param name="path">対象ファイル</param>
		/// <param name="enc">ファイル書き込みに使用する文字エンコーディング</param>
		/// <param name="text">テキスト</param>
		/// <returns>正常に書き込めればtrue</returns>
		/// <remarks>同名ファイルがある場合は上書き保存する。</remarks>
		public static bool WriteText(string path, Encoding enc, string text)
		{
			bool success = true;

			// With append set to false, any existing content is replaced. As in ReadText, an error
			// creating the writer is not caught and reaches the caller.
			StreamWriter str = new StreamWriter(path, false, enc);
			try
			{
				str.Write(text);
				str.Close();
			}
			catch
			{
				success = false;
			}

			str = null;

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return success;
		}

		/// <summary>ファイルをバイナリデータとして書き込む</summary>
		/// <param name="path">対象ファイル</param>
		/// <param name="bytes">書き込むバイナリデータ</param>
		/// <returns>正常に書き込めればtrue</returns>
		/// <remarks>同名ファイルがある場合は上書き保存する。</remarks>
		public static bool WriteBytes(string path, byte[] bytes)
		{
			bool success = true;

			FileStream fio;
			try
			{
				// バイナリファイルをオープンする
				fio = File.Create(path);

				// ファイルにすべてを書き込む
				if (bytes != null)
				{
					fio.Write(bytes, 0, bytes.Length);
				}

				// ファイルを閉じる
				fio.Close();
			}
			catch
			{
				success = false;
			}

			fio = null;

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return success;
		}

		/// <summary>ファイルを移動</summary>
		/// <param name="srcPath">移動元ファイル</param>
		/// <param name="dstPath">移動先ファイル</param>
		/// <returns>正常に移動できればtrue</returns>
		/// <remarks>同じディレクトリにファイル名を変えて移動すると，ファイル名の変更処理になる</remarks>
		public static bool Move(string srcPath, string dstPath)
		{
			if (!File.Exists(srcPath))
			{
				return false;
			}

			bool success = true;
			try
			{
				// File.Move throws when dstPath already exists, so moving onto an existing file
				// returns false; Copy below overwrites instead.
				File.Move(srcPath, dstPath);
			}
			catch
			{
				success = false;
			}

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return success;
		}

		/// <summary>ファイルをコピー</summary>
		/// <param name="srcPath">コピー元ファイル</param>
		/// <param name="dstPath">コピー先ファイル</param>
		/// <returns>正常にコピーできればtrue</returns>
		public static bool Copy(string srcPath, string dstPath)
		{
			if (!File.Exists(srcPath))
			{
				return false;
			}

			bool success = true;
			try
			{
				File.Copy(srcPath, dstPath, true);
			}
			catch
			{
				success = false;
			}

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return success;
		}

		/// <summary>ファイルを削除</summary>
		/// <param name="path">対象ファイル</param>
		/// <returns>正常に削除できればtrue</returns>
		public static bool Delete(string path)
		{
			if (!File.Exists(path))
			{
				return false;
			}

			bool success = true;
			try
			{
				File.Delete(path);
			}
			catch
			{
				success = false;
			}

			// ガベージコレクト
			GC.Collect();
			GC.WaitForPendingFinalizers();

			return success;
		}

		/// <summary>ファイルの最終更新日時を返す</summary>
		/// <param name="path">対象ファイル</param>
		/// <returns>ファイルの最終更新日時</returns>
		public static System.DateTime GetLastWriteTime(string path)
		{
			// Unlike the methods above, this has no existence check and no catch.
			return File.GetLastWriteTime(path);
		}

		/// <summary>ファイルサイズを返す</summary>
		/// <param name="path">対象ファイル</param>
		/// <returns>ファイルサイズ</returns>
		public static long GetSize(string path)
		{
			FileInfo fi = new FileInfo(path);

			// FileInfo.Length throws FileNotFoundException when the file does not exist.
			return fi.Length;
		}

		/// <summary>ファイル名を，システムファイル名として不適切な文字を‘_’に置き換えた，<br />パスに含める事が出来る形のファイル名に変換する</summary>
		/// <param name="srcFileName">変換元ファイル名</param>
		/// <returns>システムファイル名として安全な文字に変換されたファイル名</returns>
		public static string ConvertToAllowedFileName(string srcFileName)
		{
			string result = "";

			// コントロールコードを ‘_’ に変換
			for (int i = 0; i < srcFileName.Length; i++)
			{
				string c = srcFileName.Substring(i, 1);

				// Control characters such as tab or newline become '_', one character at a time.
				if (Char.IsControl(c, 0))
				{
					result += "_";
				}
				else
				{
					result += c;
				}
			}

			// \  / : , ; * ? " < > | を’_’に変換
			result = result.Replace("\\", "_");
			result = result.Replace("/", "_");
			result = result.Replace(":", "_");
			result = result.Replace(",", "_");
			result = result.Replace(";", "_");
			result = result.Replace("*", "_");
			result = result.Replace("?", "_");
			result = result.Replace("\"", "_");
			result = result.Replace("<", "_");
			result = result.Replace(">", "_");
			result = result.Replace("|", "_");
			// Trim runs after the replacements, so leading spaces are removed before the
			// leading-dot check. Example: " a:b?.txt" becomes "a_b_.txt", and ".profile" becomes
			// "_.profile".
			result = result.Trim();

			// UNIX系では，ファイル名が . から始まるファイルは
			// ファイルリストに表示されないので，先頭が . ならば ‘_’ に変換
			if (result.StartsWith("."))
			{
				result = "_" + result;
			}

			return result;
		}

		/// <summary>ファイル名が既存ファイル名と重複しないように(既存のファイル名にならないように)<br />変換する</summary>
		/// <param name="srcPath">変換元パス</param>
		/// <returns>既存のファイル名と重複しないファイル名に変換されたパス</returns>
		public static string ConvertToUniquePath(string srcPath)
		{
			string dirPath = Path.GetDirectoryName(srcPath);
			string baseName = Path.GetFileNameWithoutExtension(srcPath);
			string ext = Path.GetExtension(srcPath);

			string tempPath = Path.Combine(dirPath, baseName);

			string dstPath = tempPath;
			if (File.Exists(tempPath + ext))
			{
				int j = 1;
				dstPath = tempPath + "(1)";
				while (File.Exists(dstPath + ext))
				{
					j++;
					dstPath = tempPath + "(" + j.ToString() + ")";
				}
			}
			dstPath = dstPath + ext;

			return dstPath;
		}
	}
}
