Option Explicit On
Option Strict On


Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Namespace Telsano.Utility

    ''' <summary>Provides methods to control a UI control.</summary>
    Public Class AwControlUtility

#Region " Private Constants "
        Private Const WM_USER As Integer = &H400
        Private Const EM_GETSCROLLPOS As Integer = WM_USER + &HDD
        Private Const EM_SETSCROLLPOS As Integer = WM_USER + &HDE
#End Region

#Region " Win API Functions "

        <DllImport("user32.dll", EntryPoint:="SendMessage", CharSet:=CharSet.Ansi)> _
        Private Shared Function apiSendMessage( _
            ByVal hWnd As IntPtr, _
            ByVal Msg As Integer, _
            ByVal wParam As Integer, _
            ByRef lParam As Point) _
            As Integer
        End Function

#End Region

#Region " Public Methods "

        ''' <summary>Keeps a point (scroll bars) at a specified value.</summary>
        Public Shared Function GetPoint(ByVal target As RichTextBox) As Point
            Dim p As New Point
            Dim ret As Integer = apiSendMessage(target.Handle, EM_GETSCROLLPOS, 0, p)

            Return p
        End Function

        ''' <summary>Sets a point (scroll bars) to a specified value.</summary>
        Public Shared Sub SetPoint(ByVal target As RichTextBox, ByVal p As Point)
            Dim ret As Integer = apiSendMessage(target.Handle, EM_SETSCROLLPOS, 0, p)
        End Sub


        ''' <summary>Automatically searches for a perfectly matching combination.</summary>
        Public Shared Sub SetComboBoxMatchingItem(ByVal target As ComboBox)
            Dim index As Integer

            If target.Text = "" Then
                index = 0
            Else
                index = target.FindStringExact(target.Text)
            End If

            Try
                target.SelectedIndex = index
            Catch
                ' Do nothing.
            End Try
        End Sub

#End Region

        ' Hides the default constructor.
#Region " Constractors "
        Private Sub New()
        End Sub
#End Region

    End Class

End Namespace
