/*
 * Converts between bytes and quoted-printable text. Encoding maps each byte through a 256-entry
 * table built once in the constructor. It then splits the escaped text into lines of at most 76
 * characters joined by soft breaks, and turns escaped tabs and spaces back into literals except at
 * a line end. EncodeFromString encodes each hard line's bytes separately and joins the results
 * with CRLF. Decoding removes soft breaks, then turns each "=XX" into one byte and every other
 * character into its own code, raising a flag for anything it cannot parse; DecodeToSting applies
 * the charset only afterwards.
 */
using System;
using System.Text;
using System.IO;

namespace Telsano.ExEncoding
{
	/// <summary>任意エンコードされたバイト配列⇔ｑuoted-printable変換クラス</summary>
	/// <remarks>
	///   任意エンコードされたバイト配列と，
	///   quoted-printable文字列の
	///   相互変換を行います。
	/// </remarks>
	public class AwQuotedPrintable
	{
		// 内部定数
		private const string CRLF = "\r\n";

		// 内部変数
		private string[] _encText = new string[256];

		/// <summary>コンストラクタ</summary>
		public AwQuotedPrintable()
		{
			// エンコード用変換情報の準備
			setupDataForEncode();
		}

		/// <summary>任意エンコードされたバイト配列⇒quoted-printable文字列変換</summary>
		/// <param name="srcBytes">変換元の任意エンコードされたバイト配列</param>
		/// <returns>quoted-printableに変換された文字列</returns>
		public string EncodeFromBytes(byte[] srcBytes)
		{
			// 入力ﾃﾞｰﾀがなければ，変換せずそのまま終了
			if (srcBytes == null)
			{
				// Null yields an empty string. An empty array also ends as an empty string,
				// because the escaped text is then empty and neither branch below appends
				// anything.
				return "";
			}

			// 戻り値の用意
			StringBuilder result = new StringBuilder();

			StringBuilder sb = new StringBuilder();
			string s,t;
			int i, j;

			// 変換元の各バイトをquoted-printableで
			// 表現できる2Byteのデータに変換する
			for (j = 0; j < srcBytes.Length; j++)
			{
				// Each byte becomes either its own character or a complete three-character "=XX"
				// token, so every '=' in s starts a token; the line wrapping below relies on this.
				sb.Append(_encText[(int)srcBytes[j]]);
			}

			// 一旦文字列化
			s = sb.ToString();

			// 改行入れ直し作業
			if (76 < s.Length)
			{
				// 1行単位自動折り返し作成
				int slen = s.Length;
				for (int k = 0; k < slen; )
				{
					if (76 < slen - k)
					{
						// A chunk normally takes 75 characters, leaving room for the soft-break
						// '='. An '=' at offset 73 or 74 would have its token cut, so the chunk
						// stops just before it. Example: an '=' at offset 73 gives i = 73, and
						// that token starts the next line.
						if (s.Substring((k + 75) - 2, 1) == "=")
						{
							i = 73;
						}
						else if (s.Substring((k + 75) - 1, 1) == "=")
						{
							i = 74;
						}
						else
						{
							i = 75;
						}
					}
					else
					{
						i = slen - k;
					}

					// 必用ﾊﾞｲﾄｻｲｽﾞ分の文字列を抽出
					t = s.Substring(k, i);

					// 制御文字のﾁｪｯｸと置き換え
					t = t.Replace("=09", "\t");
					// Literal tabs and spaces are restored only after the chunk length is fixed,
					// so a line can only end up shorter than measured.
					t = t.Replace("=20", " ");

					// 行末の文字列を切り出す
					j = t.Length;

					// A tab or space at the end of a line is escaped again, because
					// quoted-printable requires whitespace at a line end to be encoded; inside the
					// line it stays literal.
					string getEnd = t.Substring(j - 1, 1);
					string outText = "";
					switch (getEnd)
					{
						case "\t":
							outText = t.Substring(0, j - 1) + "=09";
							break;
						case " ":
							outText = t.Substring(0, j - 1) + "=20";
							break;
						default:
							outText = t;
							break;
					}

					result.Append(outText);

					k += i;
					// The soft break "=" + CRLF goes only between chunks, never after the last
					// one.
					if (k < slen)
					{
						result.Append("=\r\n");
					}
				}
			}
			else    // 改行の必要がない場合
			{
				// 1行単位自動折り返し作成
				t = s;
				// An empty string is skipped here because reading its last character would throw.
				if (t != "")
				{
					// 制御文字のﾁｪｯｸと置き換え
					t = t.Replace("=09", "\t");
					t = t.Replace("=20", " ");

					// 行末の文字列を切り出す
					j = t.Length;

					string getEnd = t.Substring(j - 1, 1);
					string outText = "";
					switch (getEnd)
					{
						case "\t":
							outText = t.Substring(0, j - 1) + "=09";
							break;
						case " ":
							outText = t.Substring(0, j - 1) + "=20";
							break;
						default:
							outText = t;
							break;
					}

					result.Append(outText);
				}
			}

			// quoted-printable文字列を返す
			return result.ToString();
		}

