' Parses a raw mail header block once, at construction, into per-field string properties. Both
' constructors store the text and a fallback encoding, then call analyze. analyze splits the text
' into field lines with AwMessageProcessing.ConvertToFieldArray and routes each line by its
' lower-cased name. It joins repeated To, Cc and Bcc values with commas and collects Received
' values in order. It then derives charset, boundary, name, filename and an Encoding from the
' Content-Type and Content-Disposition values. All properties are read-only, so results are fixed
' after construction, while GetFieldValue re-splits the stored text on each call to look up any
' field by name.
Imports Telsano.Utility
Imports System.Text


Namespace Telsano.Mail
''' <summary>
''' メール読込用ヘッダークラス
''' </summary>
''' <remarks></remarks>
Public Class AwHeaderRead
    'ヘッダーテキスト
    Private _srcText As String = ""
    '通常ヘッダー
    Private _from As String = ""
    Private _sender As String = ""
    Private _reply_To As String = ""
    Private _to As String = ""
    Private _cc As String = ""
    Private _bcc As String = ""
    Private _subject As String = ""
    Private _date As String = ""
    Private _message_Id As String = ""
    Private _in_Reply_To As String = ""
    Private _references As String = ""
    Private _return_Path As String = ""
    ''' <summary>
    ''' Stays Nothing when the header has no Received field; otherwise holds each Received value in
    ''' header order, so index 0 is the topmost one.
    ''' </summary>
    Private _received() As String = Nothing
    '追加ヘッダー
    Private _mime_Version As String = ""
    Private _content_Type As String = ""
    Private _content_Transfer_Encoding As String = ""
    Private _content_Disposition As String = ""
    'フィールド分割
    Private _fields() As String = Nothing
    '最後のReceivedレコード内の受信時間(暫定追加)
    Private _lastReceivedDate As String = ""
    '日本語対応追加分
    Private _charset As String = ""
    Private _boundary As String = ""
    Private _filename As String = ""
    Private _name As String = ""

    ''' <summary>
    ''' Fallback used when Content-Type has no charset or names one GetEncoding rejects; ASCII
    ''' unless the second constructor supplies another.
    ''' </summary>
    Private _defaultCharsetEnc As Encoding = Encoding.ASCII
    ''' <summary>
    ''' Encoding matching the header's charset parameter; analyze overwrites it, but for an empty
    ''' header analyze exits early and this keeps the constructor's value.
    ''' </summary>
    Private _charsetEnc As Encoding = Encoding.ASCII
    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="headerText">ヘッダーテキスト</param>
    Public Sub New(ByVal headerText As String)
        ' Both fields are set before analyze runs because analyze reads _srcText and
        ' _defaultCharsetEnc.
        _srcText = headerText
        _defaultCharsetEnc = Encoding.ASCII
        _charsetEnc = Encoding.ASCII

        '解析実行
        Call analyze()
    End Sub

    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="headerText">ヘッダーテキスト</param>
    ''' <param name="defaultCharsetEnc">デフォルトのキャラクターセット</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal headerText As String, ByVal defaultCharsetEnc As Encoding)
        _srcText = headerText
        ' Both are set to the caller's encoding so CharsetEnc returns it even for an empty header,
        ' where analyze returns before choosing an encoding.
        _defaultCharsetEnc = defaultCharsetEnc
        _charsetEnc = defaultCharsetEnc

        '解析実行
        Call analyze()
    End Sub

#Region "プロパティ"
    'ヘッダーテキスト
    Public ReadOnly Property HeaderText() As String
        Get
            Return _srcText
        End Get
    End Property

    'Fromフィールド内容
    Public ReadOnly Property From() As String
        Get
            Return _from
        End Get
    End Property

    'Senderフィールド内容
    Public ReadOnly Property Sender() As String
        Get
            Return _sender
        End Get
    End Property

    'Reply_Toフィールド内容
    Public ReadOnly Property Reply_To() As String
        Get
            Return _reply_To
        End Get
    End Property

    'Toフィールド内容
    Public ReadOnly Property [To]() As String
        Get
            Return _to
        End Get
    End Property

    'Ccフィールド内容
    Public ReadOnly Property Cc() As String
        Get
            Return _cc
        End Get
    End Property

    'Bccフィールド内容
    Public ReadOnly Property Bcc() As String
        Get
            Return _bcc
        End Get
    End Property

    'Subjectフィールド内容
    Public ReadOnly Property Subject() As String
        Get
            Return _subject
        End Get
    End Property

    'Dateフィールド内容
    Public ReadOnly Property [Date]() As String
        Get
            Return _date
        End Get
    End Property

    'Message_Idフィールド内容
    Public ReadOnly Property Message_Id() As String
        Get
            Return _message_Id
        End Get
    End Property

    'In_Reply_Toフィールド内容
    Public ReadOnly Property In_Reply_To() As String
        Get
            Return _in_Reply_To
        End Get
    End Property

    'Referencesフィールド内容
    Public ReadOnly Property [References]() As String
        Get
            Return _references
        End Get
    End Property

    'Return_Pathフィールド内容
    Public ReadOnly Property Return_Path() As String
        Get
            Return _return_Path
        End Get
    End Property

    'Receivedフィールド内容
    Public ReadOnly Property Received() As String()
        Get
            ' Returns the internal array itself, so changes a caller makes to its elements are
            ' seen by this object too.
            Return _received
        End Get
    End Property

    'MIME_Versionフィールド内容
    Public ReadOnly Property MIME_Version() As String
        Get
            Return _mime_Version
        End Get
    End Property

    'Content_Typeフィールド内容
    Public ReadOnly Property Content_Type() As String
        Get
            Return _content_Type
        End Get
    End Property

    'Content_Transfer_Encodingフィールド内容
    Public ReadOnly Property Content_Transfer_Encoding() As String
        Get
            Return _content_Transfer_Encoding
        End Get
    End Property

    'Content_Dispositionフィールド内容
    Public ReadOnly Property Content_Disposition() As String
        Get
            Return _content_Disposition
        End Get
    End Property

    'フィールド分割
    Public ReadOnly Property Fields() As String()
        Get
            ' Nothing for an empty header; otherwise the field lines exactly as
            ' ConvertToFieldArray returned them, before any Trim.
            Return _fields
        End Get
    End Property

    '最後のReceivedレコード内の受信時間(暫定追加)
    Public ReadOnly Property LastReceivedDate() As String
        Get
            ' Taken from _received(0), the topmost Received value, via GetRfcDateValue; empty when
            ' no Received field exists.
            Return _lastReceivedDate
        End Get
    End Property

    'CharSetプロパティ(暫定追加)
    Public ReadOnly Property Charset() As String
        Get
            Return _charset
        End Get
    End Property

    'Boundaryプロパティ(暫定追加)
    Public ReadOnly Property Boundary() As String
        Get
            Return _boundary
        End Get
    End Property

    'Filenameプロパティ(暫定追加)
    Public ReadOnly Property Filename() As String
        Get
            Return _filename
        End Get
    End Property

    'Nameプロパティ(暫定追加)
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    'CharsetEncプロパティ(暫定追加)
    Public ReadOnly Property CharsetEnc() As Encoding
        Get
            Return _charsetEnc
        End Get
    End Property
#End Region
#Region "メソッド"
    ''' <summary>
    ''' 指定したフィールドの内容を取得する
    ''' </summary>
    ''' <param name="fieldName">フィールド名</param>
    ''' <returns>指定フィールドの内容</returns>
    ''' <remarks>
    ''' フィールド名に該当するものがない場合は、空の文字列を返す。
    ''' また、ヘッダー文字列が空の場合も空の文字列を返す。
    ''' </remarks>
    Public Function GetFieldValue(ByVal fieldName As String) As String
        Dim lines() As String
        Dim srcStr As String
        Dim ii As Integer
        Dim buf As String
        Dim lineBuf As String
        Dim val As String = ""

        srcStr = _srcText
        'ソース文字列、またはフィールド名が空の場合は、空の文字列を返す
        If srcStr = "" Or fieldName = "" Then
            Return ""

        End If
        'フィールドに分割
        lines = AwMessageProcessing.ConvertToFieldArray(srcStr)

        ' A Nothing result from the split skips the search, leaving val as "".
        If lines IsNot Nothing Then
            'フィールドの内容を確認し、要求があったフィールドの内容を返す
            For ii = 0 To lines.Length - 1
                buf = lines(ii).Trim()
                lineBuf = AwMessageProcessing.GetFieldName(buf)
                ' Names are compared lower-cased, so "SUBJECT" matches "Subject:"; the loop stops
                ' at the first match, so with duplicate fields the earliest wins, unlike analyze
                ' where a later single-value field overwrites an earlier one.
                If lineBuf.ToLower = fieldName.ToLower Then
                    val = AwMessageProcessing.GetFieldValue(buf)
                    Exit For
                End If
            Next
        End If

        Return val
    End Function

    ''' <summary>
    ''' ヘッダーを解析し、結果をプロパティに設定する
    ''' </summary>
    Private Sub analyze()
        ' Leaves every property at its initial value: strings "", arrays Nothing, CharsetEnc as
        ' set by the constructor.
        If _srcText = "" Then Exit Sub

        '各フィールドを格納できる配列の宣言(Toユーザーが複数である可能性があるため)
        Dim bccAry() As String = {""}
        Dim bccNum As Integer
        Dim ccAry() As String = {""}
        Dim ccNum As Integer
        Dim parameterFieldLines() As String
        Dim srcNow As String = _srcText
        Dim i As Integer
        Dim recvNum As Integer = 0
        Dim toAry() As String = {""}
        Dim toNum As Integer = 0
        ccNum = 0
        bccNum = 0
        '未連結字列作成用変数
        Dim joinStr As String
        Dim oneParameterFieldLine As String
        Dim parameterFieldType As String
        Dim parameterFieldValue As String

        'フィールドごとの処理
        parameterFieldLines = AwMessageProcessing.ConvertToFieldArray(srcNow)
        _fields = parameterFieldLines
        For i = 0 To parameterFieldLines.Length - 1
            ' Each line is trimmed before the name and value are split off, so surrounding
            ' whitespace does not affect the name match.
            oneParameterFieldLine = parameterFieldLines(i).Trim()
            parameterFieldType = AwMessageProcessing.GetFieldName(oneParameterFieldLine)
            parameterFieldValue = AwMessageProcessing.GetFieldValue(oneParameterFieldLine)
            ' Only the names listed below are captured, others stay reachable through Fields or
            ' GetFieldValue; for single-value fields a repeated header overwrites, so the last one
            ' in the text wins.
            Select Case parameterFieldType.ToLower
                Case "from"
                    _from = parameterFieldValue

                Case "sender"
                    _sender = parameterFieldValue

                Case "reply-to"
                    _reply_To = parameterFieldValue

                Case "to"
                    '内容をメンバー変数に追加
                    toNum += 1
                    ' The count is bumped first and passed as the new length, then slot count-1 is
                    ' written, keeping one entry per To field in header order.
                    toAry = _
                        AwArrayConvert.ConvertArrayLength(toAry, toNum)
                    toAry(toNum - 1) = parameterFieldValue

                Case "cc"
                    '内容をメンバー変数に追加
                    ccNum += 1
                    ccAry = _
                        AwArrayConvert.ConvertArrayLength(ccAry, ccNum)
                    ccAry(ccNum - 1) = parameterFieldValue

                Case "bcc"
                    '内容をメンバー変数に追加
                    bccNum += 1
                    bccAry = _
                        AwArrayConvert.ConvertArrayLength(bccAry, bccNum)
                    bccAry(bccNum - 1) = parameterFieldValue

                Case "subject"
                    _subject = parameterFieldValue

                Case "date"
                    _date = parameterFieldValue

                Case "message-id"
                    _message_Id = parameterFieldValue

                Case "in-reply-to"
                    _in_Reply_To = parameterFieldValue

                Case "references"
                    _references = parameterFieldValue

                Case "return-path"
                    _return_Path = parameterFieldValue

                Case "received"
                    ' Same count-then-resize pattern as To, but on the member array, which starts
                    ' as Nothing rather than {""}.
                    recvNum += 1
                    _received = _
                        AwArrayConvert.ConvertArrayLength(_received, recvNum)
                    _received(recvNum - 1) = parameterFieldValue

                Case "mime-version"
                    _mime_Version = parameterFieldValue

                Case "content-type"
                    _content_Type = parameterFieldValue

                Case "content-transfer-encoding"
                    _content_Transfer_Encoding = parameterFieldValue

                Case "content-disposition"
                    _content_Disposition = parameterFieldValue

            End Select
        Next

        '最後のReceivedフィールド内の受信日付を取得(暫定追加)
        If _received IsNot Nothing Then _
                       _lastReceivedDate = AwMessageProcessing.GetRfcDateValue(_received(0))

        'To・Cc・Bccの未連結文字列を作成
        joinStr = ""
        ' Each entry gets ", " appended; Trim drops the final space and TrimEnd the final comma,
        ' e.g. {"a@x", "b@y"} becomes "a@x, b@y, " then "a@x, b@y", while an untouched {""}
        ' becomes ", " then "".
        For i = 0 To toAry.Length - 1
            joinStr = joinStr & toAry(i) & ", "
        Next
        _to = joinStr.Trim().TrimEnd(","c)
        joinStr = ""
        For i = 0 To ccAry.Length - 1
            joinStr = joinStr & ccAry(i) & ", "
        Next
        _cc = joinStr.Trim().TrimEnd(","c)
        joinStr = ""
        For i = 0 To bccAry.Length - 1
            joinStr = joinStr & bccAry(i) & ", "
        Next
        _bcc = joinStr.Trim().TrimEnd(","c)

        'Content-Typeで設定されたcharset・boundary・name属性を取得
        '(暫定追加)
        _charset = AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        ' name is read from Content-Type while filename comes from Content-Disposition, so a part
        ' can report either or both.
        _boundary = AwMessageProcessing.GetParameterValue(_content_Type, "boundary")

        'Content-Dispositionで設定されたfilename属性を取得
        '(暫定追加)
        _filename = AwMessageProcessing.GetParameterValue(_content_Disposition, "filename")

        '(暫定追加)
        _name = AwMessageProcessing.GetParameterValue(_content_Type, "name")

        If _charset <> "" Then
            Try
                ' Encoding.GetEncoding throws for a name it does not recognise; the catch falls
                ' back to the default encoding so construction still succeeds.
                _charsetEnc = Encoding.GetEncoding(_charset)
            Catch ex As Exception
                _charsetEnc = _defaultCharsetEnc
            End Try

        Else
            ' With no charset parameter CharsetEnc equals the constructor's default, ASCII for the
            ' one-argument constructor.
            _charsetEnc = _defaultCharsetEnc
        End If
    End Sub
#End Region
End Class
End Namespace
