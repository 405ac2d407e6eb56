' Converts between bytes and standard Base64 text using two lookup tables built once in the
' constructor: _encChar maps a 6-bit value to its alphabet character, and _decByte maps an ASCII
' code back to that value or to the NONE or PADDING marker. Encoding packs each 3 input bytes into
' a 24-bit integer and emits four characters. A 2-byte remainder ends with "=" and a 1-byte
' remainder with "==", and no line breaks are added. Decoding strips CR and LF, trims, works in
' 4-character groups and reports bad groups through a ByRef flag while still returning every byte
' it could decode. The string overloads only wrap the byte methods with a caller-supplied
' Encoding.
Option Explicit On 

Namespace Telsano.ExEncoding
    ''' <summary>Base64エンコーダ</summary>
    Public Class AwBase64

#Region "●変数"

        ''' <summary>
        ''' Marker stored in _decByte for any code that is not a Base64 character; because it is 64
        ''' or more, it fails every "&lt; 64" check in the decoder.
        ''' </summary>
        Private Const NONE As Byte = &HFF '(-)
        ''' <summary>
        ''' Marker for "=", also above 63, so padding inside a full group makes that group invalid;
        ''' only the final group compares against it directly, to choose a 1-, 2- or 3-byte output.
        ''' </summary>
        Private Const PADDING As Byte = &HFE '(=)
        ''' <summary>
        ''' 64 entries (indices 0 to &amp;H3F), indexed by a 6-bit value and filled by
        ''' setupDataForEncode.
        ''' </summary>
        Private _encChar(&H3F) As Char
        ''' <summary>
        ''' 256 entries, one per byte value, so any byte of the ASCII-converted input can index it
        ''' without a range check.
        ''' </summary>
        Private _decByte(&HFF) As Byte

#End Region

#Region "●コンストラクタ"

        ''' <summary>
        ''' Both tables must be filled before any encode or decode call; each instance builds its
        ''' own copy.
        ''' </summary>
        Public Sub New()
            '● エンコード用データを設定 ●
            setupDataForEncode()

            '● デコード用データを設定 ●
            setupDataForDecode()
        End Sub

#End Region

#Region "●エンコード処理"

        ''' <summary>
        ''' srcBytes must not be Nothing, because its Length is read directly; an empty array gives
        ''' an empty string. Output length is always 4 * ceiling(Length / 3), e.g. 5 bytes give 8
        ''' characters.
        ''' </summary>
        Public Function EncodeFromBytes(ByVal srcBytes As Byte()) As String

            Dim sbDestination As New System.Text.StringBuilder
            Dim n1, n2, nc1, nc2, nc3, nc4 As Integer
            Dim c1, c2, c3 As Integer

            '(1 ){3バイトずつ処理する。
            '(1.1){3バイトを 1つのIntegerにする
            '     {結果nは24ビット[b1 b2 b3]になります
            '     {0          8          16         24
            '     {+----------+----------+----------+
            '     {|    b1    |    b2    |    b3    |
            '     {|  c1  |  c2  |  c3  |  c4  |
            '     {+------+------+------+------+
            '(1.2){4個の6ビットのデータc1、c2、c3、c4を作り出す
            '(1.3){それぞれ一対一対応するコードに変換する
            '(2 ){3バイトに満たない2バイトを出力する時は3個のBase64文字と'='１
            '     {個がくる。また1バイトを出力する時は2個のBase64文字と'='2個
            '     {がくる

            n1 = 0
            ' Runs while at least 3 unread bytes remain, so after the loop 0, 1 or 2 bytes are
            ' left for the padding branches below.
            While n1 <= srcBytes.Length - 3
                '3バイトをn2に格納
                c1 = srcBytes(n1)
                c2 = srcBytes(n1 + 1)
                c3 = srcBytes(n1 + 2)
                n2 = 0
                ' Places c1 in bits 16-23, c2 in bits 8-15 and c3 in bits 0-7; e.g. "Man" (77, 97,
                ' 110) gives 5071214.
                n2 += CInt(c1) * 65536
                n2 += CInt(c2) * 256
                n2 += CInt(c3)
                '4個の6ビットのデータに分ける
                nc1 = CInt((n2 And &H7FFC0000) / 2 ^ 18) And &H3F
                nc2 = CInt((n2 And &H7FFFF000) / 2 ^ 12) And &H3F
                nc3 = CInt((n2 And &H7FFFFFC0) / 2 ^ 6) And &H3F
                nc4 = n2 And &H3F
                'データベースをもとに該当する英数字に変換
                sbDestination.Append(_encChar(nc1))
                sbDestination.Append(_encChar(nc2))
                sbDestination.Append(_encChar(nc3))
                sbDestination.Append(_encChar(nc4))

                n1 += 3


            End While

            ' Two leftover bytes carry 16 bits, which fill three 6-bit groups (the last with two
            ' zero bits), so one "=" brings the group to four characters.
            If (srcBytes.Length - n1) = 2 Then

                '2バイト変換
                c1 = srcBytes(n1)
                c2 = srcBytes(n1 + 1)
                n2 = 0
                n2 += CInt(c1) * 65536
                n2 += CInt(c2) * 256
                '3個の6ビットのデータに分ける
                nc1 = CInt((n2 And &H7FFC0000) / 2 ^ 18) And &H3F
                nc2 = CInt((n2 And &H7FFFF000) / 2 ^ 12) And &H3F
                nc3 = CInt((n2 And &H7FFFFFC0) / 2 ^ 6) And &H3F
                'データベースをもとに該当する英数字に変換
                sbDestination.Append(_encChar(nc1))
                sbDestination.Append(_encChar(nc2))
                sbDestination.Append(_encChar(nc3))
                sbDestination.Append("="c)

            ElseIf (srcBytes.Length - n1) = 1 Then

                '1バイト変換
                c1 = srcBytes(n1)
                n2 = 0
                n2 += CInt(c1) * 65536
                '2個の6ビットのデータに分ける
                nc1 = CInt((n2 And &H7FFC0000) / 2 ^ 18) And &H3F
                nc2 = CInt((n2 And &H7FFFF000) / 2 ^ 12) And &H3F
                'データベースをもとに該当する英数字に変換
                sbDestination.Append(_encChar(nc1))
                sbDestination.Append(_encChar(nc2))
                sbDestination.Append("="c)
                sbDestination.Append("="c)

            End If

            Return sbDestination.ToString()
        End Function

        ''' <summary>
        ''' srcText is turned into bytes with srcEncoding, so the same text gives different Base64
        ''' under different encodings.
        ''' </summary>
        Public Function EncodeFromString(ByVal srcText As String, ByVal srcEncoding As System.Text.Encoding) As String

            Dim srcBytes() As Byte

            srcBytes = srcEncoding.GetBytes(srcText)
            Return Me.EncodeFromBytes(srcBytes)
        End Function

