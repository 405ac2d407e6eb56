' Converts between byte arrays and Base64 text using the standard 64-character alphabet and "="
' padding, with string wrappers that go through a caller-chosen Encoding. The constructor fills
' two lookup tables: _encChar maps a 6-bit value to a character, and _decByte is its inverse,
' mapping any byte to a 6-bit value or a sentinel. Every public method only reads these tables, so
' the two must stay mirror images. Encoding packs each 3 bytes into a 24-bit integer and cuts it
' into four 6-bit indices. Decoding does the reverse for each 4 characters and reports malformed
' input through a ByRef flag instead of throwing.
Option Strict On
Option Explicit On 
Option Compare Binary

Imports System.IO
Imports System.Text

Namespace Telsano.ExEncoding
    Public Class AwBase64
        '
        ' 【更新履歴】
        '   2004/12/22
        '     新規作成(.NET Framework 用)
#Region "宣言"
        ''' <summary>
        ''' Sentinel values stored in _decByte. Both are above 63, so the decoder's "&lt; 64" tests
        ''' reject them as data. NONE marks a byte that is not in the alphabet, and PADDING marks
        ''' "=".
        ''' </summary>
        Private Const NONE As Byte = &HFF '255
        Private Const PADDING As Byte = &HFE '254

        ''' <summary>
        ''' Indexed by a 6-bit value from 0 to 63. VB array bounds are inclusive, so 63 gives 64
        ''' entries.
        ''' </summary>
        Private _encChar(63) As Char
        ''' <summary>
        ''' Indexed by any byte value from 0 to 255, so a lookup with an input byte can never go out
        ''' of range.
        ''' </summary>
        Private _decByte(255) As Byte
#End Region

#Region "コンストラクタ"
        ''' <summary>コンストラクタ</summary>
        Public Sub New()
            ' Both tables must be filled before any Encode or Decode call. Each instance builds
            ' its own copy, and the methods keep all per-call state in locals.
            setupDataForEncode()
            setupDataForDecode()
        End Sub
#End Region

