namespace Telsano.Mail
{
	/// <summary>
	/// 非ASCII文字コードのメールヘッダーをエンコードした結果の符号化の種類
	/// </summary>
	public enum AwHeaderEncodingType
    {
		/// <summary>
		/// Quoted-Printableの符号化を表します。
		/// </summary>
		Q,

		/// <summary>
		/// Base64の符号化を表します。
		/// </summary>
		B,
		
		/// <summary>
		/// RFC2231の符号化を表します。
		/// </summary>
		RFC2231
	}
}
