using System;
using System.Text;
using System.Text.RegularExpressions;

using Telsano.ExEncoding;
using Telsano.Utility;

namespace Telsano.Mail
{
	/// <summary>
	/// AwBodyRead 
	/// </summary>
	public class AwBodyRead
	{
		private const string CRLF = "\r\n";
		private string _bodyText = "";
		private string _content_Type = "";
		private string _content_Transfer_Encoding = "";
		private Encoding _defaultCharsetEnc = Encoding.ASCII;
		private System.Text.Encoding _charsetEnc = Encoding.ASCII;
		private string _boundary = "";
		private string _filename = "";
		private string _displayText = "";
		private byte[] _binaryValue = null;
		private AwMessageRead[] _partMessages = null;
		private string[] _partMessagesText = null;

		// Provides methods for the reading of a body. 

		/// <summary>
		/// Constructor: Creates an instance of AwBodyRead.
		/// </summary>
		public AwBodyRead(string bodyText, string content_Type, string content_Transfer_Encoding, string content_Disposition)
		{
			this._bodyText = bodyText;
			this._content_Type = content_Type;
			this._content_Transfer_Encoding = content_Transfer_Encoding;
			this._defaultCharsetEnc = Encoding.ASCII;

			string charsetName = AwMessageProcessing.GetParameterValue(this._content_Type, "charset");

			this._filename = AwMessageProcessing.GetParameterValue(content_Disposition, "filename");
			this._boundary = AwMessageProcessing.GetParameterValue(this._content_Type, "boundary");

			if (charsetName != "")
			{
				try { this._charsetEnc = Encoding.GetEncoding(charsetName); }
				catch { this._charsetEnc = this._defaultCharsetEnc; }
			}
			else
			{
				this._charsetEnc = this._defaultCharsetEnc;
			}

			this.analyze();
		}

		/// <summary>
		/// Constructor2: Creates an instance of AwBodyRead.
		/// </summary>
		public AwBodyRead(string bodyText, string content_Type, string content_Transfer_Encoding, string content_Disposition, Encoding defaultCharsetEnc)
		{
			this._bodyText = bodyText;
			this._content_Type = content_Type;
			this._content_Transfer_Encoding = content_Transfer_Encoding;
			this._defaultCharsetEnc = defaultCharsetEnc;

			string charsetName = AwMessageProcessing.GetParameterValue(this._content_Type, "charset");

			this._filename = AwMessageProcessing.GetParameterValue(content_Disposition, "filename");
			this._boundary = AwMessageProcessing.GetParameterValue(this._content_Type, "boundary");

			if (charsetName != "")
			{
				try { this._charsetEnc = Encoding.GetEncoding(charsetName); }
				catch { this._charsetEnc = defaultCharsetEnc; }
			}
			else
			{
				this._charsetEnc = defaultCharsetEnc;
			}

			this.analyze();
		}

		/// <summary>
		/// Gets a string value of the specified body.    
		/// It includes character decoding using the specified transfer encoding, but it does not include the uudecoding and conversion on a text.     
		/// </summary>
		public string BodyText
		{
			get { return this._bodyText; }
		}

		/// <summary>
		/// Gets a string value of the specified body.    
		/// It includes character decoding using the specified transfer encoding and the uudecoding and conversion on a text, which related to the specified body kind.    
		/// </summary>
		public string DisplayText
		{
			get { return this._displayText; }
		}

		/// <summary>
		/// Gets a binary value of the specified body.    
		/// It includes binary decoding using the specified transfer encoding.    
		/// </summary>
		public byte[] BinaryValue
		{
			get { return this._binaryValue; }
		}

		/// <summary>
		/// Gets a string value of each part of the specified body, and gets null if it is simple body.    
		/// </summary>
		public string[] PartMessagesText
		{
			get { return this._partMessagesText; }
		}

		/// <summary>
		/// Gets an instance of each part of the specified body, and gets null if it is simple body.    
		/// </summary>
		public AwMessageRead[] PartMessages
		{
			get { return this._partMessages; }
		}

		private void analyze()
		{
			if (this._bodyText == ""){ return; }

			string outText = this._bodyText;
			string boundary = "--" + this._boundary;
			string escapedBoundary = AwRegex.ConvertToEscapedRegexText(boundary);
			Regex boundaryDelimiter = new Regex(CRLF + escapedBoundary + CRLF);
			int startPoint = this._bodyText.IndexOf(boundary) + boundary.Length + CRLF.Length;
			int endPoint = this._bodyText.IndexOf(CRLF + boundary + "--");
			int length = endPoint - startPoint;

			if (boundary == "--")
			{
				int indexCrLfDotCrLf = outText.IndexOf("\r\n.\r\n");

				if (0 <= indexCrLfDotCrLf)
				{
					outText = outText.Substring(0, indexCrLfDotCrLf);
				}
				else
				{
					if (outText.EndsWith("\r\n.")) { outText = outText.TrimEnd('.').TrimEnd('\n').TrimEnd('\r'); }
				}

				if (this._content_Transfer_Encoding.ToLower() != "base64") { outText = AwMessageProcessing.ConvertToSingleDotStart(outText); }

				if (this._filename == "")
				{
					try
					{
						switch (this._content_Transfer_Encoding.ToLower())
						{
							case "base64":
								this._binaryValue = Convert.FromBase64String(outText);
								this._displayText = this._charsetEnc.GetString(this._binaryValue);

								break;
							case "quoted-printable":
								AwQuotedPrintable convertQp = new AwQuotedPrintable();
								this._binaryValue = convertQp.DecodeToBytes(outText);
								this._displayText = this._charsetEnc.GetString(this._binaryValue);

								break;
							default:
								this._binaryValue = this._charsetEnc.GetBytes(outText);
								this._displayText = this._charsetEnc.GetString(this._binaryValue);

								break;
						}
					}
					catch
					{
						this._binaryValue = null;
						this._displayText = outText;
					}

					if (this._content_Type.ToLower().StartsWith("text/html")) { _displayText = AwMessageProcessing.ConvertHtmlToNormalText(this._displayText); }
				}
				else
				{
					try
					{
						switch (this._content_Transfer_Encoding.ToLower())
						{
							case "base64":
								this._binaryValue = Convert.FromBase64String(outText);
								this._displayText = "";
								break;
							case "quoted-printable":
								AwQuotedPrintable convertQp = new AwQuotedPrintable();
								this._binaryValue = convertQp.DecodeToBytes(outText);
								this._displayText = "";
								break;
							default:
								this._binaryValue = this._charsetEnc.GetBytes(outText);
								this._displayText = "";
								break;
						}
					}
					catch
					{
						this._binaryValue = null;
						this._displayText = "";
					}
				}

				this._partMessagesText = null;
				return;
			}


			if (0 <= startPoint && 0 < length)
			{
				string s = outText.Substring(startPoint, length);
				this._partMessagesText = boundaryDelimiter.Split(s);
				uint ulLength = (uint)this._partMessagesText.Length;
				bool hasAlreadyGotDisplayText = false;
				this._partMessages = new AwMessageRead[ulLength];

				for (uint i = 0; i < ulLength; i++)
				{
					this._partMessages[i] = new AwMessageRead(this._partMessagesText[i], this._defaultCharsetEnc);

					if (!hasAlreadyGotDisplayText)
					{
						if (this._partMessages[i].Header.Filename == "")
						{
							this._displayText = this._partMessages[i].Body.DisplayText;
							hasAlreadyGotDisplayText = true;
						}
					}
				}
			}
		}


	}
}
