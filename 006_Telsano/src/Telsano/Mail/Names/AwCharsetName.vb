' Lowercase charset names, spelled as charset parameters are written, such as the one AwBodyRead
' reads from Content-Type; the class holds just these six constants and an empty public
' constructor.
Imports System
Imports System.Text

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwCharsetName holds charset names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwCharsetName
    Public Const US_ASCII As String = "us-ascii"
    Public Const ISO_8859_1 As String = "iso-8859-1"
    Public Const ISO_8859_2 As String = "iso-8859-2"
    Public Const ISO_2022_JP As String = "iso-2022-jp"
    Public Const UTF_7 As String = "utf-7"
    Public Const UTF_8 As String = "utf-8"

    Public Sub New()
    End Sub
End Class
End Namespace
