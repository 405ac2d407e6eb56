' Gets the small shell icon associated with an existing file through the SHGetFileInfo API, copies
' it into a managed Icon and frees the native handle. It returns Nothing when the file does not
' exist.
Imports System.Runtime.InteropServices
Imports System.Drawing

Namespace Telsano.Utility

    ''' <summary>
    ''' アイコン処理ユーティリティ
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwIcon

        ''' <summary>
        ''' The structure is passed ByRef so the shell fills it in; GetIcon ignores the returned
        ''' pointer.
        ''' </summary>
        Private Declare Function apiSHGetFileInfo Lib "shell32.dll" _
                            Alias "SHGetFileInfo" _
                                (ByVal pszPath As String, _
                                 ByVal dwFileAttributes As Integer, _
                                 ByRef psfi As SHFILEINFO, _
                                 ByVal cbFileInfo As Integer, _
                                 ByVal uFlags As Integer) As IntPtr

        Private Declare Function apiDestroyIcon Lib "user32.dll" _
                            Alias "DestroyIcon" _
                                (ByVal hIcon As IntPtr) As Boolean

        ''' <summary>
        ''' MAX_PATH fixes the length of szDisplayName; the native call needs this exact size.
        ''' </summary>
        Private Const MAX_PATH As Integer = 260
        ''' <summary>
        ''' GetIcon combines SHGFI_ICON with SHGFI_SMALLICON, giving &amp;H101; SHGFI_LARGEICON is
        ''' zero and not used.
        ''' </summary>
        Private Const SHGFI_ICON As Integer = &H100
        Private Const SHGFI_LARGEICON As Integer = &H0
        Private Const SHGFI_SMALLICON As Integer = &H1


        ''' <summary>
        ''' The field order and fixed string lengths must match the native layout, because
        ''' Marshal.SizeOf(sfi) is passed as the buffer size.
        ''' </summary>
        Private Structure SHFILEINFO
            Public hIcon As IntPtr
            Public iIcon As Integer
            Public dwAttributes As Integer
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=MAX_PATH)> _
            Public szDisplayName As String
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> _
            Public szTypeName As String
        End Structure

        Private Sub New()
        End Sub

        ''' <summary>
        ''' ファイルのアイコンを取得する
        ''' </summary>
        ''' <param name="filePath">ファイルパス</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function GetIcon(ByVal filePath As String) As Icon

            If System.IO.File.Exists(filePath) = False Then
                Return Nothing
            End If

            Dim sfi As New SHFILEINFO()

            ' The hIcon field of sfi is the only output GetIcon uses.
            apiSHGetFileInfo(filePath, _
                             0, _
                             sfi, _
                             Marshal.SizeOf(sfi), _
                             SHGFI_ICON Or SHGFI_SMALLICON)

            ' Icon.FromHandle does not take ownership, so the icon is cloned into an owned copy
            ' and the native handle from the shell is destroyed here.
            Dim tmpIcon As Icon = Icon.FromHandle(sfi.hIcon)
            Dim result As Icon = CType(tmpIcon.Clone(), Icon)
            tmpIcon.Dispose()
            ' The handle is destroyed only after Clone, because tmpIcon merely wraps it.
            apiDestroyIcon(sfi.hIcon)
            Return result

        End Function

    End Class

End Namespace
