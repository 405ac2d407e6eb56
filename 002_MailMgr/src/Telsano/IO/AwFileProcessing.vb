' Shared helpers that read, write, move, copy and delete files and build safe or unique file
' names, reporting most failures through return values instead of exceptions. On failure, reads
' return "" or Nothing, and writes and file operations return False. Failures while a reader or
' writer is being created are not caught and reach the caller. After each read, write, move, copy
' or delete, the methods force a full garbage collection and wait for pending finalizers before
' returning.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.IO

Namespace Telsano.IO
    Public Class AwFileProcessing
        ' 【更新履歴】
        '   2005/01/20
        '     Delete を追加
        '
        '   2004/12/22
        '     新規作成(.NET Framework 用)
#Region "パブリックメソッド"
        ''' <summary>文字列としてファイルを読み込む</summary>
        ''' <param name="path">読み込むファイルのパス</param>
        ''' <param name="enc">エンコードを表すSystem.Text.Encodingオブジェクト</param>
        ''' <returns>ファイルを読み込んだ文字列</returns>
        Public Shared Function ReadText(ByVal path As String, ByVal enc As System.Text.Encoding) As String
            ' There are three results to tell apart: "" for a missing file, Nothing for a read
            ' error, and otherwise the contents.
            If Not (File.Exists(path)) Then Return ""
            Dim cont As String = ""
            ' The reader is created outside the Try, so a failure to open, such as a file in use,
            ' throws to the caller. Only errors while reading are swallowed and give Nothing.
            Dim reader As New StreamReader(path, enc)
            Try
                cont = reader.ReadToEnd()
                reader.Close()
            Catch
                cont = Nothing
            End Try
            reader = Nothing
            ' Forces a full collection and blocks until pending finalizers have run. The same pair
            ' ends every method below that touches a file.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return cont
        End Function

        Public Shared Function ReadBytes(ByVal path As String) As Byte()
            Dim fStm As FileStream = Nothing
            Dim bytes As Byte() = Nothing
            ' Returns Nothing for a missing file and for any error. An empty file gives an empty
            ' array, because ReDim bytes(-1) creates zero elements.
            If Not (File.Exists(path)) Then Return Nothing
            Try
                Dim fSize As Integer
                fStm = File.OpenRead(path)
                ' CInt throws for files larger than Integer.MaxValue bytes. That exception is
                ' caught below, so the result is Nothing.
                fSize = CInt(fStm.Length)
                ReDim bytes(fSize - 1)
                Dim offset As Integer = 0
                Dim count As Integer
                ' Read may return fewer bytes than requested, so the loop repeats until the buffer
                ' is full. A return of 0 before that means the file got shorter; this is turned
                ' into an exception and therefore a Nothing result.
                Do While offset < fSize
                    count = fStm.Read(bytes, offset, fSize - offset)
                    If count = 0 Then
                        Throw New EndOfStreamException()
                    End If
                    offset += count
                Loop
                fStm.Close()
            Catch
                bytes = Nothing
            End Try
            fStm = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return bytes
        End Function

        ''' <summary>文字列をファイルに書き込む</summary>
        ''' <param name="path">ファイルのパス</param>
        ''' <param name="enc">エンコードを表すSystem.Text.Encodingオブジェクト</param>
        ''' <param name="text">書き込む文字列</param>
        ''' <returns>処理の成否</returns>
        ''' <remarks>存在するファイルをフラッシュして書き込みます</remarks>
        Public Shared Function WriteText(ByVal path As String, ByVal enc As System.Text.Encoding, ByVal text As String) As Boolean
            Dim success As Boolean = True
            ' False as the second argument replaces existing content instead of appending. This
            ' constructor runs outside the Try, so failing to open the file throws to the caller
            ' rather than returning False.
            Dim writer As New StreamWriter(path, False, enc)
            Try
                writer.Write(text)
                writer.Close()
            Catch
                success = False
            End Try
            writer = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return success
        End Function

        Public Shared Function WriteBytes(ByVal path As String, ByVal bytes As Byte()) As Boolean
            Dim fStm As FileStream = Nothing
            Dim success As Boolean = True
            Try
                ' File.Create truncates an existing file, and when bytes is Nothing it leaves a
                ' file of length 0. Every failure here, including opening, returns False.
                fStm = File.Create(path)
                If bytes IsNot Nothing Then
                    fStm.Write(bytes, 0, bytes.Length)
                End If
                fStm.Close()
            Catch
                success = False
            End Try
            fStm = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return success
        End Function

        ''' <summary>ファイルを移動する</summary>
        ''' <param name="srcPath">移動元のパス</param>
        ''' <param name="dstPath">移動先のパス</param>
        ''' <returns>処理の成否</returns>
        Public Shared Function Move(ByVal srcPath As String, ByVal dstPath As String) As Boolean
            ' A missing source returns False without attempting the move. File.Move also fails
            ' when dstPath already exists, so that case returns False too.
            If Not (File.Exists(srcPath)) Then Return False

            Dim success As Boolean = True

            Try
                File.Move(srcPath, dstPath)
            Catch
                success = False
            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return success
        End Function

        ''' <summary>ファイルをコピーする</summary>
        ''' <param name="srcPath">コピー元のパス</param>
        ''' <param name="dstPath">コピー先のパス</param>
        ''' <returns>処理の成否</returns>
        ''' <remarks>コピー先が存在する場合は上書きされます</remarks>
        Public Shared Function Copy(ByVal srcPath As String, ByVal dstPath As String) As Boolean
            If Not (File.Exists(srcPath)) Then Return False
            Dim success As Boolean = True

            Try
                ' True allows an existing destination to be overwritten.
                File.Copy(srcPath, dstPath, True)
            Catch
                success = False
            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return success
        End Function

        ''' <summary>ファイルを削除する</summary>
        ''' <param name="path">ファイルのパス</param>
        ''' <returns>処理の成否</returns>
        Public Shared Function Delete(ByVal path As String) As Boolean
            ' A missing file returns False, the same result as a failed delete.
            If Not (File.Exists(path)) Then Return False

            Dim success As Boolean = True
            Try
                File.Delete(path)
            Catch
                success = False
            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()
            Return success
        End Function

        ''' <summary>ファイルの最終更新日時を取得する</summary>
        ''' <param name="path">ファイルのパス</param>
        ''' <returns>最終更新日時</returns>
        Public Shared Function GetLastWriteTime(ByVal path As String) As DateTime
            ' There is no existence check. For a missing path, the framework returns a fixed
            ' default time instead of throwing.
            Return File.GetLastWriteTime(path)
        End Function

        ''' <summary>ファイルのサイズを取得する</summary>
        ''' <param name="path">ファイルのパス</param>
        ''' <returns>ファイルのサイズ</returns>
        Public Shared Function GetSize(ByVal path As String) As Long
            ' FileInfo.Length throws FileNotFoundException for a missing file, and nothing here
            ' catches it.
            Dim inf As New FileInfo(path)
            Return inf.Length
        End Function

        ''' <summary>ファイルのファイル名として使用できる文字列に変換</summary>
        ''' <param name="srcFileName">変換前のファイル名</param>
        ''' <returns>変換後のファイル名</returns>
        ''' <remarks>制御文字は"_"に変換されます</remarks>
        Public Shared Function ConvertToAllowedFileName(ByVal srcFileName As String) As String
            Dim dstFileName As String = ""

            Dim i As Integer
            Dim s1 As String
            ' Control characters become "_" one at a time, before the fixed list below is applied.
            For i = 0 To srcFileName.Length - 1 Step 1
                s1 = srcFileName.Substring(i, 1)
                If Char.IsControl(s1, 0) Then
                    dstFileName = dstFileName & "_"
                Else
                    dstFileName = dstFileName & s1
                End If
            Next

            ' Replaces the characters Windows rejects in file names, plus comma and semicolon. For
            ' example, "Re: a/b?.txt" becomes "Re_ a_b_.txt".
            dstFileName = dstFileName.Replace("\", "_")
            dstFileName = dstFileName.Replace("/", "_")
            dstFileName = dstFileName.Replace(":", "_")
            dstFileName = dstFileName.Replace(",", "_")
            dstFileName = dstFileName.Replace(";", "_")
            dstFileName = dstFileName.Replace("*", "_")
            dstFileName = dstFileName.Replace("?", "_")
            dstFileName = dstFileName.Replace("""", "_")
            dstFileName = dstFileName.Replace("<", "_")
            dstFileName = dstFileName.Replace(">", "_")
            dstFileName = dstFileName.Replace("|", "_")
            dstFileName = dstFileName.Trim()
            ' Trim runs first, so " .cfg" also ends up as "_.cfg". An empty or all-space input
            ' returns "".
            If dstFileName.StartsWith(".") Then dstFileName = "_" & dstFileName

            Return dstFileName
        End Function

        ''' <summary>ファイルのパスをユニークになるよう変換する</summary>
        ''' <param name="srcPath">変換前のパス</param>
        ''' <returns>変換後のパス</returns>
        Public Shared Function ConvertToUniquePath(ByVal srcPath As String) As String
            Dim fileBase As String = System.IO.Path.GetDirectoryName(srcPath)
            Dim fileTitle As String = System.IO.Path.GetFileNameWithoutExtension(srcPath)
            Dim fileExt As String = System.IO.Path.GetExtension(srcPath)
            Dim u1 As String = fileTitle
            ' The path is rebuilt with "\" directly, and a bare name with no folder stays
            ' relative.
            If Not String.IsNullOrEmpty(fileBase) Then u1 = fileBase + "\" + fileTitle
            Dim dstPath As String = u1

            ' Only files are checked, not folders. The numbered suffix goes before the extension:
            ' if "dir\rep.txt" and "dir\rep(1).txt" both exist, the loop stops at
            ' "dir\rep(2).txt". A path that does not exist yet is returned as rebuilt, with no
            ' suffix.
            If System.IO.File.Exists(u1 + fileExt) Then
                Dim c1 As Integer = 1
                dstPath = u1 + "(1)"
                While System.IO.File.Exists(dstPath + fileExt)
                    c1 += 1
                    dstPath = u1 + "(" + c1.ToString() + ")"
                End While
            End If

            Return dstPath + fileExt
        End Function
#End Region
    End Class
End Namespace
