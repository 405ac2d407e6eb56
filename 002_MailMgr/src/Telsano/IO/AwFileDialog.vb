' Wraps the Windows Forms open and save file dialogs in shared functions. Each takes a title,
' start folder, filter and optional owner window, shows the dialog modally and returns the chosen
' path or paths. Empty arguments leave the dialog's own defaults in place, except that an empty
' filter becomes an all-files filter. Cancelling gives "" from the single-file functions and
' Nothing from the multi-select one.
Namespace Telsano.IO
    ''' <summary>.NETのFileDialogをラップして簡単に利用できるクラス</summary>
    Public Class AwFileDialog
        ''' <summary>
        ''' Private, so the class cannot be instantiated; all of its members are Shared.
        ''' </summary>
        Private Sub New()
        End Sub

#Region "OpenFileName"
        ''' <summary>Openするファイルを選択するダイアログを表示する</summary>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetOpenFileName(ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String
            ' Passing Nothing as owner makes the full overload call ShowDialog without an owner
            ' window.
            Return GetOpenFileName(Nothing, title, initialDirectory, filter)
        End Function

        ''' <summary>Openするファイルを選択するダイアログを表示する</summary>
        ''' <param name="owner">オーナーウィンドウのハンドル</param>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetOpenFileName(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String
            Dim dr As System.Windows.Forms.DialogResult
            Dim fPath As String = ""

            Dim dialog As New OpenFileDialog()
            ' In VB, "<>" treats Nothing as "", so both Nothing and "" keep the dialog's default
            ' title, folder and filter.
            If title <> "" Then
                dialog.Title = title
            End If
            If initialDirectory <> "" Then
                dialog.InitialDirectory = initialDirectory
            End If
            ' Filter text is made of "description|pattern" pairs separated by "|". An ill-formed
            ' string makes the Filter setter throw ArgumentException, which reaches the caller
            ' because this function has no Try.
            If filter <> "" Then
                dialog.Filter = filter
            Else
                dialog.Filter = "All files (*.*)|*.*"
            End If
            If owner IsNot Nothing Then
                dr = dialog.ShowDialog(owner)
            Else
                dr = dialog.ShowDialog()
            End If
            ' Any result other than OK, such as Cancel, leaves fPath as "".
            If dr = DialogResult.OK Then
                fPath = dialog.FileName
            End If

            Return fPath
        End Function
#End Region

#Region "OpenFileNames"
        ''' <summary>Openするファイルを選択するダイアログを表示する</summary>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetOpenFileNames(ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String()
            Return GetOpenFileNames(Nothing, title, initialDirectory, filter)
        End Function

        ''' <summary>Openするファイルを選択するダイアログを表示する</summary>
        ''' <param name="owner">オーナーウィンドウのハンドル</param>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetOpenFileNames(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String()
            ' Stays Nothing unless the user confirms, so callers must check for Nothing rather
            ' than for an empty array.
            Dim fPath As String() = Nothing
            Dim dialog As New OpenFileDialog()
            If title <> "" Then
                dialog.Title = title
            End If
            If initialDirectory <> "" Then
                dialog.InitialDirectory = initialDirectory
            End If
            If filter <> "" Then
                ' Set before the Try, so an invalid filter still throws to the caller here. Only
                ' errors from showing the dialog or reading the names are caught.
                dialog.Filter = filter
            Else
                dialog.Filter = "All files (*.*)|*.*"
            End If
            dialog.Multiselect = True
            Try
                Dim dr As System.Windows.Forms.DialogResult

                If owner IsNot Nothing Then
                    dr = dialog.ShowDialog(owner)
                Else
                    dr = dialog.ShowDialog()
                End If
                If dr = DialogResult.OK Then
                    fPath = dialog.FileNames
                End If
            Catch ex As Exception
                ' Such errors are shown in a message box, and the function then returns Nothing,
                ' just as for Cancel.
                MessageBox.Show(ex.Message + "    ", "Confirmation", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            End Try
            Return fPath
        End Function
#End Region

#Region "SaveFileNames"
        ''' <summary>Saveするファイル名を選択するダイアログを表示する</summary>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetSaveFileName(ByVal title As String, ByVal initialDirectory As String, ByVal fileName As String, ByVal filter As String) As String
            ' Same as the open variant, but also presets the proposed file name.
            Return GetSaveFileName(Nothing, title, initialDirectory, fileName, filter)
        End Function

        ''' <summary>Saveするファイル名を選択するダイアログを表示</summary>
        ''' <param name="owner">オーナーウィンドウのハンドル</param>
        ''' <param name="title">タイトルバー</param>
        ''' <param name="initialDirectory">デフォルトディレクトリ</param>
        ''' <param name="filter">フィルター</param>
        ''' <returns>押されたボタンと選択されたファイルのフルパス</returns>
        Public Shared Function GetSaveFileName(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal fileName As String, ByVal filter As String) As String
            Dim dr As System.Windows.Forms.DialogResult
            Dim fPath As String = ""

            Dim dialog As New SaveFileDialog()
            If title <> "" Then
                dialog.Title = title
            End If
            If initialDirectory <> "" Then
                dialog.InitialDirectory = initialDirectory
            End If
            If fileName <> "" Then
                dialog.FileName = fileName
            End If
            If filter <> "" Then
                dialog.Filter = filter
            Else
                dialog.Filter = "All files (*.*)|*.*"
            End If
            If owner IsNot Nothing Then
                dr = dialog.ShowDialog(owner)
            Else
                dr = dialog.ShowDialog()
            End If
            ' Cancel returns "". A confirmed path is returned without checking whether the file
            ' exists.
            If dr = DialogResult.OK Then
                fPath = dialog.FileName
            End If

            Return fPath
        End Function
#End Region
    End Class
End Namespace
