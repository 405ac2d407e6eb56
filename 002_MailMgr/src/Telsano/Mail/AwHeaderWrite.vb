Option Explicit On
Option Strict On
Imports Telsano.Utility

Namespace Telsano.Mail
''' <summary>
''' Collects outgoing header values. Known fields map to properties, and any other field is kept
''' whole in AdditionalFields.
''' </summary>
Public Class AwHeaderWrite

    ' コンストラクタ
    Public Sub New()
    End Sub

    ' --------------------------------------------------
    ' 書込プロパティに必要なメンバー 
    Private _from As String = ""
    ''' <summary>
    ''' Every header field starts as an empty string rather than Nothing, so reading the property of
    ''' a header that was never set gives empty text.
    ''' </summary>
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
    ''' <summary>
    ''' Stays Nothing until the first additional field arrives, and returns to Nothing after
    ''' ClearAdditionalFields, so readers of AdditionalFields must handle Nothing rather than expect
    ''' an empty array.
    ''' </summary>
    Private _additionalFields As String() = Nothing

#Region "書込プロパティ"
    ''' <summary>
    ''' Setters store the value exactly as given, with no parsing. AddField writes the same backing
    ''' fields, so whichever of a property set or an AddField call for that header comes last
    ''' decides the value.
    ''' </summary>
    Public Property From() As String
        Get
            Return _from
        End Get
        Set(ByVal Value As String)
            _from = Value
        End Set
    End Property
    Public Property Sender() As String
        Get
            Return _sender
        End Get
        Set(ByVal Value As String)
            _sender = Value
        End Set
    End Property
    Public Property Reply_To() As String
        Get
            Return _reply_To
        End Get
        Set(ByVal Value As String)
            _reply_To = Value
        End Set
    End Property

    ''' <summary>
    ''' The name is bracketed because To is a Visual Basic keyword; [Date] below is bracketed for
    ''' the same reason.
    ''' </summary>
    Public Property [To]() As String
        Get
            Return _to
        End Get
        Set(ByVal Value As String)
            _to = Value
        End Set
    End Property
    Public Property Cc() As String
        Get
            Return _cc
        End Get
        Set(ByVal Value As String)
            _cc = Value
        End Set
    End Property
    Public Property Bcc() As String
        Get
            Return _bcc
        End Get
        Set(ByVal Value As String)
            _bcc = Value
        End Set
    End Property

    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(ByVal Value As String)
            _subject = Value
        End Set
    End Property
    Public Property [Date]() As String
        Get
            Return _date
        End Get
        Set(ByVal Value As String)
            _date = Value
        End Set
    End Property
    Public Property Message_Id() As String
        Get
            Return _message_Id
        End Get
        Set(ByVal Value As String)
            _message_Id = Value
        End Set
    End Property
    Public Property In_Reply_To() As String
        Get
            Return _in_Reply_To
        End Get
        Set(ByVal Value As String)
            _in_Reply_To = Value
        End Set
    End Property
    Public Property References() As String
        Get
            Return _references
        End Get
        Set(ByVal Value As String)
            _references = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns the stored array itself, not a copy, so changing an element here changes what this
    ''' object holds. There is no setter: only AddField and ClearAdditionalFields change the array.
    ''' </summary>
    Public ReadOnly Property AdditionalFields() As String()
        Get
            Return _additionalFields
        End Get
    End Property
#End Region ' 書込プロパティ定義終了

    ' --------------------------------------------------
    ' 任意のフィールドを設定 
    ' ただし、from、to、subjectと言ったよく使われる物は別に用意しておく
    Public Sub AddField(ByVal field As String)
        ' Known names compare without case and overwrite, so a second To replaces the first rather
        ' than adding to it. MIME-Version and Content-* fields are dropped, because no property or
        ' additional field takes them. Other fields, including Return-Path and Received, are
        ' appended raw in call order, with duplicates kept.
        Dim strFieldName As String
        Dim strFieldValue As String
        ' Starts False, so the eleven mapped headers and the four dropped ones all skip the append
        ' below. Only Case Else sets it True.
        Dim flgIsAdditionalField As Boolean = False

        ' Mapped properties receive only what GetFieldValue returns, while an additional field
        ' keeps the whole original field text, name included.
        strFieldName = _
            AwMessageProcessing.GetFieldName(field)
        strFieldValue = _
            AwMessageProcessing.GetFieldValue(field)

        ' For example, "SUBJECT: Hello" lowers to "subject" and sets _subject to the value part. A
        ' header spelled "Reply_To" lowers to "reply_to", which matches no case, so it is kept as
        ' an additional field.
        Select Case strFieldName.ToLower  ' 形式による振り分け
            Case "from"
                _from = strFieldValue
            Case "sender"
                _sender = strFieldValue
            Case "reply-to"
                _reply_To = strFieldValue

            Case "to"
                _to = strFieldValue
            Case "cc"
                _cc = strFieldValue
            Case "bcc"
                _bcc = strFieldValue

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

            Case "mime-version"
                flgIsAdditionalField = False
            Case "content-type"
                flgIsAdditionalField = False
            Case "content-transfer-encoding"
                flgIsAdditionalField = False
            Case "content-disposition"
                flgIsAdditionalField = False

            Case Else
                ' Every name not listed above lands here, and the whole field goes into the
                ' additional array.
                flgIsAdditionalField = True
        End Select

        If flgIsAdditionalField Then
            ' 現在の_additionFiledsの長さを知り、1個増やす  
            If _additionalFields Is Nothing Then
                ' The first additional field creates the array. Later ones grow it by one and go
                ' last.
                ReDim _additionalFields(0)
                ' The raw field is stored, not strFieldValue, so a caller can still see which
                ' header each entry came from.
                _additionalFields(0) = field
            Else
                ' フィールド追加  
                _additionalFields = AwArrayConvert.ConvertArrayLength( _
                    _additionalFields, _additionalFields.Length + 1)
                ' Length - 1 is the slot added by the resize. With two stored fields, the length
                ' becomes 3 and the new field goes at index 2, after the earlier ones.
                _additionalFields( _
                    _additionalFields.Length - 1) = field
            End If
        End If

    End Sub
    ' --------------------------------------------------
    ' 任意のフィールドをクリア 
    Public Sub ClearAdditionalFields()
        ' Only additional fields are cleared. Values set through the properties remain.
        _additionalFields = Nothing
    End Sub

End Class
End Namespace
