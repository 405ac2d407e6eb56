' Builds an outgoing mail message as text: callers fill in the Header and Body objects, then call
' GetMessage to assemble them. The constructors fix the charset, the header encoding types and the
' content transfer encoding, and hand the same settings to the body object. GetMessage writes each
' standard field that is set, then MIME-Version and a Content-Type chosen by whether the body has
' part messages, then any extra fields as given, a blank line and the body. A single-part body is
' transfer-encoded here; part messages are joined with a boundary, which an extra Content-Type
' field may replace.
Imports Telsano.ExEncoding
Namespace Telsano.Mail
''' <summary>
''' メール（メッセージ）の作成を補助します。作成したメッセージ（英数字のテキスト文字列）は GetMessage() メソッドで取り出せます。
''' </summary>
''' <remarks></remarks>
Public Class AwMessageWrite
    ''' <summary>区切り文字（CRLF）</summary>
    Const CRLF As String = ChrW(13) & ChrW(10)
    ''' <summary>ヘッダーのフィールド値に使用する文字セット。</summary>
    Private _charsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ''' <summary>フィールド値のエンコード方式。</summary>
    Private _fieldEncodingType As AwHeaderEncodingType = AwHeaderEncodingType.B
    ''' <summary>パラメーター値のエンコード方式。</summary>
    Private _parameterEncodingType As AwHeaderEncodingType = AwHeaderEncodingType.RFC2231
    ''' <summary>コンテントのエンコードタイプ。</summary>
    Private _contentTransferEncodingType As AwContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
    ''' <summary>メールヘッダーの Encode オプション用の文字列。</summary>
    Private _contentTransferEncoding As String = "7bit"
    ''' <summary>メールヘッダーのクラス。</summary>
    Private _header As AwHeaderWrite
    ''' <summary>メールボディーのクラス。</summary>
    Private _body As AwBodyWrite

    ''' <summary>
    ''' AwMessageWrite クラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <remarks>デフォルトの省略時には、
    ''' 「ASCII , AwHeaderEncodingType.B , AwHeaderEncodingType.RFC2231 , AwContentTransferEncodingType.SevenBit」が指定されます。
    ''' SevenBit 以外の指定を行う場合には AwMessageWrite(
    ''' ByVal charsetEnc As System.Text.Encoding ,
    ''' ByVal fieldEncodingType As AwHeaderEncodingType ,
    ''' ByVal parameterEncodingType As AwHeaderEncodingType ,
    ''' ByVal contentTransferEncodingType As AwContentTransferEncodingType ) を使用します。</remarks>
    Public Sub New()
        ' 7bitであることを宣言（通常は SevenBit で問題ない）
        Me._charsetEnc = System.Text.Encoding.ASCII
        Me._fieldEncodingType = AwHeaderEncodingType.B
        Me._parameterEncodingType = AwHeaderEncodingType.RFC2231
        Me._contentTransferEncodingType = AwContentTransferEncodingType.SevenBit
        ' The string must match _contentTransferEncodingType, because GetMessage writes this
        ' string into Content-Transfer-Encoding and chooses the body encoding by comparing against
        ' it.
        Me._contentTransferEncoding = "7bit"

        Me._header = New AwHeaderWrite()
        ' The body receives the same four settings the message uses.
        Me._body = New AwBodyWrite(_charsetEnc, _fieldEncodingType, _parameterEncodingType, _contentTransferEncodingType)
    End Sub
    ''' <summary>
    ''' AwMessageWrite クラスの新しいインスタンスを初期化します。
    ''' </summary>
    ''' <param name="charsetEnc">フィールド値に使用する文字セットを、System.Text.Encoding 形式で指定します。</param>
    ''' <param name="fieldEncodingType">非 ASCII コードなフィールド値に対して適用するエンコードタイプを指定します。</param>
    ''' <param name="parameterEncodingType">非 ASCII コードな addr-spec のパラメータ部分に対して適用するエンコードタイプを指定します。</param>
    ''' <param name="contentTransferEncodingType">コンテントのエンコードタイプを指定します。 7bit か 8bit か binary か base64 か quoted-printable を指定します。（指定した値は Content-Transfer-Encoding に設定され、 base64 や quoted-printable の場合はデータを Encode します。）</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal charsetEnc As System.Text.Encoding, _
                   ByVal fieldEncodingType As AwHeaderEncodingType, _
                   ByVal parameterEncodingType As AwHeaderEncodingType, _
                   ByVal contentTransferEncodingType As AwContentTransferEncodingType)
        Me._charsetEnc = charsetEnc
        Me._fieldEncodingType = fieldEncodingType
        Me._parameterEncodingType = parameterEncodingType
        Me._contentTransferEncodingType = contentTransferEncodingType
        '----------------------------------------
        Select Case Me._contentTransferEncodingType
            ' Maps the enum to the token written in Content-Transfer-Encoding; a value not listed
            ' here leaves the field at its initializer "7bit".
            Case AwContentTransferEncodingType.SevenBit
                ' 7bitであることを宣言
                Me._contentTransferEncoding = "7bit"
            Case AwContentTransferEncodingType.EightBit
                Me._contentTransferEncoding = "8bit"
            Case AwContentTransferEncodingType.Binary
                Me._contentTransferEncoding = "binary"
            ' GetMessage compares against this exact hyphenated token to apply quoted-printable
            ' encoding to the text body.
            Case AwContentTransferEncodingType.Quoted_Printable
                Me._contentTransferEncoding = "quoted-printable"
            ' GetMessage compares against "base64" to fold the charset bytes into base64 lines.
            Case AwContentTransferEncodingType.Base64
                Me._contentTransferEncoding = "base64"
        End Select

        ' The header starts empty; every field is set afterwards by the caller through the Header
        ' property.
        Me._header = New AwHeaderWrite()
        Me._body = New AwBodyWrite(_charsetEnc, _fieldEncodingType, _parameterEncodingType, _contentTransferEncodingType)
    End Sub

    ''' <summary>
    ''' メールのヘッダー部分。
    ''' （MIME-Version: 1.0 など）
    ''' </summary>
    ''' <remarks>Content-Type と Content-Transfer-Encoding の各項目は、
    ''' 当クラス内のメソッド側で自動的に設定されます（トップレベルの MIME タイプを MIME エンティティのボディー部分にあわせて自動的に設定されます）。
    ''' それ以外の項目については、必要に応じて設定を行う必要があります。</remarks>
    Public ReadOnly Property Header() As AwHeaderWrite
        Get
            ' Returns the same instance each time, so fields set through it are the ones
            ' GetMessage reads.
            Return Me._header
        End Get
    End Property
    ''' <summary>
    ''' メールのボディー部分。
    ''' （本文や添付ファイルなど。）
    ''' </summary>
    Public ReadOnly Property Body() As AwBodyWrite
        Get
            Return Me._body
        End Get
    End Property

    ''' <summary>
    ''' メッセージを返します。
    ''' ヘッダー部分と改行文字とボディー部分を結合し、返します。
    ''' </summary>
    ''' <returns>ヘッダー部分と改行文字とボディー部分を結合したメッセージです。</returns>
    ''' <remarks>
    ''' メールのヘッダー部分は、AwMessageWrite.Header プロパティーに対して各項目を設定してください。
    ''' メールのボディー部分は、AwMessageWrite.Body プロパティーに対して各項目を設定してください。
    ''' 情報を設定後、GetMessage() にてメールの内容を取得してください。
    ''' </remarks>
    Public Function GetMessage() As String
        Dim fieldStr As String
        '------------------------------------
        Dim strHeader As New System.Text.StringBuilder()
        ' Header and body go into separate builders and are joined only at the end, so the
        ' boundary can still change after the header's Content-Type line is written.
        Dim strBody As New System.Text.StringBuilder()
        '------------------------------------
        Dim boundary As String = Guid.NewGuid().ToString()

        '------------------------------------

        If Not Me._header.Date = "" Then
            ' Date is copied as given, with no encoding or folding, so it must already be in its
            ' final form.
            strHeader.Append("Date: " & Me._header.Date & CRLF)
        End If

        If Not Me._header.Subject = "" Then
            fieldStr = "Subject: " & Me._header.Subject
            ' Unlike the address fields, the field name goes in together with the value, so the
            ' whole "Subject: ..." line is encoded and folded.
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedField(fieldStr, _
                                                                       Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append(fieldStr & CRLF)
        End If

        If Not Me._header.From = "" Then
            ' For address fields only the value is converted; the field name is prefixed after
            ' conversion.
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.From, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("From: " & fieldStr & CRLF)
        End If

        If Not Me._header.Sender Is "" Then  '存在しない場合は本文に出力しない
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Sender, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("Sender: " & fieldStr & CRLF)
        End If

        If Not Me._header.To = "" Then
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.To, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("To: " & fieldStr & CRLF)
        End If

        If Not Me._header.Cc = "" Then
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Cc, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("Cc: " & fieldStr & CRLF)
        End If

        If Not Me._header.Bcc = "" Then
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Bcc, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("Bcc: " & fieldStr & CRLF)
        End If

        If Not Me._header.Reply_To = "" Then
            fieldStr = AwMessageProcessing.ConvertToFoldedEncodedAddressFieldValue(Me._header.Reply_To, _
                                                                                   Me._charsetEnc, Me._fieldEncodingType)
            strHeader.Append("Reply-To: " & fieldStr & CRLF)
        End If

        ' Message-Id, In-Reply-To and References are written verbatim, with no encoding.
        If Not Me._header.Message_Id = "" Then
            strHeader.Append("Message-Id: " & Me._header.Message_Id & CRLF)
        End If

        If Not Me._header.In_Reply_To = "" Then
            strHeader.Append("In-Reply-To: " & Me._header.In_Reply_To & CRLF)
        End If

        If Not Me._header.References Is "" Then  '存在しない場合は本文に出力しない
            strHeader.Append("References: " & Me._header.References & CRLF)
        End If

        ' MIME-Version is written on every message, after the optional fields and before the
        ' content fields.
        strHeader.Append("MIME-Version: 1.0" & CRLF)
        '---------------------------
        If Me._body.PartMessages Is Nothing Then
            ' With no part messages the message is a single text/plain entity; the charset
            ' parameter is the encoding's WebName, for example "us-ascii" for the default ASCII.
            strHeader.Append("Content-Type: text/plain; charset=""" & _
                             Me._charsetEnc.WebName & """" & CRLF)

            strHeader.Append("Content-Transfer-Encoding: " & _
                             Me._contentTransferEncoding & CRLF)
        Else
            ' For multipart, no top-level Content-Transfer-Encoding is written; the part messages
            ' are appended as given below.
            strHeader.Append("Content-Type: multipart/mixed; boundary=""" & _
                             boundary & """" & CRLF)
        End If
        '---------------------------

        If Not Me._header.AdditionalFields Is Nothing Then
            Dim encField, fieldName As String
            For i As Integer = 0 To Me._header.AdditionalFields.Length - 1
                encField = Me._header.AdditionalFields(i)
                ' Extra fields are appended exactly as stored, after the generated ones, so they
                ' must already be encoded and folded.
                strHeader.Append(encField & CRLF)
                '------------------
                If AwMessageProcessing.GetFieldName(encField).ToLower() = "content-type" Then
                    'Content-Type の場合は、boundary パラメーターがあれば境界文字列として使用する
                    fieldName = AwMessageProcessing.GetParameterValue(encField, "boundary")
                    If Not fieldName = "" Then
                        ' A non-empty boundary parameter from an extra Content-Type field replaces
                        ' the generated GUID for every separator line in the body.
                        boundary = fieldName
                    End If
                End If
                '------------------
            Next
        End If

        '---------------------------
        If Me._body.PartMessages Is Nothing Then
            ' DisplayText is converted to the target charset.
            Dim srUni As System.Text.Encoding = Me._charsetEnc
            Dim srcCharset As System.Text.Encoding = Me._charsetEnc
            Dim uniBinary As Byte() = srUni.GetBytes(Me._body.DisplayText)
            ' charsetBinary holds DisplayText as bytes in the charset given to the constructor;
            ' characters that charset cannot represent follow that Encoding's fallback.
            Dim charsetBinary As Byte() = System.Text.Encoding.Convert(srUni, srcCharset, uniBinary)

            Dim encText As String = ""
            ' Selection is by string, so only "quoted-printable" and "base64" transform the text;
            ' "7bit", "8bit" and "binary" fall to Case Else.
            Select Case Me._contentTransferEncoding
                Case "quoted-printable"
                    Dim ece As New AwQuotedPrintable()
                    encText = ece.EncodeFromString(srcCharset.GetString(charsetBinary), srcCharset)
                Case "base64"
                    encText = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(charsetBinary)
                Case Else
                    ' For 7bit, 8bit and binary the text goes out as the charset decodes its own
                    ' bytes, with no transfer encoding.
                    encText = srcCharset.GetString(charsetBinary)
            End Select

            '先頭のドットはダブルドットにする
            encText = AwMessageProcessing.ConvertToDoubleDotStart(encText)

            strBody.Append(encText)
        Else
            ' The preamble text comes before the first boundary and is followed by a blank line.
            strBody.Append("This is a multi-part message in MIME format." & CRLF & CRLF)
            '-----------------------------------
            For i As Integer = 0 To Me._body.PartMessages.Length - 1
                'パート分割文字列を追加
                strBody.Append("--" & boundary & CRLF)

                ' Each part is preceded by its delimiter line and followed by CRLF; with boundary
                ' "abc" the body reads "--abc" CRLF part1 CRLF "--abc" CRLF part2 CRLF "--abc--"
                ' CRLF.
                strBody.Append(Me._body.PartMessages(i) & CRLF)
            Next
            '終端を示す、任意の境界文字列の末尾に--という文字を追加する
            strBody.Append("--" & boundary & "--" & CRLF)
        End If

        ' Every header line already ends in CRLF, so the one extra CRLF produces the empty line
        ' that separates header from body; for "MIME-Version: 1.0" CRLF plus this CRLF, the body
        ' starts right after the blank line.
        Return strHeader.ToString() & CRLF & strBody.ToString()
    End Function
End Class
End Namespace
