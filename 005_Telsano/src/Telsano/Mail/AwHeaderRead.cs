using System;
using System.Text;
using System.Collections;

using Telsano.Utility;

namespace Telsano.Mail
{
	/// <summary>
	/// AwHeaderRead 
	/// </summary>
	public class AwHeaderRead
	{
		private static Hashtable _fieldId = null;

		private string _srcText = "";
		private string _from = "";
		private string _sender = "";
		private string _reply_To = "";
		private string _to = "";
		private string _cc = "";
		private string _bcc = "";
		private string _subject = "";
		private string _date = "";
		private string _message_Id = "";
		private string _in_Reply_To = "";
		private string _references = "";
		private string _return_Path = "";
		private string[] _received = null;
		private string _mime_Version = "";
		private string _content_Type = "";
		private string _content_Transfer_Encoding = "";
		private string _content_Disposition = "";
		private string[] _fields = null;
		private string _lastReceivedDate = "";
		private string _charset = "";
		private string _boundary = "";
		private string _filename = "";
		private string _name = "";
		private Encoding _defaultCharsetEnc = Encoding.ASCII;
		private Encoding _charsetEnc = Encoding.ASCII;

		// Provides methods for the reading of a header. 

		/// <summary>
		/// Constructor: Creates an instanse of AwHeaderRead.    
		/// </summary>
		public AwHeaderRead(string headerText)
		{
			this._srcText = headerText;
			this._defaultCharsetEnc = Encoding.ASCII;
			this._charsetEnc = Encoding.ASCII;
			this.analyze();
		}

		/// <summary>
		/// Constructor2: Creates an instanse of AwHeaderRead.    
		/// </summary>
		public AwHeaderRead(string headerText, Encoding defaultCharsetEnc)
		{
			this._srcText = headerText;
			this._defaultCharsetEnc = defaultCharsetEnc;
			this._charsetEnc = defaultCharsetEnc;
			this.analyze();
		}

		/// <summary>
		/// Gets a header in the form of string.    
		/// </summary>
		public string HeaderText
		{
			get { return this._srcText; }
		}

		/// <summary>
		/// Gets a value of From Header Field.    
		/// </summary>
		public string From
		{
			get { return this._from; }
		}

		/// <summary>
		/// Gets a value of Sender Header Field.    
		/// </summary>
		public string Sender
		{
			get { return this._sender; }
		}

		/// <summary>
		/// Gets a value of Reply-To Header Field.    
		/// </summary>
		public string Reply_To
		{
			get { return this._reply_To; }
		}

		/// <summary>
		/// Gets a value of To Header Field.    
		/// </summary>
		public string To
		{
			get { return this._to; }
		}

		/// <summary>
		/// Gets a value of Cc Header Field.    
		/// </summary>
		public string Cc
		{
			get { return this._cc; }
		}

		/// <summary>
		/// Gets a value of Bcc Header Field.    
		/// </summary>
		public string Bcc
		{
			get { return this._bcc; }
		}

		/// <summary>
		/// Gets a value of Subject Header Field.    
		/// </summary>
		public string Subject
		{
			get { return this._subject; }
		}

		/// <summary>
		/// Gets a value of Date: Header Field.    
		/// </summary>
		public string Date
		{
			get { return this._date; }
		}

		/// <summary>
		/// Gets a value of MEssage-Id: Header Field.    
		/// </summary>
		public string Message_Id
		{
			get { return this._message_Id; }
		}

		/// <summary>
		/// Gets a value of In-Reply-To: Header Field.    
		/// </summary>
		public string In_Reply_To
		{
			get { return this._in_Reply_To; }
		}

		/// <summary>
		/// Gets a value of References: Header Field.    
		/// </summary>
		public string References
		{
			get { return this._references; }
		}

		/// <summary>
		/// Gets a value of Return-Path: Header Field.    
		/// </summary>
		public string Return_Path
		{
			get { return this._return_Path; }
		}

		/// <summary>
		/// Gets an array of Received: Header Fields.    
		/// </summary>
		public string[] Received
		{
			get { return this._received; }
		}

		/// <summary>
		/// Gets a value of MIME-Version: Header Field.    
		/// </summary>
		public string MIME_Version
		{
			get { return this._mime_Version; }
		}

