Option Explicit On
Option Strict On

Imports System.Text
Imports System.Runtime.InteropServices

Namespace Telsano.Setting

    ''' <summary>Provides methods to enable to get and to set the initialized file (ini) value.</summary>
    Public Class AwIni

#Region " Private Variables "
        Private _fileName As String
#End Region

#Region " Api Function "

        ' Gets the value of the ini file
        <DllImport("kernel32.dll", EntryPoint:="GetPrivateProfileString", CharSet:=CharSet.Ansi)> _
        Private Shared Function apiGetPrivateProfileString( _
            ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
            ByVal lpDefault As String, _
            ByVal lpReturnedString As StringBuilder, _
            ByVal nSize As Integer, _
            ByVal lpFileName As String) As Integer
        End Function

        ' Writes the value into the ini file
        <DllImport("kernel32.dll", EntryPoint:="WritePrivateProfileString", CharSet:=CharSet.Ansi)> _
        Private Shared Function apiWritePrivateProfileString( _
            ByVal lpAppName As String, _
            ByVal lpKeyName As String, _
            ByVal lpString As String, _
            ByVal lpFileName As String) As Integer
        End Function

#End Region

#Region " Constractor and Destractor "

        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        Public Sub New()
            _fileName = System.Windows.Forms.Application.StartupPath + "\" + System.Windows.Forms.Application.ProductName + ".ini"
        End Sub

#End Region

#Region " Public Methods "

        ''' <summary>Obtains the value of the initialization file (ini).</summary>
        Public Function GetValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim size As Integer = 256
            Dim buf As New StringBuilder(size)
            ' A value that fills the buffer may have been cut; it is read again into a larger one.
            Do While apiGetPrivateProfileString(section, key, defaultValue, buf, size, _fileName) >= size - 2
                size *= 2
                buf = New StringBuilder(size)
            Loop

            Return buf.ToString()
        End Function

        ''' <summary>Writes the vallue into the initialization file (ini).</summary>
        Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
            If value = "" Then
                apiWritePrivateProfileString(section, key, "", _fileName)
            Else
                value = value.Trim()  ' delete white space
                apiWritePrivateProfileString(section, key, value, _fileName)
            End If
        End Sub

#End Region

    End Class

End Namespace
