using System;
using System.Text;

namespace Telsano.Mail
{
	/// <summary>
	/// Summary description for AwMessageRead.
	/// </summary>
	public class AwMessageRead
	{
		/// <summary>
		/// Line break.
		/// </summary>
		private const string CRLF = "\r\n";

		/// <summary>
		/// Maximum count of parts.
		/// </summary>
		private const int PARTS_MAX_COUNT =1024;
		
		
		#region Original message property

		/// <summary>
		/// Original message.
		/// </summary>
		private string _srcMessage="";

		/// <summary>
		/// Gets original message.
		/// </summary>
		public string SrcMessage
		{
			get{ return _srcMessage;}
		}	

		#endregion

		#region Header property

		/// <summary>
		/// Mail message's header.
		/// </summary>
		private string _headerText="";

		/// <summary>
		/// Gets mail message's header.
		/// </summary>
		public string HeaderText
		{
			get{ return _headerText;}
		}	

		/// <summary>
		/// header instance.
		/// </summary>
		private AwHeaderRead _header;
		
		/// <summary>
		/// Gets header instance.
		/// </summary>
		public AwHeaderRead Header
		{
			get{ return _header;}
		}	

		#endregion

		#region Body property

		/// <summary>
		/// Mail message's body.
		/// </summary>
		private string _bodyText="";

		/// <summary>
		/// Gets mail message's body.
		/// </summary>
		public string BodyText
		{
			get{ return _bodyText;}
		}	
			
		/// <summary>
		/// Body instance.
		/// </summary>
		private AwBodyRead _body;

		/// <summary>
		/// Gets body instance.
		/// </summary>
		public AwBodyRead Body
		{
			get{ return _body;}
		}	

		#endregion

		#region __construct

		/// <summary>
		/// Reads a mail message with the ASCII character set.
		/// </summary>
		/// <param name="srcMessage">Original message.</param>
		public AwMessageRead(string srcMessage)
		{
			_srcMessage = srcMessage;
			_charsetEnc = System.Text.Encoding.ASCII;
			analyze();
		}

		/// <summary>
		/// Reads a mail message with the given default character set.
		/// </summary>
		/// <param name="srcMessage">Original message.</param>
		/// <param name="defaultCharsetEnc">Default character set.</param>
		public AwMessageRead(string srcMessage, System.Text.Encoding defaultCharsetEnc)
		{
			_srcMessage = srcMessage;
			_charsetEnc = defaultCharsetEnc;
			analyze();
		}

		#endregion

		#region Internal processing

		/// <summary>
		/// Character set when to modify character set.
		/// </summary>
		private System.Text.Encoding _charsetEnc = System.Text.Encoding.ASCII;

		/// <summary>
		/// Analysis is begun.
		/// </summary>
		private void analyze()
		{
			//--- Confirmation of existence of original text.
			if(_srcMessage == "")
			{
				_header = new AwHeaderRead("" , _charsetEnc);
				_body = new AwBodyRead("","","","",_charsetEnc);
				return;
			}

			int pos = _srcMessage.IndexOf("\r\n\r\n");
			int skip = 4;
			//--- Starts with a blank line: no header, the body follows it.
			if(_srcMessage.StartsWith("\r\n", System.StringComparison.Ordinal))
			{
				pos = 0;
				skip = 2;
			}
			
			//---  Header and body are separated by a blank line.
			if(0 <= pos)
			{
				//--- header.
				_headerText = _srcMessage.Substring(0 , pos);//between 0 and pos.
				//--- body.
				_bodyText = _srcMessage.Substring(pos + skip);//after the separator.
				_header = new AwHeaderRead(_headerText , _charsetEnc);
				_body = new AwBodyRead(_bodyText , _header.Content_Type , _header.Content_Transfer_Encoding , _header.Content_Disposition , _charsetEnc);
			}
			//--- Header only.
			else
			{
				_headerText = _srcMessage;
				_header = new AwHeaderRead(_srcMessage , _charsetEnc);
				_body = new AwBodyRead("","","","",_charsetEnc);
			}
		}

		#endregion
	}
}