#Region "パブリックメソッド"
#Region "Encode"
        ''' <summary>バイト型配列からBase64形式に変換した文字列を取得する</summary>
        ''' <param name="srcBytes">バイト型配列</param>
        ''' <returns>Base64形式に変換した文字列</returns>
        Public Function EncodeFromBytes(ByVal srcBytes As Byte()) As String
            Dim i As Integer
            Dim c1 As Integer
            Dim c2 As Integer
            Dim c3 As Integer
            Dim c4 As Integer
            Dim b1 As Integer
            Dim b2 As Integer
            Dim b3 As Integer
            Dim p As Integer
            Dim dstBuf As New System.Text.StringBuilder()

            ' srcBytes must not be Nothing, because its Length is read directly. The output is one
            ' unbroken line with no CRLF inserted.
            i = 0
            ' Handles every complete 3-byte group. The loop stops with 0, 1 or 2 bytes left, which
            ' the branches below pad.
            While i <= srcBytes.Length - 3
                b1 = srcBytes(i)
                b2 = srcBytes(i + 1)
                b3 = srcBytes(i + 2)

                ' Example: "Man" is 4D 61 6E, which gives p = &H4D616E. Its four 6-bit slices are
                ' 19, 22, 5 and 46, which map to "TWFu".
                p = &H0 'int 0
                p = p + (b1 << 16)
                p = p + (b2 << 8)
                p = p + b3

                ' In VB, shifts bind tighter than And, so each line computes (p >> n) And 63.
                c1 = p >> 18 And &H3F '&H3F 63
                c2 = p >> 12 And &H3F '&H3F 63
                c3 = p >> 6 And &H3F '&H3F 63
                c4 = p And &H3F '&H3F 63

                dstBuf.Append(Me._encChar(c1))
                dstBuf.Append(Me._encChar(c2))
                dstBuf.Append(Me._encChar(c3))
                dstBuf.Append(Me._encChar(c4))
                i += 3
            End While

            ' Two leftover bytes fill 16 of the 24 bits, so three characters carry data and one
            ' "=" pads. For example, 4D 61 gives p = &H4D6100 and the text "TWE=".
            If srcBytes.Length - i = 2 Then
                b1 = srcBytes(i)
                b2 = srcBytes(i + 1)

                p = &H0 'int 0
                p = p + (b1 << 16)
                p = p + (b2 << 8)

                c1 = p >> 18 And &H3F '&H3F 63
                c2 = p >> 12 And &H3F '&H3F 63
                c3 = p >> 6 And &H3F '&H3F 63

                dstBuf.Append(Me._encChar(c1))
                dstBuf.Append(Me._encChar(c2))
                dstBuf.Append(Me._encChar(c3))
                dstBuf.Append("="c)
            ElseIf srcBytes.Length - i = 1 Then
                ' One leftover byte needs two characters plus "==". For example, 4D gives p =
                ' &H4D0000, whose slices are 19 and 16, so the text is "TQ==".
                b1 = srcBytes(i)

                p = &H0 'int 0
                p = p + (b1 << 16)

                c1 = p >> 18 And &H3F '&H3F 63
                c2 = p >> 12 And &H3F '&H3F 63

                dstBuf.Append(Me._encChar(c1))
                dstBuf.Append(Me._encChar(c2))
                dstBuf.Append("="c)
                dstBuf.Append("="c)
            End If

            ' The output length is 4 times the number of started 3-byte groups. For example, 0
            ' bytes give "" and 4 bytes give 8 characters.
            Return dstBuf.ToString()
        End Function

        ''' <summary>文字列からBase64形式に変換した文字列を取得する</summary>
        ''' <param name="srcText">変換したい文字列</param>
        ''' <param name="srcEncoding">変換前のエンコード</param>
        ''' <returns>Base64形式に変換した文字列</returns>
        Public Function EncodeFromString(ByVal srcText As String, ByVal srcEncoding As System.Text.Encoding) As String
            ' The Encoding chosen decides the bytes, so the same text gives different Base64 under
            ' different encodings. Decoding must use the same Encoding to get the original text
            ' back.
            Dim bytes As Byte() = srcEncoding.GetBytes(srcText)
            Return EncodeFromBytes(bytes)
        End Function
#End Region

#Region "Decode"
        ''' <summary>Base64形式の文字列からバイト型配列に戻す</summary>
        ''' <param name="srcText">Base64形式の文字列</param>
        ''' <returns>バイト型配列</returns>
        Public Function DecodeToBytes(ByVal srcText As String) As Byte()
            Dim err As Boolean
            ' Convenience overload that discards any detected error, so malformed input silently
            ' yields partial bytes.
            Return DecodeToBytes(srcText, err)
        End Function

        ''' <summary>Base64形式の文字列からバイト型配列に戻す</summary>
        ''' <param name="srcText">Base64形式の文字列</param>
        ''' <param name="detectedError">変換中にエラーが検出されたか</param>
        ''' <returns>バイト型配列</returns>
        Public Function DecodeToBytes(ByVal srcText As String, ByRef detectedError As Boolean) As Byte()
            ' The flag is only ever set to True below and never cleared again, so it reports
            ' whether any group failed.
            detectedError = False

            Dim dstStm As New System.IO.MemoryStream()
            Dim i As Integer = 0
            Dim b1 As Integer
            Dim b2 As Integer
            Dim b3 As Integer
            Dim c1 As Integer
            Dim c2 As Integer
            Dim c3 As Integer
            Dim c4 As Integer
            Dim srcBytes As Byte()
            Dim cleanText As String = srcText

            ' Line breaks are removed so that wrapped Base64 decodes as one run. Trim removes only
            ' outer whitespace, so a space or tab inside the text maps to NONE and makes its group
            ' fail.
            cleanText = cleanText.Replace(Chr(13), "")
            cleanText = cleanText.Replace(Chr(10), "")
            cleanText = cleanText.Trim()
            ' ASCII encoding turns any non-ASCII character into "?", which is NONE in _decByte, so
            ' such characters also fail their group.
            srcBytes = Encoding.ASCII.GetBytes(cleanText)

            ' The bound is Length - 4, not Length - 3, so the last complete group is left for the
            ' padding-aware code below. Length 8 processes the group at 0 and stops at i = 4.
            ' Length 4 skips the loop entirely. Length 6 processes one group and leaves 2
            ' characters.
            While i < srcBytes.Length - 4
                c1 = Me._decByte(srcBytes(i))
                c2 = Me._decByte(srcBytes(i + 1))
                c3 = Me._decByte(srcBytes(i + 2))
                c4 = Me._decByte(srcBytes(i + 3))

                ' Any invalid character, or an "=" in the middle, fails the whole group. Nothing
                ' is written for that group and decoding continues with the next one, so the
                ' output simply lacks those 3 bytes.
                If c1 < 64 AndAlso c2 < 64 AndAlso c3 < 64 AndAlso c4 < 64 Then
                    Dim p As Integer = &H0 'int 0
                    p = p + (c1 << 18)
                    p = p + (c2 << 12)
                    p = p + (c3 << 6)
                    p = p + c4
                    b1 = p >> 16 And &HFF '255
                    b2 = p >> 8 And &HFF '255
                    b3 = p And &HFF '255
                    dstStm.WriteByte(CType(b1, Byte))
                    dstStm.WriteByte(CType(b2, Byte))
                    dstStm.WriteByte(CType(b3, Byte))
                Else
                    'Error.
                    detectedError = True
                End If
                ' i advances by 4 even after an error, which keeps the remaining groups aligned.
                i += 4
            End While

            ' Exactly 4 characters left means a well-formed final group. With 0 to 3 left (any
            ' length not a multiple of 4, including empty input), the last Else sets the flag, but
            ' the bytes already decoded are still returned.
            If srcBytes.Length - i = 4 Then
                ' With no padding, the final group decodes to a full 3 bytes, exactly as in the
                ' loop.
                If Me._decByte(srcBytes(i + 2)) <> PADDING AndAlso Me._decByte(srcBytes(i + 3)) <> PADDING Then
                    c1 = Me._decByte(srcBytes(i))
                    c2 = Me._decByte(srcBytes(i + 1))
                    c3 = Me._decByte(srcBytes(i + 2))
                    c4 = Me._decByte(srcBytes(i + 3))

                    If c1 < 64 AndAlso c2 < 64 AndAlso c3 < 64 AndAlso c4 < 64 Then
                        Dim p As Integer = &H0 'int 0
                        p = p + (c1 << 18)
                        p = p + (c2 << 12)
                        p = p + (c3 << 6)
                        p = p + c4
                        b1 = p >> 16 And &HFF '255
                        b2 = p >> 8 And &HFF '255
                        b3 = p And &HFF '255
                        dstStm.WriteByte(CType(b1, Byte))
                        dstStm.WriteByte(CType(b2, Byte))
                        dstStm.WriteByte(CType(b3, Byte))
                    Else
                        'Error.
                        detectedError = True
                    End If
                ElseIf Me._decByte(srcBytes(i + 2)) <> PADDING AndAlso Me._decByte(srcBytes(i + 3)) = PADDING Then
                    ' With one "=", three characters carry 18 bits, and the top 16 of them are the
                    ' two output bytes. For example, "TWE=" gives 19, 22 and 4, so p = &H4D6100
                    ' and the bytes are 4D 61.
                    c1 = Me._decByte(srcBytes(i))
                    c2 = Me._decByte(srcBytes(i + 1))
                    c3 = Me._decByte(srcBytes(i + 2))

                    If c1 < 64 AndAlso c2 < 64 AndAlso c3 < 64 Then
                        Dim p As Integer = &H0 'int 0
                        p = p + (c1 << 18)
                        p = p + (c2 << 12)
                        p = p + (c3 << 6)
                        b1 = p >> 16 And &HFF '255
                        b2 = p >> 8 And &HFF '255
                        dstStm.WriteByte(CType(b1, Byte))
                        dstStm.WriteByte(CType(b2, Byte))
                    Else
                        'Error.
                        detectedError = True
                    End If
                ElseIf Me._decByte(srcBytes(i + 2)) = PADDING AndAlso Me._decByte(srcBytes(i + 3)) = PADDING Then
                    ' With two "=", the first 12 bits hold one byte. For example, "TQ==" gives 19
                    ' and 16, so p = &H4D0000 and the byte is 4D. A group such as "TQ=x", with "="
                    ' only in the third place, falls to the Else below as an error.
                    c1 = Me._decByte(srcBytes(i))
                    c2 = Me._decByte(srcBytes(i + 1))

                    If c1 < 64 AndAlso c2 < 64 Then
                        Dim p As Integer = &H0 'int 0
                        p = p + (c1 << 18)
                        p = p + (c2 << 12)
                        b1 = p >> 16 And &HFF '255
                        dstStm.WriteByte(CType(b1, Byte))
                    Else
                        'Error.
                        detectedError = True
                    End If
                Else
                    'Error.
                    detectedError = True
                End If
            Else
                'Error.
                detectedError = True
            End If

            ' The result may be partial when detectedError is True. Callers that must reject bad
            ' input have to use this overload and check the flag.
            Return dstStm.ToArray()
        End Function

        ''' <summary>Base64形式の文字列から文字列に戻す</summary>
        ''' <param name="srcText">Base64形式の文字列</param>
        ''' <param name="dstEncoding">文字列のエンコード</param>
        ''' <returns>文字列</returns>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding) As String
            Dim err As Boolean
            Return DecodeToSting(srcText, dstEncoding, err)
        End Function

        ''' <summary>Base64形式の文字列から文字列に戻す</summary>
        ''' <param name="srcText">Base64形式の文字列</param>
        ''' <param name="dstEncoding">文字列のエンコード</param>
        ''' <param name="detectedError">変換中にエラーが検出されたか</param>
        ''' <returns>文字列</returns>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding, ByRef detectedError As Boolean) As String
            ' The error flag passes straight through, and the bytes, partial or not, are then
            ' interpreted with dstEncoding.
            Dim bytes As Byte() = DecodeToBytes(srcText, detectedError)
            Return dstEncoding.GetString(bytes)
        End Function
#End Region
#End Region

#Region "プライベートメソッド"
#Region "Encode"
        ''' <summary>エンコードに必要なデータをセットアップする</summary>
        Private Sub setupDataForEncode()
            ' The standard alphabet in index order: A to Z for 0 to 25, a to z for 26 to 51, the
            ' digits for 52 to 61, then "+" and "/". setupDataForDecode must hold the exact
            ' inverse of this table.
            Me._encChar(0) = "A"c
            Me._encChar(1) = "B"c
            Me._encChar(2) = "C"c
            Me._encChar(3) = "D"c
            Me._encChar(4) = "E"c
            Me._encChar(5) = "F"c
            Me._encChar(6) = "G"c
            Me._encChar(7) = "H"c
            Me._encChar(8) = "I"c
            Me._encChar(9) = "J"c
            Me._encChar(10) = "K"c
            Me._encChar(11) = "L"c
            Me._encChar(12) = "M"c
            Me._encChar(13) = "N"c
            Me._encChar(14) = "O"c
            Me._encChar(15) = "P"c
            Me._encChar(16) = "Q"c
            Me._encChar(17) = "R"c
            Me._encChar(18) = "S"c
            Me._encChar(19) = "T"c
            Me._encChar(20) = "U"c
            Me._encChar(21) = "V"c
            Me._encChar(22) = "W"c
            Me._encChar(23) = "X"c
            Me._encChar(24) = "Y"c
            Me._encChar(25) = "Z"c
            Me._encChar(26) = "a"c
            Me._encChar(27) = "b"c
            Me._encChar(28) = "c"c
            Me._encChar(29) = "d"c
            Me._encChar(30) = "e"c
            Me._encChar(31) = "f"c
            Me._encChar(32) = "g"c
            Me._encChar(33) = "h"c
            Me._encChar(34) = "i"c
            Me._encChar(35) = "j"c
            Me._encChar(36) = "k"c
            Me._encChar(37) = "l"c
            Me._encChar(38) = "m"c
            Me._encChar(39) = "n"c
            Me._encChar(40) = "o"c
            Me._encChar(41) = "p"c
            Me._encChar(42) = "q"c
            Me._encChar(43) = "r"c
            Me._encChar(44) = "s"c
            Me._encChar(45) = "t"c
            Me._encChar(46) = "u"c
            Me._encChar(47) = "v"c
            Me._encChar(48) = "w"c
            Me._encChar(49) = "x"c
            Me._encChar(50) = "y"c
            Me._encChar(51) = "z"c
            Me._encChar(52) = "0"c
            Me._encChar(53) = "1"c
            Me._encChar(54) = "2"c
            Me._encChar(55) = "3"c
            Me._encChar(56) = "4"c
            Me._encChar(57) = "5"c
            Me._encChar(58) = "6"c
            Me._encChar(59) = "7"c
            Me._encChar(60) = "8"c
            Me._encChar(61) = "9"c
            Me._encChar(62) = "+"c
            Me._encChar(63) = "/"c
        End Sub
