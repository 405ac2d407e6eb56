' Converts between bytes and Quoted-Printable text. Encoding first maps every byte through the
' _encText table, which keeps printable ASCII other than "=" literal and writes everything else as
' "=" plus two uppercase hex digits. It then splits the result into lines of at most 76 characters
' joined by "=" soft breaks, and turns encoded tabs and spaces back into literal whitespace except
' at a line's end. EncodeFromString splits text on its own line breaks, encodes each line
' separately and rejoins them with CRLF. Decoding normalizes line breaks, drops soft breaks and
' reads "=XX" escapes, setting a ByRef flag for anything it cannot read while keeping the rest.
Option Explicit On 

Namespace Telsano.ExEncoding
    ''' <summary>Quoted-printable エンコーダ</summary>
    Public Class AwQuotedPrintable

#Region "●変数"

        Private Const CRLF As String = ControlChars.CrLf
        ''' <summary>
        ''' 256 entries, one output string per byte value, filled once by setupDataForEncode.
        ''' </summary>
        Private _encText(&HFF) As String

#End Region

#Region "コンストラクタ"

        Public Sub New()
            '# エンコード用データを設定 #
            setupDataForEncode()
        End Sub

#End Region

#Region "●エンコード処理"

        ''' <summary>
        ''' Nothing and an empty array both return "". Line-break bytes inside srcBytes are written
        ''' as "=0D" and "=0A", not as real breaks.
        ''' </summary>
        Public Function EncodeFromBytes(ByVal srcBytes As Byte()) As String

            If srcBytes Is Nothing Then
                Return ""
            End If

            Dim n As Integer
            Dim strText As String
            Dim strReadText As String
            Dim strWrittenText As String
            Dim strTextLength As Integer
            Dim strTextCharacter As String
            Dim strTextCharacters As System.Text.StringBuilder
            Dim strDestination As New System.Text.StringBuilder
            Dim intTextLenght As Integer
            Dim intLineLenght As Integer
            Dim intPos As Integer

            '(1 )入力はバイト配列である。
            '(2 )出力はQuoted-printableエンコードされた文字列である。
            '(2.1) 1バイト毎に処理を行う。
            '(2.1.1)0x21〜0x7Eの範囲は変換せず出力する。
            '      例外 (0x3Dのみ"=3D"に変換する)
            '(2.1.2)上記の範囲外のものは"="に16進数(大文字)2桁で出力する。
            '(2.2) 76文字毎に改行”\r\n”を出力し、さらに文字列を重複して出力しない。
            '(2.3) 1行の末尾に出力したバイトがホワイトスペース(tab,space)のものは
            '     例外(=2.2)としてホワイトスペースの出力を保留する。
            '     次行が同じエンコード内であれば「tab=09,space=20」としてエンコード
            '     されたホワイトスペースを出力する。それ以外は保留せず行末にホワイト
            '     スペースを出力する。

            strTextCharacters = New System.Text.StringBuilder

            ' The fully escaped text is built first; tabs and spaces are still "=09" and "=20"
            ' here, so the line-length check below counts their encoded width.
            For n = 0 To srcBytes.Length - 1
                strTextCharacters.Append(_encText(CType(srcBytes(n), Integer)))
            Next
            strText = strTextCharacters.ToString()
            ' Text of 76 characters or fewer is written as one line with no soft break.
            If 76 < strText.Length Then
                intTextLenght = strText.Length
                intPos = 0
                While intPos < intTextLenght
                    ' A line is cut at no more than 75 characters, so with the "=" soft-break
                    ' marker it stays within 76. If an "=" sits at offset 73 or 74, the cut moves
                    ' before it so that an "=XX" escape is never split across lines; an "=" at
                    ' offset 75 already falls on the next line.
                    If 76 < (intTextLenght - intPos) Then
                        If strText.Substring(intPos + 73, 1) = "=" Then
                            intLineLenght = 73
                        ElseIf strText.Substring(intPos + 74, 1) = "=" Then
                            intLineLenght = 74
                        Else
                            intLineLenght = 75
                        End If
                    Else
                        ' The last piece takes all remaining characters, up to 76, and gets no
                        ' soft break.
                        intLineLenght = intTextLenght - intPos
                    End If
                    strReadText = strText.Substring(intPos, intLineLenght)
                    ' Whitespace is counted at its 3-character escaped width when the cut is
                    ' chosen but is written literally, so a line can end up shorter than 75; e.g.
                    ' "a=20b=20" becomes "a b " here.
                    strReadText = strReadText.Replace("=09", ControlChars.Tab)
                    strReadText = strReadText.Replace("=20", " ")
                    strTextLength = strReadText.Length
                    ' Only the final character is escaped again, because whitespace at the end of
                    ' a line must stay encoded; "a b " is written as "a b=20".
                    strTextCharacter = strReadText.Substring(strTextLength - 1, 1)
                    Select Case strTextCharacter
                        Case ControlChars.Tab
                            strWrittenText = strReadText.Substring(0, (strTextLength - 1)) & "=09"
                        Case " "
                            strWrittenText = strReadText.Substring(0, (strTextLength - 1)) & "=20"
                        Case Else
                            strWrittenText = strReadText
                    End Select
                    strDestination.Append(strWrittenText)
                    intPos = intPos + intLineLenght
                    ' The soft break, "=" plus CRLF, goes only between pieces and never after the
                    ' last one.
                    If intPos < intTextLenght Then
                        strDestination.Append("=" & CRLF)
                    End If
                End While

            Else
                strReadText = strText
                If strReadText <> "" Then
                    strReadText = strReadText.Replace("=09", ControlChars.Tab)
                    strReadText = strReadText.Replace("=20", " ")
                    strTextLength = strReadText.Length
                    strTextCharacter = strReadText.Substring(strTextLength - 1, 1)
                    Select Case strTextCharacter
                        Case ControlChars.Tab
                            strWrittenText = strReadText.Substring(0, (strTextLength - 1)) & "=09"
                        Case " "
                            strWrittenText = strReadText.Substring(0, (strTextLength - 1)) & "=20"
                        Case Else
                            strWrittenText = strReadText
                    End Select
                    strDestination.Append(strWrittenText)
                End If
            End If

            Return strDestination.ToString

        End Function

        ''' <summary>
        ''' A Nothing srcText also returns "", because VB compares Nothing as equal to "".
        ''' </summary>
        Public Function EncodeFromString(ByVal srcText As String, ByVal srcEncoding As System.Text.Encoding) As String

            Dim n As Integer
            Dim strWork As String
            Dim strTexts() As String
            Dim strText As String
            Dim srcBytes() As Byte
            Dim dstText As String
            Dim strSource As System.Text.StringBuilder

            If srcText = "" Then
                Return ""
            End If

            '(1 )入力は文字列である。
            '(2 )出力はQuoted-printableエンコードされた文字列である。
            strWork = srcText
            strSource = New System.Text.StringBuilder
            ' CRLF, lone LF and lone CR are all normalized to CR and used as the split point, so
            ' each hard break comes out as a literal CRLF between separately encoded lines; e.g.
            ' "a" & Lf & "b" gives "a" & CRLF & "b". Consecutive breaks give empty lines, which
            ' encode to "".
            strWork = strWork.Replace(CRLF, ControlChars.Cr)
            strWork = strWork.Replace(ControlChars.Lf, ControlChars.Cr)
            strTexts = strWork.Split(ControlChars.Cr)
            For n = 0 To strTexts.Length - 1
                strText = strTexts(n)
                srcBytes = srcEncoding.GetBytes(strText)
                dstText = Me.EncodeFromBytes(srcBytes)
                strSource.Append(dstText)
                If n < strTexts.Length - 1 Then
                    strSource.Append(CRLF)
                End If
            Next
            Return strSource.ToString

        End Function

#End Region

#Region "●デコード処理"

        ''' <summary>
        ''' Overload that discards the error flag.
        ''' </summary>
        Public Function DecodeToBytes(ByVal srcText As String) As Byte()
            Dim detectedError As Boolean
            Return Me.DecodeToBytes(srcText, detectedError)
        End Function

        ''' <summary>
        ''' Soft breaks are dropped, and every hard break comes out as CRLF, whatever its form in
        ''' the input.
        ''' </summary>
        Public Function DecodeToBytes(ByVal srcText As String, ByRef detectedError As Boolean) As Byte()

            Dim strWork As String
            Dim n As Integer
            Dim msDestination As System.IO.MemoryStream

            ' srcText must not be Nothing, because Replace is called on it directly.
            detectedError = False
            strWork = srcText
            msDestination = New System.IO.MemoryStream(1024)

            '(1 )入力はQuoted-printableエンコードされた文字列である。
            strWork = strWork.Replace(CRLF, ControlChars.Cr) '改行"\r\n"・"\n"を"\r"に正規化
            strWork = strWork.Replace(ControlChars.Lf, ControlChars.Cr)
            ' This runs while every break is a single CR, so an "=" at the end of a line is
            ' removed as a soft break whatever the line-break style.
            strWork = strWork.Replace("=" & ControlChars.Cr, "") ' =Cr は除去
            strWork = strWork.Replace(ControlChars.Cr, CRLF)
            '(2 )1文字ずつループし、"="で始まる3文字はエンコードされたバイトとして処理
            n = 0
            While n < strWork.Length
                ' An "=" is read together with the next two characters as a hex byte;
                ' Convert.ToByte with base 16 also accepts lowercase digits, so "=3d" gives 61.
                If strWork.Substring(n, 1) = "=" Then
                    Try
                        'a.エンコードされたデータの場合
                        Dim strHex As String
                        strHex = strWork.Substring(n + 1, 2)
                        msDestination.WriteByte(System.Convert.ToByte(strHex, &H10))
                        n = n + 3
                    Catch
                        'b.エンコードされていない'='データの場合:本来エンコードされているデータ
                        Try
                            Dim strText As String
                            ' When fewer than two characters follow the "=" or they are not hex,
                            ' the "=" itself is written as byte 61 and decoding resumes at the
                            ' next character, so "=G1" yields "=", "G" and "1" with detectedError
                            ' set.
                            strText = strWork.Substring(n, 1)
                            msDestination.WriteByte(System.Convert.ToByte(Char.Parse(strText)))
                        Catch
                        End Try
                        n = n + 1
                        detectedError = True
                    End Try
                Else
                    'c.通常データ
                    Try
                        Dim strText As String
                        strText = strWork.Substring(n, 1)
                        ' Each plain character is written as its code. A code above 255 makes
                        ' ToByte throw, so that character is dropped and the flag is set, while
                        ' codes 128 to 255 pass through as single bytes.
                        msDestination.WriteByte(System.Convert.ToByte(Char.Parse(strText)))
                    Catch
                        detectedError = True
                    End Try
                    n = n + 1
                End If
            End While

            Return msDestination.ToArray

        End Function

        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding) As String
            Dim detectedError As Boolean
            Return Me.DecodeToSting(srcText, dstEncoding, detectedError)
        End Function

        ''' <summary>
        ''' dstEncoding reads the bytes only after every escape is resolved, so a multi-byte
        ''' character whose bytes are spread over several "=XX" escapes or across a soft break is
        ''' rebuilt whole.
        ''' </summary>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding, ByRef detectedError As Boolean) As String

            Dim strDestination As String
            Dim dstBytes() As Byte

            detectedError = False
            strDestination = ""
            dstBytes = Nothing
            dstBytes = Me.DecodeToBytes(srcText, detectedError)
            strDestination = dstEncoding.GetString(dstBytes)
            Return strDestination

        End Function

#End Region

#Region "●セットアップ処理"

        ''' <summary>
        ''' Every byte value starts as "=" plus two uppercase hex digits (9 gives "=09", 200 gives
        ''' "=C8"); the printable range &amp;H21 to &amp;H7E is then overwritten with literal
        ''' characters.
        ''' </summary>
        Private Sub setupDataForEncode()

            Dim n1 As Integer

            '0x21-->0x7E
            '0~255
            For n1 = 0 To &HFF
                _encText(n1) = "=" & n1.ToString("X2")
            Next
            _encText(&H21) = "!"
            _encText(&H22) = """"
            _encText(&H23) = "#"
            _encText(&H24) = "$"
            _encText(&H25) = "%"
            _encText(&H26) = "&"
            _encText(&H27) = "'"
            _encText(&H28) = "("
            _encText(&H29) = ")"
            _encText(&H2A) = "*"
            _encText(&H2B) = "+"
            _encText(&H2C) = ","
            _encText(&H2D) = "-"
            _encText(&H2E) = "."
            _encText(&H2F) = "/"
            _encText(&H30) = "0"
            _encText(&H31) = "1"
            _encText(&H32) = "2"
            _encText(&H33) = "3"
            _encText(&H34) = "4"
            _encText(&H35) = "5"
            _encText(&H36) = "6"
            _encText(&H37) = "7"
            _encText(&H38) = "8"
            _encText(&H39) = "9"
            _encText(&H3A) = ":"
            _encText(&H3B) = ";"
            _encText(&H3C) = "<"
            ' "=" stays escaped because a literal one would be read as the start of an escape.
            _encText(&H3D) = "=3D"
            _encText(&H3E) = ">"
            _encText(&H3F) = "?"
            _encText(&H40) = "@"
            _encText(&H41) = "A"
            _encText(&H42) = "B"
            _encText(&H43) = "C"
            _encText(&H44) = "D"
            _encText(&H45) = "E"
            _encText(&H46) = "F"
            _encText(&H47) = "G"
            _encText(&H48) = "H"
            _encText(&H49) = "I"
            _encText(&H4A) = "J"
            _encText(&H4B) = "K"
            _encText(&H4C) = "L"
            _encText(&H4D) = "M"
            _encText(&H4E) = "N"
            _encText(&H4F) = "O"
            _encText(&H50) = "P"
            _encText(&H51) = "Q"
            _encText(&H52) = "R"
            _encText(&H53) = "S"
            _encText(&H54) = "T"
            _encText(&H55) = "U"
            _encText(&H56) = "V"
            _encText(&H57) = "W"
            _encText(&H58) = "X"
            _encText(&H59) = "Y"
            _encText(&H5A) = "Z"
            _encText(&H5B) = "["
            _encText(&H5C) = "\"
            _encText(&H5D) = "]"
            _encText(&H5E) = "^"
            _encText(&H5F) = "_"
            _encText(&H60) = "`"
            _encText(&H61) = "a"
            _encText(&H62) = "b"
            _encText(&H63) = "c"
            _encText(&H64) = "d"
            _encText(&H65) = "e"
            _encText(&H66) = "f"
            _encText(&H67) = "g"
            _encText(&H68) = "h"
            _encText(&H69) = "i"
            _encText(&H6A) = "j"
            _encText(&H6B) = "k"
            _encText(&H6C) = "l"
            _encText(&H6D) = "m"
            _encText(&H6E) = "n"
            _encText(&H6F) = "o"
            _encText(&H70) = "p"
            _encText(&H71) = "q"
            _encText(&H72) = "r"
            _encText(&H73) = "s"
            _encText(&H74) = "t"
            _encText(&H75) = "u"
            _encText(&H76) = "v"
            _encText(&H77) = "w"
            _encText(&H78) = "x"
            _encText(&H79) = "y"
            _encText(&H7A) = "z"
            _encText(&H7B) = "{"
            _encText(&H7C) = "|"
            _encText(&H7D) = "}"
            _encText(&H7E) = "~"

        End Sub

#End Region

    End Class

End Namespace
