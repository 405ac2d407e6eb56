Imports System
Imports System.Text

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwFieldEncodingName holds header field encoding names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwFieldEncodingName
    ''' <summary>
    ''' The letter naming an encoded-word's encoding in a header: B for base64, Q for the
    ''' quoted-printable variant.
    ''' </summary>
    Public Const B As String = "B"
    Public Const Q As String = "Q"

    Public Sub New()
    End Sub
End Class
End Namespace
