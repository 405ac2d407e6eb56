' Builds the body of an outgoing MIME message as a list of raw part strings. DisplayText holds the
' main text. The first AddPartMessage call made while the list is empty turns that text into a
' text/plain part at index 0, using the charset and transfer encoding chosen at construction, and
' then appends the given part. The file overload builds an attachment part and passes it through
' the string overload, so the same rule applies to it. ClearPartMessage empties the list, so the
' next add rebuilds the text part from the current DisplayText.
Option Explicit On
Option Strict On
Imports System.IO
Imports Telsano.Utility

Namespace Telsano.Mail
Public Class AwBodyWrite

    Private Const CRLF As String = vbCrLf

    ' コンストラクタ
    Public Sub New()
        ' The defaults are an ASCII charset, B encoding for field values, RFC2231 for parameters,
        ' and a 7bit transfer.
        _charsetEnc = System.Text.Encoding.ASCII
        _fieldEncodingType = AwHeaderEncodingType.B
        _parameterEncodingType = AwHeaderEncodingType.RFC2231

        _contentTransferEncodingType = AwContentTransferEncodingType.SevenBit
        _contentTransferEncoding = "7bit"
    End Sub

    ' コンストラクタ 
    Public Sub New( _
                ByVal charsetEnc As System.Text.Encoding, _
                ByVal fieldEncodingType As AwHeaderEncodingType, _
                ByVal parameterEncodingType As AwHeaderEncodingType, _
                ByVal contentTransferEncodingType As AwContentTransferEncodingType _
        )
        _charsetEnc = charsetEnc

        _fieldEncodingType = fieldEncodingType
        _parameterEncodingType = parameterEncodingType

        _contentTransferEncodingType = contentTransferEncodingType

        ' Maps the enum to its header token. A value not listed here keeps the field's initial
        ' "7bit", because field initializers run before the constructor body.
        Select Case _contentTransferEncodingType
            Case AwContentTransferEncodingType.SevenBit
                _contentTransferEncoding = "7bit"
            Case AwContentTransferEncodingType.EightBit
                _contentTransferEncoding = "8bit"
            Case AwContentTransferEncodingType.Binary
                _contentTransferEncoding = "binary"
            Case AwContentTransferEncodingType.Quoted_Printable
                _contentTransferEncoding = "quoted-printable"
            Case AwContentTransferEncodingType.Base64
                _contentTransferEncoding = "base64"
        End Select
    End Sub

    ' --------------------------------------------------
    ' * プロパティに必要なメンバー
    Private _charsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ' デフォルトキャラクタセット
    Private _fieldEncodingType As _
        AwHeaderEncodingType = AwHeaderEncodingType.B
    ' フィールド値のエンコーディング形式
    Private _parameterEncodingType As _
        AwHeaderEncodingType = AwHeaderEncodingType.RFC2231
    ' パラメータ値のエンコーディング形式

    Private _contentTransferEncodingType As _
        AwContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
    Private _contentTransferEncoding As String = "7bit"

    ''' <summary>
    ''' The main text is copied into part 0 only when an add finds the list empty; later changes do
    ''' not reach a part already built.
    ''' </summary>
    Private _displayText As String = ""
    ' 本文
    Private _partMessages() As String = Nothing  ' Mime各パート(未加工)

    ' --------------------------------------------------
    ' プロパティ
    Public Property DisplayText() As String
        Get
            Return _displayText
        End Get
        Set(ByVal Value As String)
            _displayText = Value
        End Set
    End Property
    Public Property PartMessages() As String()
        Get
            Return _partMessages
        End Get
        Set(ByVal Value As String())
            _partMessages = Value
        End Set
    End Property

    ' --------------------------------------------------
    ' Mimeパート(メッセージ部)追加 
    Public Sub AddPartMessage(ByVal partMessage As String)
        Dim src As String
        Dim binData() As Byte
        Dim encFrom As System.Text.Encoding
        Dim encTo As System.Text.Encoding
        Dim result As String

        ' This branch runs on the first add after construction, after PartMessages is set to
        ' Nothing, or after ClearPartMessage.
        If _partMessages Is Nothing Then  ' 本文のMimeパートがまだなら 
            Dim header As String = ""
            Dim body As String
            header &= "Content-Type: text/plain; charset=" & _
                Chr(34) & _charsetEnc.WebName & Chr(34) & CRLF
            header &= "Content-Transfer-Encoding: " & _contentTransferEncoding
            body = ""
            encFrom = System.Text.Encoding.Unicode
            encTo = _charsetEnc
            ' Converts DisplayText's UTF-16 bytes into the target charset. Characters the charset
            ' lacks are replaced by the encoding's fallback, which for ASCII is '?'.
            binData = System.Text.Encoding.Convert(encFrom, encTo, encFrom.GetBytes(_displayText))

            Select Case _contentTransferEncoding
                Case "quoted-printable"
                    Dim coEnc As New ExEncoding.AwQuotedPrintable
                    body = coEnc.EncodeFromString(encTo.GetString(binData), encTo)
                    Exit Select
                Case "base64"
                    body = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(binData)
                    Exit Select
                Case Else
                    body = encTo.GetString(binData)
                    Exit Select
            End Select
            ' ドットスタッフィング
            body = AwMessageProcessing.ConvertToDoubleDotStart(body)
            src = ""
            ' The header ends without a CRLF after the transfer-encoding line. These two CRLFs
            ' close that line and add the blank line that separates headers from body.
            src &= header & CRLF
            src &= CRLF
            src &= body
            result = src

            ' デフォルトで追加
            ReDim Preserve _partMessages(0)
            _partMessages(0) = result
        End If

        ' Grows the list by one and appends at the end, so parts keep the order they were added
        ' in. After the very first call the list holds two entries.
        _partMessages = AwArrayConvert.ConvertArrayLength(_partMessages, _partMessages.Length + 1)
        _partMessages(_partMessages.Length - 1) = partMessage
    End Sub

    ' --------------------------------------------------
    ' Mimeパート(ファイル部)追加 
    Public Sub AddPartMessage(ByVal filePath As String, _
                              ByVal fileEncodingType As AwContentTransferEncodingType)
        Dim src As String = ""
        Dim fileBody As String = ""

        Dim fileName As String = System.IO.Path.GetFileName(filePath)

        Dim contentType As String
        ' The name and filename parameters are each encoded with the charset and parameter
        ' encoding type, then placed on a continuation line that starts with a space.
        Dim str As String = "name=" & _
            Chr(34) & fileName & Chr(34)
        str = AwMessageProcessing.ConvertToFoldedEncodedParameter(str, _charsetEnc, _parameterEncodingType)
        contentType = "Content-Type: application/octet-stream;" & CRLF & _
            " " & str & _
            CRLF

        Dim disposition As String
        str = "filename=" & _
            Chr(34) & fileName & Chr(34)
        str = AwMessageProcessing.ConvertToFoldedEncodedParameter(str, _charsetEnc, _parameterEncodingType)
        disposition = "Content-Disposition: attachment;" & CRLF & _
            " " & str & _
            CRLF

        Dim transferEncoding As String
        ' Only base64 and quoted-printable are accepted; any other choice throws before the file
        ' is read.
        Select Case fileEncodingType
            Case AwContentTransferEncodingType.Base64
                transferEncoding = "Content-Transfer-Encoding: base64"
            Case AwContentTransferEncodingType.Quoted_Printable
                transferEncoding = "Content-Transfer-Encoding: quoted-printable"
            Case Else
                Throw New Exception("Please select Base64 or Quoted-Printable.    ")
        End Select

        fileBody = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, _
            fileEncodingType)
        ' An empty encoded result adds nothing, not even the text part when the list is still
        ' empty.
        If fileBody <> "" Then
            src = contentType & disposition & transferEncoding & _
                CRLF & CRLF & _
                fileBody
            ' Goes through the string overload, so the text part is inserted first if the list is
            ' still empty.
            AddPartMessage(src)
        End If
    End Sub
    ' --------------------------------------------------
    ' Mimeパート(ファイル部)削除 
    Public Sub ClearPartMessage()
        _partMessages = Nothing
    End Sub

End Class
End Namespace
