' Holds four string fields describing one attachment list item, each initialised to an empty
' string so none starts as Nothing.
Namespace MailMgr

    '**************************************************************************
    '
    '   添付リスト・アイテムのタグを表すオブジェクトのクラス.
    '
    '**************************************************************************
    Public Class AppPartMessageListViewItemTag
        Public Type As String = ""
        Public FileName As String = ""
        Public Encoding As String = ""
        Public CacheId As String = ""
    End Class

End Namespace
