' Decodes one MIME body into readable text, raw bytes, or a list of sub-parts. It works from the
' body's raw text and its Content-Type, Content-Transfer-Encoding and Content-Disposition values.
' Both constructors store these inputs, read the charset, filename and boundary parameters,
' resolve the charset to an Encoding, and then call analyze. analyze fills the result fields once,
' and the read-only properties only return them. An empty boundary sends analyze down the
' single-part path (terminator removal, dot-unstuffing, transfer decoding, HTML-to-text); a
' non-empty one splits the body and builds an AwMessageRead for each piece.
Option Explicit On
Option Strict On
Imports Telsano.Utility

Namespace Telsano.Mail

Public Class AwBodyRead

    Private Const CRLF As String = vbCrLf

    ' --------------------------------------------------
    ' * プロパティに必要なメンバー
    Private _bodyText As String = ""
    Private _content_Type As String = ""
    Private _content_Transfer_Encoding As String = ""
    ''' <summary>
    ''' Fallback Encoding used when the Content-Type has no charset or names one GetEncoding
    ''' rejects; it is also passed to every sub-part in the multipart case.
    ''' </summary>
    Private _defaultCharsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ' charset Any enable, Default=ASCII

    ' その他、解析に使うメンバー
    Private _boundary As String = ""
    Private _filename As String = ""
    ''' <summary>
    ''' Encoding that turns decoded bytes into DisplayText and, for 7bit/8bit/binary, turns the text
    ''' into BinaryValue.
    ''' </summary>
    Private _charsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ' charset Any enable, Default=ASCII

    ' 解析結果の格納メンバー
    Private _displayText As String = ""
    ''' <summary>
    ''' These results stay at their initial values when analyze returns early for an empty body.
    ''' </summary>
    Private _binaryValue() As Byte = Nothing
    Private _partMessages() As AwMessageRead = Nothing
    ''' <summary>
    ''' Parallel to _partMessages: element i here is the raw text from which element i there was
    ''' built.
    ''' </summary>
    Private _partMessagesText() As String = Nothing

    ' --------------------------------------------------
    ' コンストラクタ
    Public Sub New( _
            ByVal bodyText As String, _
            ByVal content_Type As String, _
            ByVal content_Transfer_Encoding As String, _
            ByVal content_Disposition As String _
        )
        ' All fields must be set before analyze runs at the end, since analyze reads them instead
        ' of taking arguments.
        _bodyText = bodyText
        _content_Type = content_Type
        _content_Transfer_Encoding = content_Transfer_Encoding
        ' charset Any enable, Default=ASCII
        _defaultCharsetEnc = System.Text.Encoding.ASCII

        Dim strCharset As String = _
            AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        _filename = _
            AwMessageProcessing.GetParameterValue(content_Disposition, "filename")

        _boundary = AwMessageProcessing.GetParameterValue(_content_Type, "boundary")

        ' GetEncoding throws for a charset the platform does not know; the Catch uses the default
        ' instead, so a bad charset does not stop construction.
        If strCharset <> "" Then
            Try
                _charsetEnc = System.Text.Encoding.GetEncoding(strCharset)
            Catch
                _charsetEnc = _defaultCharsetEnc
                ' 既定値  
            End Try
        Else ' strCharset = "" 
            _charsetEnc = _defaultCharsetEnc
            ' 既定値  
        End If ' strCharset <> "" 

        analyze()   ' ボディテキストの解析
    End Sub

    ' --------------------------------------------------
    ' コンストラクタ(defaultCharsetEnc )
    Public Sub New( _
            ByVal bodyText As String, _
            ByVal content_Type As String, _
            ByVal content_Transfer_Encoding As String, _
            ByVal content_Disposition As String, _
            ByVal defaultCharsetEnc As System.Text.Encoding _
        )
        _bodyText = bodyText
        _content_Type = content_Type
        _content_Transfer_Encoding = content_Transfer_Encoding
        ' charset Any enable, Default=ASCII
        _defaultCharsetEnc = defaultCharsetEnc

        Dim strCharset As String = _
            AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        _filename = _
            AwMessageProcessing.GetParameterValue(content_Disposition, "filename")

        _boundary = AwMessageProcessing.GetParameterValue(_content_Type, "boundary")

        If strCharset <> "" Then
            Try
                _charsetEnc = System.Text.Encoding.GetEncoding(strCharset)
            Catch
                _charsetEnc = defaultCharsetEnc
                ' 既定値  
            End Try
        Else ' strCharset = "" 
            _charsetEnc = defaultCharsetEnc
            ' 既定値  
        End If ' strCharset <> "" 

        analyze()   ' ボディテキストの解析
    End Sub

    ' --------------------------------------------------
    ' 読取プロパティ
    Public ReadOnly Property BodyText() As String
        Get
            Return _bodyText
        End Get
    End Property
    Public ReadOnly Property DisplayText() As String
        Get
            Return _displayText
        End Get
    End Property
    Public ReadOnly Property BinaryValue() As Byte()
        Get
            Return _binaryValue
        End Get
    End Property
    Public ReadOnly Property PartMessagesText() As String()
        Get
            Return _partMessagesText
        End Get
    End Property
    Public ReadOnly Property PartMessages() As AwMessageRead()
        Get
            Return _partMessages
        End Get
    End Property

    ' --------------------------------------------------
    ' テキストの意味解析 
    Private Sub analyze()
        ' On an empty body, DisplayText stays "" and both arrays and BinaryValue stay Nothing.
        If _bodyText = "" Then
            Exit Sub
        End If

        Dim s As String = _bodyText
        Dim separator As String = "--" & _boundary

        Dim indexDot As Integer


        ' separator is exactly "--" only when no boundary parameter was found, so the body is
        ' handled as a single part.
        If separator = "--" Then
            ' 単一パートの単一Boundaryパート 
            ' ボディテキストからピリオド一行での区切りを除く 
            indexDot = s.IndexOf(CRLF & ("." & CRLF))
            If 0 <= indexDot Then
                ' " \r\n.\r\n" 
                s = s.Substring(0, indexDot)
            Else
                ' Handles the marker without its final CRLF. Example: "abc\r\n." becomes
                ' "abc\r\n", then "abc\r", then "abc". A whole run of trailing periods is removed,
                ' not just one.
                If s.EndsWith(CRLF & ".") Then
                    ' " \r\n." 
                    s = s.TrimEnd("."c)
                    s = s.TrimEnd(ControlChars.Lf)
                    s = s.TrimEnd(ControlChars.Cr)
                End If
            End If


            ' ドットスタッフィングを除く(Base64以外)  
            If _content_Transfer_Encoding.ToLower <> "base64" Then
                s = AwMessageProcessing.ConvertToSingleDotStart(s)
            End If

            ' Without a filename the part is read as text. Any transfer encoding other than base64
            ' and quoted-printable is taken as plain text and round-tripped through the charset.
            If _filename = "" Then
                Try
                    Select Case _content_Transfer_Encoding.ToLower
                        Case "base64"
                            _binaryValue = System.Convert.FromBase64String(s)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                        Case "quoted-printable"
                            Dim cvt As New ExEncoding.AwQuotedPrintable
                            _binaryValue = cvt.DecodeToBytes(s)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                        Case Else ' 7bit/8bit/binary 
                            _binaryValue = _charsetEnc.GetBytes(s)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                    End Select
                Catch
                    _binaryValue = Nothing
                    _displayText = s
                End Try

                ' The test runs on the Content-Type string itself and ignores case, so "Text/HTML;
                ' charset=..." also qualifies.
                If _content_Type.ToLower.StartsWith("text/html") Then
                    _displayText = AwMessageProcessing.ConvertHtmlToNormalText(_displayText)
                End If
            Else ' _filename <> "" 
                ' filename
                Try
                    ' An attachment yields only bytes; DisplayText is set to "" on every path,
                    ' including failure.
                    Select Case _content_Transfer_Encoding.ToLower
                        Case "base64"
                            _binaryValue = System.Convert.FromBase64String(s)
                            _displayText = ""
                        Case "quoted-printable"
                            Dim cvt As New ExEncoding.AwQuotedPrintable
                            _binaryValue = cvt.DecodeToBytes(s)
                            _displayText = ""
                        Case Else ' 7bit/8bit/binary 
                            _binaryValue = _charsetEnc.GetBytes(s)
                            _displayText = ""
                    End Select
                Catch
                    _binaryValue = Nothing
                    _displayText = ""
                End Try
            End If

            _partMessagesText = Nothing

        Else ' separator <> "--" 
            ' 複数パートのボディテキスト 
            Dim strSeparator As String

            ' Boundaries may contain characters such as '+', '(' or '?' that are regex syntax, so
            ' the separator is converted before the pattern is built.
            strSeparator = AwRegex.ConvertToEscapedRegexText(separator)
            ' The pattern includes the CRLFs around each delimiter line, so the split consumes
            ' them and they do not end up inside the parts.
            Dim separatorRegex As New System.Text.RegularExpressions.Regex(CRLF & (strSeparator & CRLF))

            ' The start is just after the first delimiter and its CRLF, and the end is the CRLF
            ' before "--boundary--". Example with boundary "b" and text
            ' "--b\r\nA\r\n--b\r\nB\r\n--b--": start is 5, the slice is "A\r\n--b\r\nB", and the
            ' split gives "A" and "B". Text before the first delimiter or after the closing one is
            ' ignored.
            Dim IndexStart As Integer = s.IndexOf(separator) + separator.Length + CRLF.Length
            Dim indexEnd As Integer = s.IndexOf(CRLF & (separator & "--"))
            Dim lenght As Integer = indexEnd - IndexStart
            ' Without a closing delimiter, indexEnd is -1 and the length is negative, so nothing
            ' is parsed and PartMessages stays Nothing.
            If 0 <= IndexStart AndAlso 0 < lenght Then
                Dim strPartMessages As String = s.Substring(IndexStart, lenght)
                _partMessagesText = separatorRegex.Split(strPartMessages)
                Dim count As Integer = _partMessagesText.Length
                Dim hasText As Boolean = False
                ReDim _partMessages(count - 1)
                Dim i As Integer
                For i = 0 To count - 1
                    ' 文章部の作成 
                    _partMessages(i) = New AwMessageRead(_partMessagesText(i), _
                                                         _defaultCharsetEnc)
                    ' DisplayText comes from the first part that has no filename. Attachments are
                    ' skipped, later text parts do not overwrite it, and if every part has a
                    ' filename it stays "".
                    If Not hasText AndAlso _partMessages(i).Header.Filename = "" Then
                        ' 最初の１部    
                        _displayText = _partMessages(i).Body.DisplayText
                        hasText = True
                    End If
                Next i
            End If  ' If 0 <= IndexStart AndAlso Lenght > 0 
        End If  ' If separator = "--" 
    End Sub
End Class

End Namespace