#End Region

#Region "●デコード処理"

        ''' <summary>
        ''' Overload for callers that do not need to know about malformed input; the error flag is
        ''' discarded.
        ''' </summary>
        Public Function DecodeToBytes(ByVal srcText As String) As Byte()
            Dim detectedError As Boolean
            Return Me.DecodeToBytes(srcText, detectedError)
        End Function


        ''' <summary>
        ''' Malformed groups are skipped rather than stopping the decode, so the result holds the
        ''' bytes of every valid group and detectedError tells whether anything was dropped. An
        ''' empty or whitespace-only input also sets the flag and returns an empty array, because no
        ''' final 4-character group is found.
        ''' </summary>
        Public Function DecodeToBytes(ByVal srcText As String, ByRef detectedError As Boolean) As Byte()

            Dim msOutput As New System.IO.MemoryStream
            Dim n1, b1, b2, b3, b4 As Integer
            Dim c1, c2, c3 As Integer
            Dim srcBytes() As Byte
            Dim work As Integer

            detectedError = False

            '(1 ){4バイトずつ処理する。
            '(2.1){それらをそれぞれデータベースの値に変換する
            '(2.2){変換したデータb1>b2>b3>b4を24ビットにする
            '    {+------+------+------+------+
            '    {|  b1  |  b2  |  b3  |  b4  |
            '    {|    c1    |    c2    |    c3    |
            '    {+----------+----------+----------+
            '(3 ){ 4バイトのBase64文字のうち、'='が1個つく時は2バイト、'='が2個つ
            '    {く時は1バイトのデータになる

            Dim strTextWork As String

            strTextWork = srcText
            ' Line breaks may appear anywhere and are removed before grouping; other whitespace
            ' inside the text is kept and makes its group invalid.
            strTextWork = strTextWork.Replace(ControlChars.Cr, "")
            strTextWork = strTextWork.Replace(ControlChars.Lf, "")
            strTextWork = strTextWork.Trim()
            ' This encoding replaces characters outside ASCII with "?", which maps to NONE and so
            ' marks its group as an error.
            srcBytes = System.Text.Encoding.ASCII.GetBytes(strTextWork)
            n1 = 0
            ' The test is strictly less than Length - 4, so the last group is always left for the
            ' padding-aware code below; e.g. 8 characters run the loop once and leave 4.
            While n1 < srcBytes.Length - 4

                'データベースの値を順に取り出す
                b1 = Me._decByte(CInt(srcBytes(n1)))
                b2 = Me._decByte(CInt(srcBytes(n1 + 1)))
                b3 = Me._decByte(CInt(srcBytes(n1 + 2)))
                b4 = Me._decByte(CInt(srcBytes(n1 + 3)))
                '4個の6ビットのデータを24ビットにする
                If b1 < 64 AndAlso _
                        b2 < 64 AndAlso _
                        b3 < 64 AndAlso _
                        b4 < 64 Then
                    work = 0
                    ' Rebuilds the 24-bit value by placing b1 at bit 18, b2 at bit 12, b3 at bit 6
                    ' and b4 at bit 0; "TWFu" gives 5071214 again.
                    work += b1 * 262144
                    work += b2 * 4096
                    work += b3 * 64
                    work += b4
                    '3個の8ビットのデータに分解する
                    c1 = CInt((work And &H7FFF0000) / 2 ^ 16) And &HFF
                    c2 = CInt((work And &H7FFFFF00) / 2 ^ 8) And &HFF
                    c3 = work And &HFF
                    msOutput.WriteByte(c1)
                    msOutput.WriteByte(c2)
                    msOutput.WriteByte(c3)

                Else
                    detectedError = True '4バイトセット
                End If
                n1 = n1 + 4
            End While
            ' When the total length is not a multiple of 4, the short final group is not decoded
            ' at all and only sets the error flag; e.g. 7 characters decode the first 4 and drop
            ' 3.
            If srcBytes.Length - n1 = 4 Then
                ' Padding is judged only on the third and fourth characters; the first two must be
                ' real Base64 values, which the checks below enforce.
                If Me._decByte(CInt(srcBytes(n1 + 2))) <> PADDING AndAlso _
                    Me._decByte(CInt(srcBytes(n1 + 3))) <> PADDING Then
                    'データベースの値を順に取り出す
                    b1 = Me._decByte(CInt(srcBytes(n1)))
                    b2 = Me._decByte(CInt(srcBytes(n1 + 1)))
                    b3 = Me._decByte(CInt(srcBytes(n1 + 2)))
                    b4 = Me._decByte(CInt(srcBytes(n1 + 3)))
                    '4個の6ビットのデータを24ビットにする
                    If b1 < 64 AndAlso _
                            b2 < 64 AndAlso _
                            b3 < 64 AndAlso _
                            b4 < 64 Then
                        work = 0
                        work += b1 * 262144
                        work += b2 * 4096
                        work += b3 * 64
                        work += b4
                        '3個の8ビットのデータに分解する
                        c1 = CInt((work And &H7FFF0000) / 2 ^ 16) And &HFF
                        c2 = CInt((work And &H7FFFFF00) / 2 ^ 8) And &HFF
                        c3 = work And &HFF
                        msOutput.WriteByte(c1)
                        msOutput.WriteByte(c2)
                        msOutput.WriteByte(c3)

                    Else
                        detectedError = True '3バイトデコード
                    End If

                ElseIf Me._decByte(CInt(srcBytes(n1 + 2))) <> PADDING AndAlso _
                    Me._decByte(CInt(srcBytes(n1 + 3))) = PADDING Then
                    'データベースの値を順に取り出す
                    b1 = Me._decByte(CInt(srcBytes(n1)))
                    b2 = Me._decByte(CInt(srcBytes(n1 + 1)))
                    b3 = Me._decByte(CInt(srcBytes(n1 + 2)))
                    '3個の6ビットのデータを24ビットにする
                    If b1 < 64 AndAlso _
                            b2 < 64 AndAlso _
                            b3 < 64 Then
                        work = 0
                        work += b1 * 262144
                        work += b2 * 4096
                        work += b3 * 64
                        '2個の8ビットのデータに分解する
                        c1 = CInt((work And &H7FFF0000) / 2 ^ 16) And &HFF
                        c2 = CInt((work And &H7FFFFF00) / 2 ^ 8) And &HFF
                        msOutput.WriteByte(c1)
                        msOutput.WriteByte(c2)

                    Else
                        detectedError = True '2バイトデコード
                    End If

                ElseIf Me._decByte(CInt(srcBytes(n1 + 2))) = PADDING AndAlso _
                    Me._decByte(CInt(srcBytes(n1 + 3))) = PADDING Then
                    'データベースの値を順に取り出す
                    b1 = Me._decByte(CInt(srcBytes(n1)))
                    b2 = Me._decByte(CInt(srcBytes(n1 + 1)))
                    '2個の6ビットのデータを24ビットにする
                    If b1 < 64 AndAlso _
                            b2 < 64 Then
                        work = 0
                        work += b1 * 262144
                        work += b2 * 4096
                        '1個の8ビットのデータに分解する
                        c1 = CInt((work And &H7FFF0000) / 2 ^ 16) And &HFF
                        msOutput.WriteByte(c1)

                    Else
                        detectedError = True '1バイトデコード
                    End If

                Else
                    detectedError = True '不正なパディング
                End If

            Else
                detectedError = True '終端
            End If

            Return msOutput.ToArray

        End Function


        ''' <summary>
        ''' Overload that discards the error flag.
        ''' </summary>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding) As String
            Dim detectedError As Boolean
            Return Me.DecodeToSting(srcText, dstEncoding, detectedError)
        End Function

        ''' <summary>
        ''' Decodes to bytes first and then reads them with dstEncoding; bytes from skipped groups
        ''' are simply absent, so when detectedError is True the text may be shorter or not valid in
        ''' that encoding.
        ''' </summary>
        Public Function DecodeToSting(ByVal srcText As String, ByVal dstEncoding As System.Text.Encoding, ByRef detectedError As Boolean) As String

            Dim dstBytes() As Byte

            dstBytes = Me.DecodeToBytes(srcText, detectedError)
            Return dstEncoding.GetString(dstBytes)
        End Function

