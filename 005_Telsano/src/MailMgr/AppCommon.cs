/*
 * Holds the mailer's settings, folder paths and data views as static state, and manages stored
 * message files named by their Guid. A source message sits in the source folder as an .eml or .tmp
 * file. CreateCacheMessage writes a cache copy of it in which attachment bodies move to separate
 * files named by an AwHash string of their text, linked back through an X-MailMgr-PartCacheId
 * header field. SetupMdbDataFromSrcMessage reads that cache copy to fill the two message tables,
 * and OpenOrSaveAttachment decodes a cached part into the workspace folder, rebuilding the cache
 * first when a part file is missing. DeleteSrcMessageAttachment and
 * ReplaceSrcMessageHeaderFieldValue rewrite the source file in place, and the Setup methods turn
 * stored index settings into encoding values.
 */
using System;
using System.Data;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Microsoft.VisualBasic;
using Telsano.Data;
using Telsano.ExEncoding;
using Telsano.Mail;
using Telsano.IO;
using Telsano.Utility;

namespace MailMgr
{
	public class AppCommon
	{
		public const string		MAILER_NAME				= "MailMgr";
		public const int		ADJUST_DEFAULT_LEN		= 70;

		/// <summary>
		/// Source messages live here as '&lt;guid&gt;.eml' or '&lt;guid&gt;.tmp'; the cache folder
		/// holds a same-named copy plus one file per cached part, and decoded attachments are
		/// written to the workspace folder before being opened or moved.
		/// </summary>
		public static string		DataFileName;
		public static string		AppSrcMessagePath;
		public static string		AppCachePath;
		public static string		AppWorkSpacePath;

		/// <summary>
		/// MaxDate is written as the received and file dates of a message that has no Received
		/// header, in SetupMdbDataFromSrcMessage.
		/// </summary>
		public static DateTime		MinDate;
		public static DateTime		MaxDate;

		public static int			CacheKeepDays;

		/// <summary>
		/// The Md1 and Md2 views are each saved through the paired DbExData object's Update; rows
		/// are looked up by message Guid with Rows.Find, so that id is the table's primary key.
		/// </summary>
		public static AwDbExData	DbExDataMd1;
		public static DataView			DvMd1;

		public static AwDbExData	DbExDataMd2;
		public static DataView			DvMd2;

		public static AwDbExData	DbExDataSgn;
		public static DataView			DvSgn;

		public static FormMain			MainForm;
		public static FormAddressBook	AddressBookForm;
		public static Boolean			NeedControlsUpdate;

		public static byte[]		CryptogramKey;

		public static string		FromName;
		public static string		FromAddress;

		public static string		PopServer;
		public static string		SmtpServer;

		public static string		PopUserId;
		public static string		PopPassword;

		public static Boolean		ConnectDialup;
		public static string		ConnectEntryName;

		public static Boolean		PopBeforSmtp;
		public static Boolean		SmtpAuth;
		public static Boolean		SmtpAuthCramMd5;
		public static Boolean		SmtpAuthLogin;
		public static Boolean		SmtpAuthPlain;
		public static Boolean		SmtpUser;
		public static string		SmtpUserId;
		public static string		SmtpPassword;

		public static Boolean		Smtps;
		public static Boolean		Apop;
		public static Boolean		Pop3s;

		public static Boolean		AutoReceive;
		public static int			AutoReceiveInterval;

		public static Boolean		AutoReceiveDialog;
		public static Boolean		AutoReceiveSound;

		public static Boolean		LeaveMessage;

		public static int						LanguageIndex;
		public static string					Charset;
		public static int						ContentTransferEncodingIndex;
		/// <summary>
		/// Fallback encoding for any message whose own headers name no usable charset;
		/// SetupCurrentEncoding sets it from LanguageIndex and Charset.
		/// </summary>
		public static Encoding					CharsetEnc;
		public static AwContentTransferEncodingType	ContentTransferEncodingType;

		/// <summary>
		/// Settings indexes that the Setup methods at the end of this class map to the encoding
		/// types below; an index a switch doesn't list leaves its type unchanged.
		/// </summary>
		public static int						FieldEncodingIndex;
		public static int						ParameterEncodingIndex;
		public static int						AttachmentEncodingIndex;
		public static AwHeaderEncodingType	FieldEncodingType;
		public static AwHeaderEncodingType	ParameterEncodingType;
		public static AwContentTransferEncodingType	AttachmentEncodingType;

		public static int							AdjustLen;

		public static int							SgnIndex;

		/// <summary>
		/// Builds the path from the Guid's default hyphenated form, with '.eml' when eml is true
		/// and '.tmp' otherwise; the file need not exist.
		/// </summary>
		public static string		GetSrcMessagePath(Guid id, bool eml)
		{
			string		srcMessagePath;

			if(eml == true){ srcMessagePath = AppSrcMessagePath + "\\" + id.ToString() + ".eml"; }
					  else{ srcMessagePath = AppSrcMessagePath + "\\" + id.ToString() + ".tmp"; }

			return srcMessagePath;
		}

		/// <summary>
		/// Same naming as GetSrcMessagePath but under the cache folder, so a message's cache copy
		/// shares its source file's name.
		/// </summary>
		public static string		GetSrcMessageCachePath(Guid id, bool eml)
		{
			string		cacheMessagePath;

			if(eml == true){ cacheMessagePath = AppCachePath + "\\" + id.ToString() + ".eml"; }
					  else{ cacheMessagePath = AppCachePath + "\\" + id.ToString() + ".tmp"; }

			return cacheMessagePath;
		}

		/// <summary>
		/// Maps a part cache id to a path under the cache folder and throws ArgumentException when
		/// it resolves elsewhere. Both paths go through Path.GetFullPath so '..' segments are
		/// resolved before the case-insensitive prefix test. For example '..\x' resolves beside the
		/// cache folder and is rejected, and an empty id resolves to the folder itself and fails
		/// the length test. The unresolved path is what gets returned.
		/// </summary>
		public static string		GetSrcMessagePartCachePath(string partCacheId)
		{
			string		partCachePath = AppCachePath + "\\" + partCacheId;

			string		cacheFolder = Path.GetFullPath(AppCachePath + "\\");
			string		fullPartCachePath = Path.GetFullPath(partCachePath);
			if((fullPartCachePath.Length <= cacheFolder.Length) || (String.Compare(fullPartCachePath, 0, cacheFolder, 0, cacheFolder.Length, true) != 0))
			{
				throw new ArgumentException("The part cache id does not name a file in the cache folder.", "partCacheId");
			}

			return partCachePath;
		}

