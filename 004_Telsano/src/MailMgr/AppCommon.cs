/*
 * Holds application-wide settings and performs the file and database work on stored mail messages.
 * Each message is kept as a source file named by its Guid in SrcMessage. CreateCacheMessage copies
 * it into Cache, moves every attachment body into its own file named by a content hash, and marks
 * the part with an X-MailMgr-PartCacheId header. SetupMdbDataFromSrcMessage reads that cache copy
 * to fill the MD2 and MD1 tables, so the cache must be built first. OpenOrSaveAttachment rebuilds
 * a missing cache, then decodes one part file into WorkSpace. The Setup*Encoding methods turn the
 * stored index settings into encoding types.
 */
using System;
using System.Data;
using System.Data.OleDb;
using System.Windows.Forms;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.IO;
using System.Text;
using System.Text.RegularExpressions;
using Telsano.Data;
using Telsano.ExEncoding;
using Telsano.IO;
using Telsano.Mail;
using Telsano.Utility;
using DAO;

namespace MailMgr
{
	// *-Application Common Supporter-*
	public class AppCommon
	{
		public static string DataFileName = Application.StartupPath+"\\MailMgrData.mdb";
		public const string MAILER_NAME = "MailMgr";
		public static string AppSrcMessagePath = Application.StartupPath+"\\SrcMessage";
		public static string AppCachePath = Application.StartupPath+"\\Cache";
		public static string AppWorkSpacePath = Application.StartupPath+"\\WorkSpace";
		/// <summary>
		/// Lower date bound. MaxDate fills md1_date2 and md1_date3 in SetupMdbDataFromSrcMessage
		/// when a message has no received date.
		/// </summary>
		public static DateTime MinDate = new DateTime(100,1,1);
		public static DateTime MaxDate = DateTime.MaxValue;
		public static int CacheKeepDays = 1;
		public static FormMain MainForm = null;
		public static bool NeedControlsUpdate = false;
		/// <summary>
		/// These four must be assigned before SetupMdbDataFromSrcMessage runs. It calls Rows.Find
		/// on each view's table, which needs a primary key, and then calls Update on the matching
		/// data object.
		/// </summary>
		public static AwDbExData DbExDataMd1 = null;
		public static DataView DvMd1 = null;
		public static AwDbExData DbExDataMd2 = null;
		public static DataView DvMd2 = null;

		public static byte[] CryptogramKey = Encoding.ASCII.GetBytes("CHANGEME");

		public static string FromName = "";
		public static string FromAddress = "";
		public static string PopServer = "";
		public static string SmtpServer = "";
		public static string PopUserId = "";
		public static string PopPassword = "";
		public static bool LeaveMessage = false;
		/// <summary>
		/// When this is 0, SetupCurrentEncoding forces ASCII and 7bit whatever Charset and
		/// ContentTransferEncodingIndex say.
		/// </summary>
		public static int LanguageIndex = 0;
		public static string Charset = "us-ascii";
		public static int ContentTransferEncodingIndex = 0;

		/// <summary>
		/// Fallback encoding used when a source message declares no charset, or declares one that
		/// Encoding.GetEncoding cannot resolve.
		/// </summary>
		public static Encoding CharsetEnc = Encoding.GetEncoding("us-ascii");
		public static AwContentTransferEncodingType ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;

		/// <summary>
		/// Index settings that SetupFieldEncoding, SetupParameterEncoding and
		/// SetupAttachmentEncoding map to the three types below. An index outside their cases
		/// leaves the current type as it is.
		/// </summary>
		public static int FieldEncodingIndex = 0;
		public static int ParameterEncodingIndex = 0;
		public static int AttachmentEncodingIndex = 0;

		public static AwHeaderEncodingType FieldEncodingType = AwHeaderEncodingType.B;
		public static AwHeaderEncodingType ParameterEncodingType = AwHeaderEncodingType.RFC2231;
		public static AwContentTransferEncodingType AttachmentEncodingType = AwContentTransferEncodingType.Base64;

		#region Source message file operation

		/// <summary>
		/// Builds the source file path from the Guid in its default hyphenated form. eml true gives
		/// "&lt;guid&gt;.eml" and false gives "&lt;guid&gt;.tmp", both under SrcMessage.
		/// </summary>
		public static string GetSrcMessagePath(Guid id, bool eml)
		{
			string ret_str;
			if (eml){
				ret_str = AppCommon.AppSrcMessagePath+"\\"+id.ToString()+".eml";
			}else{
				ret_str = AppCommon.AppSrcMessagePath+"\\"+id.ToString()+".tmp";
			}
			return ret_str;
		}

		/// <summary>
		/// Same naming as GetSrcMessagePath but under Cache, so a source file and its cache copy
		/// are paired by the same id and extension.
		/// </summary>
		public static string GetSrcMessageCachePath(Guid id, bool eml)
		{
			string ret_str;
			if (eml){
				ret_str = AppCommon.AppCachePath+"\\"+id.ToString()+".eml";
			}else{
				ret_str = AppCommon.AppCachePath+"\\"+id.ToString()+".tmp";
			}
			return ret_str;
		}

		/// <summary>
		/// The part cache id is used as the file name as it is, with no extension added.
		/// </summary>
		public static string GetSrcMessagePartCachePath(string partCacheId)
		{
			return AppCommon.AppCachePath + "\\" + partCacheId;
		}

		public static bool GetSrcMessageExists(Guid id, bool eml)
		{
			string srcMessagePath = GetSrcMessagePath(id, eml);
			return File.Exists(srcMessagePath);
		}

		/// <summary>
		/// Returns true only when the cache copy exists and every top-level part carrying a
		/// PartCacheId header has its part file in Cache. The cache text is parsed with the source
		/// message's charset, or CharsetEnc when there is none.
		/// </summary>
		public static bool GetSrcMessageCacheExists(Guid id, bool eml)
		{
			bool ret_bool = true;
			string srcMessageCachePath = GetSrcMessageCachePath(id, eml);

			if (!System.IO.File.Exists(srcMessageCachePath)){
				return false;
			}

			Encoding enc = GetSrcMessageEncoding(id, eml);
			if (enc == null){
				enc = AppCommon.CharsetEnc;
			}
			string cacheText = AwFileProcessing.ReadText(srcMessageCachePath, enc);
			AwMessageRead messageRead = new AwMessageRead(cacheText, enc);

			if (messageRead.Body.PartMessages != null){
				for (int i=0;i<messageRead.Body.PartMessages.Length;i++){
					string partCacheId = messageRead.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId");
					// Parts with no PartCacheId are inline display text kept inside the cache
					// copy, so there is no part file to look for.
					if (partCacheId != ""){
						string partCachePath = GetSrcMessagePartCachePath(partCacheId);
						if (!System.IO.File.Exists(partCachePath)){
							return false;
						}
					}
				}
			}

			return ret_bool;
		}