#End Region

#Region "●セットアップ処理"

        ''' <summary>
        ''' Index order is the standard alphabet: A-Z for 0-25, a-z for 26-51, digits for 52-61,
        ''' then "+" and "/". setupDataForDecode must stay the exact inverse of this table.
        ''' </summary>
        Private Sub setupDataForEncode()

            _encChar(0) = "A"
            _encChar(1) = "B"
            _encChar(2) = "C"
            _encChar(3) = "D"
            _encChar(4) = "E"
            _encChar(5) = "F"
            _encChar(6) = "G"
            _encChar(7) = "H"
            _encChar(8) = "I"
            _encChar(9) = "J"
            _encChar(10) = "K"
            _encChar(11) = "L"
            _encChar(12) = "M"
            _encChar(13) = "N"
            _encChar(14) = "O"
            _encChar(15) = "P"
            _encChar(16) = "Q"
            _encChar(17) = "R"
            _encChar(18) = "S"
            _encChar(19) = "T"
            _encChar(20) = "U"
            _encChar(21) = "V"
            _encChar(22) = "W"
            _encChar(23) = "X"
            _encChar(24) = "Y"
            _encChar(25) = "Z"
            _encChar(26) = "a"
            _encChar(27) = "b"
            _encChar(28) = "c"
            _encChar(29) = "d"
            _encChar(30) = "e"
            _encChar(31) = "f"
            _encChar(32) = "g"
            _encChar(33) = "h"
            _encChar(34) = "i"
            _encChar(35) = "j"
            _encChar(36) = "k"
            _encChar(37) = "l"
            _encChar(38) = "m"
            _encChar(39) = "n"
            _encChar(40) = "o"
            _encChar(41) = "p"
            _encChar(42) = "q"
            _encChar(43) = "r"
            _encChar(44) = "s"
            _encChar(45) = "t"
            _encChar(46) = "u"
            _encChar(47) = "v"
            _encChar(48) = "w"
            _encChar(49) = "x"
            _encChar(50) = "y"
            _encChar(51) = "z"
            _encChar(52) = "0"
            _encChar(53) = "1"
            _encChar(54) = "2"
            _encChar(55) = "3"
            _encChar(56) = "4"
            _encChar(57) = "5"
            _encChar(58) = "6"
            _encChar(59) = "7"
            _encChar(60) = "8"
            _encChar(61) = "9"
            _encChar(62) = "+"
            _encChar(63) = "/"

        End Sub

        ''' <summary>
        ''' Every code is first set to NONE, so the decoder rejects any byte not listed below.
        ''' </summary>
        Private Sub setupDataForDecode()

            Dim n1 As Integer

            For n1 = 0 To &HFF
                _decByte(n1) = NONE
            Next

            ' "=" gets its own marker so the decoder can tell padding apart from other invalid
            ' characters in the final group.
            _decByte(AscW("="c)) = PADDING

            _decByte(AscW("+"c)) = 62
            _decByte(AscW("/"c)) = 63
            _decByte(AscW("0"c)) = 52
            _decByte(AscW("1"c)) = 53
            _decByte(AscW("2"c)) = 54
            _decByte(AscW("3"c)) = 55
            _decByte(AscW("4"c)) = 56
            _decByte(AscW("5"c)) = 57
            _decByte(AscW("6"c)) = 58
            _decByte(AscW("7"c)) = 59
            _decByte(AscW("8"c)) = 60
            _decByte(AscW("9"c)) = 61

            _decByte(AscW("A"c)) = 0
            _decByte(AscW("B"c)) = 1
            _decByte(AscW("C"c)) = 2
            _decByte(AscW("D"c)) = 3
            _decByte(AscW("E"c)) = 4
            _decByte(AscW("F"c)) = 5
            _decByte(AscW("G"c)) = 6
            _decByte(AscW("H"c)) = 7
            _decByte(AscW("I"c)) = 8
            _decByte(AscW("J"c)) = 9
            _decByte(AscW("K"c)) = 10
            _decByte(AscW("L"c)) = 11
            _decByte(AscW("M"c)) = 12
            _decByte(AscW("N"c)) = 13
            _decByte(AscW("O"c)) = 14
            _decByte(AscW("P"c)) = 15
            _decByte(AscW("Q"c)) = 16
            _decByte(AscW("R"c)) = 17
            _decByte(AscW("S"c)) = 18
            _decByte(AscW("T"c)) = 19
            _decByte(AscW("U"c)) = 20
            _decByte(AscW("V"c)) = 21
            _decByte(AscW("W"c)) = 22
            _decByte(AscW("X"c)) = 23
            _decByte(AscW("Y"c)) = 24
            _decByte(AscW("Z"c)) = 25

            _decByte(AscW("a"c)) = 26
            _decByte(AscW("b"c)) = 27
            _decByte(AscW("c"c)) = 28
            _decByte(AscW("d"c)) = 29
            _decByte(AscW("e"c)) = 30
            _decByte(AscW("f"c)) = 31
            _decByte(AscW("g"c)) = 32
            _decByte(AscW("h"c)) = 33
            _decByte(AscW("i"c)) = 34
            _decByte(AscW("j"c)) = 35
            _decByte(AscW("k"c)) = 36
            _decByte(AscW("l"c)) = 37
            _decByte(AscW("m"c)) = 38
            _decByte(AscW("n"c)) = 39
            _decByte(AscW("o"c)) = 40
            _decByte(AscW("p"c)) = 41
            _decByte(AscW("q"c)) = 42
            _decByte(AscW("r"c)) = 43
            _decByte(AscW("s"c)) = 44
            _decByte(AscW("t"c)) = 45
            _decByte(AscW("u"c)) = 46
            _decByte(AscW("v"c)) = 47
            _decByte(AscW("w"c)) = 48
            _decByte(AscW("x"c)) = 49
            _decByte(AscW("y"c)) = 50
            _decByte(AscW("z"c)) = 51

        End Sub

#End Region

    End Class

End Namespace
