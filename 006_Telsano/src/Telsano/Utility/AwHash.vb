' Computes SHA-1 digests of a byte array, of a string encoded with a caller-given encoding, or of
' a file's raw contents, and formats them as lowercase hex text. The string overload encodes and
' then delegates to the byte overload; the file method hashes the stream directly with the same
' formatting. Most failures produce an empty string instead of an exception.
Imports System
Imports System.IO
Imports System.Text
Imports System.Security.Cryptography

Imports System.Web
Imports System.Web.Security

Namespace Telsano.Utility

    ''' <summary>
    ''' ハッシュ計算処理ユーティリティ
    ''' </summary>
    ''' <remarks>SHA-1限定</remarks>
    Public Class AwHash

        Private Sub New()
        End Sub

        ''' <summary>
        ''' ハッシュ値計算
        ''' </summary>
        ''' <param name="srcValue">元となるバイト配列データ</param>
        ''' <returns>ハッシュ文字列</returns>
        ''' <remarks></remarks>
        Public Shared Function GetHashString(ByVal srcValue As Byte()) As String

            ' Nothing yields an empty string, while an empty array is still hashed normally.
            If srcValue Is Nothing Then
                Return ""
            End If

            Dim sb As New StringBuilder

            Dim objHash As New System.Security.Cryptography.SHA1Managed

            Dim hashValue As Byte() = objHash.ComputeHash(srcValue)
            ' Each byte becomes two lowercase, zero-padded hex digits, e.g. byte 10 gives "0a".
            For idx As Integer = 0 To hashValue.Length - 1
                'ToStringの引数「x2」とすると16進文字列になる
                sb.Append(hashValue(idx).ToString("x2"))
            Next

            Return sb.ToString(0, sb.Length - 1)

        End Function

        ''' <summary>
        ''' ハッシュ値取得
        ''' </summary>
        ''' <param name="srcText">元となるテキスト</param>
        ''' <param name="enc"></param>
        ''' <returns>ハッシュ文字列</returns>
        ''' <remarks>SHA-1限定</remarks>
        Public Shared Function GetHashString(ByVal srcText As String, ByVal enc As System.Text.Encoding) As String
            Dim result As String = ""

            Dim value As Byte() = Nothing
            ' Any exception, such as a Nothing encoding or Nothing text, is swallowed and leaves
            ' result as "", which is indistinguishable from hashing a Nothing array.
            Try

                'バイト配列を取得する
                'こちらはエンコード指定(enc)する
                value = enc.GetBytes(srcText)

                result = GetHashString(value)

            Catch ex As Exception
                'エラーは無視
            End Try

            Return result

        End Function

        ''' <summary>
        ''' ファイルのハッシュ文字列を取得する
        ''' </summary>
        ''' <param name="filePath">本文ファイルパス</param>
        ''' <returns>ハッシュ文字列</returns>
        ''' <remarks></remarks>
        Public Shared Function GetFileHashString(ByVal filePath As String) As String

            ' A missing file returns "" without opening anything.
            If System.IO.File.Exists(filePath) = False Then
                Return ""
            End If

            Dim result As String = ""

            Dim sb As New StringBuilder
            Dim sha1 As New System.Security.Cryptography.SHA1Managed

            Dim value As Byte() = Nothing
            ' Opened outside the Try, so a constructor failure, such as the file being removed or
            ' locked after the existence check, reaches the caller; hashing BaseStream covers the
            ' raw bytes, not decoded text.
            Dim st As New StreamReader(filePath)
            Try

                'バイト配列を取得する
                'こちらは、ファイルの内容が対象
                value = sha1.ComputeHash(st.BaseStream)

                For idx As Integer = 0 To value.Length - 1
                    'ToStringの引数「x2」とすると16進文字列になる
                    sb.Append(value(idx).ToString("x2"))
                Next

                result = sb.ToString(0, sb.Length - 1)

            Catch ex As Exception
                'エラーは無視
            End Try

            ' The reader is never closed; with the reference cleared, the forced collection and
            ' the wait for finalizers release the file handle before the method returns.
            st = Nothing
            GC.Collect()  'ガベージコレクション実行
            GC.WaitForPendingFinalizers() '破棄処理のスレッドの終了を待つ

            Return result

        End Function

    End Class

End Namespace
