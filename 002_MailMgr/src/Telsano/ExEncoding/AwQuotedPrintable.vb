' Converts bytes or text to and from Quoted-Printable. The constructor fills _encText with one
' output token per byte value. EncodeFromBytes joins those tokens and cuts the result into lines
' of at most 76 characters with "=" soft breaks. It also turns escaped spaces and tabs back into
' literal ones, except where they end a line. EncodeFromString splits text on any line break,
' encodes each line on its own and joins the lines with CRLF hard breaks. Decoding removes soft
' breaks, writes each "=XX" as one byte and every other character as its own code, and flags
' problems through a ByRef Boolean instead of throwing.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.IO
Imports System.Text

Namespace Telsano.ExEncoding
    Public Class AwQuotedPrintable
        ' 【更新履歴】
        '   2005/01/24
        '     EncodeFromBytes で、行末のスペース[ ]とタブ[\t]を 「=09」と「=20」に置き換えなかったバグを修正
        '
        '   2004/12/23
        '     バイナリーデコード時の「”=“をデコードする命令が実行されていなかった」バグの修正
        '     （制御文字がデコードされていなかったバグ）
        '
        '   2004/12/22
        '     新規作成(.NET Framework 用)
#Region "定数"
        ''' <summary>
        ''' Both hard and soft line breaks are written as CR followed by LF.
        ''' </summary>
        Private Const CRLF As String = ControlChars.CrLf
#End Region

#Region "宣言"
        ''' <summary>
        ''' Holds one token for each byte value from 0 to 255: either the literal character, or "="
        ''' followed by two uppercase hex digits.
        ''' </summary>
        Private _encText(255) As String
#End Region

#Region "コンストラクタ"
        ''' <summary>コンストラクタ</summary>
        Public Sub New()
            ' _encText must be filled before EncodeFromBytes runs. Decoding does not use it.
            setupDataForEncode()
        End Sub
#End Region

