Namespace MailMgr
    '**********************************************************
    '   ヘッダフィールド名
    '**********************************************************
    Public Class AppXFieldName
        'X-Mailerフィールド
        Public Const X_Mailer As String = "X-Mailer"
        'X-MailMgr-PartCacheId フィールド
        Public Const X_MailMgr_PartCacheId As String = "X-MailMgr-PartCacheId"
        'X-MailMgr-NestLevel フィールド
        Public Const X_MailMgr_NestLevel As String = "X-MailMgr-NestLevel"
    End Class
End Namespace
