Imports Microsoft.VisualBasic
Imports System
Imports System.Text


Namespace Telsano.Mail

''' <summary>
''' メールメッセージの作成を担当します。
''' </summary>
Public Class AwMessageWrite

	Private Const CRLF  As String = vbCrLf	' 改行


#Region "初期化"

	Private _charsetEnc                As Encoding  = Encoding.ASCII	' 本文文字エンコーディング
	Private _fieldEncodingType         As AwHeaderEncodingType = AwHeaderEncodingType.B	' フィールド値エンコーディング形式
	Private _parameterEncodingType     As AwHeaderEncodingType = AwHeaderEncodingType.RFC2231	' パラメータ値エンコーディング形式
	Private _contentTransferEncodingType As AwContentTransferEncodingType = AwContentTransferEncodingType.SevenBit	' コンテントの転送エンコーディング形式
	''' <summary>
	''' Header token that matches _contentTransferEncodingType; GetMessage chooses the body encoding
	''' by this string rather than by the enum.
	''' </summary>
	Private _contentTransferEncoding As String = "7bit"	' コンテントの転送エンコーディング形式文字列

	''' <summary>
	''' Created by the constructor and filled by callers through the Header and Body properties
	''' before GetMessage reads them.
	''' </summary>
	Private _header          As AwHeaderWrite	' メールメッセージのヘッダ部
	Private _body            As AwBodyWrite		' メールメッセージの本文部


	''' <summary>
	''' コンストラクタ
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		Me._charsetEnc = Encoding.ASCII
		Me._fieldEncodingType = AwHeaderEncodingType.B
		Me._parameterEncodingType = AwHeaderEncodingType.RFC2231
		Me._contentTransferEncodingType = AwContentTransferEncodingType.SevenBit
		Me._contentTransferEncoding = "7bit"

		Me._header = New AwHeaderWrite()
		' The body object is created after the fields are set, so any parts it builds receive the
		' same charset and encoding settings as this message.
		Me._body = New AwBodyWrite(Me._charsetEnc, Me._fieldEncodingType, Me._parameterEncodingType, Me._contentTransferEncodingType)
	End Sub

	''' <summary>
	''' コンストラクタ（フル）
	''' </summary>
	''' <param name="charsetEnc">本文文字エンコーディング</param>
	''' <param name="fieldEncodingType">フィールド値エンコーディング形式</param>
	''' <param name="parameterEncodingType">パラメータ値エンコーディング形式</param>
	''' <param name="contentTransferEncodingType">コンテントの転送エンコーディング形式</param>
	''' <remarks></remarks>
	Public Sub New(	byval charsetEnc			        As Encoding,  _
					byval fieldEncodingType                As AwHeaderEncodingType,  _
					byval parameterEncodingType            As AwHeaderEncodingType,  _
					byval contentTransferEncodingType As AwContentTransferEncodingType)
		Me._charsetEnc = charsetEnc
		Me._fieldEncodingType = fieldEncodingType
		Me._parameterEncodingType = parameterEncodingType
		Me._contentTransferEncodingType = contentTransferEncodingType

		' Maps the enum to its header token; a value outside these five cases keeps the field
		' initializer "7bit".
		Select Case (Me._contentTransferEncodingType)
		Case AwContentTransferEncodingType.SevenBit
			Me._contentTransferEncoding = "7bit"
		Case AwContentTransferEncodingType.EightBit
			Me._contentTransferEncoding = "8bit"
		Case AwContentTransferEncodingType.Binary
			Me._contentTransferEncoding = "binary"
		Case AwContentTransferEncodingType.Quoted_Printable
			Me._contentTransferEncoding = "quoted-printable"
		Case AwContentTransferEncodingType.Base64
			Me._contentTransferEncoding = "base64"
		End Select

		Me._header = New AwHeaderWrite()
		' Created last so the body receives the settings passed to this constructor rather than
		' the field defaults.
		Me._body = New AwBodyWrite(Me._charsetEnc, Me._fieldEncodingType, Me._parameterEncodingType, Me._contentTransferEncodingType)
	End Sub

#End Region


#Region "メールメッセージの作成"

	''' <summary>
	''' メールメッセージの作成に使用するヘッダを取得します。
	''' </summary>
	''' <value>メールメッセージの作成に使用するヘッダ</value>
	''' <remarks></remarks>
	Public ReadOnly Property Header() As AwHeaderWrite
		Get
			Return Me._header
		End Get
	End Property

	''' <summary>
	''' メールメッセージの作成に使用する本文を取得します。
	''' </summary>
	''' <value>メールメッセージの作成に使用する本文</value>
	''' <remarks></remarks>
	Public ReadOnly Property Body() As AwBodyWrite
		Get
			Return Me._body
		End Get
	End Property

	''' <summary>
	''' メールメッセージを作成します。
	''' </summary>
	''' <returns>作成されたメールメッセージ</returns>
	''' <remarks></remarks>
	Public Function GetMessage() As String
		Dim sb As New StringBuilder()
		Dim tb As New StringBuilder()
		Dim str As String
		' A new GUID string on each call serves as the default multipart boundary; a boundary
		' parameter in an additional Content-Type field replaces it below.
		Dim boundary As String = Guid.NewGuid().ToString()

		' ヘッダ
		If (Me._header.Date <> "") Then sb.Append("Date: " + Me._header.Date + CRLF)
		If (Me._header.Subject <> "") Then
			' The whole "Subject: ..." line is encoded so folding takes the field name's length
			' into account, while address fields below encode only the value and prepend the name
			' afterwards.
			str = "Subject: " + Me._header.Subject
			str = AwMessageProcessing.ConvertToFoldedEncodedField(str, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append(str + CRLF)
		End If
		If (Me._header.From     <> "") Then
			' Only non-empty header values produce a line, and the lines are written in this fixed
			' order.
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.From, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("From: " + str + CRLF)
		End If
		If (Me._header.Sender     IsNot  "") Then
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.[Sender], Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("Sender: " + str + CRLF)
		End If
		If (Me._header.To       <> "") Then
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.To, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("To: " + str + CRLF)
		End If
		If (Me._header.Cc       <> "") Then
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Cc, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("Cc: " + str + CRLF)
		End If
		If (Me._header.Bcc      <> "") Then
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Bcc, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("Bcc: " + str + CRLF)
		End If
		If (Me._header.Reply_To <> "") Then
			str = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Reply_To, Me._charsetEnc, Me._fieldEncodingType)
			sb.Append("Reply-To: " + str + CRLF)
		End If
		' Message-Id, In-Reply-To and References are written verbatim with no encoding or folding.
		If (Me._header.Message_Id <> "") Then sb.Append("Message-Id: " + Me._header.Message_Id + CRLF)
		If (Me._header.In_Reply_To <> "") Then sb.Append("In-Reply-To: " + Me._header.In_Reply_To + CRLF)
		If (Me._header.References IsNot  "") Then sb.Append("References: "  + Me._header.References + CRLF)
		sb.Append("MIME-Version: 1.0" + CRLF)

		' With no parts the message is single-part text/plain, naming the charset by its WebName,
		' for example "utf-8" for Encoding.UTF8.
		If (Me._body.PartMessages Is  Nothing) Then
			sb.Append("Content-Type: text/plain; charset=" + """" + Me._charsetEnc.WebName + """" + CRLF)
			sb.Append("Content-Transfer-Encoding: " + Me._contentTransferEncoding + CRLF)
		Else
			' The multipart branch writes no Content-Transfer-Encoding line for the message as a
			' whole.
			sb.Append("Content-Type: multipart/mixed; boundary=" + """" + boundary + """" + CRLF)
		End If

		' 追加のフィールド情報
		If (Me._header.AdditionalFields IsNot  Nothing) Then
			' Additional fields are written raw after the generated ones, each followed by CRLF.
			For i As Integer = 0 To Me._header.AdditionalFields.Length - 1
				Dim str4 As String = Me._header.AdditionalFields(i)
				sb.Append(str4 + CRLF)

				' The field name is lowercased first, so "Content-Type" and "CONTENT-TYPE" both
				' match; an empty or absent boundary parameter leaves the GUID boundary unchanged.
				If (AwMessageProcessing.GetFieldName(str4).ToLower() = "content-type") Then
					Dim ct As String = AwMessageProcessing.GetParameterValue(str4, "boundary")
					If (ct <> "") Then boundary = ct
				End If
			Next
		End If

		' 本文
		If (Me._body.PartMessages Is  Nothing) Then
			Dim srcEnc      As Encoding = Me._charsetEnc
			Dim bodyEncode As Encoding = Me._charsetEnc
			' Source and target encodings are the same object, so Encoding.Convert returns bytes
			' equal to srcByte; the text is turned into bytes of the message charset.
			Dim srcByte    As Byte()   = srcEnc.GetBytes(Me._body.DisplayText)
			Dim bodyByte   As Byte()   = Encoding.Convert(srcEnc, bodyEncode, srcByte)

			Dim str2 As String = ""
			' Only the two tokens "quoted-printable" and "base64" change the text; 7bit, 8bit and
			' binary decode the bytes straight back into a string.
			Select Case (Me._contentTransferEncoding)
			Case "quoted-printable"
				Dim quoted As New ExEncoding.AwQuotedPrintable()
				str2 = quoted.EncodeFromString(bodyEncode.GetString(bodyByte), bodyEncode)
			Case "base64"
				' Base64 works on the raw bytes, and the helper folds the result into lines.
				str2 = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(bodyByte)
			Case Else
				str2 = bodyEncode.GetString(bodyByte)
			End Select
			' Applied only in the single-part path; multipart parts below are appended without
			' this step.
			str2 = AwMessageProcessing.ConvertToDoubleDotStart(str2)
			tb.Append(str2)

		Else
			' The preamble is written before the first boundary line.
			tb.Append("This is a multi-part message in MIME format." + CRLF + CRLF)

			For i As Integer = 0 To Me._body.PartMessages.Length - 1
				' Each part is preceded by a "--boundary" line and followed by CRLF, then the
				' closing "--boundary--" line ends the body; with boundary "abc" and one part P
				' this yields "--abc", P, "--abc--" on separate lines.
				tb.Append("--" + boundary + CRLF)
				tb.Append(Me._body.PartMessages(i) + CRLF)
			Next
			tb.Append("--" + boundary + "--" + CRLF)
		End If

		' Every header line already ends in CRLF, so this extra CRLF forms the blank line that
		' separates the header from the body.
		Return sb.ToString() + CRLF + tb.ToString()
	End Function

#End Region

End Class ' AwMessageWrite
End Namespace
