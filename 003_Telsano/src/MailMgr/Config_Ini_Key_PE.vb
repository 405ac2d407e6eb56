' Holds shared definitions for the mail client: a tag object carried by message-part list items,
' the Guids of the built-in folder nodes, custom X- header names, and the key strings for settings
' kept in an ini file. None of these types has behavior. The shared Guid fields are Guid.Empty
' until some code assigns them.
Imports Telsano
Namespace Global.MailMgr

'-----------------------
' Ini Application Part
'-----------------------
Public Class AppPartMessageListViewItemTag
    ''' <summary>
    ''' Every field starts as an empty string, not Nothing, so readers can compare or concatenate
    ''' without a null check.
    ''' </summary>
    Public Type As String = ""
    Public FileName As String = ""
    Public Encoding As String = ""
    Public CacheId As String = ""
End Class

Public Class AppSystemNodeId
    ''' <summary>
    ''' Shared, so one set of node ids is used across the whole process; each stays Guid.Empty until
    ''' it is set.
    ''' </summary>
    Public Shared Root As Guid
    Public Shared Receive As Guid
    Public Shared Send As Guid
    Public Shared Sent As Guid
    Public Shared Draft As Guid
    Public Shared Trash As Guid
End Class

Public Class AppXFieldName
    ''' <summary>
    ''' Names that begin with X- follow the mail-header convention for non-standard extension
    ''' fields.
    ''' </summary>
    Public Const X_Mailer As String = "X-Mailer"
    Public Const X_MailMgr_PartCacheId As String = "X-MailMgr-PartCacheId"
    Public Const X_MailMgr_NestLevel As String = "X-MailMgr-NestLevel"
End Class

Public Class AppIniKey
    ''' <summary>
    ''' Each value is the literal key text stored in the ini file, so changing a value changes which
    ''' saved setting is read.
    ''' </summary>
    Public Const TreeViewNodeWidth As String = "TreeViewNodeWidth"
    Public Const ListViewMessageHeight As String = "ListViewMessageHeight"

    Public Const TreeViewSelectedNode As String = "TreeViewSelectedNode"

    ''' <summary>
    ''' One key per list column, numbered 0 to 7, for eight stored column widths.
    ''' </summary>
    Public Const ListColWidth_0 As String = "ListColWidth_0"
    Public Const ListColWidth_1 As String = "ListColWidth_1"
    Public Const ListColWidth_2 As String = "ListColWidth_2"
    Public Const ListColWidth_3 As String = "ListColWidth_3"
    Public Const ListColWidth_4 As String = "ListColWidth_4"
    Public Const ListColWidth_5 As String = "ListColWidth_5"
    Public Const ListColWidth_6 As String = "ListColWidth_6"
    Public Const ListColWidth_7 As String = "ListColWidth_7"

    ' Option Dialog - User Identticity
    Public Const FromName As String = "FromName"
    Public Const FromAddress As String = "FromAddress"
    Public Const PopServer As String = "PopServer"
    Public Const SmtpServer As String = "SmtpServer"
    Public Const PopUserId As String = "PopUserId"
    Public Const PopPassword As String = "PopPassword"
    Public Const ConnectDialup As String = "ConnectDialup"
    Public Const ConnectEntryName As String = "ConnectEntryName"
    Public Const PopBeforSmtp As String = "PopBeforSmtp"
    Public Const SmtpAuth As String = "SmtpAuth"
    Public Const SmtpAuthCramMd5 As String = "SmtpAuthCramMd5"
    Public Const SmtpAuthLogin As String = "SmtpAuthLogin"
    Public Const SmtpAuthPlain As String = "SmtpAuthPlain"
    Public Const SmtpUser As String = "SmtpUser"
    Public Const SmtpUserId As String = "SmtpUserId"
    Public Const SmtpPassword As String = "SmtpPassword"
    Public Const Smtps As String = "Smtps"
    Public Const Apop As String = "Apop"
    Public Const Pop3s As String = "Pop3s"

    ' Option Dialog - Receive
    Public Const AutoReceive As String = "AutoReceive"
    Public Const AutoReceiveInterval As String = "AutoReceiveInterval"
    Public Const AutoReceiveDialog As String = "AutoReceiveDialog"
    Public Const AutoReceiveSound As String = "AutoReceiveSound"
    Public Const LeaveMessage As String = "LeaveMessage"

    ' Option Dialog - Send
    Public Const LanguageIndex As String = "LanguageIndex"
    Public Const Charset As String = "Charset"
    Public Const ContentTransferEncodingIndex As String = "ContentTransferEncodingIndex"
    Public Const FieldEncodingIndex As String = "FieldEncodingIndex"
    Public Const ParameterEncodingIndex As String = "ParameterEncodingIndex"
    Public Const AttachmentEncodingIndex As String = "AttachmentEncodingIndex"
    Public Const AdjustLen As String = "AdjustLen"
    Public Const SgnIndex As String = "SgnIndex"

    ' AddressBook Dialog
    Public Const AddressBookEntryStyle As String = "AddressBookEntryStyle"
    Public Const AddressBookCol1 As String = "AddressBookCol1"
    Public Const AddressBookCol2 As String = "AddressBookCol2"
End Class

End Namespace
