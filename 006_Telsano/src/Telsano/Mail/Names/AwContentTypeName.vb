' Lowercase MIME media type strings, covering bare top-level types and full type/subtype pairs,
' for use as Content-Type values.
Imports System

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwContentTypeName holds content type names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwContentTypeName
    ' [Name]
    Public Const text As String = "text"
    Public Const image As String = "image"
    Public Const audio As String = "audio"
    Public Const video As String = "video"
    Public Const application As String = "application"

    Public Const multipart As String = "multipart"
    Public Const message As String = "message"

    ' [Name]/[Subname]

    ' text
    Public Const text_plain As String = "text/plain"
    Public Const text_html As String = "text/html"

    ' application
    Public Const application_octet_stream As String = "application/octet-stream"

    ' multipart
    Public Const multipart_mixed As String = "multipart/mixed"
    Public Const multipart_alternative As String = "multipart/alternative"

    ' message
    Public Const message_rfc822 As String = "message/rfc822"

    Public Sub New()
    End Sub
End Class
End Namespace