#End Region

#Region "Decode"
        ''' <summary>デコードに必要なデータをセットアップする</summary>
        Private Sub setupDataForDecode()
            Dim i As Integer

            ' Every byte starts as NONE, so only the 65 characters assigned below are accepted.
            For i = 0 To 255
                Me._decByte(i) = NONE
            Next
            ' Padding gets its own sentinel so that the final-group logic can tell "=" apart from
            ' a plain invalid character.
            Me._decByte(Asc("="c)) = PADDING
            Me._decByte(Asc("+"c)) = 62
            Me._decByte(Asc("/"c)) = 63
            Me._decByte(Asc("0"c)) = 52
            Me._decByte(Asc("1"c)) = 53
            Me._decByte(Asc("2"c)) = 54
            Me._decByte(Asc("3"c)) = 55
            Me._decByte(Asc("4"c)) = 56
            Me._decByte(Asc("5"c)) = 57
            Me._decByte(Asc("6"c)) = 58
            Me._decByte(Asc("7"c)) = 59
            Me._decByte(Asc("8"c)) = 60
            Me._decByte(Asc("9"c)) = 61
            Me._decByte(Asc("A"c)) = 0
            Me._decByte(Asc("B"c)) = 1
            Me._decByte(Asc("C"c)) = 2
            Me._decByte(Asc("D"c)) = 3
            Me._decByte(Asc("E"c)) = 4
            Me._decByte(Asc("F"c)) = 5
            Me._decByte(Asc("G"c)) = 6
            Me._decByte(Asc("H"c)) = 7
            Me._decByte(Asc("I"c)) = 8
            Me._decByte(Asc("J"c)) = 9
            Me._decByte(Asc("K"c)) = 10
            Me._decByte(Asc("L"c)) = 11
            Me._decByte(Asc("M"c)) = 12
            Me._decByte(Asc("N"c)) = 13
            Me._decByte(Asc("O"c)) = 14
            Me._decByte(Asc("P"c)) = 15
            Me._decByte(Asc("Q"c)) = 16
            Me._decByte(Asc("R"c)) = 17
            Me._decByte(Asc("S"c)) = 18
            Me._decByte(Asc("T"c)) = 19
            Me._decByte(Asc("U"c)) = 20
            Me._decByte(Asc("V"c)) = 21
            Me._decByte(Asc("W"c)) = 22
            Me._decByte(Asc("X"c)) = 23
            Me._decByte(Asc("Y"c)) = 24
            Me._decByte(Asc("Z"c)) = 25
            Me._decByte(Asc("a"c)) = 26
            Me._decByte(Asc("b"c)) = 27
            Me._decByte(Asc("c"c)) = 28
            Me._decByte(Asc("d"c)) = 29
            Me._decByte(Asc("e"c)) = 30
            Me._decByte(Asc("f"c)) = 31
            Me._decByte(Asc("g"c)) = 32
            Me._decByte(Asc("h"c)) = 33
            Me._decByte(Asc("i"c)) = 34
            Me._decByte(Asc("j"c)) = 35
            Me._decByte(Asc("k"c)) = 36
            Me._decByte(Asc("l"c)) = 37
            Me._decByte(Asc("m"c)) = 38
            Me._decByte(Asc("n"c)) = 39
            Me._decByte(Asc("o"c)) = 40
            Me._decByte(Asc("p"c)) = 41
            Me._decByte(Asc("q"c)) = 42
            Me._decByte(Asc("r"c)) = 43
            Me._decByte(Asc("s"c)) = 44
            Me._decByte(Asc("t"c)) = 45
            Me._decByte(Asc("u"c)) = 46
            Me._decByte(Asc("v"c)) = 47
            Me._decByte(Asc("w"c)) = 48
            Me._decByte(Asc("x"c)) = 49
            Me._decByte(Asc("y"c)) = 50
            Me._decByte(Asc("z"c)) = 51
        End Sub
#End Region
#End Region
    End Class
End Namespace