#Region "パブリックメソッド"
#Region "Encode"
        ''' <summary>バイト型配列からQuoted Printable形式に変換した文字列を取得する</summary>
        ''' <param name="srcBytes">バイト型配列</param>
        ''' <returns>Quoted Printable形式に変換した文字列</returns>
        ''' <remarks>改行コードは考慮しない</remarks>
        Public Function EncodeFromBytes(ByVal srcBytes As Byte()) As String
            ' Nothing gives an empty string instead of an exception. Bytes 13 and 10 are escaped
            ' like any other byte, so line breaks inside binary data become "=0D=0A".
            If srcBytes Is Nothing Then Return ""
            Dim i As Integer
            Dim dstBuf As New System.Text.StringBuilder()
            Dim tmpBuf As New System.Text.StringBuilder()
            Dim encStr1, encStr2 As String
            Dim encLen As Integer
            Dim destLength, lenCounter, updLen As Integer
            Dim sp As String

            ' Spaces and tabs are escaped here as "=20" and "=09", along with everything else.
            ' They are unescaped chunk by chunk below, once the line ends are known.
            For i = 0 To srcBytes.Length - 1 Step 1
                tmpBuf.Append(_encText(CInt(srcBytes(i))))
            Next i

            encStr1 = tmpBuf.ToString()
            ' Up to 76 characters fit on one line with no soft break. Longer output is cut into
            ' chunks.
            If encStr1.Length > 76 Then
                destLength = encStr1.Length
                lenCounter = 0
                While lenCounter < destLength
                    ' Every "=" in encStr1 starts a 3-character escape, since a literal "=" was
                    ' encoded as "=3D". The cut point therefore moves back so that no escape is
                    ' split. An escape starting at offset 73 or 74 would cross offset 75, so the
                    ' chunk ends just before it; otherwise the chunk takes 75 characters. With the
                    ' trailing "=", each line stays within 76 characters.
                    If destLength - lenCounter > 76 Then
                        If encStr1.Substring(lenCounter + 73, 1) = "="c Then
                            updLen = 73
                        ElseIf encStr1.Substring(lenCounter + 74, 1) = "="c Then
                            updLen = 74
                        Else
                            updLen = 75
                        End If
                    Else
                        ' The final chunk is whatever is left, which is at most 76 characters.
                        updLen = destLength - lenCounter
                    End If
                    encStr2 = encStr1.Substring(lenCounter, updLen)
                    ' Literal spaces and tabs are kept mid-line, so these escapes go back to plain
                    ' characters. The match is exact, because chunk boundaries never cut an escape
                    ' and hex digits are never "=".
                    encStr2 = encStr2.Replace("=09", ControlChars.Tab)
                    encStr2 = encStr2.Replace("=20", " ")
                    encLen = encStr2.Length
                    ' Only the last character of the line is re-escaped, so trailing whitespace
                    ' stays visible as "=20" or "=09". For example, "ab=20" becomes "ab " and then
                    ' "ab=20" again, while "a=20b" becomes "a b".
                    sp = encStr2.Substring(encLen - 1, 1)
                    Select Case sp
                        Case ControlChars.Tab
                            encStr2 = encStr2.Substring(0, encLen - 1) + "=09"
                        Case " "
                            encStr2 = encStr2.Substring(0, encLen - 1) + "=20"
                        Case Else
                            encStr2 = encStr2.Substring(0, encLen)
                    End Select

                    dstBuf.Append(encStr2)
                    ' Example: 80 plain letters give a 75-character chunk, then "=" and CRLF, then
                    ' the last 5 letters. No soft break follows the final chunk.
                    lenCounter = lenCounter + updLen
                    If lenCounter < destLength Then
                        dstBuf.Append("=" + CRLF)
                    End If
                End While
            Else
                encStr2 = encStr1
                ' An empty byte array gives "" here, so a blank line in EncodeFromString
                ' contributes nothing between its CRLFs.
                If encStr2 <> "" Then
                    encStr2 = encStr2.Replace("=09", ControlChars.Tab)
                    encStr2 = encStr2.Replace("=20", " ")
                    encLen = encStr2.Length
                    sp = encStr2.Substring(encLen - 1, 1)
                    Select Case sp
                        Case ControlChars.Tab
                            encStr2 = encStr2.Substring(0, encLen - 1) + "=09"
                        Case " "
                            encStr2 = encStr2.Substring(0, encLen - 1) + "=20"
                        Case Else
                            encStr2 = encStr2.Substring(0, encLen)
                    End Select
                    dstBuf.Append(encStr2)
                End If
            End If

            Return dstBuf.ToString()
        End Function

        ''' <summary>文字列からQuoted Printable形式に変換した文字列を取得する</summary>
        ''' <param name="srcText">変換したい文字列</param>
        ''' <param name="srcEncoding">変換前のエンコード</param>
        ''' <returns>Quoted Printable形式に変換した文字列</returns>
        ''' <remarks>改行コードは考慮する</remarks>
        Public Function EncodeFromString(ByVal srcText As String, ByVal srcEncoding As System.Text.Encoding) As String
            ' In VB, comparing Nothing with "" gives True, so Nothing also returns "".
            If srcText = "" Then Return ""

            Dim i As Integer
            Dim parts As String()
            Dim bytes As Byte()
            Dim dstBuf As New System.Text.StringBuilder()
            Dim text As String
            Dim encText As String
            Dim cleanText As String = srcText

            ' CRLF, a lone LF and a lone CR are all reduced to CR first, so each counts as exactly
            ' one break. For example, "a" CRLF "b" LF "c" splits into "a", "b" and "c", which come
            ' out joined by CRLF.
            cleanText = cleanText.Replace(CRLF, ControlChars.Cr)
            cleanText = cleanText.Replace(ControlChars.Lf, ControlChars.Cr)
            parts = cleanText.Split(CChar(ControlChars.Cr))

            For i = 0 To parts.Length - 1
                text = parts(i)
                ' Each line is converted to bytes and encoded independently, so soft-break
                ' counting restarts at every hard break and no line ending is ever escaped.
                bytes = srcEncoding.GetBytes(text)
                encText = EncodeFromBytes(bytes)
                dstBuf.Append(encText)
                ' CRLF goes only between parts. Split yields a final empty part for a trailing
                ' break, so the output then still ends with CRLF.
                If i < parts.Length - 1 Then
                    dstBuf.Append(CRLF)
                End If
            Next

            Return dstBuf.ToString()
        End Function
#End Region

#Region "Decode"
        ''' <summary>Quoted Printable形式の文字列からバイト型配列に戻す</summary>
        ''' <param name="srcText">Quoted Printable形式の文字列</param>
        ''' <returns>バイト型配列</returns>
        Public Function DecodeToBytes(ByVal srcText As String) As Byte()
            Dim err As Boolean
            ' Convenience overload that drops the error flag, so bad escapes decode silently.
            Return DecodeToBytes(srcText, err)
        End Function

        ''' <summary>Quoted Printable形式の文字列からバイト型配列に戻す</summary>
        ''' <param name="srcText">Quoted Printable形式の文字列</param>
        ''' <param name="detectedError">変換中にエラーが検出されたか</param>
        ''' <returns>バイト型配列</returns>
        Public Function DecodeToBytes(ByVal srcText As String, ByRef detectedError As Boolean) As Byte()
            detectedError = False

            Dim i As Integer
            Dim cleanText As String = srcText
            Dim dstStm As New MemoryStream(1024)

            ' All line breaks are first reduced to CR so that a soft break "=" before CRLF, LF or
            ' CR is removed the same way. Hard breaks then go to the output as CRLF.
            cleanText = cleanText.Replace(CRLF, ControlChars.Cr)
            cleanText = cleanText.Replace(ControlChars.Lf, ControlChars.Cr)
            cleanText = cleanText.Replace("=" & ControlChars.Cr, "")
            cleanText = cleanText.Replace(ControlChars.Cr, CRLF)

            ' Walks the text character by character. i advances by 3 for a valid escape and by 1
            ' otherwise.
            i = 0
            While i < cleanText.Length
                ' "=" followed by two hex digits becomes one byte. Convert.ToByte with base 16
                ' accepts either case, so "=3D" and "=3d" both give 61.
                If cleanText.Substring(i, 1) = "="c Then
                    Try
                        Dim hex As String = cleanText.Substring(i + 1, 2)
                        dstStm.WriteByte(Convert.ToByte(hex, 16))
                        i += 3
                    Catch
                        ' Reached when fewer than two characters follow "=" (Substring throws) or
                        ' when they are not hex. The "=" itself is kept as byte 61 and the
                        ' following characters are read as plain text, so "=G1" gives "=", "G" and
                        ' "1" with the flag set.
                        Try
                            Dim d1 As String = cleanText.Substring(i, 1)
                            dstStm.WriteByte(Convert.ToByte(Char.Parse(d1)))
                        Catch
                        End Try
                        i += 1
                        detectedError = True
                    End Try
                Else
                    Try
                        ' Any other character is written as its UTF-16 code, so only codes up to
                        ' 255 fit. Convert.ToByte throws for larger codes, and those characters
                        ' are dropped with the flag set. Hard breaks arrive here as bytes 13 and
                        ' 10.
                        Dim d1 As String = cleanText.Substring(i, 1)
                        dstStm.WriteByte(Convert.ToByte(Char.Parse(d1)))
                    Catch
                        detectedError = True
                    End Try
                    i += 1
                End If
            End While

            ' The stream grows past its initial 1024 bytes as needed, and ToArray returns only the
            ' bytes written.
            Return dstStm.ToArray()
        End Function

        ''' <summary>Quoted Printable形式の文字列から文字列に戻す</summary>
        ''' <param name="srcText">Quoted Printable形式の文字列</param>
        ''' <param name="dstEncoding">文字列のエンコード</param>
        ''' <returns>文字列</returns>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding) As String
            Dim err As Boolean
            Return DecodeToSting(srcText, dstEncoding, err)
        End Function

        ''' <summary>Quoted Printable形式の文字列から文字列に戻す</summary>
        ''' <param name="srcText">Quoted Printable形式の文字列</param>
        ''' <param name="dstEncoding">文字列のエンコード</param>
        ''' <param name="detectedError">変換中にエラーが検出されたか</param>
        ''' <returns>文字列</returns>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding, ByRef detectedError As Boolean) As String
            ' This reset is overwritten by DecodeToBytes, which does its own reset.
            detectedError = False

            Dim dstText As String = ""
            Dim bytes As Byte() = Nothing

            bytes = DecodeToBytes(srcText, detectedError)
            ' The bytes are interpreted only here, so dstEncoding must match the one used when the
            ' text was encoded.
            dstText = dstEncoding.GetString(bytes)

            Return dstText
        End Function
#End Region
#End Region

#Region "プライベートメソッド"
#Region "Encode"
        ''' <summary>エンコードに必要なデータをセットアップする</summary>
        Private Sub setupDataForEncode()
            Dim i As Integer

            ' Every byte defaults to an escape. X2 gives two uppercase hex digits, so 10 becomes
            ' "=0A" and 255 becomes "=FF". Space (32), tab (9) and all bytes above 126 keep this
            ' default.
            For i = 0 To 255
                Me._encText(i) = "=" & i.ToString("X2")
            Next
            ' The printable characters 33 to 126 are then mapped to themselves.
            Me._encText(Asc("!"c)) = "!"
            Me._encText(Asc(""""c)) = """"
            Me._encText(Asc("#"c)) = "#"
            Me._encText(Asc("$"c)) = "$"
            Me._encText(Asc("%"c)) = "%"
            Me._encText(Asc("&"c)) = "&"
            Me._encText(Asc("'"c)) = "'"
            Me._encText(Asc("("c)) = "("
            Me._encText(Asc(")"c)) = ")"
            Me._encText(Asc("*"c)) = "*"
            Me._encText(Asc("+"c)) = "+"
            Me._encText(Asc(","c)) = ","
            Me._encText(Asc("-"c)) = "-"
            Me._encText(Asc("."c)) = "."
            Me._encText(Asc("/"c)) = "/"
            Me._encText(Asc("0"c)) = "0"
            Me._encText(Asc("1"c)) = "1"
            Me._encText(Asc("2"c)) = "2"
            Me._encText(Asc("3"c)) = "3"
            Me._encText(Asc("4"c)) = "4"
            Me._encText(Asc("5"c)) = "5"
            Me._encText(Asc("6"c)) = "6"
            Me._encText(Asc("7"c)) = "7"
            Me._encText(Asc("8"c)) = "8"
            Me._encText(Asc("9"c)) = "9"
            Me._encText(Asc(":"c)) = ":"
            Me._encText(Asc(";"c)) = ";"
            Me._encText(Asc("<"c)) = "<"
            ' "=" must stay escaped. The decoder reads every "=" as the start of an escape, and
            ' the line splitter in EncodeFromBytes assumes the same.
            Me._encText(Asc("="c)) = "=3D"
            Me._encText(Asc(">"c)) = ">"
            Me._encText(Asc("?"c)) = "?"
            Me._encText(Asc("@"c)) = "@"
            Me._encText(Asc("A"c)) = "A"
            Me._encText(Asc("B"c)) = "B"
            Me._encText(Asc("C"c)) = "C"
            Me._encText(Asc("D"c)) = "D"
            Me._encText(Asc("E"c)) = "E"
            Me._encText(Asc("F"c)) = "F"
            Me._encText(Asc("G"c)) = "G"
            Me._encText(Asc("H"c)) = "H"
            Me._encText(Asc("I"c)) = "I"
            Me._encText(Asc("J"c)) = "J"
            Me._encText(Asc("K"c)) = "K"
            Me._encText(Asc("L"c)) = "L"
            Me._encText(Asc("M"c)) = "M"
            Me._encText(Asc("N"c)) = "N"
            Me._encText(Asc("O"c)) = "O"
            Me._encText(Asc("P"c)) = "P"
            Me._encText(Asc("Q"c)) = "Q"
            Me._encText(Asc("R"c)) = "R"
            Me._encText(Asc("S"c)) = "S"
            Me._encText(Asc("T"c)) = "T"
            Me._encText(Asc("U"c)) = "U"
            Me._encText(Asc("V"c)) = "V"
            Me._encText(Asc("W"c)) = "W"
            Me._encText(Asc("X"c)) = "X"
            Me._encText(Asc("Y"c)) = "Y"
            Me._encText(Asc("Z"c)) = "Z"
            Me._encText(Asc("["c)) = "["
            Me._encText(Asc("\"c)) = "\"
            Me._encText(Asc("]"c)) = "]"
            Me._encText(Asc("^"c)) = "^"
            Me._encText(Asc("_"c)) = "_"
            Me._encText(Asc("`"c)) = "`"
            Me._encText(Asc("a"c)) = "a"
            Me._encText(Asc("b"c)) = "b"
            Me._encText(Asc("c"c)) = "c"
            Me._encText(Asc("d"c)) = "d"
            Me._encText(Asc("e"c)) = "e"
            Me._encText(Asc("f"c)) = "f"
            Me._encText(Asc("g"c)) = "g"
            Me._encText(Asc("h"c)) = "h"
            Me._encText(Asc("i"c)) = "i"
            Me._encText(Asc("j"c)) = "j"
            Me._encText(Asc("k"c)) = "k"
            Me._encText(Asc("l"c)) = "l"
            Me._encText(Asc("m"c)) = "m"
            Me._encText(Asc("n"c)) = "n"
            Me._encText(Asc("o"c)) = "o"
            Me._encText(Asc("p"c)) = "p"
            Me._encText(Asc("q"c)) = "q"
            Me._encText(Asc("r"c)) = "r"
            Me._encText(Asc("s"c)) = "s"
            Me._encText(Asc("t"c)) = "t"
            Me._encText(Asc("u"c)) = "u"
            Me._encText(Asc("v"c)) = "v"
            Me._encText(Asc("w"c)) = "w"
            Me._encText(Asc("x"c)) = "x"
            Me._encText(Asc("y"c)) = "y"
            Me._encText(Asc("z"c)) = "z"
            Me._encText(Asc("{"c)) = "{"
            Me._encText(Asc("|"c)) = "|"
            Me._encText(Asc("}"c)) = "}"
            Me._encText(Asc("~"c)) = "~"
        End Sub
#End Region

#End Region
    End Class
End Namespace
