' Thin shared wrappers around the Windows Forms OpenFileDialog and SaveFileDialog that take the
' title, start folder, an optional file name and the filter as arguments and return the chosen
' path or paths directly. Empty arguments leave the dialog's own defaults, except an empty filter,
' which becomes "All files (*.*)|*.*". Each overload without an owner passes Nothing, and a
' Nothing owner shows the dialog without a parent window. Cancelling gives "" from the single-file
' methods and Nothing from the multi-file one.
Option Explicit On 

Namespace Telsano.IO
    ''' <summary>[ファイル選択]ダイアログ操作クラス</summary>
    ''' <remarks>
    '''   このクラスでは、よりシンプルに使うことを考えて、
    '''   下記の点で標準機能(OpenFileDialog/SaveFileDialog)から変更しています。
    '''   １．引数に初期フォルダ・ファイル名・フィルタを指定できるようにした。
    ''' </remarks>
    Public Class AwFileDialog

#Region "■処理"

        ''' <summary>単一ファイルの選択ダイアログを表示する</summary>
        Public Shared Function GetOpenFileName(ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String
            ' Passing Nothing as owner makes the main overload call ShowDialog without an owner.
            Return GetOpenFileName(Nothing, title, initialDirectory, filter)
        End Function

        ''' <summary>単一ファイルの選択ダイアログを表示する</summary>
        Public Shared Function GetOpenFileName(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String

            Dim ofd As OpenFileDialog
            Dim dlgResult As DialogResult
            Dim selectedFileName As String

            '◆選択されたファイル名を初期化する。
            selectedFileName = ""

            '◆ダイアログの生成初期処理を行う。
            ofd = New OpenFileDialog
            ' VB compares Nothing as equal to "", so a Nothing argument also leaves the dialog
            ' default in place.
            If title <> "" Then
                ofd.Title = title
            End If
            If initialDirectory <> "" Then
                ofd.InitialDirectory = initialDirectory
            End If
            ' The filter uses the dialog's "description|pattern" pairs; the Filter setter throws
            ' on a malformed string, and in this method that exception reaches the caller.
            If filter <> "" Then
                ofd.Filter = filter
            Else
                ofd.Filter = "All files (*.*)|*.*"
            End If

            '◆ダイアログを表示する。
            If owner Is Nothing = False Then
                dlgResult = ofd.ShowDialog(owner)
            Else
                dlgResult = ofd.ShowDialog()
            End If
            ' Any result other than OK, such as Cancel, keeps "" as the return value.
            If dlgResult = DialogResult.OK Then
                selectedFileName = ofd.FileName
            End If

            Return selectedFileName

        End Function


        ''' <summary>複数ファイルの選択ダイアログを表示する</summary>
        Public Shared Function GetOpenFileNames(ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String()
            Return GetOpenFileNames(Nothing, title, initialDirectory, filter)
        End Function

        ''' <summary>複数ファイルの選択ダイアログを表示する</summary>
        Public Shared Function GetOpenFileNames(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal filter As String) As String()

            Dim ofd As OpenFileDialog
            Dim dlgResult As DialogResult
            Dim selectedFileNames() As String

            '◆選択されたファイル名を初期化する。
            selectedFileNames = Nothing

            '◆ダイアログの生成初期処理を行う。
            ofd = New OpenFileDialog
            If title <> "" Then
                ofd.Title = title
            End If
            If initialDirectory <> "" Then
                ofd.InitialDirectory = initialDirectory
            End If
            If filter <> "" Then
                ofd.Filter = filter
            Else
                ofd.Filter = "All files (*.*)|*.*"
            End If
            ' Multiselect makes FileNames hold every selected path rather than just one.
            ofd.Multiselect = True

            ' Only this method catches exceptions from showing the dialog; it shows the message in
            ' a box and returns Nothing, the same value as a cancel.
            Try
                '◆ダイアログを表示する。
                If owner Is Nothing = False Then
                    dlgResult = ofd.ShowDialog(owner)
                Else
                    dlgResult = ofd.ShowDialog()
                End If
                If dlgResult = DialogResult.OK Then
                    selectedFileNames = ofd.FileNames
                End If

            Catch exp As Exception
                Dim msg As String
                msg = exp.Message & "    "
                Windows.Forms.MessageBox.Show(msg, "Confirmation", Windows.Forms.MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

            Return selectedFileNames

        End Function


        ''' <summary>ファイル保存ダイアログを表示する</summary>
        Public Shared Function GetSaveFileName(ByVal title As String, ByVal initialDirectory As String, ByVal fileName As String, ByVal filter As String) As String
            Return GetSaveFileName(Nothing, title, initialDirectory, fileName, filter)
        End Function


        ''' <summary>ファイル保存ダイアログを表示する</summary>
        Public Shared Function GetSaveFileName(ByVal owner As IWin32Window, ByVal title As String, ByVal initialDirectory As String, ByVal fileName As String, ByVal filter As String) As String

            Dim sfd As SaveFileDialog
            Dim dlgResult As DialogResult
            Dim selectedFileName As String

            '◆選択されたファイル名を初期化する。
            selectedFileName = ""

            '◆ダイアログの生成初期処理を行う。
            sfd = New SaveFileDialog
            If title <> "" Then
                sfd.Title = title
            End If
            If initialDirectory <> "" Then
                sfd.InitialDirectory = initialDirectory
            End If
            ' A non-empty name pre-fills the dialog's name box; an empty one leaves it at the
            ' dialog default.
            If fileName <> "" Then
                sfd.FileName = fileName
            End If
            If filter <> "" Then
                sfd.Filter = filter
            Else
                sfd.Filter = "All files (*.*)|*.*"
            End If

            '◆ダイアログを表示する。
            If owner Is Nothing = False Then
                dlgResult = sfd.ShowDialog(owner)
            Else
                dlgResult = sfd.ShowDialog()
            End If
            ' Only the chosen path is returned; no file is created or opened here.
            If dlgResult = DialogResult.OK Then
                selectedFileName = sfd.FileName
            End If

            Return selectedFileName

        End Function

#End Region

#Region "■コンストラクタ"

        ''' <summary>インスタンスの生成を不可にするプライベートコンストラクタ</summary>
        Private Sub New()
        End Sub

#End Region

    End Class

End Namespace
