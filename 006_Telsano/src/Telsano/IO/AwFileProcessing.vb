' Shared helpers that wrap System.IO file operations and report many failures through return
' values instead of exceptions: Nothing or "" for reads, and False for writes, moves, copies and
' deletes. After every read, write, move, copy and delete they call GC.Collect and then
' GC.WaitForPendingFinalizers, so each of those calls blocks until pending finalizers have run.
' Two name helpers build a Windows-friendly file name and pick a path that does not yet exist,
' without touching any file.
Option Explicit On 

Imports System.IO

Namespace Telsano.IO
    ''' <summary>ファイル処理クラス</summary>
    Public Class AwFileProcessing

#Region "■処理"

#Region "●読み込み処理"

        ''' <summary>ファイルの内容を読み込む (テキスト形式)</summary>
        Public Shared Function ReadText(ByVal path As String, ByVal enc As System.Text.Encoding) As String

            Dim srReader As StreamReader
            Dim str As String = ""

            '◆ファイルの存在チェックを行う。
            If File.Exists(path) = False Then
                ' A missing file returns "", while a read error returns Nothing, so callers can
                ' tell the two apart.
                Return ""
            End If

            '◆テキスト形式でファイル内容を読み込む。
            srReader = New StreamReader(path, enc)
            ' The reader is opened before the Try, so an error while opening the file is not
            ' caught here and reaches the caller.
            Try
                str = srReader.ReadToEnd
                srReader.Close()
            Catch
                str = Nothing
            End Try
            srReader = Nothing

            '# ファイルをオープンしている場合は、ガベコレをする #
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return str

        End Function


        ''' <summary>ファイルの内容を読み込む (バイナリ形式)</summary>
        Public Shared Function ReadBytes(ByVal path As String) As Byte()

            Dim fsFileStream As FileStream
            Dim intFileLength As Integer
            Dim bBuffer() As Byte = Nothing

            '◆ファイルの存在チェックを行う。
            If File.Exists(path) = False Then
                ' A missing file gives Nothing, the same value as a read failure.
                Return Nothing
            End If

            Try
                '◆バイナリ形式でファイル内容を読み込む。
                fsFileStream = File.OpenRead(path)
                ' CInt throws for a file longer than Integer.MaxValue bytes; that exception is
                ' caught and the method returns Nothing. An empty file gives a zero-length array,
                ' not Nothing.
                intFileLength = CInt(fsFileStream.Length)
                ReDim bBuffer(0 To intFileLength - 1)
                Dim intOffset As Integer = 0
                Dim intCount As Integer
                ' Read may return fewer bytes than requested, so the loop repeats until the buffer
                ' is full; a 0 return before then means the stream ended early, and the thrown
                ' exception makes the method return Nothing.
                Do While intOffset < intFileLength
                    intCount = fsFileStream.Read(bBuffer, intOffset, intFileLength - intOffset)
                    If intCount = 0 Then
                        Throw New EndOfStreamException()
                    End If
                    intOffset += intCount
                Loop
                fsFileStream.Close()
            Catch
                bBuffer = Nothing
            End Try
            fsFileStream = Nothing

            '# ファイルをオープンしている場合は、ガベコレをする #
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return bBuffer

        End Function

#End Region

#Region "●書き込み処理"

        ''' <summary>指定された文字列をテキスト形式で書き出す (上書き保存)</summary>
        ''' <param name="path">ファイルパス</param>
        ''' <param name="enc">エンコーディング</param>
        ''' <param name="text">書き込み内容になる文字列</param>
        Public Shared Function WriteText(ByVal path As String, ByVal enc As System.Text.Encoding, ByVal text As String) As Boolean

            Dim strwDestWriter As StreamWriter
            Dim blnResult As Boolean

            '◆正常に書き込まれたものとしてフラグを立てる。
            blnResult = True

            '◆書き込んでしまう。
            strwDestWriter = New StreamWriter(path, False, enc)
            ' The writer is created before the Try, so failure to open the path throws to the
            ' caller instead of returning False; False covers only Write and Close. The False
            ' argument above overwrites any existing file, and an Encoding that has a preamble,
            ' such as a byte-order mark, gets it written first.
            Try
                strwDestWriter.Write(text)
                strwDestWriter.Close()
            Catch
                blnResult = False
            End Try
            strwDestWriter = Nothing

            '# ファイルをオープンしている場合は、ガベコレをする #
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return blnResult
        End Function


        ''' <summary>バイト配列をバイナリ形式で書き出す (上書き保存)</summary>
        Public Shared Function WriteBytes(ByVal path As String, ByVal bytes As Byte()) As Boolean

            Dim fsDestWriter As FileStream
            Dim blnResult As Boolean

            '◆正常に書き込まれたものとしてフラグを立てる。
            blnResult = True

            '◆書き込む。
            Try
                ' File.Create truncates an existing file; a Nothing bytes leaves an empty file and
                ' still returns True.
                fsDestWriter = File.Create(path)
                If bytes Is Nothing = False Then
                    fsDestWriter.Write(bytes, 0, bytes.Length)
                End If
                fsDestWriter.Close()
            Catch
                blnResult = False
            End Try
            fsDestWriter = Nothing

            '# ファイルをオープンしている場合は、ガベコレをする #
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return blnResult

        End Function

