Imports System.Runtime.InteropServices
Imports System.Drawing

Namespace Utility
    ''' <summary>
    ''' Provides supplemental feature that controls don't have.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwControlUtility

        Private Sub New()
        End Sub


        ' Declarartion  **************************************************************************
        Private Const WM_USER As Integer = &H400
        Private Const EM_GETSCROLLPOS As Integer = WM_USER + 221
        Private Const EM_SETSCROLLPOS As Integer = WM_USER + 222

        Private Declare Ansi Function apiSendMessage Lib "user32.dll" Alias "SendMessage" _
            (ByVal hWnd As System.IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As Point) As Integer

        '****************************************************************************************


        ' Methods  *******************************************************************************
        ''' <summary>
        ''' Gets current scrolling position of the specified RichTextBox.
        ''' </summary>
        ''' <param name="target">Target RichTextBox.</param>
        ''' <returns>Params of standard Point used as Type. (Horizontal or Vertical)</returns>
        ''' <remarks></remarks>
        Public Shared Function GetPoint(ByVal target As RichTextBox) As Point
            Dim p As Point
            p = New Point
            Dim result As Integer = apiSendMessage(target.Handle, EM_GETSCROLLPOS, 0, p)
            Return (p)
        End Function

        ''' <summary>
        ''' Sets current scrolling position of the specified RichTextBox.
        ''' </summary>
        ''' <param name="target">Target RichTextBox.</param>
        ''' <param name="p">Params of standard Point used as Type. (Horizontal or Vertical)</param>
        ''' <remarks></remarks>
        Public Shared Sub SetPoint(ByVal target As RichTextBox, ByVal p As Point)
            Dim result As Integer = apiSendMessage(target.Handle, EM_SETSCROLLPOS, 0, p)
        End Sub


        ''' <summary>
        ''' Selects best matching item in ComboBox.
        ''' </summary>
        ''' <param name="target">ComboBox.</param>
        ''' <remarks></remarks>
        Public Shared Sub SetComboBoxMatchingItem(ByVal target As ComboBox)
            Dim i As Integer
            If target.Text = "" Then
                i = 0
            Else
                i = target.FindStringExact(target.Text)
            End If
            Try
                target.SelectedIndex = i
            Catch
            End Try
        End Sub
        '****************************************************************************************

    End Class
End Namespace