		public static bool			GetSrcMessageExists(Guid id, bool eml)
		{
			string		srcMessagePath = GetSrcMessagePath(id, eml);

			return File.Exists(srcMessagePath);
		}

		/// <summary>
		/// True only when the cache copy exists and, for a multipart copy, every part carrying an
		/// X-MailMgr-PartCacheId has its part file present. An id that GetSrcMessagePartCachePath
		/// rejects counts as missing. The copy is parsed with the source's charset, or CharsetEnc
		/// when none is found, the same choice OpenOrSaveAttachment makes before building it.
		/// </summary>
		public static bool			GetSrcMessageCacheExists(Guid id, bool eml)
		{
			bool		existsFlag = true;

			string		cacheMessagePath = GetSrcMessageCachePath(id, eml);

			if(File.Exists(cacheMessagePath) == false){ return false; }

			Encoding	enc;
			enc = GetSrcMessageEncoding(id, eml);
			if(enc == null){ enc = CharsetEnc; }

			string				str = AwFileProcessing.ReadText(cacheMessagePath, enc);
			AwMessageRead	message = new AwMessageRead(str, enc);

			// A single-part cache copy has no PartMessages, so its own part id, if any, isn't
			// checked here.
			if(message.Body.PartMessages != null)
			{
				for(int i = 0; i < message.Body.PartMessages.Length; i++)
				{
					string		partCacheId = message.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId");
					if(partCacheId != "")
					{
						string		partCachePath;
						try{ partCachePath = GetSrcMessagePartCachePath(partCacheId); }
						catch(ArgumentException){ return false; }
						if(File.Exists(partCachePath) == false){ return false; }
					}
				}
			}

			return existsFlag;
		}

		/// <summary>
		/// Finds the charset a source message declares by reading it as ASCII: first the root
		/// header, up to the first empty line, then, if that names no charset and has a boundary,
		/// each part header in turn until one names a charset. Returns null when the file is
		/// missing, nothing names a charset, or the first charset found is one Encoding.GetEncoding
		/// rejects; callers then use CharsetEnc.
		/// </summary>
		public static Encoding		GetSrcMessageEncoding(Guid id, bool eml)
		{
			Encoding	enc = null;

			StringBuilder	messageBuffer = new StringBuilder(1024);

			string		srcMessagePath = GetSrcMessagePath(id, eml);

			if(GetSrcMessageExists(id, eml) == false){ return null; }

			StreamReader	sr = new StreamReader(srcMessagePath, System.Text.Encoding.ASCII);

			while(0 <= sr.Peek())
			{
				string		str = sr.ReadLine();
				if(str == ""){ break; }
				messageBuffer.Append(str + "\r\n");
			}

			AwHeaderRead	rootHeader = new AwHeaderRead(messageBuffer.ToString(), System.Text.Encoding.ASCII);

			if(rootHeader.Charset != "")
			{
				try{ enc = Encoding.GetEncoding(rootHeader.Charset); }
				catch{ enc = null; }
			}
			else
			{
				// No charset and no boundary means there are no part headers to look into, so the
				// reader is closed here and null returned.
				if(rootHeader.Boundary == "")
				{
					sr.Close();
					return null;
				}

				while(0 <= sr.Peek())
				{
					// Each pass skips to a line starting with '--' plus the boundary, then reads
					// the lines up to the next empty one as that part's header.
					while(0 <= sr.Peek())
					{
						string	tmpStr1 = sr.ReadLine();
						if(tmpStr1.StartsWith("--" + rootHeader.Boundary) == true){ break; }
					}

					StringBuilder	buf = new StringBuilder(1024);

					while(0 <= sr.Peek())
					{
						string	tmpStr2 = sr.ReadLine();
						if(tmpStr2 == ""){ break; }
						buf.Append(tmpStr2 + "\r\n");
					}
					AwHeaderRead	partHeader = new AwHeaderRead(buf.ToString(), System.Text.Encoding.ASCII);

					if(partHeader.Charset != "")
					{
						try{ enc = Encoding.GetEncoding(partHeader.Charset); }
						catch{ enc = null; }
						break;
					}
				}
			}
			sr.Close();
			sr = null;

			return enc;
		}

		/// <summary>
		/// Writes the cache copy of a source message read with enc: header fields are copied,
		/// display text stays inline, and each attachment body is moved to its own part file. A
		/// single-part message counts as an attachment when it has a filename or name parameter or
		/// is text/html; a multipart one goes to createCacheMessage_ReadPartMessage with the root
		/// boundary as both boundaries and nesting level 0. Nothing is written when the source file
		/// is missing.
		/// </summary>
		public static void		CreateCacheMessage(Guid id, bool eml, Encoding enc)
		{
			string str = "";
			StringBuilder headerBuffer = new StringBuilder(1024);

			string		srcMessagePath = GetSrcMessagePath(id, eml);
			string		cacheMessagePath = GetSrcMessageCachePath(id, eml);

			if(GetSrcMessageExists(id, eml) == false){ return; }

			StreamReader	sr = new StreamReader(srcMessagePath, enc);

			// The empty line ending the header is kept, so headerBuffer ends in two CRLFs; the
			// Insert below relies on that.
			while(0 <= sr.Peek())
			{
				str = sr.ReadLine();
				headerBuffer.Append(str + "\r\n");
				if(str == ""){ break; }
			}

			AwHeaderRead	header = new AwHeaderRead(headerBuffer.ToString(), enc);
			string				contentType = header.Content_Type;
			string				boundary = header.Boundary;
			string				charset = header.Charset;
			string				fileName = header.Filename;
			if(fileName == ""){ fileName = header.Name; }

			// An unnamed text/html body is given the name 'html' so it is cached like an
			// attachment.
			if(boundary == "")
			{
				bool isContentTypeHtml = (contentType.Trim().ToLower().StartsWith("text/html") == true);
				if(fileName == "")
				{
					if(isContentTypeHtml == true) { fileName = "html"; }
				}

				// Plain display text: the body is copied inline, lines joined by CRLF with none
				// after the last line.
				if(fileName == "")
				{
					while(0 <= sr.Peek())
					{
						str = sr.ReadLine();

						headerBuffer.Append(str);
						if(0 <= sr.Peek()){ headerBuffer.Append("\r\n"); }
					}
				}
				else
				{
					// Collected with the same joining, which is the text
					// DeleteSrcMessageAttachment hashes for a single-part body, so both get the
					// same id.
					StringBuilder	dataBuffer = new StringBuilder(1024);

					while(0 <= sr.Peek())
					{
						str = sr.ReadLine();

						dataBuffer.Append(str);
						if(0 <= sr.Peek()){ dataBuffer.Append("\r\n"); }
					}
					string		partCacheId = createCacheMessage_CreateAttachment(dataBuffer.ToString(), enc, charset);
					// Inserting at Length - 2 puts the field before the final CRLF: 'Subject:
					// x\r\n\r\n' becomes 'Subject: x\r\nX-MailMgr-PartCacheId: <id>\r\n\r\n'.
					headerBuffer.Insert(headerBuffer.Length - 2, "X-MailMgr-PartCacheId: " + partCacheId + "\r\n");
					// An HTML body is both cached and copied inline after the header.
					if(isContentTypeHtml == true){ headerBuffer.Append(dataBuffer.ToString() + "\r\n"); }
				}
			}
			else
			{
				// Shared across the recursive calls so only the first unnamed non-HTML part stays
				// inline as display text.
				bool isDisplayTextFound = false;
				createCacheMessage_ReadPartMessage(sr, headerBuffer, boundary, boundary, enc, 0, ref isDisplayTextFound);
			}

			AwFileProcessing.WriteText(cacheMessagePath, enc, headerBuffer.ToString());

			sr.Close();
			sr = null;
		}