#End Region

#Region "●各種操作処理"

        ''' <summary>ファイルを移動する</summary>
        Public Shared Function Move(ByVal srcPath As String, ByVal dstPath As String) As Boolean

            Dim blnResult As Boolean

            '◆ファイルの存在チェックを行う。
            If File.Exists(srcPath) = False Then
                ' A missing source returns False without calling File.Move; an existing
                ' destination makes File.Move throw, which also gives False.
                Return False
            End If

            '◆移動できたことを示すフラグを立てる。
            blnResult = True

            '◆ファイルを移動する。
            Try
                File.Move(srcPath, dstPath)
            Catch
                blnResult = False
            End Try

            '◆ガベコレを行う。
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return blnResult

        End Function


        ''' <summary>ファイルをコピーする</summary>
        Public Shared Function Copy(ByVal srcPath As String, ByVal dstPath As String) As Boolean

            Dim blnResult As Boolean

            '◆ファイルの存在チェックを行う。
            If File.Exists(srcPath) = False Then
                Return False
            End If

            '◆コピーできたことを示すフラグを立てる。
            blnResult = True

            '◆ファイルをコピーする。
            Try
                ' The True argument overwrites an existing destination.
                File.Copy(srcPath, dstPath, True)
            Catch
                blnResult = False
            End Try

            '◆ガベコレを行う。
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return blnResult

        End Function


        ''' <summary>ファイルを削除する</summary>
        Public Shared Function Delete(ByVal path As String) As Boolean

            Dim blnResult As Boolean

            '◆ファイルの存在チェックを行う。
            If File.Exists(path) = False Then
                ' Returns False for a missing file, although File.Delete itself would not throw
                ' for one.
                Return False
            End If

            '◆削除できたことを示すフラグを立てる。
            blnResult = True

            '◆ファイルを削除する。
            Try
                File.Delete(path)
            Catch
                blnResult = False
            End Try

            '◆ガベコレを行う。
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return blnResult

        End Function

#End Region

#Region "●情報取得処理"

        ''' <summary>ファイルの最終更新日時を取得する</summary>
        Public Shared Function GetLastWriteTime(ByVal path As String) As DateTime
            ' No existence check is made; the result for a missing path comes straight from
            ' File.GetLastWriteTime.
            Return File.GetLastWriteTime(path)
        End Function


        ''' <summary>ファイルの大きさをバイト単位で返す</summary>
        Public Shared Function GetSize(ByVal path As String) As Long
            Dim fi As FileInfo
            fi = New FileInfo(path)
            ' Length throws for a missing file, and that exception is not caught here.
            Return fi.Length
        End Function

#End Region

        ''' <summary>与えられたファイル名の中に使える名前を返す</summary>
        ''' <remarks>
        ''' <para>Windowsで使えない文字を「_」に置き換えたファイル名を返します。</para>
        ''' </remarks>
        Public Shared Function ConvertToAllowedFileName(ByVal srcFileName As String) As String

            Dim n As Integer
            Dim strTextCharacter As String
            Dim strResult As String

            strResult = ""
            ' srcFileName must not be Nothing. Each control character, such as a tab, CR or LF,
            ' becomes "_" before the punctuation pass below.
            For n = 0 To srcFileName.Length - 1
                strTextCharacter = srcFileName.Substring(n, 1)
                If Char.IsControl(strTextCharacter, 0) = True Then
                    strResult &= "_"
                Else
                    strResult &= strTextCharacter
                End If
            Next

            ''ファイル名に使用できないこと
            '(1 )使用禁止文字が含まれていないこと
            '\(円マーク)、/(スラッシュ)、:(コロン)、,(カンマ)、;(セミコロン)、*(アスタリスク)、?(クエスチョンマーク)、"(ダブルクォーテーション)、<(山かっこ開き)、>(山かっこ閉じ)、|(縦棒)
            '(2 )ファイル名の先頭の文字が「ピリオド(.)」でないこと
            strResult = strResult.Replace("\", "_")
            strResult = strResult.Replace("/", "_")
            strResult = strResult.Replace(":", "_")
            strResult = strResult.Replace(",", "_")
            strResult = strResult.Replace(";", "_")
            strResult = strResult.Replace("*", "_")
            strResult = strResult.Replace("?", "_")
            strResult = strResult.Replace("""", "_")
            strResult = strResult.Replace("<", "_")
            strResult = strResult.Replace(">", "_")
            strResult = strResult.Replace("|", "_")
            ' Trim runs after the replacements, so " .x" becomes ".x" and then gets the "_"
            ' prefix; ".a:b" ends as "_.a_b". An all-space name becomes "".
            strResult = strResult.Trim()
            If strResult.StartsWith(".") = True Then
                strResult = "_" & strResult
            End If
            Return strResult
        End Function


        ''' <summary>
        ''' 既存のファイル名と重複のないファイルのパスを返します
        ''' </summary>
        ''' <param name="srcPath">処理対象のファイルパス</param>
        ''' <returns>重複する場合はファイル名の後に(番号)を付けたパスを返します</returns>
        Public Shared Function ConvertToUniquePath(ByVal srcPath As String) As String

            Dim strDirectoryName As String
            Dim strFileName As String
            Dim strExtension As String
            Dim strBasePath As String
            Dim strResult As String

            ' Directory and name are joined with Path.Combine. For example, when "C:\m\a.eml" exists the
            ' result tries "C:\m\a(1).eml", then "(2)", and so on. A free path comes back
            ' unchanged.
            strDirectoryName = Path.GetDirectoryName(srcPath)
            strFileName = Path.GetFileNameWithoutExtension(srcPath)
            strExtension = Path.GetExtension(srcPath)
            ' If srcPath has no directory part, GetDirectoryName gives "" and Path.Combine returns
            ' the bare name, so the result is relative as well.
            strBasePath = Path.Combine(strDirectoryName, strFileName)
            strResult = strBasePath
            Dim n As Integer
            If File.Exists(strBasePath & strExtension) = True Then
                n = 1
                strResult = strBasePath & "(" & "1" & ")"
                ' Numbers are tried upward from 2 until one is free; the path is only checked, and
                ' nothing is created or reserved.
                While File.Exists(strResult & strExtension) = True
                    n = n + 1
                    strResult = strBasePath & "(" & n.ToString & ")"
                End While
            End If
            Return strResult & strExtension
        End Function


#End Region

    End Class

End Namespace