		/// <summary>
		/// Gets a value of Content-Type: Header Field.    
		/// </summary>
		public string Content_Type
		{
			get { return this._content_Type; }
		}

		/// <summary>
		/// Gets a value of Content-Transfer-Encoding: Header Field.    
		/// </summary>
		public string Content_Transfer_Encoding
		{
			get { return this._content_Transfer_Encoding; }
		}

		/// <summary>
		/// Gets a value of Content-Disposition: Header Field.    
		/// </summary>
		public string Content_Disposition
		{
			get { return this._content_Disposition; }
		}

		/// <summary>
		/// Gets an array of Header Field.    
		/// </summary>
		public string[] Fields
		{
			get { return this._fields; }
		}

		/// <summary>
		/// Gets a value of last Received: Header Field.    
		/// </summary>
		public string LastReceivedDate
		{
			get { return this._lastReceivedDate; }
		}

		/// <summary>
		/// Gets a value of "charset=" Parameter in Content-Type: Header Field.    
		/// </summary>
		public string Charset
		{
			get { return this._charset; }
		}

		/// <summary>
		/// Gets a value of "boundary=" Parameter in Content-Type: Header Field.    
		/// </summary>
		public string Boundary
		{
			get { return this._boundary; }
		}

		/// <summary>
		/// Gets a value of "filename=" Parameter in Content-Disposition: Header Field.    
		/// </summary>
		public string Filename
		{
			get { return this._filename; }
		}

		/// <summary>
		/// Gets a value of "name=" Parameter in Content-Type: Header Field.    
		/// </summary>
		public string Name
		{
			get { return this._name; }
		}

		/// <summary>
		/// Gets CharacterEncoding used by the current header.    
		/// </summary>
		public Encoding CharsetEnc
		{
			get { return this._charsetEnc; }
		}

		/// <summary>
		/// Gets a value of the specified Header Field.    
		/// </summary>
		public string GetFieldValue(string fieldName)
		{
			// 検索する Header Field の Value    
			string retValue = "";

			// AwHeaderRead がラップしている Header の文字列
			string headers = this._srcText;

			// Error    
			if ((headers == "") || (fieldName == "")) { return ""; }

			// Header Field の配列を取得します。    
			string[] fields = AwMessageProcessing.ConvertToFieldArray(headers);

			if (fields != null)
			{
				// Loop    
				for (int i = 0; i < fields.Length; i++)
				{
					string trimedField = fields[i].Trim();
					string currentFieldName = AwMessageProcessing.GetFieldName(trimedField);

					if (currentFieldName.ToLower() == fieldName.ToLower())
					{
						retValue = AwMessageProcessing.GetFieldValue(trimedField);
						break;
					}
				}
			}

			return retValue;
		}