		/// <summary>
		/// Copies the parts under currentBoundary into messageBuffer, flattening nested multiparts
		/// so every part ends up separated by rootBoundary delimiters. Each part header gets an
		/// X-MailMgr-NestLevel field with its depth; a nested multipart's own header and preamble
		/// are dropped and its parts are read by a recursive call one level deeper. Returns after
		/// the closing delimiter of currentBoundary or at end of stream.
		/// </summary>
		private static void		createCacheMessage_ReadPartMessage(StreamReader sr, StringBuilder messageBuffer, string rootBoundary, string currentBoundary, Encoding enc, int nestLevel, ref bool displayTextFound)
		{
			string str = "";
			StringBuilder headerBuffer = new StringBuilder(1024);

			// Preamble up to the first delimiter: at the root level it is copied with the
			// delimiter; at a nested level both are dropped because the parent has already written
			// a root delimiter before this part.
			while(0 <= sr.Peek())
			{
				str = sr.ReadLine();

				if(str == "--" + currentBoundary)
				{
					if(rootBoundary == currentBoundary)
					{
						headerBuffer.Append(str + "\r\n");
						messageBuffer.Append(headerBuffer.ToString());
					}
					headerBuffer.Length = 0;
					break;
				}
				else
				{
					headerBuffer.Append(str + "\r\n");
				}
			}
			while(0 <= sr.Peek())
			{
				while(0 <= sr.Peek())
				{
					str = sr.ReadLine();
					// The nest level field goes just before the empty line ending the part header,
					// so it is read as a header field.
					if(str == "")
					{
						headerBuffer.Append("X-MailMgr-NestLevel: " + nestLevel.ToString() + "\r\n");
						headerBuffer.Append(str + "\r\n");
						break;
					}
					else
					{
						headerBuffer.Append(str + "\r\n");
					}
				}
				AwHeaderRead	header = new AwHeaderRead(headerBuffer.ToString(), enc);
				string				contentType = header.Content_Type;
				string				charset = header.Charset;
				string				fileName = header.Filename;

				// Nested multipart: its header is discarded and its parts read recursively;
				// afterwards lines are skipped up to the next exact '--' + currentBoundary
				// delimiter, which is copied.
				if(contentType.Trim().ToLower().StartsWith("multipart") == true)
				{
					headerBuffer.Length = 0;

					createCacheMessage_ReadPartMessage(sr, messageBuffer, rootBoundary, header.Boundary, enc, nestLevel + 1, ref displayTextFound);

					while(0 <= sr.Peek())
					{
						str = sr.ReadLine();
						if(str == "--" + currentBoundary)
						{
							messageBuffer.Append(str + "\r\n");
							break;
						}
					}
				}
				else
				{
					messageBuffer.Append(headerBuffer.ToString());
					headerBuffer.Length = 0;

					bool	isContentTypeHtml = (contentType.Trim().ToLower().StartsWith("text/html") == true);

					// Naming order: filename parameter, name parameter, 'html' for unnamed HTML,
					// then 'other' for any unnamed part once display text has been seen; a part
					// still unnamed is the display text.
					if(fileName == "")
					{
						fileName = header.Name;
					}

					if((fileName == "") && (isContentTypeHtml == true))
					{
						fileName = "html";
					}

					if((fileName == "") && (displayTextFound == true))
					{
						fileName = "other";
					}

					// Body up to the next line starting with the delimiter; at a nested level that
					// line is rewritten to rootBoundary, so '--inner' becomes '--root' and
					// '--inner--' becomes '--root--', which the exit test below then matches.
					while(0 <= sr.Peek())
					{
						str = sr.ReadLine();

						if(str.StartsWith("--" + currentBoundary) == true)
						{
							if(rootBoundary != currentBoundary)
							{
								str = str.Replace(currentBoundary, rootBoundary);
							}
							break;
						}

						headerBuffer.Append(str + "\r\n");
					}

					if(fileName == "")
					{
						messageBuffer.Append(headerBuffer.ToString());
						headerBuffer.Length = 0;
						displayTextFound = true;
					}
					else
					{
						string		partCacheId = createCacheMessage_CreateAttachment(headerBuffer.ToString(), enc, charset);
						// messageBuffer ends with this part's header, whose last CRLF is the empty
						// separator line, so the id field lands before it; the CRLF appended next
						// leaves the attachment an empty body in the cache copy.
						messageBuffer.Insert(messageBuffer.Length - 2, "X-MailMgr-PartCacheId: " + partCacheId + "\r\n");
						messageBuffer.Append("\r\n");
						if(isContentTypeHtml == true){ messageBuffer.Append(headerBuffer.ToString() + "\r\n"); }
						headerBuffer.Length = 0;
					}

					// 閉じ境界部分は、無条件で退出する必要あり。
					if(str == "--" + rootBoundary + "--")
					{
						// At the root level the closing delimiter is copied; at a nested level it
						// is dropped, since the parent goes on to read and copy its own delimiter.
						if(rootBoundary == currentBoundary)
						{
							messageBuffer.Append(str + "\r\n");
						}
						break;
					}

					// Any other delimiter line is copied to separate this part from the next.
					messageBuffer.Append(str + "\r\n");
				}
			}
		}