		/// <summary>文字列データ⇒quoted-printable文字列</summary>
		/// <param name="srcText">変換元の任意エンコードされていない文字列データ</param>
		/// <param name="srcEncoding">変換元文字列のエンコード形式</param>
		/// <returns>quoted-printableに変換された文字列</returns>
		public string EncodeFromString(string srcText, System.Text.Encoding srcEncoding)
		{
			if (srcText == "")
			{
				return "";
			}

			// 戻り値の用意
			StringBuilder result = new StringBuilder();

			string buf = srcText;
			buf = buf.Replace(CRLF, "\r");
			// CRLF is collapsed before lone LF is converted, so a CRLF pair counts as one break.
			// Example: "a\r\nb\nc" splits into "a", "b" and "c". A trailing break leaves an empty
			// last line, so the output then also ends with CRLF.
			buf = buf.Replace("\n", "\r");
			string[] lines = buf.Split('\r');

			string oneLine;
			byte[] bytes;
			string encLine;
			int i;

			for (i = 0; i < lines.Length; i++)
			{
				oneLine = lines[i];

				bytes = srcEncoding.GetBytes(oneLine);

				// Encoding line by line keeps soft breaks from crossing hard breaks, and leaves
				// the CRLF between lines literal instead of turning it into "=0D=0A".
				encLine = EncodeFromBytes(bytes);

				result.Append(encLine);

				// ラスト以外は行末を入れる
				if (i < lines.Length - 1)
				{
					result.Append(CRLF);
				}
			}

			return result.ToString();
		}

		/// <summary>quoted-printable文字列⇒任意エンコードされたバイト配列変換</summary>
		/// <param name="srcText">変換元のquoted-printableの文字列データ</param>
		/// <returns>任意エンコードされたバイト配列</returns>
		public byte[] DecodeToBytes(string srcText)
		{
			bool detectedError;
			return DecodeToBytes(srcText, out detectedError);
		}

		/// <summary>quoted-printable文字列⇒任意エンコードされたバイト配列変換</summary>
		/// <param name="srcText">変換元のquoted-printableの文字列データ</param>
		/// <param name="detectedError">エラー検出フラグ</param>
		/// <returns>任意エンコードされたバイト配列</returns>
		public byte[] DecodeToBytes(string srcText, out bool detectedError)
		{
			detectedError = false;

			string temp = srcText;

			MemoryStream stream = new MemoryStream(1024);

			// quoted-printableはCRLFの場合とLFだけで改行になっている場合があるので，
			// CRに統一する
			temp = temp.Replace(CRLF, "\r");
			temp = temp.Replace("\n", "\r");

			// 連結行をつなぎ直す
			temp = temp.Replace("=\r", "");

			// 残った改行をCRLFに戻す
			temp = temp.Replace("\r", CRLF);

			// 変換する
			int i = 0;
			while (i < temp.Length)
			{
				if (temp.Substring(i, 1) == "=")
				{
					try
					{
						// Substring throws when fewer than two characters follow the '=', and
						// Convert.ToByte throws on non-hex digits; both cases land in the catch.
						// Example: "=3D" writes 0x3D and advances by 3.
						string tempEnc = temp.Substring(i + 1, 2);

						stream.WriteByte(Convert.ToByte(tempEnc, 16));

						i += 3;
					}
					catch
					{
						try
						{
							string tempAscii = temp.Substring(i, 1);
							// The '=' itself is written and only one position is consumed, so the
							// characters after it are decoded as plain text. Example: "=G1" yields
							// '=', 'G', '1' and sets the flag.
							stream.WriteByte(Convert.ToByte(char.Parse(tempAscii)));
						}
						catch
						{
						}
						i++;

						// エラー検出フラグを立てる
						detectedError = true;
					}
				}
				else
				{
					try
					{
						string tempAscii = temp.Substring(i, 1);
						// The character's code is written as one byte. Above 255, Convert.ToByte
						// throws, so that character is dropped and the flag is set.
						stream.WriteByte(Convert.ToByte(char.Parse(tempAscii)));
					}
					catch
					{
						// エラー検出フラグを立てる
						detectedError = true;
					}
					i++;
				}
			}
			
			return stream.ToArray();
		}