		private void analyze()
		{
			if (_fieldId == null)
			{
				// HashTable    
				_fieldId = new System.Collections.Hashtable(34, 0.5f);
				_fieldId.Add("from", 0);
				_fieldId.Add("sender", 1);
				_fieldId.Add("reply-to", 2);
				_fieldId.Add("to", 3);
				_fieldId.Add("cc", 4);
				_fieldId.Add("bcc", 5);
				_fieldId.Add("subject", 6);
				_fieldId.Add("date", 7);
				_fieldId.Add("message-id", 8);
				_fieldId.Add("in-reply-to", 9);
				_fieldId.Add("references", 10);
				_fieldId.Add("return-path", 11);
				_fieldId.Add("received", 12);
				_fieldId.Add("mime-version", 13);
				_fieldId.Add("content-type", 14);
				_fieldId.Add("content-transfer-encoding", 15);
				_fieldId.Add("content-disposition", 16);
			}

			if (this._srcText == ""){ return; }
			string srcText = this._srcText;

			// 配列のインデックス：Header Field の配置順がバラバラだから用いる    
			int idxReceived = 0;
			int idxTo = 0;
			int idxCc = 0;
			int idxBcc = 0;

			// 配列の初期化 (変数名は分かりやすさ重視)    
			string[] to = { "" };
			string[] cc = { "" };
			string[] bcc = { "" };

			// トークン化    
			// Mimeヘッダーの場合は、ここでマルチバイト文字の繋がり変換がなされます。   
			string[] fields = AwMessageProcessing.ConvertToFieldArray(srcText);
			this._fields = fields;

			for (int i = 0; i < fields.Length; i++)
			{
				// 整形    
				string trimedField = fields[i].Trim();
				// Field Name    
				string fieldName = AwMessageProcessing.GetFieldName(trimedField);
				// Field Value    
				string fieldValue = AwMessageProcessing.GetFieldValue(trimedField);

				object fieldKind = _fieldId[fieldName.ToLower()];

				switch (fieldKind == null ? -1 : (int)fieldKind)
				{
					case 0:  // "from"    
						this._from = fieldValue;
						break;
					case 1:  // "sender"    
						this._sender = fieldValue;
						break;
					case 2:  // "reply-to"    
						this._reply_To = fieldValue;
						break;
					case 3:  // "to"    
						idxTo++;
						to = AwArrayConvert.ConvertArrayLength(to, idxTo);
						to[idxTo - 1] = fieldValue;
						break;
					case 4:  // "cc"    
						idxCc++;
						cc = AwArrayConvert.ConvertArrayLength(cc, idxCc);
						cc[idxCc - 1] = fieldValue;
						break;
					case 5:  // "bcc"    
						idxBcc++;
						bcc = AwArrayConvert.ConvertArrayLength(bcc, idxBcc);
						bcc[idxBcc - 1] = fieldValue;
						break;
					case 6:  // "subject"    
						this._subject = fieldValue;
						break;
					case 7:  // "date"    
						this._date = fieldValue;
						break;
					case 8:  // "message-id"    
						this._message_Id = fieldValue;
						break;
					case 9:  // "in-reply-to"    
						this._in_Reply_To = fieldValue;
						break;
					case 10: // "references"    
						this._references = fieldValue;
						break;
					case 11: // "return-path"    
						this._return_Path = fieldValue;
						break;
					case 12: // "received"    
						idxReceived++;
						this._received = AwArrayConvert.ConvertArrayLength(this._received, idxReceived);
						this._received[idxReceived - 1] = fieldValue;
						break;
					case 13: // "mime-version"    
						this._mime_Version = fieldValue;
						break;
					case 14: // "content-type"    
						this._content_Type = fieldValue;
						break;
					case 15: // "content-transfer-encoding"    
						this._content_Transfer_Encoding = fieldValue;
						break;
					case 16: // "content-disposition"    
						this._content_Disposition = fieldValue;
						break;
				}
			}

			if (this._received != null)
			{
				// 最後に受信した(最近受信した) Header Field の Date: Field をうわつかせておくよ。    
				this._lastReceivedDate = AwMessageProcessing.GetRfcDateValue(this._received[0]);
			}

			// To:, Cc:, Bcc: のヘッダを作る準備    
			string tmpStr;

			// To Header Field    
			tmpStr = "";
			for (int i = 0; i < to.Length; i++) { tmpStr = tmpStr + to[i] + ", "; }
			this._to = tmpStr.Trim().TrimEnd(',');

			// Cc Header Field    
			tmpStr = "";
			for (int i = 0; i < cc.Length; i++) { tmpStr = tmpStr + cc[i] + ", "; }
			this._cc = tmpStr.Trim().TrimEnd(',');

			// Bcc Header Field    
			tmpStr = "";
			for (int i = 0; i < bcc.Length; i++) { tmpStr = tmpStr + bcc[i] + ", "; }
			this._bcc = tmpStr.Trim().TrimEnd(',');

			this._charset = AwMessageProcessing.GetParameterValue(this._content_Type, "charset");
			this._boundary = AwMessageProcessing.GetParameterValue(this._content_Type, "boundary");
			this._filename = AwMessageProcessing.GetParameterValue(this._content_Disposition, "filename");
			this._name = AwMessageProcessing.GetParameterValue(this._content_Type, "name");

			if (this._charset != "")
			{
				try { this._charsetEnc = Encoding.GetEncoding(this._charset); }
				catch { this._charsetEnc = this._defaultCharsetEnc; }
			}
			else
			{
				this._charsetEnc = this._defaultCharsetEnc;
			}
		}
	}
}