		/// <summary>
		/// Writes a part body to the cache folder under a file named by its AwHash string, retrying
		/// with Encoding.Default when the first hash is empty, and returns that name as the part
		/// cache id. Identical bodies get the same id and share one file. The file is written in
		/// the part's own charset, or in enc when that charset is empty or GetEncoding or the write
		/// with it throws.
		/// </summary>
		private static string		createCacheMessage_CreateAttachment(string bodyText, Encoding enc, string charSet)
		{
			string		partCacheId = AwHash.GetHashString(bodyText, enc);

			if(partCacheId == "")
			{
				partCacheId = AwHash.GetHashString(bodyText, Encoding.Default);
			}

			string		partCachePath = GetSrcMessagePartCachePath(partCacheId);
			if(charSet != "")
			{
				try
				{
					Encoding	newEnc = Encoding.GetEncoding(charSet);
					AwFileProcessing.WriteText(partCachePath, newEnc, bodyText);
				}
				catch
				{
					AwFileProcessing.WriteText(partCachePath, enc, bodyText);
				}
			}
			else
			{
				AwFileProcessing.WriteText(partCachePath, enc, bodyText);
			}
			return partCacheId;
		}

		/// <summary>
		/// Decodes the part and starts it with the shell; see OpenOrSaveAttachment.
		/// </summary>
		public static void OpenAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag)
		{
			OpenOrSaveAttachment(id, eml, lviTag, true);
		}

