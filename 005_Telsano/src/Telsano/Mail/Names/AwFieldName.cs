using System;

namespace Telsano.Mail.Names
{
	/// <summary>ﾒｰﾙ及びﾆｭｰｽﾞのFieldを識別するための識別名の定数。<br />ほぼ，RFCで規定されている表記。</summary>
	public class AwFieldName
	{
		/// <summary>識別名</summary>
		public const string From = "From";
		/// <summary>識別名</summary>
		public const string Sender = "Sender";
		/// <summary>識別名</summary>
		public const string Reply_To = "Reply-To";
		/// <summary>識別名</summary>
		public const string To = "To";
		/// <summary>識別名</summary>
		public const string Cc = "Cc";
		/// <summary>識別名</summary>
		public const string Bcc = "Bcc";
		/// <summary>識別名</summary>
		public const string Subject = "Subject";
		/// <summary>識別名</summary>
		public const string Date = "Date";
		/// <summary>識別名</summary>
		public const string Message_Id = "Message-Id";
		/// <summary>識別名</summary>
		public const string In_Reply_To = "In-Reply-To";
		/// <summary>識別名</summary>
		public const string References = "References";
		/// <summary>識別名</summary>
		public const string Return_Path = "Return-Path";
		/// <summary>識別名</summary>
		public const string Received = "Received";
		/// <summary>識別名</summary>
		public const string MIME_Version = "MIME-Version";
		/// <summary>識別名</summary>
		public const string Content_Type = "Content-Type";
		/// <summary>識別名</summary>
		public const string Content_Transfer_Encoding = "Content-Transfer-Encoding";
		/// <summary>識別名</summary>
		public const string Content_Disposition = "Content-Disposition";
	}

	/// <summary>ﾒｰﾙ及びﾆｭｰｽﾞのFieldを識別するための識別名の小文字定数</summary>
	public class AwFieldNameLower
	{
		/// <summary>小文字識別名</summary>
		public const string From = "from";
		/// <summary>小文字識別名</summary>
		public const string Sender = "sender";
		/// <summary>小文字識別名</summary>
		public const string Reply_To = "reply-to";
		/// <summary>小文字識別名</summary>
		public const string To = "to";
		/// <summary>小文字識別名</summary>
		public const string Cc = "cc";
		/// <summary>小文字識別名</summary>
		public const string Bcc = "bcc";
		/// <summary>小文字識別名</summary>
		public const string Subject = "subject";
		/// <summary>小文字識別名</summary>
		public const string Date = "date";
		/// <summary>小文字識別名</summary>
		public const string Message_Id = "message-id";
		/// <summary>小文字識別名</summary>
		public const string In_Reply_To = "in-reply-to";
		/// <summary>小文字識別名</summary>
		public const string References = "references";
		/// <summary>小文字識別名</summary>
		public const string Return_Path = "return-path";
		/// <summary>小文字識別名</summary>
		public const string Received = "received";
		/// <summary>小文字識別名</summary>
		public const string MIME_Version = "mime-version";
		/// <summary>小文字識別名</summary>
		public const string Content_Type = "content-type";
		/// <summary>小文字識別名</summary>
		public const string Content_Transfer_Encoding = "content-transfer-encoding";
		/// <summary>小文字識別名</summary>
		public const string Content_Disposition = "content-disposition";
	}

	/// <summary>Field情報での任意情報部分に挿入するﾊﾟﾗﾒｰﾀ名の定数</summary>
	public class AwParameterName
	{
		/// <summary>ﾃｷｽﾄﾃﾞｰﾀの場合，指定された文字ｴﾝｺｰﾀﾞに基づいて表示する指定をする場合のﾊﾟﾗﾒｰﾀ名</summary>
		public const string Charset = "charset";
		/// <summary>ﾏﾙﾁﾊﾟｰﾄを分離するのに指定する区分名</summary>
		public const string Boundary = "boundary";
		/// <summary>添付ﾌｧｲﾙ名指定のﾊﾟﾗﾒｰﾀ名</summary>
		public const string Filename = "filename";
		/// <summary>ContentTypeが主用途を兼ねている場合のﾊﾟﾗﾒｰﾀ名</summary>
		public const string Name = "name";
	}

	/// <summary>Content-Typeに指定するﾌｧｲﾙの種別名，つまり主用途名の定数<br />・text(ﾃｷｽﾄ)<br />・image(静止画像)<br />・audio(音声)<br />・video(動画)<br />・application(アプリケーション)<br />・multipart(マルチパート)・・・詳細はRFC2046<br />・message(通信文)参照</summary>
	public class AwContentTypeName
	{
		/// <summary>ﾃｷｽﾄ種類</summary>
		public const string text = "text";
		/// <summary>画像種類</summary>
		public const string image = "image";
		/// <summary>音声種類</summary>
		public const string audio = "audio";
		/// <summary>動画種類</summary>
		public const string video = "video";
		/// <summary>アプリケーション種類</summary>
		public const string application = "application";
		/// <summary>マルチパート種類</summary>
		public const string multipart = "multipart";
		/// <summary>メッセージ種類</summary>
		public const string message = "message";
		/// <summary>プレーンテキスト</summary>
		public const string text_plain = "text/plain";
		/// <summary>ハイパーテキスト</summary>
		public const string text_html = "text/html";
		/// <summary>バイナリデータ</summary>
		public const string application_octet_stream = "application/octet-stream";
		/// <summary>複数の部分から構成</summary>
		public const string multipart_mixed = "multipart/mixed";
		/// <summary>実際に表示に使う部分は1つだけ</summary>
		public const string multipart_alternative = "multipart/alternative";
		/// <summary>メッセージ情報にヘッダが付く形</summary>
		public const string message_rfc822 = "message/rfc822";
	}

	/// <summary>Content-Transfer-Encodingに指定する符号化方式名の定数</summary>
	public class AwContentTransferEncodingName
	{
		/// <summary>7bit-ASCII符号化</summary>
		public const string SevenBit = "7bit";
		/// <summary>8bit-アスキー以上のコードの符号化</summary>
		public const string EightBit = "8bit";
		/// <summary>バイナリデータ</summary>
		public const string Binary = "binary";
		/// <summary>quoted-printable符号化</summary>
		public const string Quoted_Printable = "quoted-printable";
		/// <summary>Base64符号化</summary>
		public const string Base64 = "base64";
	}

	/// <summary>文字ｴﾝｺｰﾃﾞｨﾝｸﾞの種類名の定数</summary>
	public class AwCharsetName
	{
		/// <summary>アスキー符号化</summary>
		public const string US_ASCII = "us-ascii";
		/// <summary>ISO 8859-1 符号化</summary>
		public const string ISO_8859_1 = "iso-8859-1";
		/// <summary>ISO 8859-2 符号化</summary>
		public const string ISO_8859_2 = "iso-8859-2";
		/// <summary>ISO 2022 JP 符号化</summary>
		public const string ISO_2022_JP = "iso-2022-jp";
		/// <summary>UTF-7 符号化</summary>
		public const string UTF_7 = "utf-7";
		/// <summary>UTF-8 符号化</summary>
		public const string UTF_8 = "utf-8";
	}

	/// <summary>文字のフィールド情報の符号化方式の種類の定数</summary>
	public class AwFieldEncodingName
	{
		/// <summary>8BitデータをBase64で変換した安全なコードで置き換える変換を示す</summary>
		public const string B = "B";
		/// <summary>8Bitデータをquoted-printableで変換した安全なコードで置き換える変換を示す</summary>
		public const string Q = "Q";
	}
}
