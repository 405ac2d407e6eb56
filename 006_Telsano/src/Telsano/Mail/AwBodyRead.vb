' Decodes one MIME body from its raw text plus the Content-Type, Content-Transfer-Encoding and
' Content-Disposition header values. Each constructor pulls the charset, filename and boundary
' parameters out of those values, picks a text encoding, and then calls analyze, which fills the
' public results once; nothing is recomputed later. A body with no boundary parameter is handled
' as a single part: the terminating period line is removed, the transfer encoding is undone into
' BinaryValue, and DisplayText is produced unless a filename is given. A body with a boundary is
' split into parts, each parsed by its own AwMessageRead, and DisplayText comes from the first
' part without a filename.
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telsano.ExEncoding

Namespace Telsano.Mail
''' -------------------------------------------------------------------
''' <summary>
''' The Body class stores body data.
''' </summary>
''' -------------------------------------------------------------------
Public Class AwBodyRead
    Private Const CRLF As String = ControlChars.CrLf

    ' Fields ----------------------------------------------------------

    Private _bodyText As String = ""

    '[o] Header object ==============

    Private _content_Type As String = ""
    Private _content_Transfer_Encoding As String = ""
    ''' <summary>
    ''' Fallback encoding, used when Content-Type has no charset parameter or names one that
    ''' Encoding.GetEncoding rejects; it is also handed to every part of a multipart body.
    ''' </summary>
    Private _defaultCharsetEnc As Encoding = Encoding.ASCII

    Private _boundary As String = ""
    Private _filename As String = ""

    '[o] Charset, String ============
    Private _charsetEnc As Encoding = Encoding.ASCII

    '[o] Decoded(Original) ==============

    ' Readed display string.
    Private _displayText As String = ""

    ' Readed binary value.
    Private _binaryValue() As Byte = Nothing

    '[o] Multipart message value ========
    Private _partMessages() As AwMessageRead = Nothing
    ''' <summary>
    ''' Raw text of each part between delimiter lines, index-aligned with _partMessages; both stay
    ''' Nothing for a single-part body.
    ''' </summary>
    Private _partMessagesText() As String = Nothing


    ' Constructors ----------------------------------------------------
    Public Sub New(ByVal bodyText As String, _
            ByVal content_Type As String, _
            ByVal content_Transfer_Encoding As String, _
            ByVal content_Disposition As String)

        _bodyText = bodyText
        _content_Type = content_Type
        _content_Transfer_Encoding = content_Transfer_Encoding
        ' With the ASCII default, bytes above 127 decode as question marks when no usable charset
        ' is given.
        _defaultCharsetEnc = Encoding.ASCII

        Dim charsetString As String = _
                AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        _filename = _
                AwMessageProcessing.GetParameterValue(content_Disposition, "filename")
        _boundary = _
                AwMessageProcessing.GetParameterValue(_content_Type, "boundary")
        If charsetString <> "" Then
            Try
                ' GetEncoding throws for names it does not know; the bare Catch turns any such
                ' failure into the fallback encoding instead of failing construction.
                _charsetEnc = Encoding.GetEncoding(charsetString)
            Catch
                _charsetEnc = _defaultCharsetEnc
            End Try
        Else
            _charsetEnc = _defaultCharsetEnc
        End If

        ' analyze must run last, because it reads _charsetEnc, _filename and _boundary.
        analyze()
    End Sub

    ''' <summary>
    ''' Same steps as the constructor above, except that the caller supplies the fallback encoding
    ''' used for a missing or unknown charset and passed on to parts.
    ''' </summary>
    Public Sub New(ByVal bodyText As String, _
            ByVal content_Type As String, _
            ByVal content_Transfer_Encoding As String, _
            ByVal content_Disposition As String, _
            ByVal defaultCharsetEnc As Encoding)

        _bodyText = bodyText
        _content_Type = content_Type
        _content_Transfer_Encoding = content_Transfer_Encoding
        _defaultCharsetEnc = defaultCharsetEnc

        Dim charsetString As String = _
                AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        _filename = _
                AwMessageProcessing.GetParameterValue(content_Disposition, "filename")
        _boundary = _
                AwMessageProcessing.GetParameterValue(_content_Type, "boundary")
        If charsetString <> "" Then
            Try
                _charsetEnc = Encoding.GetEncoding(charsetString)
            Catch
                _charsetEnc = defaultCharsetEnc
            End Try
        Else
            _charsetEnc = defaultCharsetEnc
        End If

        analyze()
    End Sub


    ' Properties --------------------------------------------------------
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


    ' Methods -----------------------------------------------------------
    Private Sub analyze()
        ' An empty body leaves DisplayText empty and BinaryValue, PartMessages and
        ' PartMessagesText as Nothing.
        If _bodyText = "" Then
            Exit Sub
        End If
        Dim work_body As String = _bodyText

        '[*] Single part message ========
        If "--" & _boundary = "--" Then

            ' Everything from the first CRLF, dot, CRLF onward is dropped, so abc CRLF . CRLF xyz
            ' becomes abc; a body that instead ends in CRLF and a dot has its trailing dots, then
            ' LFs, then CRs trimmed, so abc CRLF . becomes abc.
            If work_body.IndexOf(CRLF & "." & CRLF) >= 0 Then
                ' Removed Period line.
                work_body = work_body.Substring(0, work_body.IndexOf(CRLF & "." & CRLF))

            ElseIf work_body.EndsWith(CRLF & ".") Then
                work_body = work_body.TrimEnd("."c)
                work_body = work_body.TrimEnd(ControlChars.Lf)
                work_body = work_body.TrimEnd(ControlChars.Cr)
            End If

            If _content_Transfer_Encoding.ToLower() <> "base64" Then
                work_body = AwMessageProcessing.ConvertToSingleDotStart(work_body)
            End If

            ' Without a filename the decoded bytes are turned into DisplayText with the charset
            ' encoding; with a filename only BinaryValue is filled and DisplayText stays empty.
            If _filename = "" Then
                Try
                    Select Case _content_Transfer_Encoding.ToLower()
                        Case "base64"
                            _binaryValue = Convert.FromBase64String(work_body)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                        Case "quoted-printable"
                            Dim quotedPrintable As New AwQuotedPrintable()
                            _binaryValue = quotedPrintable.DecodeToBytes(work_body)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                        Case Else
                            ' For any other encoding token the text is round-tripped through the
                            ' charset, so characters it cannot represent come back changed, for
                            ' example as question marks under ASCII.
                            _binaryValue = _charsetEnc.GetBytes(work_body)
                            _displayText = _charsetEnc.GetString(_binaryValue)
                    End Select
                Catch
                    ' Invalid base64, or any other decoding failure, leaves BinaryValue as Nothing
                    ' and shows the undecoded text as it is.
                    _binaryValue = Nothing
                    _displayText = work_body
                End Try

                ' Runs after the Try, so HTML is converted to plain text even when decoding failed
                ' and the raw text is being shown.
                If _content_Type.ToLower().StartsWith("text/html") = True Then
                    _displayText = AwMessageProcessing.ConvertHtmlToNormalText(_displayText)
                End If
            Else
                Try
                    Select Case _content_Transfer_Encoding.ToLower()
                        Case "base64"
                            _binaryValue = Convert.FromBase64String(work_body)
                            _displayText = ""
                        Case "quoted-printable"
                            Dim quotedPrintable As New AwQuotedPrintable()
                            _binaryValue = quotedPrintable.DecodeToBytes(work_body)
                            _displayText = ""
                        Case Else
                            _binaryValue = _charsetEnc.GetBytes(work_body)
                            _displayText = ""
                    End Select
                Catch
                    _binaryValue = Nothing
                    _displayText = ""
                End Try
            End If

            _partMessagesText = Nothing

            '[*] Multi part message ========
        Else
            Dim regexEscaped As String = _
                    Telsano.Utility.AwRegex.ConvertToEscapedRegexText("--" & _boundary)
            ' Matches a whole delimiter line, with a CRLF before and after; the pattern is built
            ' from the escaped form of the boundary text, not the raw form.
            Dim partMessagesRule As New System.Text.RegularExpressions.Regex(CRLF & regexEscaped & CRLF)
            Dim finishPosizion As Integer = work_body.IndexOf(CRLF & "--" & _boundary & "--")
            ' The start is the first character after the first delimiter line, and the end is the
            ' CRLF before the closing delimiter, so the preamble and epilogue are left out. With
            ' boundary b and body --b CRLF A CRLF --b CRLF B CRLF --b--, the start is 0+3+2=5, the
            ' end is 14 and takeCount is 9; the slice A CRLF --b CRLF B splits into A and B.
            Dim starterPosizion As Integer = _
                    work_body.IndexOf("--" & _boundary) + _
                    ("--" & _boundary).Length + CRLF.Length
            Dim takeCount As Integer = finishPosizion - starterPosizion

            ' A missing closing delimiter makes finishPosizion -1 and takeCount negative, so
            ' nothing is parsed and PartMessages stays Nothing.
            If starterPosizion >= 0 AndAlso takeCount > 0 Then
                Dim tempString As String = work_body.Substring(starterPosizion, takeCount)
                _partMessagesText = partMessagesRule.Split(tempString)
                Dim textLength As Integer = _partMessagesText.Length

                '[*] Create part message ========
                Dim isSkiped As Boolean = False
                _partMessages = New AwMessageRead(textLength - 1) {}
                Dim i As Integer
                For i = 0 To textLength - 1
                    ' Each part gets the fallback encoding, not this body's charset. The first
                    ' part whose header has no filename supplies DisplayText, and isSkiped stops
                    ' later parts from replacing it.
                    _partMessages(i) = New AwMessageRead(_partMessagesText(i), _defaultCharsetEnc)
                    If Not isSkiped AndAlso _partMessages(i).Header.Filename = "" Then
                        _displayText = _partMessages(i).Body.DisplayText
                        isSkiped = True
                    End If
                Next
            End If
        End If

    End Sub

End Class
End Namespace
