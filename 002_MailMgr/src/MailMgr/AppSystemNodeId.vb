Imports System.Guid

Namespace MailMgr
    '**********************************************************
    '   システムノードID
    '**********************************************************
    Public Class AppSystemNodeId
        'ルート
        Public Shared Root As Guid
        '受信
        Public Shared Receive As Guid
        '送信
        Public Shared Send As Guid
        '送信済み
        Public Shared Sent As Guid
        '下書き
        Public Shared Draft As Guid
        'ごみ箱
        Public Shared Trash As Guid
    End Class
End Namespace
