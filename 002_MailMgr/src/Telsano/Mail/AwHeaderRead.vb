' Parses a raw header block once, at construction, into named fields and derived parameters.
' analyze splits the text with ConvertToFieldArray and stores each field by its lower-cased name.
' It collects To, Cc, Bcc and Received across repeated fields, then reads the charset, boundary,
' name and filename parameters and resolves the charset to an Encoding. The read-only properties
' only return these stored results. GetFieldValue instead re-scans the original text and can
' return any field, including ones analyze does not keep.
Option Explicit On
Option Strict On
Imports Telsano.Utility

Namespace Telsano.Mail
Public Class AwHeaderRead

    ' コンストラクタ
    Public Sub New(ByVal headerText As String)
        ' _srcText and both encodings are set before analyze because it reads them.
        _srcText = headerText

        _defaultCharsetEnc = System.Text.Encoding.ASCII
        _charsetEnc = System.Text.Encoding.ASCII

        analyze()   ' ボディテキストの解析
        ' defaultCharsetEncの指定が無い場合 => Default => US-ASCII        
    End Sub

    ' コンストラクタ(defaultCharsetEnc)
    Public Sub New(ByVal headerText As String, _
                   ByVal defaultCharsetEnc As System.Text.Encoding)
        _srcText = headerText

        _defaultCharsetEnc = defaultCharsetEnc
        ' CharsetEnc starts as the default, so it is usable even when analyze exits early on empty
        ' text.
        _charsetEnc = defaultCharsetEnc

        analyze()   ' ボディテキストの解析
    End Sub

    ' --------------------------------------------------
    ' 読取プロパティに必要なメンバー
    Private _srcText As String = ""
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
    Private _received() As String = Nothing
    Private _mime_Version As String = ""
    Private _content_Type As String = ""
    Private _content_Transfer_Encoding As String = ""
    Private _content_Disposition As String = ""

    ''' <summary>
    ''' Holds every field as ConvertToFieldArray returns it, in header order and before trimming.
    ''' </summary>
    Private _fields() As String = Nothing

    ' その他、セクション読取に必要なメンバー
    Private _lastReceivedDate As String = ""
    Private _charset As String = ""
    Private _boundary As String = ""
    Private _filename As String = ""
    Private _name As String = ""

    ' 「キャラクタセット」が無いときの既定値
    Private _defaultCharsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ' US-ASCII

    ' その他、実際にデータの格納に使うメンバー
    Private _charsetEnc As System.Text.Encoding = System.Text.Encoding.ASCII
    ' US-ASCII

#Region "読取プロパティ"
    Public ReadOnly Property HeaderText() As String
        Get
            Return _srcText
        End Get
    End Property
    Public ReadOnly Property From() As String
        Get
            Return _from
        End Get
    End Property
    Public ReadOnly Property Sender() As String
        Get
            Return _sender
        End Get
    End Property
    Public ReadOnly Property Reply_To() As String
        Get
            Return _reply_To
        End Get
    End Property

    Public ReadOnly Property [To]() As String
        Get
            Return _to
        End Get
    End Property
    Public ReadOnly Property Cc() As String
        Get
            Return _cc
        End Get
    End Property
    Public ReadOnly Property Bcc() As String
        Get
            Return _bcc
        End Get
    End Property

    Public ReadOnly Property Subject() As String
        Get
            Return _subject
        End Get
    End Property
    Public ReadOnly Property [Date]() As String
        Get
            Return _date
        End Get
    End Property
    Public ReadOnly Property Message_Id() As String
        Get
            Return _message_Id
        End Get
    End Property
    Public ReadOnly Property In_Reply_To() As String
        Get
            Return _in_Reply_To
        End Get
    End Property
    Public ReadOnly Property References() As String
        Get
            Return _references
        End Get
    End Property
    Public ReadOnly Property Return_Path() As String
        Get
            Return _return_Path
        End Get
    End Property
    Public ReadOnly Property Received() As String()
        Get
            Return _received
        End Get
    End Property
    Public ReadOnly Property MIME_Version() As String
        Get
            Return _mime_Version
        End Get
    End Property
    Public ReadOnly Property Content_Type() As String
        Get
            Return _content_Type
        End Get
    End Property
    Public ReadOnly Property Content_Transfer_Encoding() As String
        Get
            Return _content_Transfer_Encoding
        End Get
    End Property
    Public ReadOnly Property Content_Disposition() As String
        Get
            Return _content_Disposition
        End Get
    End Property

    Public ReadOnly Property Fields() As String()
        Get
            Return _fields
        End Get
    End Property

    Public ReadOnly Property LastReceivedDate() As String
        Get
            Return _lastReceivedDate
        End Get
    End Property
    Public ReadOnly Property Charset() As String
        Get
            Return _charset
        End Get
    End Property
    Public ReadOnly Property Boundary() As String
        Get
            Return _boundary
        End Get
    End Property
    Public ReadOnly Property Filename() As String
        Get
            Return _filename
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property
    Public ReadOnly Property CharsetEnc() As System.Text.Encoding
        Get
            Return _charsetEnc
        End Get
    End Property
#End Region ' 読取プロパティ定義終了

    ' --------------------------------------------------
    '　未定義の任意のフィールドを取得する 
    Public Function GetFieldValue(ByVal fieldName As String) As String
        ' Returns the value of the first field whose name matches, ignoring case, or "" for empty
        ' input or no match. The header is split again on every call.
        Dim result As String = ""

        Dim headerText As String = _srcText
        Dim strFieldArray() As String

        If headerText = "" OrElse fieldName = "" Then
            Return ""
        End If

        strFieldArray = AwMessageProcessing.ConvertToFieldArray(headerText)

        Dim i As Integer
        If strFieldArray IsNot Nothing Then
            For i = 0 To (strFieldArray.Length - 1)
                Dim field As String
                Dim strFieldName As String

                field = strFieldArray(i).Trim
                strFieldName = AwMessageProcessing.GetFieldName(field)

                ' Only the first match counts, so later repeats of the same field, such as extra
                ' Received lines, are never returned here.
                If strFieldName.ToLower = fieldName.ToLower Then
                    result = AwMessageProcessing.GetFieldValue(field)
                    Exit For
                End If
            Next
        End If

        Return result
    End Function

    ' --------------------------------------------------
    ' ヘッダーテキストの意味解析を行う 
    Private Sub analyze()
        ' On an empty header every property keeps its initial value, and Fields and Received stay
        ' Nothing.
        If _srcText = "" Then
            Exit Sub
        End If

        Dim strHeaderArray As String()
        Dim fields() As String

        Dim receivedCount As Integer = 0
        Dim toCount As Integer = 0
        Dim ccCount As Integer = 0
        Dim bccCount As Integer = 0
        ' Each accumulator starts with one "" slot. The first matching field fills slot 0; with no
        ' such field, the lone "" gives an empty result below.
        Dim toArray(0) As String : toArray(0) = ""
        Dim ccArray(0) As String : ccArray(0) = ""
        Dim bccArray(0) As String : bccArray(0) = ""
        Dim i As Integer

        strHeaderArray = AwMessageProcessing.ConvertToFieldArray(_srcText)

        ' 各ヘッダーフィールドをメンバーに格納
        fields = strHeaderArray

        _fields = fields

        For i = 0 To strHeaderArray.Length - 1
            Dim field As String
            Dim strFieldName, strFieldValue As String

            field = strHeaderArray(i).Trim
            strFieldName = AwMessageProcessing.GetFieldName(field)
            strFieldValue = AwMessageProcessing.GetFieldValue(field)

            ' Names are compared lower-cased, so "SUBJECT" and "Subject" land in the same member.
            ' Single-valued fields are overwritten, so the last occurrence wins. Names not listed
            ' here are ignored but remain in Fields.
            Select Case strFieldName.ToLower
                ' 形式による振り分け
                Case "from"
                    _from = strFieldValue
                Case "sender"
                    _sender = strFieldValue
                Case "reply-to"
                    _reply_To = strFieldValue
                Case "to"
                    toCount += 1
                    toArray = AwArrayConvert.ConvertArrayLength(toArray, toCount)
                    toArray(toCount - 1) = strFieldValue
                Case "cc"
                    ccCount += 1
                    ccArray = AwArrayConvert.ConvertArrayLength(ccArray, ccCount)
                    ccArray(ccCount - 1) = strFieldValue
                Case "bcc"
                    bccCount += 1
                    bccArray = AwArrayConvert.ConvertArrayLength(bccArray, bccCount)
                    bccArray(bccCount - 1) = strFieldValue
                Case "subject"
                    _subject = strFieldValue
                Case "date"
                    _date = strFieldValue
                Case "message-id"
                    _message_Id = strFieldValue
                Case "in-reply-to"
                    _in_Reply_To = strFieldValue
                Case "references"
                    _references = strFieldValue
                Case "return-path"
                    _return_Path = strFieldValue
                ' Received values are kept in header order.
                Case "received"
                    receivedCount += 1
                    _received = AwArrayConvert.ConvertArrayLength(_received, receivedCount)
                    _received(receivedCount - 1) = strFieldValue
                Case "mime-version"
                    _mime_Version = strFieldValue
                Case "content-type"
                    _content_Type = strFieldValue
                Case "content-transfer-encoding"
                    _content_Transfer_Encoding = strFieldValue
                Case "content-disposition"
                    _content_Disposition = strFieldValue
            End Select
        Next

        If _received IsNot Nothing Then
            _lastReceivedDate = AwMessageProcessing.GetRfcDateValue(_received(0))
        End If

        Dim strTo As String = ""
        ' Values are joined with ", " and the trailing separator is removed. To values "a" and "b"
        ' give "a, b, ", Trim makes that "a, b,", and TrimEnd makes it "a, b". Trim must run
        ' first, or the trailing space would stop TrimEnd from reaching the comma.
        For i = 0 To toArray.Length - 1
            strTo &= toArray(i) & ", "
        Next
        _to = strTo.Trim.TrimEnd(","c)

        Dim strCc As String = ""
        For i = 0 To ccArray.Length - 1
            strCc &= ccArray(i) & ", "
        Next
        _cc = strCc.Trim.TrimEnd(","c)

        Dim strBcc As String = ""
        For i = 0 To bccArray.Length - 1
            strBcc &= bccArray(i) & ", "
        Next
        _bcc = strBcc.Trim.TrimEnd(","c)

        ' その他フィールドの解析
        _charset = AwMessageProcessing.GetParameterValue(_content_Type, "charset")
        _boundary = AwMessageProcessing.GetParameterValue(_content_Type, "boundary")
        _filename = AwMessageProcessing.GetParameterValue(_content_Disposition, "filename")
        _name = AwMessageProcessing.GetParameterValue(_content_Type, "name")

        ' Works as in AwBodyRead: an unknown or empty charset leaves CharsetEnc at the default
        ' encoding.
        If _charset <> "" Then
            Try
                _charsetEnc = System.Text.Encoding.GetEncoding(_charset)
            Catch
                _charsetEnc = _defaultCharsetEnc
            End Try
        Else
            _charsetEnc = _defaultCharsetEnc
        End If
    End Sub
End Class
End Namespace