		/// <summary>quoted-printable文字列⇒任意文字列変換</summary>
		/// <param name="srcText">変換元のquoted-printableの文字列データ</param>
		/// <param name="dstEncoding">変換先文字列のエンコード形式</param>
		/// <returns>任意の形式でエンコードされた文字列</returns>
		public string DecodeToSting(string srcText, System.Text.Encoding dstEncoding)
		{
			bool err;
			return DecodeToSting(srcText, dstEncoding, out err);
		}

		/// <summary>quoted-printable文字列⇒任意文字列変換</summary>
		/// <param name="srcText">変換元のquoted-printableの文字列データ</param>
		/// <param name="dstEncoding">変換先文字列のエンコード形式</param>
		/// <param name="detectedError">エラー検出フラグ</param>
		/// <returns>任意の形式でエンコードされた文字列</returns>
		public string DecodeToSting(string srcText, System.Text.Encoding dstEncoding, out bool detectedError)
		{
			detectedError = false;
			string result = "";
			byte[] bytes = null;
			bytes = DecodeToBytes(srcText, out detectedError);

			// エンコード変換
			result = dstEncoding.GetString(bytes);

			return result;
		}

		private void setupDataForEncode()
		{
			// バイトデータ16進数データ変換テーブル
			for (int count = 0; count <= 255; count++)
			{
				// Every byte first gets an "=XX" form with two uppercase hex digits, e.g. 10
				// becomes "=0A"; the assignments below give indices 33 to 126 their own character.
				_encText[count] = "=" + count.ToString("X2");
			}
			_encText[33] = "!";
			_encText[34] = "\"";
			_encText[35] = "#";
			_encText[36] = "$";
			_encText[37] = "%";
			_encText[38] = "&";
			_encText[39] = "'";
			_encText[40] = "(";
			_encText[41] = ")";
			_encText[42] = "*";
			_encText[43] = "+";
			_encText[44] = ",";
			_encText[45] = "-";
			_encText[46] = ".";
			_encText[47] = "/";
			_encText[48] = "0";
			_encText[49] = "1";
			_encText[50] = "2";
			_encText[51] = "3";
			_encText[52] = "4";
			_encText[53] = "5";
			_encText[54] = "6";
			_encText[55] = "7";
			_encText[56] = "8";
			_encText[57] = "9";
			_encText[58] = ":";
			_encText[59] = ";";
			_encText[60] = "<";
			// 61 is '=' itself, so it stays escaped; a literal '=' would be read back as the start
			// of a token.
			_encText[61] = "=3D";
			_encText[62] = ">";
			_encText[63] = "?";
			_encText[64] = "@";
			_encText[65] = "A";
			_encText[66] = "B";
			_encText[67] = "C";
			_encText[68] = "D";
			_encText[69] = "E";
			_encText[70] = "F";
			_encText[71] = "G";
			_encText[72] = "H";
			_encText[73] = "I";
			_encText[74] = "J";
			_encText[75] = "K";
			_encText[76] = "L";
			_encText[77] = "M";
			_encText[78] = "N";
			_encText[79] = "O";
			_encText[80] = "P";
			_encText[81] = "Q";
			_encText[82] = "R";
			_encText[83] = "S";
			_encText[84] = "T";
			_encText[85] = "U";
			_encText[86] = "V";
			_encText[87] = "W";
			_encText[88] = "X";
			_encText[89] = "Y";
			_encText[90] = "Z";
			_encText[91] = "[";
			_encText[92] = "\\";
			_encText[93] = "]";
			_encText[94] = "^";
			_encText[95] = "_";
			_encText[96] = "`";
			_encText[97] = "a";
			_encText[98] = "b";
			_encText[99] = "c";
			_encText[100] = "d";
			_encText[101] = "e";
			_encText[102] = "f";
			_encText[103] = "g";
			_encText[104] = "h";
			_encText[105] = "i";
			_encText[106] = "j";
			_encText[107] = "k";
			_encText[108] = "l";
			_encText[109] = "m";
			_encText[110] = "n";
			_encText[111] = "o";
			_encText[112] = "p";
			_encText[113] = "q";
			_encText[114] = "r";
			_encText[115] = "s";
			_encText[116] = "t";
			_encText[117] = "u";
			_encText[118] = "v";
			_encText[119] = "w";
			_encText[120] = "x";
			_encText[121] = "y";
			_encText[122] = "z";
			_encText[123] = "{";
			_encText[124] = "|";
			_encText[125] = "}";
			_encText[126] = "~";
		}
	}
}
