Option Explicit On 
Option Strict On

Imports System
Imports System.Drawing
Imports System.Windows.Forms
Namespace Telsano.Utility
    Public Class AwControlUtility

#Region "Private Constant Member Variable"
        ''' <summary>
        ''' The rich edit scroll-position messages are numbered as offsets from WM_USER.
        ''' </summary>
        Private Const WM_USER As Integer = &H400
        Private Const EM_GETSCROLLPOS As Integer = (WM_USER + 221)
        Private Const EM_SETSCROLLPOS As Integer = (WM_USER + 222)
#End Region

#Region "DLL"
        'end of DLL
#End Region ' End of "DLL"

#Region "Pubic Method"
        ' Add RichTextBox ScrollBar Position function @ 2006.04.17
        Public Shared Function GetPoint(ByVal target As RichTextBox) As Point
            ' SendMessage fills this Point through the ByRef parameter. The API return value is
            ' not used.
            Dim result As Point = New Point()

            ' Reading Handle creates the control's window handle if it does not exist yet.
            Dim errNo As Integer = apiSendMessage(target.Handle, EM_GETSCROLLPOS, 0, result)

            Return result
        End Function

        Public Shared Sub SetPoint(ByVal target As RichTextBox, ByVal p As Point)
            ' Pairs with GetPoint, so a scroll position saved before the text changes can be put
            ' back afterwards.
            Dim errNo As Integer = apiSendMessage(target.Handle, EM_SETSCROLLPOS, 0, p)
        End Sub

        ' Add SetMatchComboBoxItem @ 2006.06.25
        Public Shared Sub SetComboBoxMatchingItem(ByVal target As ComboBox)
            ' Empty text selects the first item. Otherwise FindStringExact looks for an exact,
            ' case-insensitive match, and no match returns -1, which clears the selection. On an
            ' empty list, index 0 throws, and the Catch swallows it.
            Dim itemIndex As Integer

            If target.Text = "" Then
                itemIndex = 0
            Else
                itemIndex = target.FindStringExact(target.Text)
            End If

            Try
                target.SelectedIndex = itemIndex
            Catch
            End Try
        End Sub
#End Region ' End of "Pubic Method"

#Region "Private Method"
        Private Sub New()
        End Sub
#End Region ' End of "Private Method"

#Region "Windows API"
        ''' <summary>
        ''' The ByRef Point passes a pointer to the structure, which the scroll-position messages
        ''' read from or write to.
        ''' </summary>
        Private Declare Function apiSendMessage Lib "user32.dll" Alias "SendMessage" (ByVal hWnd As IntPtr, ByVal Msg As Integer, ByVal wParam As Integer, ByRef lParam As Point) As Integer
#End Region ' End of "Windows API"

    End Class
End Namespace
