Imports System
Imports System.Text

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwContentTransferEncodingName holds content transfer encoding names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwContentTransferEncodingName
    ''' <summary>
    ''' AwBodyRead and AwBodyWrite compare against these same lower-case literals. Only base64 and
    ''' quoted-printable are decoded; the others are read as charset text.
    ''' </summary>
    Public Const SevenBit As String = "7bit"
    Public Const EightBit As String = "8bit"
    Public Const Binary As String = "binary"
    Public Const Quoted_Printable As String = "quoted-printable"
    Public Const Base64 As String = "base64"

    Public Sub New()
    End Sub
End Class
End Namespace
