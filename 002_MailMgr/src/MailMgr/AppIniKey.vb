' Collects the key names for the application's saved settings as string constants. They cover
' window layout (tree node width, preview area height, the selected tree node, list column
' widths), the sender and POP/SMTP account details, and the charset plus several encoding choices
' that are stored as index numbers rather than names. Each value is spelled exactly like its
' constant's name, so code refers to the constant and the key text lives in one place.
Namespace MailMgr
    '**********************************************************
    '   INI ファイル キー
    '**********************************************************
    Public Class AppIniKey
        'ツリー：ノード幅
        Public Const TreeViewNodeWidth As String = "TreeViewNodeWidth"
        'メッセージ一覧：プレビューエリアの高さ
        Public Const ListViewMessageHeight As String = "ListViewMessageHeight"
        'ツリービューのノード選択
        Public Const TreeViewSelectedNode As String = "TreeViewSelectedNode"
        'リスト ビュー 列 幅
        Public Const ListColWidth_0 As String = "ListColWidth_0"
        ''' <summary>
        ''' Together with ListColWidth_0 above, the suffixes 0 through 7 give eight width keys, one
        ''' per list column position, and only the trailing digit differs between them.
        ''' </summary>
        Public Const ListColWidth_1 As String = "ListColWidth_1"
        Public Const ListColWidth_2 As String = "ListColWidth_2"
        Public Const ListColWidth_3 As String = "ListColWidth_3"
        Public Const ListColWidth_4 As String = "ListColWidth_4"
        Public Const ListColWidth_5 As String = "ListColWidth_5"
        Public Const ListColWidth_6 As String = "ListColWidth_6"
        Public Const ListColWidth_7 As String = "ListColWidth_7"
        '差出人名
        Public Const FromName As String = "FromName"
        '差出人メールアドレス
        Public Const FromAddress As String = "FromAddress"
        'POPサーバ
        Public Const PopServer As String = "PopServer"
        'SMTPサーバ
        Public Const SmtpServer As String = "SmtpServer"
        'POPアカウント
        Public Const PopUserId As String = "PopUserId"
        'POPパスワード
        Public Const PopPassword As String = "PopPassword"
        'POPサーバに残す
        Public Const LeaveMessage As String = "LeaveMessage"
        '言語の選択　プロパティインデックス
        Public Const LanguageIndex As String = "LanguageIndex"
        '文字コード
        Public Const Charset As String = "Charset"
        'Content-Transfer-Encoding
        Public Const ContentTransferEncodingIndex As String = "ContentTransferEncodingIndex"
        'ヘッダフィールド・エンコード
        Public Const FieldEncodingIndex As String = "FieldEncodingIndex"
        'ヘッダフィールド・パラメータ値・エンコード
        Public Const ParameterEncodingIndex As String = "ParameterEncodingIndex"
        '添付ファイルエンコード
        Public Const AttachmentEncodingIndex As String = "AttachmentEncodingIndex"
    End Class
End Namespace