		public static void SaveAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag)
		{
			OpenOrSaveAttachment(id, eml, lviTag, false);
		}

		/// <summary>
		/// Shows a wait cursor, then decodes the part named by lviTag.CacheId and writes its bytes
		/// to the workspace folder under a sanitized copy of lviTag.FileName. The cache copy is
		/// rebuilt first when GetSrcMessageCacheExists reports a missing file. In open mode the
		/// file is started through the shell; otherwise a save dialog is shown and the file moved
		/// to the chosen path, or left in the workspace when the dialog returns an empty string.
		/// </summary>
		private static void		OpenOrSaveAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag, bool isOpenMode)
		{
			Cursor.Current = Cursors.WaitCursor;

			if(GetSrcMessageExists(id, eml) == false)
			{
				string str = "The source message is not found.    ";
				MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			Encoding	enc = GetSrcMessageEncoding(id, eml);
			if(enc == null){ enc = CharsetEnc; }

			byte[]		srcBuffer = null;
			if(GetSrcMessageCacheExists(id, eml) == false)
			{
				CreateCacheMessage(id, eml, enc);
			}
			try
			{
				string		cachePath = GetSrcMessagePartCachePath(lviTag.CacheId);

				// base64 and quoted-printable bodies are read as ASCII and decoded to bytes; any
				// other transfer encoding is taken as plain text and turned back into bytes with
				// the message encoding. A bad base64 string, a rejected cache id or a read error
				// all go to the catch below.
				switch(lviTag.Encoding.ToLower())
				{
					case "base64":		srcBuffer = Convert.FromBase64String(AwFileProcessing.ReadText(cachePath, Encoding.ASCII));
										break;

					case "quoted-printable":
										AwQuotedPrintable		qp = new AwQuotedPrintable();
										srcBuffer = qp.DecodeToBytes(AwFileProcessing.ReadText(cachePath, Encoding.ASCII));
										break;
					
					default:			srcBuffer = enc.GetBytes(AwFileProcessing.ReadText(cachePath, enc));
										break;
				}
			}
			catch
			{
				string		str = "Cannot decode a message.    ";
				MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
				Cursor.Current = Cursors.Default;
				return;
			}

			// ファイル名が長いか、またはファイル名に".exe"などの文字列が含まれるとiexplore.exeへの引数として認識されない現象の
			// 暫定的な回避策として不正なファイル名・フォルダ名文字列を除去する。

			string		fileName = AwFileProcessing.ConvertToAllowedFileName(lviTag.FileName);
			string		exactFilePath = AppWorkSpacePath + "\\" + fileName;

			bool	isCrated = AwFileProcessing.WriteBytes(exactFilePath, srcBuffer);

			// When the sanitized name can't be written, a new Guid name with the same extension is
			// tried, or with '.txt' when the extension can't be taken.
			if(isCrated == false)
			{
				string str = "";
				try{ str = Path.GetExtension(exactFilePath); }
				catch{ str = ".txt"; }
				exactFilePath = AppWorkSpacePath + "\\" + Guid.NewGuid().ToString() + str;
				AwFileProcessing.WriteBytes(exactFilePath, srcBuffer);
			}

			if(isOpenMode == true)
			{
				try
				{
					System.Diagnostics.Process.Start(exactFilePath);
				}
				catch
				{
					string str = "Cannot open a file.    ";
					MessageBox.Show(str, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			else
			{
				string	targetFilePath = AwFileDialog.GetSaveFileName("Save", "", exactFilePath, "");
				if(targetFilePath != "") { AwFileProcessing.Move(exactFilePath, targetFilePath); }
			}
			Cursor.Current = Cursors.Default;
		}

		/// <summary>
		/// Removes one attachment from the source message, matched by filename (filename parameter,
		/// else name in Content-Type) and by a body hash equal to cacheId, the id the cache builder
		/// gave it. The source is read with enc and rebuilt in memory; the file is rewritten only
		/// when the target was found, and its last write time is put back. Only top-level parts are
		/// examined; parts with the matching name are hash-checked until one matches.
		/// </summary>
		public static void DeleteSrcMessageAttachment(Guid id, bool eml, Encoding enc, string filename, string cacheId)
		{
			StringBuilder headerBuffer = new StringBuilder(1024);
			StringBuilder bodyBuffer = new StringBuilder(1024);
			StringBuilder bodyBufferTmp = new StringBuilder(1024);
			StringBuilder dataBufferTmp = new StringBuilder(1024);
			StringBuilder sourceBufferNew = new StringBuilder(1024);

			string originalPartHeader = "";
			string originalPartData = "";

			string srcMessagePath = GetSrcMessagePath(id, eml);

			bool targetAttachmentFound = false;
			int nodeCount = 0;

			if(GetSrcMessageExists(id, eml) == false){ return; }

			StreamReader	sr = new StreamReader(srcMessagePath, enc);
			while(0 <= sr.Peek())
			{
				string str = sr.ReadLine();
				if(str == ""){ break; }
				headerBuffer.Append(str + "\r\n");
			}

			AwHeaderRead	rootHeader = new AwHeaderRead(headerBuffer.ToString(), enc);
			string rootBoundary = rootHeader.Boundary;

			string rootFileName1 = rootHeader.Filename;
			if(rootFileName1 == "")
			{
				string rootFileName2 = AwMessageProcessing.GetParameterValue(rootHeader.Content_Type, "name");
				if(rootFileName2 != ""){ rootFileName1 = rootFileName2; }
			}
			rootHeader = null;

			// Single-part message: the whole body is the attachment. On a name and hash match
			// Content-Type becomes text/plain, transfer-encoding and disposition fields and empty
			// lines are dropped, and the body is emptied.
			if(rootBoundary == "")
			{
				if(rootFileName1 == filename)
				{
					while(0 <= sr.Peek())
					{
						string str = sr.ReadLine();
						if(0 <= sr.Peek())
						{
							bodyBuffer.Append(str + "\r\n");
						}
						else
						{
							bodyBuffer.Append(str);
						}
					}

					string		newBody = bodyBuffer.ToString();
					string		newHash = AwHash.GetHashString(newBody, enc);
					if(newHash == ""){ newHash = AwHash.GetHashString(newBody, Encoding.Default); }
					if(newHash == cacheId)
					{
						string[]		headerLines = AwMessageProcessing.ConvertToFieldArray(headerBuffer.ToString());
						headerBuffer.Length = 0;
						bodyBuffer.Length = 0;

						for(int i = 0; i < headerLines.Length; i++)
						{
							if(headerLines[i].StartsWith("Content-Type") == true)
							{
								headerBuffer.Append("Content-Type: text/plain;\r\n");
							}
							else if((headerLines[i].StartsWith("Content-Transfer-Encoding") == true) || (headerLines[i].StartsWith("Content-Disposition") == true) || (headerLines[i] == ""))
							{
							}
							else
							{
								headerBuffer.Append(headerLines[i] + "\r\n");
							}
						}
						targetAttachmentFound = true;
					}
				}
			}
			else
			{
				string closeBoundaryLine = "";

				// The preamble before the first delimiter is kept as it is.
				while(0 <= sr.Peek())
				{
					string str = sr.ReadLine();
					if(str == "--" + rootBoundary){ break; }
					bodyBuffer.Append(str + "\r\n");
				}

				// One pass per part: header up to the empty line, then body up to the next line
				// starting with the delimiter, kept in closeBoundaryLine to tell a separator from
				// the closing '--' + boundary + '--'.
				while(0 <= sr.Peek())
				{
					bodyBufferTmp.Length = 0;
					dataBufferTmp.Length = 0;
					while(0 <= sr.Peek())
					{
						string str = sr.ReadLine();
						if(str == ""){ break; }
						bodyBufferTmp.Append(str + "\r\n");
					}

					AwHeaderRead tmpHeader = new AwHeaderRead(bodyBufferTmp.ToString(), enc);
					string tmpFileName1 = tmpHeader.Filename;
					if(tmpFileName1 == "")
					{
						string tmpFileName2 = AwMessageProcessing.GetParameterValue(tmpHeader.Content_Type, "name");
						if(tmpFileName2 != ""){ tmpFileName1 = tmpFileName2; }
					}
					tmpHeader = null;

					if((tmpFileName1 == filename) && (targetAttachmentFound == false))
					{
						while(0 <= sr.Peek())
						{
							string str = sr.ReadLine();
							if(str.StartsWith("--" + rootBoundary) == true)
							{
								closeBoundaryLine = str;
								break;
							}
							else
							{
								dataBufferTmp.Append(str + "\r\n");
							}
						}

						// tmpData strops trailing line ends for rebuilding, e.g. 'abc\r\n' becomes
						// 'abc'; the hash is taken on the untrimmed body with its CRLFs, the same
						// text the cache builder hashed for this part.
						string		tmpData = dataBufferTmp.ToString().TrimEnd('\n').TrimEnd('\r');
						string		newHash = AwHash.GetHashString(dataBufferTmp.ToString(), enc);
						if(newHash == ""){ newHash = AwHash.GetHashString(dataBufferTmp.ToString(), Encoding.Default); }
						if(newHash == cacheId)
						{
							targetAttachmentFound = true;
						}
						else
						{
							// A part that fails the hash check is written back as delimiter,
							// header, empty line and trimmed body, and counted as kept.
							bodyBuffer.Append("--" + rootBoundary + "\r\n");
							bodyBuffer.Append(bodyBufferTmp.ToString());
							bodyBuffer.Append("\r\n");
							bodyBuffer.Append(tmpData + "\r\n");
							originalPartHeader = bodyBufferTmp.ToString();
							originalPartData = tmpData;
							nodeCount++;
						}

						// Reading stops at the closing delimiter once at least one part has been
						// kept.
						if((0 < nodeCount) && (closeBoundaryLine == "--" + rootBoundary + "--"))
						{
							bodyBuffer.Append(closeBoundaryLine + "\r\n");
							break;
						}
					}
					else
					{
						while(0 <= sr.Peek())
						{
							string str = sr.ReadLine();
							if(str.StartsWith("--" + rootBoundary) == true)
							{
								closeBoundaryLine = str;
								break;
							}
							dataBufferTmp.Append(str + "\r\n");
						}

						string tmpData = dataBufferTmp.ToString().TrimEnd('\n').TrimEnd('\r');
						bodyBuffer.Append("--" + rootBoundary + "\r\n");
						bodyBuffer.Append(bodyBufferTmp.ToString());
						bodyBuffer.Append("\r\n");
						bodyBuffer.Append(tmpData + "\r\n");
						originalPartHeader = bodyBufferTmp.ToString();
						originalPartData = tmpData;
						nodeCount++;

						if(closeBoundaryLine == "--" + rootBoundary + "--")
						{
							bodyBuffer.Append(closeBoundaryLine + "\r\n");
							break;
						}
					}
				}

				// With at most one part kept the message becomes single-part: the root
				// Content-Type line is replaced by the last kept part's whole header, root
				// transfer-encoding and disposition fields and empty lines are dropped, and the
				// body becomes that part's data without delimiters.
				if(nodeCount <= 1)
				{
					string[] headerLines = AwMessageProcessing.ConvertToFieldArray(headerBuffer.ToString());
					headerBuffer.Length = 0;
					bodyBuffer.Length = 0;

					for(int i = 0; i < headerLines.Length; i++)
					{
						if(headerLines[i].StartsWith("Content-Type") == true)
						{
							headerBuffer.Append(originalPartHeader);
						}
						else if((headerLines[i].StartsWith("Content-Transfer-Encoding") == true) || (headerLines[i].StartsWith("Content-Disposition") == true) || (headerLines[i] == ""))
						{
						}
						else
						{
							headerBuffer.Append(headerLines[i] + "\r\n");
						}
					}

					bodyBuffer.Append(originalPartData);
				}
			}

			sourceBufferNew.Append(headerBuffer.ToString());
			sourceBufferNew.Append("\r\n");
			sourceBufferNew.Append(bodyBuffer.ToString());

			sr.Close();
			sr = null;

			GC.Collect();
			GC.WaitForPendingFinalizers();

			if(targetAttachmentFound == true)
			{
				// The last write time is read before rewriting and restored after, so this edit
				// doesn't change the file time SetupMdbDataFromSrcMessage stores as md1_date3.
				DateTime	lastEditedDate = File.GetLastWriteTime(srcMessagePath);

				StreamWriter	sw = new StreamWriter(srcMessagePath, false, enc);
				sw.Write(sourceBufferNew.ToString());

				sw.Close();
				sw = null;

				GC.Collect();
				GC.WaitForPendingFinalizers();

				File.SetLastWriteTime(srcMessagePath, lastEditedDate);
			}
		}

		/// <summary>
		/// Rewrites the source with the first line starting with targetField replaced by
		/// 'targetField: newValue', dropping the old field's continuation lines (those starting
		/// with a space or tab). The test is a case-sensitive prefix match on the line, so a field
		/// whose name begins with targetField matches too. When the empty line ending the header
		/// comes first, the rest is copied and the file is rewritten with the same fields; its last
		/// write time becomes the time of this write.
		/// </summary>
		public static void ReplaceSrcMessageHeaderFieldValue(Guid id, bool eml, Encoding enc, string targetField, string newValue)
		{
			StringBuilder		newSource = new System.Text.StringBuilder(1024);

			string		srcMessagePath = GetSrcMessagePath(id, eml);
			if(GetSrcMessageExists(id, eml) == false){ return; }

			StreamReader	sr = new StreamReader(srcMessagePath, enc);
			while(0 <= sr.Peek())
			{
				string		str = sr.ReadLine();

				if(str.StartsWith(targetField) == true)
				{
					newSource.Append(targetField + ": " + newValue + "\r\n");
					// The first non-continuation line and everything after it are copied via
					// ReadToEnd, which empties the reader so this loop and the outer one both end.
					while(0 <= sr.Peek())
					{
						str = sr.ReadLine();
						if((str.StartsWith(" ") == false) && (str.StartsWith("\t") == false))
						{
							newSource.Append(str + "\r\n");
							newSource.Append(sr.ReadToEnd());
						}
					}
				}
				else if(str == "")
				{
					newSource.Append("\r\n");
					newSource.Append(sr.ReadToEnd());
				}
				else
				{
					newSource.Append(str + "\r\n");
				}
			}
			sr.Close();
			sr = null;

			GC.Collect();
			GC.WaitForPendingFinalizers();

			StreamWriter	sw = new StreamWriter(srcMessagePath, false, enc);
			sw.Write(newSource.ToString());

			sw.Close();
			sw = null;

			GC.Collect();
			GC.WaitForPendingFinalizers();
		}

		/// <summary>
		/// Adds or updates the message's Md2 row (display text plus parallel tab-separated lists of
		/// part type, file name, transfer encoding and cache id) and its Md1 row (address, subject,
		/// id, date, size and flag fields), saving each through its DbExData Update. It parses the
		/// cache copy, so CreateCacheMessage must have run for this id; the source file supplies
		/// only size and last write time.
		/// </summary>
		public static void		SetupMdbDataFromSrcMessage(Guid id, bool eml, Encoding enc, Guid nodeId)
		{
			StringBuilder		typeBuffer = new StringBuilder();
			StringBuilder		fileNameBuffer = new StringBuilder();
			StringBuilder		encodingBuffer = new StringBuilder();
			StringBuilder		cacheIdBuffer = new StringBuilder();

			string		type = "";
			string		fileNames = "";
			string		encoding = "";
			string		cacheId = "";

			string		fileName = "";

			string		from		= "";
			string		sender		= "";
			string		replyTo		= "";
			string		to			= "";
			string		cc			= "";
			string		bcc			= "";

			string		subject		= "";
			string		date1		= "";
			string		date2		= "";
			string		date3		= "";

			string		contentTypeValue			= "";
			string		contentTransferEncodingValue	= "";
			string		partCacheIdValue				= "";

			int			attachmentCount	= 0;

			string		srcMessagePath = GetSrcMessagePath(id, eml);
			string		cacheMessagePath = GetSrcMessageCachePath(id, eml);

			string		srcMessage = AwFileProcessing.ReadText(cacheMessagePath, enc);
			AwMessageRead	externalMessage = new AwMessageRead(srcMessage, enc);

			// Single-part: listed only when it has a name (unnamed HTML gets '1-HTML.htm') and a
			// part cache id.
			if(externalMessage.Body.PartMessages == null)
			{
				contentTypeValue			= externalMessage.Header.GetFieldValue("Content-Type");
				contentTypeValue			= contentTypeValue.Split(new char[]{ ';' })[0].Trim().ToLower();
				fileName					= externalMessage.Header.Filename;
				if(fileName == ""){ fileName = externalMessage.Header.Name; }
				if((fileName == "") && (contentTypeValue == "text/html"))
				{
					fileName = AppCommon.GetFileNameFromContentType(contentTypeValue, 1);
				}
				contentTransferEncodingValue	= externalMessage.Header.GetFieldValue("Content-Transfer-Encoding");
				partCacheIdValue			= externalMessage.Header.GetFieldValue("X-MailMgr-PartCacheId");

				if((fileName != "") && (partCacheIdValue != ""))
				{
					typeBuffer.Append(contentTypeValue + "\t");
					fileNameBuffer.Append(fileName + "\t");
					encodingBuffer.Append(contentTransferEncodingValue + "\t");
					cacheIdBuffer.Append(partCacheIdValue + "\t");
				}

				if(externalMessage.Header.Filename != "" || externalMessage.Header.Name != "")
				{
					attachmentCount++;
				}
			}
			else
			{
				bool	isDisplayTextFound = false;
				int		displayTextCount = 0;

				// Unnamed parts are named in the cache builder's order with one shared counter.
				// For parts [unnamed text/plain, unnamed text/html, unnamed text/plain]: the first
				// has no cache id, so it isn't listed and sets isDisplayTextFound; the second
				// becomes '1-HTML.htm'; the third '2-text-plain.txt'.
				for(int i = 0; i < externalMessage.Body.PartMessages.Length; i++)
				{
					contentTypeValue			= externalMessage.Body.PartMessages[i].Header.GetFieldValue("Content-Type");
					contentTypeValue			= contentTypeValue.Split(new char[]{ ';' })[0].Trim().ToLower();
					fileName					= externalMessage.Body.PartMessages[i].Header.Filename;
					if(fileName == ""){ fileName = externalMessage.Body.PartMessages[i].Header.Name; }
					if((fileName == "") && (contentTypeValue == "text/html"))
					{
						displayTextCount++;
						fileName = AppCommon.GetFileNameFromContentType(contentTypeValue, displayTextCount);
					}
					if((fileName == ""))
					{
						if(isDisplayTextFound == true)
						{
							displayTextCount++;
							fileName = AppCommon.GetFileNameFromContentType(contentTypeValue, displayTextCount);
						}
					}
					contentTransferEncodingValue	= externalMessage.Body.PartMessages[i].Header.GetFieldValue("Content-Transfer-Encoding");
					partCacheIdValue			= externalMessage.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId");

					if((fileName != "") && (partCacheIdValue != ""))
					{
						typeBuffer.Append(contentTypeValue + "\t");
						fileNameBuffer.Append(fileName + "\t");
						encodingBuffer.Append(contentTransferEncodingValue + "\t");
						cacheIdBuffer.Append(partCacheIdValue + "\t");
					}
					else
					{
						isDisplayTextFound = true;
					}

					// Only parts with a real filename or name parameter are counted, so generated
					// names don't set md1_attachment.
					if(externalMessage.Body.PartMessages[i].Header.Filename != "" || externalMessage.Body.PartMessages[i].Header.Name != "")
					{
						attachmentCount++;
					}
				}
			}


			// Each list drops its trailing tab, e.g. 'a.pdf\tb.png\t' becomes 'a.pdf\tb.png'; the
			// four stay aligned because entries are appended together.
			if(0 < typeBuffer.Length)
			{
				type = typeBuffer.ToString(0, typeBuffer.Length - 1);
			}

			if(0 < fileNameBuffer.Length)
			{
				fileNames = fileNameBuffer.ToString(0, fileNameBuffer.Length - 1);
			}

			if(0 < encodingBuffer.Length)
			{
				encoding = encodingBuffer.ToString(0, encodingBuffer.Length - 1);
			}

			if(0 < cacheIdBuffer.Length)
			{
				cacheId = cacheIdBuffer.ToString(0, cacheIdBuffer.Length - 1);
			}

			DataRow		row2 = DvMd2.Table.Rows.Find(id);
			if(row2 == null)
			{
				row2 = DvMd2.Table.NewRow();

				row2.BeginEdit();
				row2["md2_id"]			= id;
				row2["md2_text"]		= externalMessage.Body.DisplayText;
				row2["md2_type"]		= type;
				row2["md2_filename"]	= fileNames;
				row2["md2_encoding"]	= encoding;
				row2["md2_cacheid"]		= cacheId;
				row2.EndEdit();

				DvMd2.Table.Rows.Add(row2);
			}
			else
			{
				row2.BeginEdit();
				row2["md2_text"]		= externalMessage.Body.DisplayText;
				row2["md2_type"]		= type;
				row2["md2_filename"]	= fileNames;
				row2["md2_encoding"]	= encoding;
				row2["md2_cacheid"]		= cacheId;
				row2.EndEdit();
			}

			DbExDataMd2.Update();

			from		= externalMessage.Header.From;
			sender		= externalMessage.Header.Sender;
			replyTo		= externalMessage.Header.Reply_To;
			to			= externalMessage.Header.To;
			cc			= externalMessage.Header.Cc;
			bcc			= externalMessage.Header.Bcc;

			subject		= externalMessage.Header.Subject;

			// Dates are stored as local-time strings; a Date header that fails to parse gives the
			// current time.
			if(externalMessage.Header.Date != "")
			{
				try { date1 = GetLocalDateTime(externalMessage.Header.Date).ToString(); }
				catch { date1 = DateTime.Now.ToString(); }
			}
			else
			{
				date1 = DateTime.Now.ToString();
			}

			bool	isDate3Exists = false;

			// With a Received header, date2 is the last received time (MaxDate if unparsable) and
			// date3 the source file's last write time; without one both are MaxDate.
			if(externalMessage.Header.LastReceivedDate != "")
			{
				try { date2 = GetLocalDateTime(externalMessage.Header.LastReceivedDate).ToString(); }
				catch { date2 = MaxDate.ToString(); }

				date3 = AwFileProcessing.GetLastWriteTime(srcMessagePath).ToString();
				isDate3Exists = true;
			}
			else
			{
				date2 = MaxDate.ToString();
				date3 = MaxDate.ToString();
			}

			bool	isAttachmentExists = false;
			if(0 < attachmentCount)
			{
				isAttachmentExists = true;
			}

			DataRow		row1 = DvMd1.Table.Rows.Find(id);
			if(row1 == null)
			{
				row1 = DvMd1.Table.NewRow();

				row1.BeginEdit();
				row1["md1_id"]			= id;
				row1["md1_from"]		= from;
				row1["md1_sender"]		= sender;
				row1["md1_replyto"]		= replyTo;
				row1["md1_to"]			= to;
				row1["md1_cc"]			= cc;
				row1["md1_bcc"]			= bcc;
				row1["md1_subject"]		= subject;
				row1["md1_messageid"]	= externalMessage.Header.Message_Id;
				row1["md1_inreplyto"]	= externalMessage.Header.In_Reply_To;
				row1["md1_references"]	= externalMessage.Header.References;
				row1["md1_date1"]		= date1;
				row1["md1_date2"]		= date2;
				row1["md1_date3"]		= date3;
				row1["md1_size"]		= AwFileProcessing.GetSize(srcMessagePath);
				row1["md1_attachment"]	= isAttachmentExists;

				// New rows only: a message with a Received header starts unopened, not editable
				// and not sendable; one without starts opened and editable, and sendable only in
				// the Send node, otherwise md1_permitsend keeps the column default. Updates leave
				// these three flags as they are.
				if(isDate3Exists == true)
				{
					row1["md1_opened"]		= false;
					row1["md1_permitedit"]	= false;
					row1["md1_permitsend"]	= false;
				}
				else
				{
					row1["md1_opened"]		= true;
					row1["md1_permitedit"]	= true;
					if(nodeId == AppSystemNodeId.Send){ row1["md1_permitsend"] = true; }
				}

				row1["md1_nodeid"]		= nodeId;
				row1.EndEdit();

				DvMd1.Table.Rows.Add(row1);
			}
			else
			{
				row1.BeginEdit();
				row1["md1_from"]		= from;
				row1["md1_sender"]		= sender;
				row1["md1_replyto"]		= replyTo;
				row1["md1_to"]			= to;
				row1["md1_cc"]			= cc;
				row1["md1_bcc"]			= bcc;
				row1["md1_subject"]		= subject;
				row1["md1_messageid"]	= externalMessage.Header.Message_Id;
				row1["md1_inreplyto"]	= externalMessage.Header.In_Reply_To;
				row1["md1_references"]	= externalMessage.Header.References;
				row1["md1_date1"]		= date1;
				row1["md1_date2"]		= date2;
				row1["md1_date3"]		= date3;
				row1["md1_size"]		= AwFileProcessing.GetSize(srcMessagePath);
				row1["md1_attachment"]	= isAttachmentExists;
				row1["md1_nodeid"]		= nodeId;
				row1.EndEdit();
			}

			DbExDataMd1.Update();
		}

		/// <summary>
		/// Converts Date header text to local time: the day, month name, year and time are parsed
		/// as found, the first '+' or '-' followed by two or four digits is the zone offset, and
		/// the time is shifted to UTC and then by the local offset. Only hours and a minutes value
		/// of exactly 30 count, so '+0545' is taken as 5 hours. A missing or bad date throws to the
		/// caller.
		/// </summary>
		public static DateTime GetLocalDateTime(string srcDateText)
		{
			try
			{
				string		regexFormat1 = @"(?i)\d{1,2}\s+(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+(\d{4}|\d{2})\s+\d{2}:\d{2}(:\d{2})?";
				Regex		regex1 = new Regex(regexFormat1);
				Match		match1 = regex1.Match(srcDateText);
				DateTime	mailDateTime = DateTime.Parse(match1.Value);

				string		regexFormat2 = @"(\+|-)(\d{4}|\d{2})";
				Regex		regex2 = new Regex(regexFormat2);
				Match		match2 = regex2.Match(srcDateText);
				string		offsetHour = match2.Value;

				double	offsetHourNum = 0;
				if(offsetHour != "")
				{
					// Example '+0900': sign '+', hours 9, minutes '00' add nothing, and the sign
					// flips to -9, so 10:00 in the header becomes 01:00 UTC; '-0330' gives +3.5.
					string	sig = offsetHour.Substring(0, 1);
					string	tmpStr = offsetHour.Substring(1, 2);
					offsetHourNum = double.Parse(int.Parse(tmpStr).ToString());
					if(offsetHour.Length == 5)
					{
						string	tmpStr2 = offsetHour.Substring(3, 2);
						if(tmpStr2 == "30")
						{
							offsetHourNum += 0.5;
						}
					}

					if(sig == "+")
					{
						offsetHourNum *= -1;
					}
				}

				DateTime	utcLocaltime = mailDateTime.AddHours(offsetHourNum);
				// The local offset is taken for the current moment, not for the mail's own date.
				TimeSpan	localTimeZoneOffset = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now);
				DateTime	srcLocalDateTime = utcLocaltime.Add(localTimeZoneOffset);

				return srcLocalDateTime;
			}
			catch
			{
				throw;
			}
		}

		/// <summary>
		/// Names an unnamed part by fileNum: a value containing 'text/html' gives e.g.
		/// '2-HTML.htm'; otherwise the first token before a space or ';' with '/' turned to '-', so
		/// 'text/plain' with 1 gives '1-text-plain.txt' and an empty type gives '1-file.txt'.
		/// </summary>
		public static string		GetFileNameFromContentType(string contentTypeValue, int fileNum)
		{
			string		fileName = "";

			if(0 <= contentTypeValue.IndexOf("text/html"))
			{
				fileName = fileNum.ToString() + "-HTML.htm";
			}
			else
			{
				string		tmpStr = contentTypeValue.Trim();
				tmpStr = tmpStr.Split(' ')[0];
				tmpStr = tmpStr.Split(';')[0];
				tmpStr = tmpStr.Replace("/", "-");

				if(tmpStr == "") { tmpStr = "file"; }
				fileName = fileNum.ToString() + "-" + tmpStr + ".txt";
			}

			return fileName;
		}

		/// <summary>
		/// LanguageIndex 0 forces ASCII and 7bit whatever Charset holds; otherwise an unknown
		/// Charset falls back to ASCII and indexes 0 to 3 map to 7bit, 8bit, Base64 and
		/// quoted-printable, any other index to 7bit.
		/// </summary>
		public static void		SetupCurrentEncoding()
		{
			if(LanguageIndex == 0)
			{
				CharsetEnc = System.Text.Encoding.ASCII;
				ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
				return;
			}

			try { CharsetEnc = Encoding.GetEncoding(Charset); }
			catch { CharsetEnc = System.Text.Encoding.ASCII; }

			switch(ContentTransferEncodingIndex)
			{
				case 0:		ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
							break;

				case 1:		ContentTransferEncodingType = AwContentTransferEncodingType.EightBit;
							break;

				case 2:		ContentTransferEncodingType = AwContentTransferEncodingType.Base64;
							break;

				case 3:		ContentTransferEncodingType = AwContentTransferEncodingType.Quoted_Printable;
							break;

				default:	ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
							break;
			}
		}

		/// <summary>
		/// Indexes 0 and 1 both give B and 2 gives Q; any other index leaves FieldEncodingType
		/// unchanged.
		/// </summary>
		public static void		SetupFieldEncoding()
		{
			switch(FieldEncodingIndex)
			{
				case 0:		FieldEncodingType = AwHeaderEncodingType.B;
							break;
						
				case 1:		FieldEncodingType = AwHeaderEncodingType.B;
							break;
				
				case 2:		FieldEncodingType = AwHeaderEncodingType.Q;
							break;
			}
		}

		/// <summary>
		/// Indexes 0 and 3 give RFC 2231, 1 gives B and 2 gives Q; other values leave
		/// ParameterEncodingType unchanged.
		/// </summary>
		public static void		SetupParameterEncoding()
		{
			switch(ParameterEncodingIndex)
			{
				case 0:		ParameterEncodingType = AwHeaderEncodingType.RFC2231;
							break;
						
				case 1:		ParameterEncodingType = AwHeaderEncodingType.B;
							break;
				
				case 2:		ParameterEncodingType = AwHeaderEncodingType.Q;
							break;
				
				case 3:		ParameterEncodingType = AwHeaderEncodingType.RFC2231;
							break;
			}
		}

		/// <summary>
		/// Indexes 0 and 1 give Base64 and 2 quoted-printable; other values leave
		/// AttachmentEncodingType unchanged.
		/// </summary>
		public static void		SetupAttachmentEncoding()
		{
			switch(AttachmentEncodingIndex)
			{
				case 0:
				case 1:		AttachmentEncodingType = AwContentTransferEncodingType.Base64;
							break;

				case 2:		AttachmentEncodingType = AwContentTransferEncodingType.Quoted_Printable;
							break;
			}
		}
	}
}
