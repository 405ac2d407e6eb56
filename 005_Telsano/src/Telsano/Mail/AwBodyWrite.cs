using System;
using System.Text;
using Telsano.ExEncoding;
using Telsano.Utility;

namespace Telsano.Mail
{
	/// <summary>
	/// AwBodyWrite 
	/// </summary>
	public class AwBodyWrite
	{
		private const string CRLF = "\r\n";
		private Encoding _charsetEnc = Encoding.ASCII;
		private AwHeaderEncodingType _fieldEncodingType = AwHeaderEncodingType.B;
		private AwHeaderEncodingType _parameterEncodingType = AwHeaderEncodingType.RFC2231;
		private AwContentTransferEncodingType _contentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
		private string _contentTransferEncoding = "7bit";

		private string _displayText = "";
		private string[] _partMessages = null;

		// Provides methods for the writing of a body. 

		/// <summary>
		/// Constructor: Creates an instanse of AwBodyWrite.
		/// </summary>
		public AwBodyWrite()
		{
			this._charsetEnc = Encoding.ASCII;
			this._fieldEncodingType = AwHeaderEncodingType.B;
			this._parameterEncodingType = AwHeaderEncodingType.RFC2231;
			this._contentTransferEncodingType = AwContentTransferEncodingType.SevenBit;
			this._contentTransferEncoding = "7bit";
		}

		/// <summary>
		/// Constructor2: Creates an instanse of AwBodyWrite.
		/// </summary>
		public AwBodyWrite(Encoding charsetEnc, AwHeaderEncodingType fieldEncodingType, AwHeaderEncodingType parameterEncodingType, AwContentTransferEncodingType contentTransferEncodingType)
		{
			this._charsetEnc = charsetEnc;
			this._fieldEncodingType = fieldEncodingType;
			this._parameterEncodingType = parameterEncodingType;
			this._contentTransferEncodingType = contentTransferEncodingType;

			switch (this._contentTransferEncodingType)
			{
				case AwContentTransferEncodingType.SevenBit:
					this._contentTransferEncoding = "7bit";
					break;
				case AwContentTransferEncodingType.EightBit:
					this._contentTransferEncoding = "8bit";
					break;
				case AwContentTransferEncodingType.Binary:
					this._contentTransferEncoding = "binary";
					break;
				case AwContentTransferEncodingType.Quoted_Printable:
					this._contentTransferEncoding = "quoted-printable";
					break;
				case AwContentTransferEncodingType.Base64:
					this._contentTransferEncoding = "base64";
					break;
			}
		}

		/// <summary>
		/// Gets or sets a string value of a body.    
		/// </summary>
		public string DisplayText
		{
			get { return this._displayText; }
			set { this._displayText = value; }
		}

		/// <summary>
		/// Gets or sets an array of a string value of each part of a body.    
		/// </summary>
		public string[] PartMessages
		{
			get { return this._partMessages; }
			set { this._partMessages = value; }
		}

		/// <summary>
		/// Adds a new part message to a current array which is defined as parts of a multipart body.    
		/// </summary>
		public void AddPartMessage(string partMessage)
		{
			if (this._partMessages == null) // .. means a body is not a multipart.    
			{
				string messageWithHeaders = "";
				messageWithHeaders = messageWithHeaders + "Content-Type: text/plain; charset=\"" + this._charsetEnc.WebName + "\"" + CRLF;
				messageWithHeaders = messageWithHeaders + "Content-Transfer-Encoding: " + this._contentTransferEncoding;

				string encodedText = "";
				Encoding sourceEnc = Encoding.Unicode;
				Encoding targetEnc = this._charsetEnc;
				byte[] sourceText = sourceEnc.GetBytes(this._displayText);
				byte[] textInUnicode = Encoding.Convert(sourceEnc, targetEnc, sourceText);

				switch (this._contentTransferEncoding)
				{
					case "quoted-printable":
						AwQuotedPrintable convertQp = new AwQuotedPrintable();
						encodedText = convertQp.EncodeFromString(targetEnc.GetString(textInUnicode), targetEnc);
						break;
					case "base64":
						encodedText = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(textInUnicode);
						break;
					default:
						encodedText = targetEnc.GetString(textInUnicode);
						break;
				}

				encodedText = AwMessageProcessing.ConvertToDoubleDotStart(encodedText);

				string partMessage2 = "";
				partMessage2 = partMessage2 + messageWithHeaders + CRLF;
				partMessage2 = partMessage2 + CRLF;
				partMessage2 = partMessage2 + encodedText;

				this._partMessages = new string[1];
				this._partMessages[0] = partMessage2;
			}

			this._partMessages = AwArrayConvert.ConvertArrayLength(this._partMessages, this._partMessages.Length + 1);
			this._partMessages[this._partMessages.Length - 1] = partMessage;
		}

		/// <summary>
		/// Adds a new part message from the specified file to a current array which is defined as parts of a multipart body.    
		/// </summary>
		public void AddPartMessage(string filePath, AwContentTransferEncodingType fileEncodingType)
		{
			string messageWithHeaders2 = "";
			string encodedText2 = "";

			// Content-Typeのnameパラメータに与える値を作成します。    
			string currentName = System.IO.Path.GetFileName(filePath);
			string paramName = "name=\"" + currentName + "\"";
			paramName = AwMessageProcessing.ConvertToFoldedEncodedParameter(paramName, this._charsetEnc, this._parameterEncodingType);

			// Content-Dispositionのfilenameに与える値を作成します。    
			string paramFilename = "filename=\"" + currentName + "\"";
			paramFilename = AwMessageProcessing.ConvertToFoldedEncodedParameter(paramFilename, this._charsetEnc, this._parameterEncodingType);

			// 設定するContent-TypeとContent-Dispositionを作成します。    
			messageWithHeaders2 = "Content-Type: application/octet-stream;" + CRLF;
			messageWithHeaders2 = messageWithHeaders2 + " " + paramName + CRLF;
			messageWithHeaders2 = messageWithHeaders2 + "Content-Disposition: attachment;" + CRLF;
			messageWithHeaders2 = messageWithHeaders2 + " " + paramFilename + CRLF;

			// Content-Transfer-Encodingを選択、そしてファイル内容をエンコードします。    
			switch (fileEncodingType)
			{
				case AwContentTransferEncodingType.Base64:
					messageWithHeaders2 = messageWithHeaders2 + "Content-Transfer-Encoding: base64";
					break;
				case AwContentTransferEncodingType.Quoted_Printable:
					messageWithHeaders2 = messageWithHeaders2 + "Content-Transfer-Encoding: quoted-printable";
					break;
				default:
					throw new Exception("Please select Base64 or Quoted-Printable.    ");
			}

			encodedText2 = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType);

			if (encodedText2 != "") { this.AddPartMessage(messageWithHeaders2 + "\r\n" + "\r\n" + encodedText2); }
		}

		/// <summary>
		/// Clears the current array which is defined as parts of a multipart body.    
		/// </summary>
		public void ClearPartMessage()
		{
			this._partMessages = null;
		}


	}
}