		/// <summary>
		/// Finds the message's charset. It reads the root header up to the first blank line and
		/// uses its charset parameter. If the root has none but has a boundary, it walks the parts
		/// in order and takes the first part header that names one. It returns null when the file
		/// is missing, no charset is found, or the name is unknown to Encoding.GetEncoding.
		/// </summary>
		public static Encoding GetSrcMessageEncoding(Guid id, bool eml)
		{
			Encoding ret_enc = null;
			StringBuilder srcMessageHeader = new StringBuilder(1024);
			string srcMessagePath = GetSrcMessagePath(id, eml);

			if (!GetSrcMessageExists(id, eml)){
				return null;
			}
			// Read as ASCII because only header fields are inspected here, before the real charset
			// is known.
			StreamReader sr = new StreamReader(srcMessagePath, Encoding.ASCII);

			// A message header is read and surveyed
			string srcMessageLine;
			for (;0 <= sr.Peek();){
				srcMessageLine = sr.ReadLine();
				if (srcMessageLine == ""){
					break;
				}
				srcMessageHeader.Append(srcMessageLine+"\r\n");
			}

			AwHeaderRead headerRead = new AwHeaderRead(srcMessageHeader.ToString(), Encoding.ASCII);
			if (headerRead.Charset != ""){
				try{ret_enc = Encoding.GetEncoding(headerRead.Charset);}catch{ret_enc = null;}
			}else if (headerRead.Boundary != ""){
				// Each pass skips to the next line starting with "--" plus the boundary, which
				// also matches the closing "--boundary--". It then collects that part's header up
				// to the blank line.
				for (;0 <= sr.Peek();){
					for (;0 <= sr.Peek();){
						srcMessageLine = sr.ReadLine();
						if (srcMessageLine.StartsWith("--"+headerRead.Boundary)){
							break;
						}
					}
					srcMessageHeader.Length = 0;
					for (;0 <= sr.Peek();){
						srcMessageLine = sr.ReadLine();
						if (srcMessageLine == ""){
							break;
						}
						srcMessageHeader.Append(srcMessageLine+"\r\n");
					}
					AwHeaderRead partHeaderRead = new AwHeaderRead(srcMessageHeader.ToString(), Encoding.ASCII);
					if (partHeaderRead.Charset != ""){
						try{ret_enc = Encoding.GetEncoding(partHeaderRead.Charset);}catch{ret_enc = null;}
						// Stops at the first part that names a charset. Parts without one leave
						// ret_enc null and the scan continues until the stream ends.
						break;
					}
				}
			}else{
				ret_enc = null;
			}
			sr.Close();

			return ret_enc;
		}

		/// <summary>
		/// Builds the cache copy. The root header, including its ending blank line, goes into
		/// messageBuffer unchanged. Then either the single-part or the multipart branch adds the
		/// body, and the result is written to the cache path in enc. Nothing happens when the
		/// source file is missing.
		/// </summary>
		public static void CreateCacheMessage(Guid id, bool eml, Encoding enc)
		{
			string oneLine = "";
			StringBuilder messageBuffer = new StringBuilder(1024);
			string srcMessagePath = GetSrcMessagePath(id, eml);
			string cacheMessagePath = GetSrcMessageCachePath(id, eml);

			if (!GetSrcMessageExists(id, eml)){
				return;
			}
			StreamReader sr = new StreamReader(srcMessagePath, enc);

			// Message header is read and analized
			for (;0 <= sr.Peek();){
				oneLine = sr.ReadLine();
				// The blank line is kept as well, so the buffer ends in "\r\n\r\n". The Insert
				// below depends on that ending.
				messageBuffer.Append(oneLine+"\r\n");
				if (oneLine == ""){
					break;
				}
			}
			AwHeaderRead messageHeaderRead = new AwHeaderRead(messageBuffer.ToString(), enc);
			string rootContentType = messageHeaderRead.Content_Type;
			string rootBoundary = messageHeaderRead.Boundary;
			string rootCharset = messageHeaderRead.Charset;
			string rootFilename = messageHeaderRead.Filename;

			if (rootFilename == ""){
				rootFilename = messageHeaderRead.Name;
			}
			// Single format message
			if (rootBoundary == ""){
				// An HTML root with no file name gets the name "html". That makes it take the
				// attachment path, so HTML bodies are always stored as part files.
				bool ct_html = rootContentType.Trim().ToLower().StartsWith("text/html");
				if (rootFilename == ""){
					if (ct_html){
						rootFilename = "html";
					}
				}

				// Single format a text body
				if (rootFilename == ""){
					// Lines are joined with CRLF but no CRLF follows the last one.
					// DeleteSrcMessageAttachment rebuilds a single-part body the same way, so its
					// hash matches the cache id.
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						messageBuffer.Append(oneLine);
						if (0 <= sr.Peek()){
							messageBuffer.Append("\r\n");
						}
					}
				// Single format a attachment
				}else{
					StringBuilder bodyText = new StringBuilder(1024);
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						bodyText.Append(oneLine);
						if (0 <= sr.Peek()){
							bodyText.Append("\r\n");
						}
					}
					// Message RootPart create attachment
					string attachmentId = createCacheMessage_CreateAttachment(bodyText.ToString(), enc, rootCharset);
					// Inserting at Length-2 puts the field before the final blank line. For
					// example, with "Subject: x\r\n\r\n" the new field lands right after "Subject:
					// x\r\n".
					messageBuffer.Insert(messageBuffer.Length-2, "X-MailMgr-PartCacheId: "+attachmentId+"\r\n");
					// When HTML format, there are the body copy
					if (ct_html){
						messageBuffer.Append(bodyText.ToString()+"\r\n");
					}
				}
			// Multi format message
			}else{
				bool displayTextFound = false;
				// Multi format
				createCacheMessage_ReadPartMessage(sr, messageBuffer, rootBoundary, rootBoundary, enc, 0, ref displayTextFound);
			}
			// The cache is written only after the whole source has been read, and the reader is
			// closed afterwards.
			AwFileProcessing.WriteText(cacheMessagePath, enc, messageBuffer.ToString());

