Imports System.Runtime.InteropServices
Imports System.Text

Namespace Setting
    ''' <summary>
    ''' Operates INI file. Intended for connection setting between client and server.
    ''' </summary>
    Public Class AwIni

        ' Fields *********************************************************************************
        Private _fileName As String

        '****************************************************************************************

        ' Declaration  ***************************************************************************
        Private Declare Ansi Function apiGetPrivateProfileString Lib "kernel32.dll" Alias "GetPrivateProfileString" _
                            (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpDefault As String, ByVal lpReturnedString As StringBuilder, ByVal nSize As Integer, ByVal lpFileName As String) As Integer
        Private Declare Ansi Function apiWritePrivateProfileString Lib "kernel32.dll" Alias "WritePrivateProfileString" _
                            (ByVal lpAppName As String, ByVal lpKeyName As String, ByVal lpString As String, ByVal lpFileName As String) As Integer

        '****************************************************************************************

        ' Constructor and Destructor *************************************************************
        ''' <summary>
        ''' Construct an object using the specified file.
        ''' </summary>
        ''' <param name="fileName">File name to be used.</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub

        ''' <summary>
        ''' Construct an object using the application base directory + "\" + application name + ".ini".
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            _fileName = Application.StartupPath + "\" + Application.ProductName + ".ini"
        End Sub

        '****************************************************************************************


        '*** Method ***************************************************************************
        ''' <summary>
        ''' Get the value corresponding to the specified section and the key in the INI file.
        ''' </summary>
        ''' <param name="section">Target section.</param>
        ''' <param name="key">Target key.</param>
        ''' <param name="defaultValue">Default value.</param>
        ''' <returns>Value of the key specified.</returns>
        ''' <remarks></remarks>
        '**************************************************************************************
        Public Function GetValue(ByVal section As String, ByVal key As String, ByVal defaultValue As String) As String
            Dim size As Integer = 256
            Dim sbReturn As New StringBuilder(size)
            Dim length As Integer = apiGetPrivateProfileString(section, key, defaultValue, sbReturn, size, _fileName)
            Do While length >= size - 2
                size *= 2
                sbReturn = New StringBuilder(size)
                length = apiGetPrivateProfileString(section, key, defaultValue, sbReturn, size, _fileName)
            Loop

            Return sbReturn.ToString()
        End Function

        '*** Method ***************************************************************************
        ''' <summary>
        ''' Write value corresponding to the specified section and key in the INI file.
        ''' </summary>
        ''' <param name="section">Target section.</param>
        ''' <param name="key">Target key.</param>
        ''' <param name="value">Value corresponding to the key.</param>
        ''' <remarks></remarks>
        '**************************************************************************************
        Public Sub WriteValue(ByVal section As String, ByVal key As String, ByVal value As String)
            If value = "" Then
                apiWritePrivateProfileString(section, key, "", _fileName)
            Else
                value = value.Trim()
                apiWritePrivateProfileString(section, key, value, _fileName)
            End If
        End Sub

    End Class

End Namespace
