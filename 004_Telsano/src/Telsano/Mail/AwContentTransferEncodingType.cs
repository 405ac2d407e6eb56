namespace Telsano.Mail
{
	/// <summary>
	/// MIMEヘッダーで送信されるコンテントの転送符号化の種類
	/// </summary>
	public enum AwContentTransferEncodingType
	{
		/// <summary>
		/// 7bitの符号化を表します。
		/// </summary>
		SevenBit,

		/// <summary>
		/// 8bitの符号化を表します。
		/// </summary>
		EightBit,

		/// <summary>
		/// ビットストリームの符号化を表します。
		/// </summary>
		Binary,
		
		/// <summary>
		/// Quoted-Printableの符号化を表します。
		/// </summary>
		Quoted_Printable,

		/// <summary>
		/// Base64の符号化を表します。
		/// </summary>
		Base64
	}
}
