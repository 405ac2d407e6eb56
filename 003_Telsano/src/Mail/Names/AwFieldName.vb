Namespace Mail.Names
    ''' <summary>
    ''' Header field names in their usual capitalization. All members are Const, so they are used
    ''' through the class name, and the constructor creates no state.
    ''' </summary>
    Public Class AwFieldName
        Public Sub New()
        End Sub

        Public Const From As String = "From"
        Public Const Sender As String = "Sender"
        Public Const Reply_To As String = "Reply-To"
        ''' <summary>
        ''' The brackets are needed because To and Date are Visual Basic keywords.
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
        Public Const Content_Type As String = "Content-Type"
        Public Const Content_Transfer_Encoding As String = "Content-Transfer-Encoding"
        Public Const Content_Disposition As String = "Content-Disposition"
    End Class

    ''' <summary>
    ''' Lowercase counterparts of AwFieldName, one for one, suited to equality tests against header
    ''' names that were lowercased first.
    ''' </summary>
    Public Class AwFieldNameLower
        Public Sub New()
        End Sub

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
    End Class

    ''' <summary>
    ''' Parameter names that follow the value in Content-Type and Content-Disposition headers, such
    ''' as charset in "text/plain; charset=utf-8" or filename on an attachment.
    ''' </summary>
    Public Class AwParameterName
        Public Sub New()
        End Sub

        Public Const Charset As String = "charset"
        Public Const Boundary As String = "boundary"
        Public Const Filename As String = "filename"
        Public Const Name As String = "name"

    End Class

    ''' <summary>
    ''' The top-level media types on their own come first, then full type/subtype pairs;
    ''' message_rfc822 marks an enclosed whole message.
    ''' </summary>
    Public Class AwContentTypeName
        Public Sub New()
        End Sub

        Public Const text As String = "text"
        Public Const image As String = "image"
        Public Const audio As String = "audio"
        Public Const video As String = "video"
        Public Const application As String = "application"
        Public Const multipart As String = "multipart"
        Public Const message As String = "message"

        Public Const text_plain As String = "text/plain"
        Public Const text_html As String = "text/html"
        Public Const application_octet_stream As String = "application/octet-stream"
        Public Const multipart_mixed As String = "multipart/mixed"
        Public Const multipart_alternative As String = "multipart/alternative"
        Public Const message_rfc822 As String = "message/rfc822"
    End Class

    ''' <summary>
    ''' Values of Content-Transfer-Encoding. 7bit, 8bit and binary leave the body untransformed,
    ''' while quoted-printable and base64 are reversible text encodings.
    ''' </summary>
    Public Class AwContentTransferEncodingName
        Public Sub New()
        End Sub

        Public Const SevenBit As String = "7bit"
        Public Const EightBit As String = "8bit"
        Public Const Binary As String = "binary"
        Public Const Quoted_Printable As String = "quoted-printable"
        Public Const Base64 As String = "base64"
    End Class

    ''' <summary>
    ''' Charset names in lower case, as they appear in a charset parameter.
    ''' </summary>
    Public Class AwCharsetName
        Public Sub New()
        End Sub

        Public Const US_ASCII As String = "us-ascii"
        Public Const ISO_8859_1 As String = "iso-8859-1"
        Public Const ISO_8859_2 As String = "iso-8859-2"
        Public Const ISO_2022_JP As String = "iso-2022-jp"
        Public Const UTF_7 As String = "utf-7"
        Public Const UTF_8 As String = "utf-8"
    End Class

    ''' <summary>
    ''' The two encoded-word encodings for non-ASCII header text: B is base64 and Q is a
    ''' quoted-printable variant, as in "=?utf-8?B?...?=".
    ''' </summary>
    Public Class AwFieldEncodingName
        Public Sub New()
        End Sub

        Public Const B As String = "B"
        Public Const Q As String = "Q"
    End Class

End Namespace
