' Collects header values for composing a message, either through the read-write properties or by
' passing whole "Name: value" lines to AddField. AddField splits each line with
' AwMessageProcessing, stores the value of a recognised standard field in the matching property,
' ignores the four MIME fields, and keeps any other line unchanged in an ordered list exposed
' through AdditionalFields. ClearAdditionalFields empties only that list; the standard properties
' keep their values.
Imports Telsano.Utility
Imports System.Text


Namespace Telsano.Mail
''' <summary>
''' メール作成(書き込み)用ヘッダークラス
''' </summary>
''' <remarks>
''' 【注意】
''' ・特に記述のない場合は、RFC準拠のヘッダーに則る。
''' </remarks>
Public Class AwHeaderWrite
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
    '追加ヘッダー
    Private _additionalFields() As String = Nothing
#Region "プロパティ"
    'Fromフィールド内容プロパティ
    Public Property From() As String
        Get
            Return _from
        End Get
        Set(ByVal Value As String)
            _from = Value
        End Set
    End Property

    'Senderフィールド内容プロパティ
    Public Property Sender() As String
        Get
            Return _sender
        End Get
        Set(ByVal Value As String)
            _sender = Value
        End Set
    End Property

    'Reply_Toフィールド内容プロパティ
    Public Property Reply_To() As String
        Get
            Return _reply_To
        End Get
        Set(ByVal Value As String)
            _reply_To = Value
        End Set
    End Property

    'Toフィールド内容プロパティ
    Public Property [To]() As String
        Get
            Return _to
        End Get
        Set(ByVal Value As String)
            _to = Value
        End Set
    End Property

    'Ccフィールド内容プロパティ
    Public Property Cc() As String
        Get
            Return _cc
        End Get
        Set(ByVal Value As String)
            _cc = Value
        End Set
    End Property

    'Bccフィールド内容プロパティ
    Public Property Bcc() As String
        Get
            Return _bcc
        End Get
        Set(ByVal Value As String)
            _bcc = Value
        End Set
    End Property

    'Subjectフィールド内容プロパティ
    Public Property Subject() As String
        Get
            Return _subject
        End Get
        Set(ByVal Value As String)
            _subject = Value
        End Set
    End Property

    'Dateフィールド内容プロパティ
    Public Property [Date]() As String
        Get
            Return _date
        End Get
        Set(ByVal Value As String)
            _date = Value
        End Set
    End Property

    'Message_Idフィールド内容プロパティ
    Public Property Message_Id() As String
        Get
            Return _message_Id
        End Get
        Set(ByVal Value As String)
            _message_Id = Value
        End Set
    End Property

    'In_Reply_Toフィールド内容プロパティ
    Public Property In_Reply_To() As String
        Get
            Return _in_Reply_To
        End Get
        Set(ByVal Value As String)
            _in_Reply_To = Value
        End Set
    End Property

    'Referencesフィールド内容プロパティ
    Public Property [References]() As String
        Get
            Return _references
        End Get
        Set(ByVal Value As String)
            _references = Value
        End Set
    End Property

    '追加フィールドのプロパティ
    Public ReadOnly Property AdditionalFields() As String()
        Get
            ' Nothing until the first extra field is added and again after ClearAdditionalFields;
            ' the internal array itself is returned, not a copy.
            Return _additionalFields
        End Get
    End Property
#End Region
#Region "メソッド"
    ''' <summary>
    ''' フィールドを加える
    ''' </summary>
    ''' <param name="field">フィールド内容</param>
    ''' <remarks>
    ''' 現バージョンでは、追加フィールドは分割して設定できず、
    ''' 全体を１つの文字列で設定するのみ
    ''' </remarks>
    Public Sub AddField(ByVal [field] As String)
        Dim fieldName As String
        Dim fieldValue As String
        ' Stays False for every recognised name, including the MIME ones, so only unrecognised
        ' fields reach the extra list.
        Dim isAdd As Boolean = False

        'フィールド名を取得
        fieldName = AwMessageProcessing.GetFieldName([field])
        'フィールドの値を取得
        fieldValue = AwMessageProcessing.GetFieldValue([field])
        'フィールドの内容を確認すると共に、プロパティに値を設定する
        Select Case fieldName.ToLower
            ' Names are matched lower-cased, so "TO:" and "to:" both land here; a second call for
            ' the same standard field replaces the value rather than appending, e.g. AddField("To:
            ' a@x") then AddField("To: b@y") leaves To as "b@y".
            Case "from"
                _from = fieldValue

            Case "sender"
                _sender = fieldValue

            Case "reply-to"
                _reply_To = fieldValue

            Case "to"
                _to = fieldValue

            Case "cc"
                _cc = fieldValue

            Case "bcc"
                _bcc = fieldValue

            Case "subject"
                _subject = fieldValue

            Case "date"
                _date = fieldValue

            Case "message-id"
                _message_Id = fieldValue

            Case "in-reply-to"
                _in_Reply_To = fieldValue

            Case "references"
                _references = fieldValue

            Case "mime-version", "content-type", "content-transfer-encoding", "content-disposition"
                'MIMEフィールドは放置

            Case Else
                ' Any name not listed above, such as Return-Path or Received, is kept as the full
                ' original line, name included.
                isAdd = True

        End Select

        '追加フィールドのチェック
        If isAdd = True Then
            ' The first extra field creates a one-element array; later ones grow it by one and
            ' write the last slot, so entries keep call order, e.g. X-Mailer then X-Priority gives
            ' a two-element array in that order.
            If _additionalFields Is Nothing Then
                ReDim _additionalFields(0)
                _additionalFields(0) = [field]

            Else
                _additionalFields = _
                         AwArrayConvert.ConvertArrayLength(_additionalFields, _
                                                           _additionalFields.Length() + 1)
                _additionalFields(_additionalFields.Length() - 1) = [field]

            End If

        End If
    End Sub

    ''' <summary>
    ''' 追加フィールドをクリアする
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ClearAdditionalFields()
        ' Resets to Nothing rather than an empty array, so AdditionalFields returns Nothing
        ' afterwards and the next AddField starts again from ReDim.
        _additionalFields = Nothing

    End Sub
#End Region
End Class
End Namespace
