Imports System

Namespace Telsano.Mail.Names
''' -------------------------------------------------------------------
''' <summary>
''' AwParameterName holds mail header parameter names.
''' </summary>
''' <remarks>
''' This class is immutable.
''' </remarks>
''' -------------------------------------------------------------------
Public Class AwParameterName
    ''' <summary>
    ''' The same lower-case literals are passed to GetParameterValue in AwBodyRead.
    ''' </summary>
    Public Const Charset As String = "charset"
    Public Const Boundary As String = "boundary"
    Public Const Filename As String = "filename"
    Public Const Name As String = "name"

    Public Sub New()
    End Sub
End Class
End Namespace