			sr.Close();
			sr = null;
		}

		/// <summary>
		/// Rewrites the source file in place without one attachment. The part to drop must have a
		/// file name equal to filename and a body whose hash equals cacheId. The hash uses the same
		/// AwHash call and Encoding.Default fallback as createCacheMessage_CreateAttachment. Only
		/// the first match is dropped, and the file is written only if a match was found.
		/// </summary>
		public static void DeleteSrcMessageAttachment(Guid id, bool eml, Encoding enc, string filename, string cacheId)
		{
			StringBuilder partMessageHeader = new StringBuilder(1024);
			StringBuilder subject1Buffer = new StringBuilder(1024);
			StringBuilder resultBuffer = new StringBuilder(1024);
			StringBuilder subject2Buffer = new StringBuilder(1024);
			StringBuilder messageBuffer = new StringBuilder(1024);
			string attDelContentType = "";
			string attDelSubject2 = "";

			string srcMessagePath = GetSrcMessagePath(id, eml);
			bool foundDelAtt = false;
			int rootBodyPartCount = 0;

			if (!GetSrcMessageExists(id, eml)){
				return;
			}
			StreamReader sr = new StreamReader(srcMessagePath, enc);

			string oneLine;
			for (;0 <= sr.Peek();){
				oneLine = sr.ReadLine();
				if (oneLine == ""){
					break;
				}
				partMessageHeader.Append(oneLine+"\r\n");
			}
			AwHeaderRead headerRead = new AwHeaderRead(partMessageHeader.ToString(), enc);
			string rootBoundary = headerRead.Boundary;
			string rootFilename = headerRead.Filename;

			// When there is no filename parameter, the name parameter of Content-Type is used
			// instead, the same fallback the cache builder uses.
			if (rootFilename == ""){
				string rootName = AwMessageProcessing.GetParameterValue(headerRead.Content_Type, "name");
				if (rootName != ""){
					rootFilename = rootName;
				}
			}
			headerRead = null;
			
			// Single format message
			if (rootBoundary == ""){
				if (rootFilename == filename){
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						if (0 <= sr.Peek()){
							messageBuffer.Append(oneLine+"\r\n");
						}else{
							messageBuffer.Append(oneLine);
						}
					}
					string checkHashString;
					checkHashString = messageBuffer.ToString();
					string hashString = AwHash.GetHashString(checkHashString, enc);
					if (hashString == ""){
						hashString = AwHash.GetHashString(checkHashString, Encoding.Default);
					}
					// The attachment was the whole body. Its Content-Type becomes text/plain, the
					// Content-Transfer-Encoding and Content-Disposition fields are dropped, and
					// empty entries are skipped. messageBuffer is cleared, so the message body
					// ends up empty.
					if (hashString == cacheId){
						string[] attachmentRootMessageHeaderFields = AwMessageProcessing.ConvertToFieldArray(partMessageHeader.ToString());
						partMessageHeader.Length = 0;
						messageBuffer.Length = 0;
						for (int i=0;i<attachmentRootMessageHeaderFields.Length;i++){
							if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Type")){
								partMessageHeader.Append("Content-Type: text/plain;\r\n");
							}else if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Transfer-Encoding")){
							}else if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Disposition")){
							}else if (attachmentRootMessageHeaderFields[i] != ""){
								partMessageHeader.Append(attachmentRootMessageHeaderFields[i]+"\r\n");
							}
						}
						foundDelAtt = true;
					}
				}

			// Multi format message
			}else{
				string rootBody = "";
				// Skip root partMessageHeader
				for (;0 <= sr.Peek();){
					oneLine = sr.ReadLine();
					if (oneLine == "--"+rootBoundary){
						break;
					}
					messageBuffer.Append(oneLine+"\r\n");
				}
				// Read all part
				for (;0 <= sr.Peek();){
					subject1Buffer.Length = 0;
					subject2Buffer.Length = 0;

					// Read header for this partMessage
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						if (oneLine == ""){
							break;
						}
						subject1Buffer.Append(oneLine+"\r\n");
					}
					headerRead = new AwHeaderRead(subject1Buffer.ToString(), enc);
					string partFilename = headerRead.Filename;
					if (partFilename == ""){
						string partName = AwMessageProcessing.GetParameterValue(headerRead.Content_Type, "name");
						if (partName != ""){
							partFilename = partName;
						}
					}
					headerRead = null;

					// Read body for this partMessage
					if (partFilename == filename && !foundDelAtt){
						for (;0 <= sr.Peek();){
							oneLine = sr.ReadLine();
							if (oneLine.StartsWith("--"+rootBoundary)){
								rootBody = oneLine;			// End boundary
								break;
							}else{
								subject2Buffer.Append(oneLine+"\r\n");
								continue;
							}
						}
						string checkHashString;
						// Trailing line-end characters are trimmed for output only, for example
						// "abc\r\n" becomes "abc". One CRLF is added back when the part is
						// re-emitted.
						checkHashString = subject2Buffer.ToString().TrimEnd('\n').TrimEnd('\r');
						string hashString = AwHash.GetHashString(subject2Buffer.ToString(), enc);
						if (hashString == ""){
							hashString = AwHash.GetHashString(subject2Buffer.ToString(), Encoding.Default);
						}
						if (hashString == cacheId){
							foundDelAtt = true;
						}else{
							// A part whose name matches but whose hash differs is kept. It is
							// re-emitted as boundary line, original header, blank line and trimmed
							// body.
							messageBuffer.Append("--"+rootBoundary+"\r\n");
							messageBuffer.Append(subject1Buffer.ToString());
							messageBuffer.Append("\r\n");
							messageBuffer.Append(checkHashString+"\r\n");
							// attDelContentType and attDelSubject2 always hold the header and body
							// of the last kept part. They are used if the multipart wrapper is
							// removed below.
							attDelContentType = subject1Buffer.ToString();
							attDelSubject2 = checkHashString;
							rootBodyPartCount++;
						}
					}else{
						for (;0 <= sr.Peek();){
							oneLine = sr.ReadLine();
							if (oneLine.StartsWith("--"+rootBoundary)){
								rootBody = oneLine;			// Next boundary
								break;
							}else{
								subject2Buffer.Append(oneLine+"\r\n");
								continue;
							}
						}

						string partBody = subject2Buffer.ToString().TrimEnd('\n').TrimEnd('\r');

						messageBuffer.Append("--"+rootBoundary+"\r\n");
						messageBuffer.Append(subject1Buffer.ToString());
						messageBuffer.Append("\r\n");
						messageBuffer.Append(partBody+"\r\n");
						attDelContentType = subject1Buffer.ToString();
						attDelSubject2 = partBody;
						rootBodyPartCount++;
					}
					// Once at least one part has been kept, the closing "--boundary--" line is
					// copied and reading stops. Otherwise the loop runs on while input remains.
					if (0 < rootBodyPartCount){
						// End boundary
						if (rootBody == "--"+rootBoundary+"--"){
							messageBuffer.Append(rootBody+"\r\n");
							break;
						}
					}
					if (0 <= sr.Peek()){
						continue;
					}
					break;
				}

				// With at most one part left, the multipart wrapper is dropped. The root
				// Content-Type field is replaced by the remaining part's whole header block, the
				// encoding and disposition fields are removed, and the part's body becomes the
				// message body.
				if (rootBodyPartCount <= 1){
					string[] attachmentRootMessageHeaderFields = AwMessageProcessing.ConvertToFieldArray(partMessageHeader.ToString());
					partMessageHeader.Length = 0;
					messageBuffer.Length = 0;
					for (int i=0;i<attachmentRootMessageHeaderFields.Length;i++){
						if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Type")){
							partMessageHeader.Append(attDelContentType);
						}else if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Transfer-Encoding")){
						}else if (attachmentRootMessageHeaderFields[i].StartsWith("Content-Disposition")){
						}else if (attachmentRootMessageHeaderFields[i] != ""){
							partMessageHeader.Append(attachmentRootMessageHeaderFields[i]+"\r\n");
						}
					}
					messageBuffer.Append(attDelSubject2);
				}
			}
			// The rewritten message is the header, a blank line, then the body.
			resultBuffer.Append(partMessageHeader.ToString());
			resultBuffer.Append("\r\n");
			resultBuffer.Append(messageBuffer.ToString());
			sr.Close();
			sr = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();

			// Content write to SrcMessage that updated
			if (foundDelAtt){
				// The original last-write time is put back after writing.
				// SetupMdbDataFromSrcMessage reads that time into md1_date3, so the value stays
				// the same.
				DateTime orgLastWriteTime = File.GetLastWriteTime(srcMessagePath);
				StreamWriter sw = new StreamWriter(srcMessagePath, false, enc);
				sw.Write(resultBuffer.ToString());
				sw.Close();
				sw = null;
				GC.Collect();
				GC.WaitForPendingFinalizers();
				File.SetLastWriteTime(srcMessagePath, orgLastWriteTime);
			}
		}

		/// <summary>
		/// Replaces the first header line starting with targetField with "targetField: newValue"
		/// and drops the folded continuation lines that follow it (lines starting with space or
		/// tab). Everything else is copied unchanged. The file is always rewritten, even when no
		/// line matched, and its write time is not restored.
		/// </summary>
		public static void ReplaceSrcMessageHeaderFieldValue(Guid id, bool eml, Encoding enc, string targetField, string newValue)
		{
			StringBuilder cbuf = new StringBuilder(1024);
			string srcMessagePath = GetSrcMessagePath(id, eml);

			if (!GetSrcMessageExists(id, eml)){
				return;
			}
			StreamReader sr = new StreamReader(srcMessagePath, enc);

			// replace target field
			string oneLine;
			for (;0 <= sr.Peek();){
				oneLine = sr.ReadLine();
				if (oneLine.StartsWith(targetField)){
					cbuf.Append(targetField +": "+ newValue +"\r\n");
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						if (!oneLine.StartsWith(" ") && !oneLine.StartsWith("\t")){
							cbuf.Append(oneLine + "\r\n");
							cbuf.Append(sr.ReadToEnd());
						}
					}
				}else if (oneLine == ""){
					cbuf.Append("\r\n");
					cbuf.Append(sr.ReadToEnd());
				}else{
					cbuf.Append(oneLine + "\r\n");
				}
			}

			sr.Close();
			sr = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();


			StreamWriter sw = new StreamWriter(srcMessagePath, false, enc);
			sw.Write(cbuf.ToString());
			sw.Close();
			sw = null;
			GC.Collect();
			GC.WaitForPendingFinalizers();
		}

		// MDB Table:MD2 and MD1 are set the data from source message
		public static void SetupMdbDataFromSrcMessage(Guid id, bool eml, Encoding enc, Guid nodeId)
		{
			StringBuilder attachedTypeBuffer = new StringBuilder();
			StringBuilder attachedFileNameBuffer = new StringBuilder();
			StringBuilder attachedEncodingBuffer = new StringBuilder();
			StringBuilder attachedCacheIdBuffer = new StringBuilder();

			string attachedType = "";
			string attachedFileName = "";
			string attachedEncoding = "";
			string attachedCacheId = "";

			// other field
			string partType = "";
			string filename = "";
			string encoding = "";
			string cacheId = "";

			int attmntFilesCount = 0;

			string srcMessagePath = GetSrcMessagePath(id, eml);
			string srcMessageCachePath = GetSrcMessageCachePath(id, eml);
			string srcMessageCache = AwFileProcessing.ReadText(srcMessageCachePath, enc);
			AwMessageRead messageRead = new AwMessageRead(srcMessageCache, enc);

			// Single format message
			if (messageRead.Body.PartMessages == null){
				string[] ct_Value = messageRead.Header.GetFieldValue("Content-Type").Split(';');
				partType = ct_Value[0].Trim().ToLower();
				filename = messageRead.Header.Filename;
				if (filename == ""){
					filename = messageRead.Header.Name;
				}
				// A single-part HTML message without a name is listed as "1-HTML.htm".
				if ((filename == "") && (partType == "text/html")){
					filename = GetFileNameFromContentType(partType, 1);
				}
				encoding = messageRead.Header.GetFieldValue("Content-Transfer-Encoding");
				cacheId = messageRead.Header.GetFieldValue("X-MailMgr-PartCacheId");

				if ((filename != "") && (cacheId != "")){
					attachedTypeBuffer.Append(partType + "\t");
					attachedFileNameBuffer.Append(filename + "\t");
					attachedEncodingBuffer.Append(encoding + "\t");
					attachedCacheIdBuffer.Append(cacheId + "\t");
				}

				if ((messageRead.Header.Filename != "") || (messageRead.Header.Name != "")){
					attmntFilesCount++;
				}

			// Multi format message
			}else{
				// isAttachedConfinement turns true at the first part lacking a file name or cache
				// id. After that, any nameless part gets a generated name. htmlCount numbers
				// generated names; for example, text, then HTML, then HTML gives "1-HTML.htm" and
				// "2-HTML.htm".
				bool isAttachedConfinement = false;
				int htmlCount = 0;
				for (int i=0;i<messageRead.Body.PartMessages.Length;i++){
					string[] ct_Value = messageRead.Body.PartMessages[i].Header.GetFieldValue("Content-Type").Split(';');
					partType = ct_Value[0].Trim().ToLower();
					filename = messageRead.Body.PartMessages[i].Header.Filename;
					if (filename == ""){
						filename = messageRead.Body.PartMessages[i].Header.Name;
					}
					// No file-name HTML
					if ((filename == "") && (partType == "text/html")){
						htmlCount++;
						filename = GetFileNameFromContentType(partType, htmlCount);
					}
					// No file-name
					if (filename == ""){
						if (isAttachedConfinement){
							htmlCount++;
							filename = GetFileNameFromContentType(partType, htmlCount);
						}
					}

					encoding = messageRead.Body.PartMessages[i].Header.GetFieldValue("Content-Transfer-Encoding");
					cacheId = messageRead.Body.PartMessages[i].Header.GetFieldValue("X-MailMgr-PartCacheId");

					if ((filename != "") && (cacheId != "")){
						attachedTypeBuffer.Append(partType + "\t");
						attachedFileNameBuffer.Append(filename + "\t");
						attachedEncodingBuffer.Append(encoding + "\t");
						attachedCacheIdBuffer.Append(cacheId + "\t");
					}else{
						isAttachedConfinement = true;
					}

					// Only a real filename or name parameter counts. Generated names such as
					// "1-HTML.htm" do not set md1_attachment.
					if ((messageRead.Body.PartMessages[i].Header.Filename != "") || (messageRead.Body.PartMessages[i].Header.Name != "")){
						attmntFilesCount++;
					}
				}
			}

			// field value is edited
			if (0 < attachedTypeBuffer.Length){
				// Removes the trailing tab, for example "a\tb\t" becomes "a\tb". An empty list
				// stays "".
				attachedType = attachedTypeBuffer.ToString(0, attachedTypeBuffer.Length-1);
			}
			if (0 < attachedFileNameBuffer.Length){
				attachedFileName = attachedFileNameBuffer.ToString(0, attachedFileNameBuffer.Length-1);
			}
			if (0 < attachedEncodingBuffer.Length){
				attachedEncoding = attachedEncodingBuffer.ToString(0, attachedEncodingBuffer.Length-1);
			}
			if (0 < attachedCacheIdBuffer.Length){
				attachedCacheId = attachedCacheIdBuffer.ToString(0, attachedCacheIdBuffer.Length-1);
			}
			// to MDB Table:MD2
			DataRow md2Row = DvMd2.Table.Rows.Find(id);
			if (md2Row == null){
				md2Row = DvMd2.Table.NewRow();
				md2Row.BeginEdit();
				md2Row["md2_id"]       = id;
				md2Row["md2_text"]     = messageRead.Body.DisplayText;
				md2Row["md2_type"]     = attachedType;
				md2Row["md2_filename"] = attachedFileName;
				md2Row["md2_encoding"] = attachedEncoding;
				md2Row["md2_cacheid"]  = attachedCacheId;
				md2Row.EndEdit();
				DvMd2.Table.Rows.Add(md2Row);
			}else{
				md2Row.BeginEdit();
				md2Row["md2_text"]     = messageRead.Body.DisplayText;
				md2Row["md2_type"]     = attachedType;
				md2Row["md2_filename"] = attachedFileName;
				md2Row["md2_encoding"] = attachedEncoding;
				md2Row["md2_cacheid"]  = attachedCacheId;
				md2Row.EndEdit();
			}
			DbExDataMd2.Update();

			// Header item acquisition
			string headerFrom      = messageRead.Header.From;
			string headerSender    = messageRead.Header.Sender;
			string headerReply     = messageRead.Header.Reply_To;
			string headerTo        = messageRead.Header.To;
			string headerCc        = messageRead.Header.Cc;
			string headerBcc       = messageRead.Header.Bcc;
			string headerSubject   = messageRead.Header.Subject;
			// Date header converted to local time. When the header is missing or cannot be parsed,
			// the current time is used.
			string headerDate1 = "";
			if (messageRead.Header.Date != ""){
				try{
					headerDate1 = GetLocalDateTime(messageRead.Header.Date).ToString();
				}catch{
					headerDate1 = DateTime.Now.ToString();
				}
			}else{
				headerDate1 = DateTime.Now.ToString();
			}
			string headerDate2 = "";
			string headerDate3 = "";
			bool useRDate = false;
			// A received date marks a received message. date2 is the received time in local time
			// and date3 is the source file's last write time. Without it both are MaxDate.
			if (messageRead.Header.LastReceivedDate != ""){
				try{
					headerDate2 = GetLocalDateTime(messageRead.Header.LastReceivedDate).ToString();
				}catch{
					headerDate2 = MaxDate.ToString();
				}
				headerDate3 = AwFileProcessing.GetLastWriteTime(srcMessagePath).ToString();
				useRDate = true;
			}else{
				headerDate2 = MaxDate.ToString();
				headerDate3 = MaxDate.ToString();
				useRDate = false;
			}
			bool hasAttached = false;
			if (0 < attmntFilesCount){
				hasAttached = true;
			}

			// to MDB Table:MD1
			DataRow md1Row = DvMd1.Table.Rows.Find(id);
			if (md1Row == null){
				md1Row = DvMd1.Table.NewRow();
				md1Row.BeginEdit();
				md1Row["md1_id"]        = id;
				md1Row["md1_from"]      = headerFrom;
				md1Row["md1_sender"]    = headerSender;
				md1Row["md1_replyto"]   = headerReply;
				md1Row["md1_to"]        = headerTo;
				md1Row["md1_cc"]        = headerCc;
				md1Row["md1_bcc"]       = headerBcc;
				md1Row["md1_subject"]   = headerSubject;
				md1Row["md1_messageid"] = messageRead.Header.Message_Id;
				md1Row["md1_inreplyto"] = messageRead.Header.In_Reply_To;
				md1Row["md1_references"]= messageRead.Header.References;
				md1Row["md1_date1"]     = headerDate1;
				md1Row["md1_date2"]     = headerDate2;
				md1Row["md1_date3"]     = headerDate3;
				md1Row["md1_size"]      = AwFileProcessing.GetSize(srcMessagePath);
				md1Row["md1_attachment"]= hasAttached;
				// Received messages start unopened and cannot be edited or sent. Other messages
				// start opened and editable, and are sendable only in the Send node; otherwise
				// md1_permitsend keeps the column default.
				if (useRDate){
					md1Row["md1_opened"]       = false;
					md1Row["md1_permitedit"]   = false;
					md1Row["md1_permitsend"]   = false;
				}else{
					md1Row["md1_opened"]       = true;
					md1Row["md1_permitedit"]   = true;
					if (nodeId == AppSystemNodeId.Send){
						md1Row["md1_permitsend"]   = true;
					}
				}
				md1Row["md1_nodeid"]    = nodeId;
				md1Row.EndEdit();
				DvMd1.Table.Rows.Add(md1Row);
			}else{
				md1Row.BeginEdit();
				md1Row["md1_from"]      = headerFrom;
				md1Row["md1_sender"]    = headerSender;
				md1Row["md1_replyto"]   = headerReply;
				md1Row["md1_to"]        = headerTo;
				md1Row["md1_cc"]        = headerCc;
				md1Row["md1_bcc"]       = headerBcc;
				md1Row["md1_subject"]   = headerSubject;
				md1Row["md1_messageid"] = messageRead.Header.Message_Id;
				md1Row["md1_inreplyto"] = messageRead.Header.In_Reply_To;
				md1Row["md1_references"]= messageRead.Header.References;
				md1Row["md1_date1"]     = headerDate1;
				md1Row["md1_date2"]     = headerDate2;
				md1Row["md1_date3"]     = headerDate3;
				md1Row["md1_size"]      = AwFileProcessing.GetSize(srcMessagePath);
				md1Row["md1_attachment"]= hasAttached;
				md1Row["md1_nodeid"]    = nodeId;
				md1Row.EndEdit();
			}
			DbExDataMd1.Update();
		}

		#endregion


		// Startup method
		public static void OpenAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag)
		{
			// Decodes the part into WorkSpace and starts it with its associated program.
			OpenOrSaveAttachment(id, eml, lviTag, true);
		}

		// Save method
		public static void SaveAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag)
		{
			// Decodes the part into WorkSpace and then moves it to a path picked in a save dialog.
			OpenOrSaveAttachment(id, eml, lviTag, false);
		}


		// Convert to local datetime
		public static DateTime GetLocalDateTime(string srcDateText)
		{
			// Takes the first "d Mon yy[yy] hh:mm[:ss]" match, ignoring the weekday and any zone
			// name. If nothing matches, DateTime.Parse receives "" and throws; callers catch this.
			try{
				string regexString = @"(?i)\d{1,2}\s+(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+(\d{4}|\d{2})\s+\d{2}:\d{2}(:\d{2})?";
				Regex regex = new Regex(regexString);    
				Match match = regex.Match(srcDateText);
				DateTime dateTime = DateTime.Parse(match.Value);

				// Takes the first "+" or "-" followed by four or two digits as the zone offset.
				// Without one the time is treated as UTC.
				regexString = @"(\+|-)(\d{4}|\d{2})";
				regex = new Regex(regexString);    
				match = regex.Match(srcDateText);
				string offsetHour = match.Value;
				double offsetHourDouble = 0;

				if (offsetHour != ""){
					string sign = offsetHour.Substring(0, 1);
					string iHour = offsetHour.Substring(1, 2);
					offsetHourDouble = double.Parse(int.Parse(iHour).ToString());

					// Only a minute part of "30" adds half an hour; any other minute value is
					// ignored.
					if (offsetHour.Length == 5){
						string fMinute = offsetHour.Substring(3, 2);
						if (fMinute == "30"){
							offsetHourDouble += 0.5;
						}
					}
					// Subtracting the offset gives UTC. For example, 10:00 with "+0900" gives
					// 01:00 UTC, and "-0500" adds five hours.
					if (sign == "+"){
						offsetHourDouble *= -1;
					}
				}

				DateTime univarsalDatetTime = dateTime.AddHours(offsetHourDouble);
				// The local offset comes from the current moment, not from the message's own date.
				// With a local offset of +1 hour, 01:00 UTC becomes 02:00.
				TimeSpan offsetSpan = TimeZone.CurrentTimeZone.GetUtcOffset((DateTime.Now));
				DateTime offsetDateTime = univarsalDatetTime.Add(offsetSpan);
				return offsetDateTime;

			}catch{
				throw;
			}
		}

		/// <summary>
		/// Builds a display name for an unnamed part. fileNum 2 with "text/html" gives
		/// "2-HTML.htm". "text/plain; charset=x" gives "2-text-plain.txt", and an empty type gives
		/// "2-file.txt".
		/// </summary>
		public static string GetFileNameFromContentType(string contentTypeValue, int fileNum)
		{
			string filename = "";
			if (contentTypeValue.IndexOf("text/html") >= 0){
				filename = fileNum.ToString()+"-"+"HTML"+".htm";
			}else{
				filename = contentTypeValue.Trim().Split(' ')[0].Split(';')[0].Replace("/", "-");
				if (filename == ""){
					filename = "file";
				}
				filename = fileNum.ToString()+"-"+filename+".txt";
			}
			return filename;
		}

		public static void SetupCurrentEncoding()
		{
			// Must be called after the language, charset or transfer-encoding settings change, so
			// CharsetEnc and ContentTransferEncodingType follow them.
			if (AppCommon.LanguageIndex == 0){
				AppCommon.CharsetEnc = Encoding.ASCII;
				AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
				return;
			}
			try{
				// An unknown charset name falls back to ASCII instead of throwing.
				AppCommon.CharsetEnc = Encoding.GetEncoding(AppCommon.Charset);
			}catch{
				AppCommon.CharsetEnc = Encoding.ASCII;
			}

			switch (AppCommon.ContentTransferEncodingIndex){
				case 0:
					AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
					break;
				case 1:
					AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.EightBit;
					break;
				case 2:
					AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.Base64;
					break;
				case 3:
					AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.Quoted_Printable;
					break;
				default:
					AppCommon.ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
					break;
			}
		}

		public static void SetupFieldEncoding()
		{
			switch (AppCommon.FieldEncodingIndex){
				case 0:
					// Indexes 0 and 1 both give B encoding, and 2 gives Q.
					AppCommon.FieldEncodingType = AwHeaderEncodingType.B;
					break;
				case 1:
					AppCommon.FieldEncodingType = AwHeaderEncodingType.B;
					break;
				case 2:
					AppCommon.FieldEncodingType = AwHeaderEncodingType.Q;
					break;
				default:
					break;
			}
		}

		public static void SetupParameterEncoding()
		{
			switch (AppCommon.ParameterEncodingIndex){
				// Indexes 0 and 3 both give RFC2231; 1 gives B and 2 gives Q.
				case 0:
					AppCommon.ParameterEncodingType = AwHeaderEncodingType.RFC2231;
					break;
				case 1:
					AppCommon.ParameterEncodingType = AwHeaderEncodingType.B;
					break;
				case 2:
					AppCommon.ParameterEncodingType = AwHeaderEncodingType.Q;
					break;
				case 3:
					AppCommon.ParameterEncodingType = AwHeaderEncodingType.RFC2231;
					break;
				default:
					break;
			}
		}

		public static void SetupAttachmentEncoding()
		{
			switch (AppCommon.AttachmentEncodingIndex){
				// Indexes 0 and 1 both give Base64, and 2 gives quoted-printable.
				case 0:
					AppCommon.AttachmentEncodingType = AwContentTransferEncodingType.Base64;
					break;
				case 1:
					AppCommon.AttachmentEncodingType = AwContentTransferEncodingType.Base64;
					break;
				case 2:
					AppCommon.AttachmentEncodingType = AwContentTransferEncodingType.Quoted_Printable;
					break;
				default:
					break;
			}
		}



		// Create a cache message
		private static void createCacheMessage_ReadPartMessage(
			StreamReader sr, StringBuilder messageBuffer, 
			string rootBoundary, string currentBoundary, Encoding enc, int nestLevel, ref bool displayTextFound)
		{
			// loal variance
			string oneLine = "";
			// Copies one multipart level from sr into messageBuffer, calling itself for nested
			// multiparts. Every nested boundary line is rewritten to the root boundary, so the
			// cache copy is one flat multipart. Each part header gets an X-MailMgr-NestLevel field
			// recording its depth. partMessageHeader holds a header first and is then reused as
			// the body buffer.
			StringBuilder partMessageHeader = new StringBuilder(1024);

			// Search to currentBoundary
			for (;0 <= sr.Peek();){
				oneLine = sr.ReadLine();
				if (oneLine == "--"+currentBoundary){
					// Lead -Root-
					if (rootBoundary == currentBoundary){
						partMessageHeader.Append(oneLine+"\r\n");
						messageBuffer.Append(partMessageHeader.ToString());
					}
					// Loop start -local, root-
					partMessageHeader.Length = 0;
					break;
				}else{
					// Leave
					partMessageHeader.Append(oneLine+"\r\n");
				}
			}

			// Read all part
			for (;0 <= sr.Peek();){
				// Read MessageHader
				for (;0 <= sr.Peek();){
					oneLine = sr.ReadLine();
					if (oneLine == ""){
						// The depth field is added just before the blank line that ends the part
						// header.
						partMessageHeader.Append("X-MailMgr-NestLevel: "+nestLevel.ToString()+"\r\n");
						partMessageHeader.Append(oneLine+"\r\n");
						break;
					}else{
						partMessageHeader.Append(oneLine+"\r\n");
						continue;
					}
				}
				AwHeaderRead partHeaderRead = new AwHeaderRead(partMessageHeader.ToString(), enc);
				string partContentType = partHeaderRead.Content_Type;
				string partCharset = partHeaderRead.Charset;
				string partAttachedName = partHeaderRead.Filename;

				// Recursion
				if (partContentType.Trim().ToLower().StartsWith("multipart")){
					// Instead clear partMessageHeader -Local-
					partMessageHeader.Length = 0;
					// A nested call returns after its closing "--child--" line, which it rewrites
					// to "--root--" and does not copy. The parent then skips to its own next
					// "--currentBoundary" line and copies it.
					createCacheMessage_ReadPartMessage(sr, messageBuffer, rootBoundary, partHeaderRead.Boundary, enc, nestLevel+1, ref displayTextFound);
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						if (oneLine == "--"+currentBoundary){
							messageBuffer.Append(oneLine+"\r\n");
							break;
						}else{
							continue;
						}
					}
				// Read body(non recursion)
				}else{
					messageBuffer.Append(partMessageHeader.ToString());
					partMessageHeader.Length = 0;

					bool ct_html = partContentType.Trim().ToLower().StartsWith("text/html");
					// Naming order is: filename parameter, then name parameter, then "html" for
					// HTML, then "other" once display text exists. A part still without a name is
					// kept inline as display text.
					if (partAttachedName == ""){
						partAttachedName = partHeaderRead.Name;
					}
					if (ct_html){
						if (partAttachedName == ""){
							partAttachedName = "html";
						}
					}
					if (partAttachedName == ""){
						if (displayTextFound){
							partAttachedName = "other";
						}
					}
					for (;0 <= sr.Peek();){
						oneLine = sr.ReadLine();
						if (oneLine.StartsWith("--"+currentBoundary)){
							// Match a child boundary
							if (rootBoundary != currentBoundary){
								// "--child" becomes "--root" and "--child--" becomes "--root--".
								// The closing test below relies on this to end nested levels.
								oneLine = oneLine.Replace(currentBoundary, rootBoundary);
							}
							break;
						}else{
							partMessageHeader.Append(oneLine+"\r\n");
							continue;
						}
					}
					// Single format a text body
					if (partAttachedName == ""){
						messageBuffer.Append(partMessageHeader.ToString());
						partMessageHeader.Length = 0;
						displayTextFound = true;
					// Single format a attachment
					}else{
						// Message PartMessage create attachment (MAIN is mutipart format)
						string attachmentId = createCacheMessage_CreateAttachment(partMessageHeader.ToString(), enc, partCharset);
						// messageBuffer ends with the header's blank line, so Length-2 places the
						// PartCacheId field inside the header. The CRLF appended next gives the
						// extracted part an empty body line.
						messageBuffer.Insert(messageBuffer.Length-2, "X-MailMgr-PartCacheId: "+attachmentId+"\r\n");
						// When HTML format, there are the body copy
						messageBuffer.Append("\r\n");
						if (ct_html){
							messageBuffer.Append(partMessageHeader.ToString()+"\r\n");
						}
						partMessageHeader.Length = 0;
					}
					

					// LastPartMessage eject from loop
					if (oneLine == "--"+rootBoundary+"--"){
						// Only the root level copies the closing boundary. A nested level just
						// returns, and the parent emits its own boundary.
						if (rootBoundary == currentBoundary){
							messageBuffer.Append(oneLine+"\r\n");
						}
						break;
					}else{
						messageBuffer.Append(oneLine+"\r\n");
					}
				}
			}
		}

		private static string createCacheMessage_CreateAttachment(string bodyText, Encoding enc, string charSet)
		{
			// The id is a hash of the body text in enc, falling back to Encoding.Default when that
			// hash comes back empty. Identical bodies get the same id and therefore share one part
			// file.
			string attachmentId = AwHash.GetHashString(bodyText, enc);
			if (attachmentId == ""){
				attachmentId = AwHash.GetHashString(bodyText, Encoding.Default);
			}
			string attachmentPath = GetSrcMessagePartCachePath(attachmentId);
			// The part file is written in the part's own charset when it names a valid one,
			// otherwise in enc.
			if (charSet != ""){
				try{
					Encoding textEnc = Encoding.GetEncoding(charSet);
					AwFileProcessing.WriteText(attachmentPath, textEnc, bodyText);
				}catch{
					AwFileProcessing.WriteText(attachmentPath, enc, bodyText);
				}
			}else{
				AwFileProcessing.WriteText(attachmentPath, enc, bodyText);
			}
			return attachmentId;
		}


		// Open or Save a attachment
		private static void OpenOrSaveAttachment(Guid id, bool eml, AppPartMessageListViewItemTag lviTag, bool isOpenMode)
		{
			// Shared by OpenAttachment and SaveAttachment. It ensures the cache exists, decodes
			// the part file named by lviTag.CacheId, writes the bytes into WorkSpace, then either
			// starts that file or moves it to a chosen path.
			Cursor.Current = Cursors.WaitCursor;

			if (!GetSrcMessageExists(id, eml)){
				string noSrcMessageText = "The source message is not found.    ";
				MessageBox.Show(
					noSrcMessageText, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				return;
			}

			// Get encoding from src-message
			Encoding enc = GetSrcMessageEncoding(id, eml);
			if (enc == null){
				enc = AppCommon.CharsetEnc;
			}

			// Check file and read
			byte[] bytes = null;
			// Rebuilds the cache when the cache copy or any of its part files is missing, since
			// the part file is read right below.
			if (!GetSrcMessageCacheExists(id, eml)){
				CreateCacheMessage(id, eml, enc);
			}
	
			string attachedPath = GetSrcMessagePartCachePath(lviTag.CacheId);
			try{
				// Base64 and quoted-printable part files are read as ASCII text and decoded to
				// bytes. Any other encoding is taken as text in enc and re-encoded with the same
				// encoding.
				switch (lviTag.Encoding.ToLower()){
					case "base64":
						bytes = Convert.FromBase64String(AwFileProcessing.ReadText(attachedPath, Encoding.ASCII));
						break;
					case "quoted-printable":
						AwQuotedPrintable quotedPrintable = new AwQuotedPrintable();
						bytes = quotedPrintable.DecodeToBytes(AwFileProcessing.ReadText(attachedPath, Encoding.ASCII));
						break;
					default:
						bytes = enc.GetBytes(AwFileProcessing.ReadText(attachedPath, enc));
						break;
				}
			}catch{
				string decodeErrorText = "Cannot decode a message.    ";
				MessageBox.Show(
					decodeErrorText, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				Cursor.Current = Cursors.Default;
				return;
			}

			// Save to temporary directory
			string allowedFileName = AwFileProcessing.ConvertToAllowedFileName(lviTag.FileName);
			string tempFilePath = AppCommon.AppWorkSpacePath+"\\"+allowedFileName;
			bool isSuccessed = AwFileProcessing.WriteBytes(tempFilePath, bytes);
			// If writing under the sanitized original name fails, a Guid name with the same
			// extension is used, or ".txt" if the extension cannot be taken.
			if (!isSuccessed){
				string tempFileExtension = "";
				try{
					tempFileExtension = Path.GetExtension(tempFilePath);
				}catch{
					tempFileExtension = ".txt";
				}
				tempFilePath = AppCommon.AppWorkSpacePath+"\\"+Guid.NewGuid().ToString()+tempFileExtension;
				AwFileProcessing.WriteBytes(tempFilePath, bytes);
			}

			if (isOpenMode){
				try{
					System.Diagnostics.Process.Start(tempFilePath);
				}catch{
					string openingErrorText = "Cannot open a file.    ";
					MessageBox.Show(
						openingErrorText, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
				}
			}else{
				// An empty result from the dialog means no path was chosen, and the decoded copy
				// stays in WorkSpace.
				string extarctSaveFile = AwFileDialog.GetSaveFileName("Save", "", tempFilePath, "");
				if (extarctSaveFile != ""){
					AwFileProcessing.Move(tempFilePath, extarctSaveFile);
				}
			}

			Cursor.Current = Cursors.Default;
		}
	}
}
