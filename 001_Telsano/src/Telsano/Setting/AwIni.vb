'-------------------------------------------------------------------------------
' Create Date : 2003
' Last Update : 2005.11.03
Option Explicit On 
Option Strict On

Imports System
Imports System.Text
Imports System.Windows.Forms

Namespace Telsano.Setting
    ''' <summary>
    ''' Reads and writes string values by section and key in one ini file through the Win32
    ''' profile-string functions. The file path is fixed when the object is built.
    ''' </summary>
    Public Class AwIni

#Region "DLL"
        ''' <summary>
        ''' Ansi marshals strings in the system code page, so characters outside it are not stored
        ''' as typed.
        ''' </summary>
        Private Declare Ansi Function apiGetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Private Declare Ansi Function apiWritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer
        'End of DLL
#End Region

#Region "Private Member Variable"
        Private _fileName As String
#End Region ' End of Private Member Variable

#Region " Public Method "
        Public Sub New(ByVal fileName As String)
            Me._fileName = fileName
        End Sub

        Public Sub New()
            ' Uses an ini file named after the product, in the folder the application started
            ' from.
            Me._fileName = Application.StartupPath & "\" & Application.ProductName & ".ini"
        End Sub

        ''' <summary>
        ''' Returns defaultValue when the key is missing. The API truncates a value that does not
        ''' fit and returns a length near size - 1, so the loop doubles the buffer and retries. For
        ''' example, a 300-character value returns 255 with a size of 256, then returns 300 with a
        ''' size of 512, and the loop stops.
        ''' </summary>
        Public Function GetValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim size As Integer = 256
            Dim buffer As New StringBuilder(size)
            Dim length As Integer = apiGetPrivateProfileString(section, key, defaultValue, buffer, size, Me._fileName)
            Do While length >= size - 2
                size *= 2
                buffer = New StringBuilder(size)
                length = apiGetPrivateProfileString(section, key, defaultValue, buffer, size, Me._fileName)
            Loop

            Return buffer.ToString
        End Function

        Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
            ' In VB a Nothing value also equals "", so it is written as an empty string. Other
            ' values are trimmed, so leading and trailing spaces are never stored.
            If value = "" Then
                apiWritePrivateProfileString(section, key, "", Me._fileName)
            Else
                value = value.Trim()
                apiWritePrivateProfileString(section, key, value, Me._fileName)
            End If
        End Sub
#End Region ' End of Public Method 

    End Class
End Namespace
