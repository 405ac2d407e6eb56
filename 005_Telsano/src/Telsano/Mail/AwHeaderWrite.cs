using System;
using System.Collections;

using Telsano.Utility;

namespace Telsano.Mail
{
	/// <summary>
	/// AwHeaderWrite 
	/// </summary>
	public class AwHeaderWrite
	{
		private static Hashtable _headerFieldNameKind = null;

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
		private string[] _additionalFields = null;

		// Provides methods for the writing of a header. 

		/// <summary>
		/// Constructor: Creates an instanse of AwHeaderWrite.    
		/// </summary>
		public AwHeaderWrite() { }

		/// <summary>
		/// Gets or sets a value of From Header Field.    
		/// </summary>
		public string From
		{
			get { return this._from; }
			set { this._from = value; }
		}

		/// <summary>
		/// Gets or sets a value of Sender Header Field.    
		/// </summary>
		public string Sender
		{
			get { return this._sender; }
			set { this._sender = value; }
		}

		/// <summary>
		/// Gets or sets a value of Reply-To Header Field.    
		/// </summary>
		public string Reply_To
		{
			get { return this._reply_To; }
			set { this._reply_To = value; }
		}

		/// <summary>
		/// Gets or sets a value of To Header Field.    
		/// </summary>
		public string To
		{
			get { return this._to; }
			set { this._to = value; }
		}

		/// <summary>
		/// Gets or sets a value of Cc Header Field.    
		/// </summary>
		public string Cc
		{
			get { return this._cc; }
			set { this._cc = value; }
		}

		/// <summary>
		/// Gets or sets a value of Bcc Header Field.    
		/// </summary>
		public string Bcc
		{
			get { return this._bcc; }
			set { this._bcc = value; }
		}

		/// <summary>
		/// Gets or sets a value of Subject Header Field.    
		/// </summary>
		public string Subject
		{
			get { return this._subject; }
			set { this._subject = value; }
		}

		/// <summary>
		/// Gets or sets a value of Date Header Field.    
		/// </summary>
		public string Date
		{
			get { return this._date; }
			set { this._date = value; }
		}

		/// <summary>
		/// Gets or sets a value of Message_Id Header Field.    
		/// </summary>
		public string Message_Id
		{
			get { return this._message_Id; }
			set { this._message_Id = value; }
		}

		/// <summary>
		/// Gets or sets a value of In-Reply-To Header Field.    
		/// </summary>
		public string In_Reply_To
		{
			get { return this._in_Reply_To; }
			set { this._in_Reply_To = value; }
		}

		/// <summary>
		/// Gets or sets a value of References Header Field.    
		/// </summary>
		public string References
		{
			get { return this._references; }
			set { this._references = value; }
		}

		/// <summary>
		/// Gets an array which is defined for additional header fields.    
		/// </summary>
		public string[] AdditionalFields
		{
			get { return this._additionalFields; }
		}

		/// <summary>
		/// Adds a Header Field to a current array which is defined for additional header fields.    
		/// </summary>
		public void AddField(string field)
		{
			if (_headerFieldNameKind == null)
			{
				// HashTable
				_headerFieldNameKind = new System.Collections.Hashtable(32, 0.5f);
				_headerFieldNameKind.Add("from", 0);
				_headerFieldNameKind.Add("sender", 1);
				_headerFieldNameKind.Add("reply-to", 2);
				_headerFieldNameKind.Add("to", 3);
				_headerFieldNameKind.Add("cc", 4);
				_headerFieldNameKind.Add("bcc", 5);
				_headerFieldNameKind.Add("subject", 6);
				_headerFieldNameKind.Add("date", 7);
				_headerFieldNameKind.Add("message-id", 8);
				_headerFieldNameKind.Add("in-reply-to", 9);
				_headerFieldNameKind.Add("references", 10);
				_headerFieldNameKind.Add("mime-version", 11);
				_headerFieldNameKind.Add("content-type", 12);
				_headerFieldNameKind.Add("content-transfer-encoding", 13);
				_headerFieldNameKind.Add("content-disposition", 14);
			}

			// フィールドをフィールド部とフィールドの値に分解します。
			bool isAdditionalField = false;
			string fieldName = AwMessageProcessing.GetFieldName(field); // "    hello: world" ---> "hello"
			string fieldValue = AwMessageProcessing.GetFieldValue(field); // "    hello: world" ---> "world"

			object fieldKind = _headerFieldNameKind[fieldName.ToLower()];

			// フィールドの名前の判定を行い、構造体にフィールドの値を代入します。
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
					this._to = fieldValue;
					break;
				case 4:  // "cc"    
					this._cc = fieldValue;
					break;
				case 5:  // "bcc"    
					this._bcc = fieldValue;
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
				case 11: // "mime-version"    
				case 12: // "content-type"    
				case 13: // "content-transfer-encoding"    
				case 14: // "content-disposition"    
					break;
				default:
					isAdditionalField = true;
					break;
			}

			if (isAdditionalField == true)
			{
				if (this._additionalFields == null)
				{
					// nullのとき 新規に作る    
					this._additionalFields = new string[1];
					this._additionalFields[0] = field;
				}
				else
				{
					// nullでにないとき、つまり既にフィールドが入っている場合に、最後余分にもう1つ
					// 作って、そこに入れてあげる。    
					this._additionalFields = AwArrayConvert.ConvertArrayLength(this._additionalFields, this._additionalFields.Length + 1);
					this._additionalFields[this._additionalFields.Length - 1] = field;
				}
			}
		}

		/// <summary>
		/// Clears the current array which is defined for "additional header fields".    
		/// </summary>
		public void ClearAdditionalFields()
		{
			this._additionalFields = null;
		}
	}
}
