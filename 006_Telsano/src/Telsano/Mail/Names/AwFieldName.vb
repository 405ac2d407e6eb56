' Mail header field names as constant strings, in two classes that list the same seventeen names
' in the same order. AwFieldName gives them in their usual capitalization, and AwFieldNameLower
' gives them in lowercase for comparison with a name already passed through ToLower. A name added
' to one class needs its counterpart in the other.
Imports System
Imports System.Text

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwFieldName holds mail header field names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwFieldName
    Public Const From As String = "From"
    Public Const Sender As String = "Sender"
    Public Const Reply_To As String = "Reply-To"
    ''' <summary>
    ''' To and Date are bracketed because both are Visual Basic keywords; callers still write
    ''' AwFieldName.To and AwFieldName.Date.
    ''' </summary>
    Public Const [To] As String = "To"
    Public Const Cc As String = "Cc"
    Public Const Bcc As String = "Bcc"

    Public Const Subject As String = "Subject"
    Public Const [Date] As String = "Date"

    Public Const Message_Id As String = "Message-Id"
    Public Const In_Reply_To As String = "In-Reply-To"
    Public Const References As String = "References"

    Public Const Return_Path As String = "Return-Path"
    Public Const Received As String = "Received"

    Public Const MIME_Version As String = "MIME-Version"

    ''' <summary>
    ''' The values of these three fields are what the AwBodyRead constructors receive as their
    ''' header arguments.
    ''' </summary>
    Public Const Content_Type As String = "Content-Type"
    Public Const Content_Transfer_Encoding As String = "Content-Transfer-Encoding"
    Public Const Content_Disposition As String = "Content-Disposition"

    Public Sub New()
    End Sub
End Class


''' -------------------------------------------------------------------
''' <summary>
''' AwFieldNameLower holds mail header field names in lower case.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwFieldNameLower
    ''' <summary>
    ''' Each value is the lowercase form of the same-named constant in AwFieldName.
    ''' </summary>
    Public Const From As String = "from"
    Public Const Sender As String = "sender"
    Public Const Reply_To As String = "reply-to"
    Public Const [To] As String = "to"
    Public Const Cc As String = "cc"
    Public Const Bcc As String = "bcc"

    Public Const Subject As String = "subject"
    Public Const [Date] As String = "date"

    Public Const Message_Id As String = "message-id"
    Public Const In_Reply_To As String = "in-reply-to"
    Public Const References As String = "references"

    Public Const Return_Path As String = "return-path"
    Public Const Received As String = "received"

    Public Const MIME_Version As String = "mime-version"

    Public Const Content_Type As String = "content-type"
    Public Const Content_Transfer_Encoding As String = "content-transfer-encoding"
    Public Const Content_Disposition As String = "content-disposition"

    Public Sub New()
    End Sub
End Class
End Namespace
