' Shared helpers for internet mail text. They split raw header text into unfolded fields and pull
' names, values and parameters out of a field. They decode RFC 2047 encoded words and RFC 2231
' starred parameters, and in the other direction fold non-ASCII field values, parameters and
' address lists into encoded words or RFC 2231 segments sized by LINE_LEN_MAX. Decoding ends in
' ConvertToUnfoldedDecodedTextForEncodingBQ, which GetFieldValue and the unstarred branch of
' GetParameterValue call last, while the folding encoders first test their text with
' IsPureAllowedAscii and return text with no character above 127 as given.
' ConvertToFoldedEncodedAddressFieldValue splits with ConvertToAddressArray and encodes each
' non-ASCII name through ConvertToFoldedEncodedField. Further helpers add or remove dot-stuffing,
' reduce HTML to plain text, fold bytes or a file into Base64, and test address syntax; no state
' is kept beyond two constants and the class cannot be instantiated, so calls need no order.
Option Explicit On
Option Strict On

Imports System.Web

Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO

Imports Telsano.Utility
Imports Telsano.ExEncoding

Namespace Telsano.Mail

    ''' <summary>
    ''' Provides methods to process mail messages.
    ''' </summary>
    ''' <remarks>    
    ''' </remarks>
    Public Class AwMessageProcessing

        ' -----------------------------------------------------------
        ' Constant
        ' -----------------------------------------------------------
        Private Const CRLF As String = ControlChars.CrLf
        ''' <summary>
        ''' Line budget for folding. The encoders subtract the wrapper overhead of an encoded word
        ''' or RFC 2231 segment from it and divide by the worst-case expansion per byte, and the
        ''' address encoder compares assembled lengths against it before inserting a CRLF.
        ''' </summary>
        Private Const LINE_LEN_MAX As Integer = 78

        ' -----------------------------------------------------------
        ' Method - Get Field Name
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Gets the name of field from the specified field.
        ''' </summary>
        ''' <param name="field">Field</param>
        ''' <returns>Name of field</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function GetFieldName(ByVal field As String) As String

            Dim rtnFieldName As String = ""
            Dim lCnt1 As Integer

            ' Only the first colon separates name from value, so a value keeps any later colons.
            ' Without a colon the name is empty. The name is not trimmed, so "Subject :" yields
            ' "Subject " with its trailing space.
            lCnt1 = field.IndexOf(":")
            If (0 <= lCnt1) Then
                rtnFieldName = field.Substring(0, lCnt1)
            End If

            Return rtnFieldName

        End Function

        ' -----------------------------------------------------------
        ' Method - Get Field Value
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Gets the value of field from the specified field.
        ''' </summary>
        ''' <param name="field">Field</param>
        ''' <returns>Value of field</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function GetFieldValue(ByVal field As String) As String

            Dim rtnFieldValue As String = ""
            Dim lCnt1 As Integer

            ' Takes everything after the first colon and trims it. Without a colon the value stays
            ' empty, and decoding an empty string returns it unchanged.
            lCnt1 = field.IndexOf(":")
            If (0 <= lCnt1) Then
                rtnFieldValue = field.Substring(lCnt1 + 1).Trim()
            End If
            ' Removes folding CRLFs and replaces each decodable encoded word with its text, so
            ' "Subject: =?utf-8?B?QUJD?=" gives "ABC". Tabs in the value come back as spaces.
            rtnFieldValue = AwMessageProcessing.ConvertToUnfoldedDecodedTextForEncodingBQ(rtnFieldValue)

            Return rtnFieldValue

        End Function

        ' -----------------------------------------------------------
        ' Method - Get Parameter Value
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Gets the value of parameter from the specified field.
        ''' </summary>
        ''' <param name="field">Field</param>
        ''' <param name="parameterName">Parameter Name</param>
        ''' <returns>Value of parameter</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function GetParameterValue(ByVal field As String, ByVal parameterName As String) As String

            Dim rtnParameterValue As String
            Dim lCnt1 As Integer
            Dim sPattern As String
            Dim rex As Regex
            Dim mat As Match
            Dim matCol As MatchCollection
            Dim sTmp1 As String
            Dim sTmp2 As String
            Dim sTmp3 As String
            Dim asTmp1() As String
            Dim asTmp2() As String
            Dim aByteTmp1() As Byte
            Dim aByteTmp2() As Byte
            Dim lByteTmpLenOut As Integer
            Dim sCharset As String
            Dim encInput As Encoding
            Dim sStartNum As String
            Dim lCntStartNum As Integer
            Dim sTmp4 As String

            ' The parameter name is inserted as regular-expression text, case-insensitive, and the
            ' match is not anchored. The value is either a lazily matched quoted string that may
            ' span line breaks, or a run up to the next semicolon. A starred form such as
            ' "name*0=" fails this pattern because "*" is not whitespace or "=", so it falls to
            ' the RFC 2231 branch.
            sPattern = "(?i)" & parameterName & "\s*=\s*((""(.|\n)+?"")|([^;]+))"
            rex = New Regex(sPattern)
            mat = rex.Match(field)
            If (mat.Success) Then
                ' ----------------------------------------------
                ' charset=Shift_JIS
                ' charset="Shift_JIS"
                ' ----------------------------------------------
                sTmp1 = mat.Value
                sTmp2 = ""
                ' Adding 1 makes lCnt1 at least 0, so the check below always passes. The match
                ' contains an "=" anyway.
                lCnt1 = sTmp1.IndexOf("=") + 1
                If (0 <= lCnt1) Then
                    sTmp2 = sTmp1.Substring(lCnt1).Trim()
                    ' Trim with a single character strips every leading and trailing double quote.
                    ' charset="Shift_JIS" becomes "Shift_JIS" after the "=", then Shift_JIS.
                    sTmp2 = sTmp2.Trim(CType("""", Char))
                End If

                ' A quoted value holding encoded words, such as name="=?utf-8?B?QUJD?=", is
                ' decoded here to ABC.
                rtnParameterValue = AwMessageProcessing.ConvertToUnfoldedDecodedTextForEncodingBQ(sTmp2)

            Else
                ' ----------------------------------------------
                ' charset*=utf-8'ja'The%20Document.txt
                ' charset--=us-ascii'en-us'The Document.txt
                ' charset="xxx*=us-ascii'en-us!The Document.txt"
                ' ----------------------------------------------
                sPattern = "(?i)" & parameterName & "\*[^;\r\n]+"
                ' Each starred segment, from the name and its asterisk up to a semicolon or line
                ' end, is a separate match. Segments are taken in the order they appear in the
                ' text, not by their number.
                rex = New Regex(sPattern)
                matCol = rex.Matches(field)

                ' The matched segments are joined with single spaces, and the final Trim drops the
                ' trailing one. Folded segments on separate lines are gathered the same way.
                sTmp1 = ""
                For lCnt1 = 0 To matCol.Count - 1
                    sTmp1 &= matCol(lCnt1).Value & " "
                Next lCnt1
                sTmp1 = sTmp1.Trim()

                ' No starred segment means the parameter is absent, and the result is an empty
                ' string.
                If (0 < matCol.Count) Then
                    ' ----------------------------------------------
                    ' charset*0=utf-8'ja'The%20Document; charset*1*=%e5%90
                    ' charset*0=utf-8; charset*1*=%e5%90
                    ' charset*0=utf-8'ja'The%20Document  charset*1*=%e5%90
                    ' charset*0="us-ascii'en-us'xxxx of     pdf" charset*2="such file.pdf"
                    ' File Name: charset*0="us-ascii'en-us'xxxx of 
                    '    pdf" charset*2="such file.pdf"
                    ' ----------------------------------------------
                    sPattern = "(?i)" & parameterName & ".+?="
                    ' The lazy "name.+?=" removes every "name*N*=" or "name*=" prefix.
                    ' "charset*0*=utf-8'ja'The%20Doc charset*1*=%41" splits into "",
                    ' "utf-8'ja'The%20Doc " and "%41".
                    rex = New Regex(sPattern)
                    asTmp1 = rex.Split(sTmp1)

                    ' ----------------------------------------------
                    ' utf-8'ja'The Document%20 
                    ' us-ascii'en-us'xxxx of     pdf such file.pdf
                    ' ----------------------------------------------
                    sTmp2 = ""
                    ' Split pieces are trimmed and concatenated with no separator, so the pieces
                    ' above become "utf-8'ja'The%20Doc%41". Empty pieces from a prefix at the
                    ' start are skipped.
                    For lCnt1 = 0 To asTmp1.Length - 1
                        If (asTmp1(lCnt1) <> "") Then
                            asTmp1(lCnt1) = asTmp1(lCnt1).Trim()
                            sTmp2 &= asTmp1(lCnt1)
                        End If
                    Next lCnt1

                    ' The RFC 2231 form is charset'language'value. Without an apostrophe there is
                    ' a single piece, and the joined text is returned as is, with its percent
                    ' escapes left in place.
                    asTmp2 = sTmp2.Split(CType("'", Char))
                    If (1 < asTmp2.Length) Then

                        ' The charset is the first piece and the value is the last piece, so the
                        ' language in between is ignored. A value that itself contains an
                        ' apostrophe keeps only the text after the last one.
                        sCharset = asTmp2(0)
                        sTmp4 = asTmp2(asTmp2.Length - 1)

                        ' ----------------------------------------------
                        ' Get the original data by encode of below converting.
                        ' This data is converted by encoding. (Such as IBM932, UTF-8)
                        ' This data is not be able to process by encode.VB.
                        ' ----------------------------------------------
                        ReDim aByteTmp1(sTmp4.Length - 1)

                        ' Turns the value into raw bytes one character or escape at a time. The
                        ' buffer was sized to the character count because no character produces
                        ' more than one byte. "The%20Doc" gives seven bytes: T, h, e, 0x20, D, o,
                        ' c.
                        lCnt1 = 0
                        lCntStartNum = 0
                        While (lCnt1 < sTmp4.Length)

                            sStartNum = sTmp4.Substring(lCnt1, 1)
                            If (sStartNum = "%") Then
                                ' A "%" consumes the next two characters as one hexadecimal byte
                                ' and advances by three. Fewer than two characters left makes
                                ' Substring throw, and non-hex digits make Convert.ToByte throw.
                                aByteTmp1(lCntStartNum) = Convert.ToByte(sTmp4.Substring(lCnt1 + 1, 2), 16)
                                lCntStartNum += 1
                                lCnt1 += 3
                            Else
                                sTmp3 = sTmp4.Substring(lCnt1, 1)
                                ' Any other character is stored as its character code.
                                ' Convert.ToByte throws OverflowException for a code above 255.
                                aByteTmp1(lCntStartNum) = Convert.ToByte(Char.Parse(sTmp3))
                                lCntStartNum += 1
                                lCnt1 += 1
                            End If

                        End While
                        ' The bytes are decoded with the encoding named by the charset piece.
                        ' GetEncoding throws for a name the platform does not know, and nothing
                        ' here catches it.
                        encInput = System.Text.Encoding.GetEncoding(sCharset)
                        lByteTmpLenOut = lCntStartNum

                        ' Escapes make fewer bytes than characters, so only the lCntStartNum bytes
                        ' actually filled are copied before decoding. An empty value gives a
                        ' zero-length array and an empty string.
                        ReDim aByteTmp2(lByteTmpLenOut - 1)
                        Array.Copy(aByteTmp1, 0, aByteTmp2, 0, lByteTmpLenOut)

                        rtnParameterValue = encInput.GetString(aByteTmp2)
                    Else
                        rtnParameterValue = sTmp2
                    End If
                Else
                    rtnParameterValue = ""
                End If
            End If

            ' Applies to every branch: outer whitespace and any double quotes left around the
            ' decoded value are removed.
            rtnParameterValue = rtnParameterValue.Trim()
            rtnParameterValue = rtnParameterValue.Trim(CType("""", Char))

            Return rtnParameterValue

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Folded Encoded Field
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified field to a folded encoded value.
        ''' </summary>
        ''' <param name="field">Field</param>
        ''' <param name="charsetEnc">Encoding</param>
        ''' <param name="fieldEncodingType">Encoding Type</param>
        ''' <returns>Encoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToFoldedEncodedField( _
        ByVal field As String, _
        ByVal charsetEnc As Encoding, _
        ByVal fieldEncodingType As AwHeaderEncodingType _
        ) As String

            Dim strFoldedEncField As String = ""

            Dim sFieldName As String = ""
            Dim sFieldValue As String = ""
            Dim sFieldParamAndValue As String = ""

            Dim lCnt1 As Integer
            Dim asTmp1() As String
            Dim iTmp2 As Integer
            Dim lCntEachFieldArray As Integer
            Dim lCntEachLineLimit As Integer
            Dim lEachCharNumLimit As Integer
            Dim lEachLineCharNum As Integer
            Dim lEachCharNumTmp As Integer
            Dim sTmp1 As String
            Dim sTmp2 As String
            Dim abyteTmp1() As Byte

            ' -----------------------------------------------------------
            ' Get name and value of field.
            ' -----------------------------------------------------------
            sFieldName = AwMessageProcessing.GetFieldName(field)

            ' The value is the text after the first colon, trimmed. With no colon it stays empty,
            ' which counts as ASCII, so such a field is returned unchanged.
            lCnt1 = field.IndexOf(":")
            If (0 <= lCnt1) Then
                sFieldValue = field.Substring(lCnt1 + 1).Trim()
            End If

            '  TAB to SPACE
            sFieldValue = sFieldValue.Replace(ControlChars.Tab, " ")

            ' -----------------------------------------------------------
            ' Not encoded.
            ' Because this text contains lower 128 character codes only.
            ' -----------------------------------------------------------
            If (AwMessageProcessing.IsPureAllowedAscii(sFieldValue)) Then
                ' The untouched input is returned, including any tabs. The tab-to-space
                ' replacement only changed the local copy used for the test.
                strFoldedEncField = field
            Else
                ' -----------------------------------------------------------------------
                ' lEachCharNumLimit     : The number of bytes that can be encoded per line.
                ' lEachLineCharNum      : The number of bytes that can be encoded in the first line.
                ' lEachCharNumTmp       : The number of bytes that can be encoded in the current line.
                ' -----------------------------------------------------------------------

                ' #2005/10/11# Start
                Select Case fieldEncodingType

                    Case AwHeaderEncodingType.Q

                        ' Q encoding needs up to three output characters per byte ("=XX"), and
                        ' each encoded word costs the charset WebName plus 10 characters. For
                        ' utf-8 (WebName of 5 characters): floor((78 - 15) / 3) = 21 bytes per
                        ' line, and the first line, which also carries "Subject" and a colon, gets
                        ' 21 - 8 = 13.
                        lEachCharNumLimit = CInt(System.Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) / 3))
                        lEachLineCharNum = lEachCharNumLimit - (sFieldName.Length + 1)

                    Case Else 'B

                        ' Base64 yields four characters per three bytes, so the budget is three
                        ' quarters of the line space. For utf-8: floor(63 * 0.75) = 47 bytes per
                        ' line, and the first line of "Subject" gets 47 - 8 = 39.
                        lEachCharNumLimit = CInt(System.Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) * 0.75))
                        lEachLineCharNum = lEachCharNumLimit - (sFieldName.Length + 1)

                End Select

                ' #2005/10/11# End

                ReDim asTmp1(sFieldValue.Length - 1)

                ' lCntEachLineLimit counts finished chunks and lCntEachFieldArray is where the
                ' pending chunk starts. asTmp1 was sized to one slot per character of the value.
                lCntEachLineLimit = 0
                lCntEachFieldArray = 0

                lEachCharNumTmp = 0
                For lCnt1 = 0 To sFieldValue.Length - 1

                    lEachCharNumTmp = lEachCharNumLimit
                    If (lCntEachLineLimit = 0) Then
                        lEachCharNumTmp = lEachLineCharNum
                    End If

                    ' The pending chunk is measured again with GetByteCount each time it grows by
                    ' one character, so a multi-byte character is never split between chunks. With
                    ' utf-8, B and "Subject", three-byte characters give 13 characters in the
                    ' first chunk (39 bytes) and 15 per later chunk (45 of 47 bytes).
                    iTmp2 = charsetEnc.GetByteCount(sFieldValue.Substring(lCntEachFieldArray, lCnt1 + 1 - lCntEachFieldArray))
                    If (lEachCharNumTmp < iTmp2) Then
                        asTmp1(lCntEachLineLimit) = sFieldValue.Substring(lCntEachFieldArray, lCnt1 - lCntEachFieldArray)
                        lCntEachFieldArray = lCnt1
                        lCntEachLineLimit += 1
                    End If
                Next

                ' The characters still pending after the loop form the last chunk.
                ' lCntEachLineLimit then equals the number of chunks.
                asTmp1(lCntEachLineLimit) = sFieldValue.Substring(lCntEachFieldArray)
                lCntEachLineLimit += 1

                ' -----------------------------------------------------------
                ' Encode by RFC2047
                ' -----------------------------------------------------------
                lCntEachFieldArray = lCntEachLineLimit

                ' Each chunk becomes its own encoded word, prefixed by a space and ended by CRLF,
                ' so the result has one word per physical line. A type that is neither Q nor B
                ' matches no case here and leaves the value part empty.
                Select Case fieldEncodingType
                    Case AwHeaderEncodingType.Q
                        For lCnt1 = 0 To lCntEachFieldArray - 1

                            sTmp1 = AwMessageProcessing.ConvertToQEncodedText(asTmp1(lCnt1), charsetEnc)
                            sFieldParamAndValue &= " =?" & charsetEnc.WebName & "?Q?" & sTmp1 & "?=" & ControlChars.CrLf

                        Next lCnt1

                    Case AwHeaderEncodingType.B
                        For lCnt1 = 0 To lCntEachFieldArray - 1

                            abyteTmp1 = charsetEnc.GetBytes(asTmp1(lCnt1))
                            sTmp2 = Convert.ToBase64String(abyteTmp1)
                            sFieldParamAndValue &= " =?" & charsetEnc.WebName & "?B?" & sTmp2 & "?=" & ControlChars.CrLf

                        Next lCnt1
                End Select

                ' Removes the CRLF after the last word and the space before the first. This yields
                ' "Subject: =?utf-8?B?...?=" followed by CRLF and " =?utf-8?B?...?=" lines.
                sFieldParamAndValue = sFieldParamAndValue.TrimEnd(ControlChars.Lf)
                sFieldParamAndValue = sFieldParamAndValue.TrimEnd(ControlChars.Cr)
                sFieldParamAndValue = sFieldParamAndValue.Trim()

                ' The name is used exactly as GetFieldName returned it. Callers that pass ":" plus
                ' text get an empty name and strip the leading ": " themselves.
                strFoldedEncField = sFieldName & ": " & sFieldParamAndValue
            End If

            Return strFoldedEncField

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Folded Encoded Parameter
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified parameter to a folded encoded value.
        ''' </summary>
        ''' <param name="parameter">Parameter</param>
        ''' <param name="charsetEnc">Encoding(Character set)</param>
        ''' <param name="parameterEncodingType">Parameter Encoding Type</param>
        ''' <returns>Encoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToFoldedEncodedParameter( _
        ByVal parameter As String, _
        ByVal charsetEnc As System.Text.Encoding, _
        ByVal parameterEncodingType As AwHeaderEncodingType _
        ) As String

            Dim strFoldedEncParam As String = ""

            Dim lCnt1 As Integer
            Dim lCnt2 As Integer
            Dim sParamName As String = ""
            Dim sParamValue As String = ""
            Dim sParamParamAndValue As String = ""

            Dim iTmp2 As Integer
            Dim lCntEachParamArray As Integer
            Dim lCntEachLineLimit As Integer
            Dim lEachCharNumLimit As Integer
            Dim lEachLineCharNum As Integer
            Dim lEachCharNumTmp As Integer
            Dim asTmp1() As String

            Dim sTmp1 As String = ""
            Dim sTmp2 As String = ""
            Dim abyteTmp1() As Byte

            ' -----------------------------------------------------------
            ' Get name and value of parameter
            ' -----------------------------------------------------------
            lCnt1 = parameter.IndexOf("=")
            ' Splits at the first "=". The name is kept untrimmed, and the value is trimmed and
            ' stripped of surrounding double quotes. Without "=" the value is empty and the
            ' parameter comes back unchanged.
            If (0 <= lCnt1) Then
                sParamName = parameter.Substring(0, lCnt1)
                sParamValue = parameter.Substring(lCnt1 + 1).Trim()
                sParamValue = sParamValue.Trim(CType("""", Char))
            End If

            ' -----------------------------------------------------------
            ' TAB to SPACE
            ' Text is not encoded if it contains only one byte code text(Lower 0 to 127).
            ' -----------------------------------------------------------
            sParamValue = sParamValue.Replace(ControlChars.Tab, " ")
            ' The original parameter is returned verbatim, quotes and tabs included, whenever the
            ' value has no character above 127.
            If (AwMessageProcessing.IsPureAllowedAscii(sParamValue)) Then
                strFoldedEncParam = parameter
                Return strFoldedEncParam
            End If

            ' -----------------------------------------------------------
            ' lEachCharNumLimit     : The number of bytes that can be encoded per line. 
            ' lEachLineCharNum      : The number of bytes that can be encoded in the first line.
            ' lEachCharNumTmp       : The number of bytes that can be encoded in the current line.
            ' -----------------------------------------------------------

            Select Case parameterEncodingType

                Case AwHeaderEncodingType.Q

                    ' Same budget as for a Q field, with the parameter name taking the field
                    ' name's place on the first line.
                    lEachCharNumLimit = CInt(System.Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) / 3))
                    lEachLineCharNum = lEachCharNumLimit - (sParamName.Length + 1)

                Case AwHeaderEncodingType.RFC2231

                    ' RFC 2231 segments carry "%XX" per byte, so three characters per byte. Each
                    ' line reserves the name plus 8 characters, and the first also reserves the
                    ' charset. For "filename" with utf-8: floor((78 - 16) / 3) = 20 bytes per
                    ' segment, and 20 - 6 = 14 in the first.
                    lEachCharNumLimit = CInt(System.Math.Floor((LINE_LEN_MAX - (sParamName.Length + 8)) / 3))
                    lEachLineCharNum = lEachCharNumLimit - (charsetEnc.WebName.Length + 1)

                Case Else 'B

                    lEachCharNumLimit = CInt(System.Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) * 0.75))
                    lEachLineCharNum = lEachCharNumLimit - (sParamName.Length + 1)

            End Select

            ReDim asTmp1(sParamValue.Length - 1)

            lCntEachParamArray = 0
            lCntEachLineLimit = 0

            ' Same greedy chunking as in ConvertToFoldedEncodedField. Chunks end before the
            ' character that would exceed the current line's byte budget.
            For lCnt1 = 0 To sParamValue.Length - 1

                lEachCharNumTmp = lEachCharNumLimit
                If (lCntEachLineLimit = 0) Then
                    lEachCharNumTmp = lEachLineCharNum
                End If

                iTmp2 = charsetEnc.GetByteCount(sParamValue.Substring(lCntEachParamArray, lCnt1 + 1 - lCntEachParamArray))
                If (lEachCharNumTmp < iTmp2) Then

                    asTmp1(lCntEachLineLimit) = sParamValue.Substring(lCntEachParamArray, lCnt1 - lCntEachParamArray)

                    lCntEachParamArray = lCnt1
                    lCntEachLineLimit += 1

                End If

            Next

            asTmp1(lCntEachLineLimit) = sParamValue.Substring(lCntEachParamArray)
            lCntEachLineLimit += 1

            lCntEachParamArray = lCntEachLineLimit

            Select Case parameterEncodingType

                Case AwHeaderEncodingType.Q

                    ' Q and B produce the same folded encoded words as a field, then wrap them in
                    ' double quotes after the name, for example name="=?utf-8?Q?...?=" with
                    ' continuation lines inside the quotes.
                    For lCnt1 = 0 To lCntEachParamArray - 1
                        sTmp1 = AwMessageProcessing.ConvertToQEncodedText(asTmp1(lCnt1), charsetEnc)
                        strFoldedEncParam &= " =?" & charsetEnc.WebName & "?Q?" & sTmp1 & "?=" & ControlChars.CrLf
                    Next lCnt1

                    strFoldedEncParam = strFoldedEncParam.TrimEnd(ControlChars.Lf)
                    strFoldedEncParam = strFoldedEncParam.TrimEnd(ControlChars.Cr)
                    strFoldedEncParam = strFoldedEncParam.Trim()
                    ' ----------------------------------------------
                    ' name="=?shift_jis?Q?xxxxxxxxxxxxx?="
                    ' ----------------------------------------------
                    strFoldedEncParam = sParamName & "=""" & strFoldedEncParam & """"
                    Return strFoldedEncParam

                Case AwHeaderEncodingType.B

                    For lCnt1 = 0 To lCntEachParamArray - 1

                        abyteTmp1 = charsetEnc.GetBytes(asTmp1(lCnt1))
                        sTmp2 = Convert.ToBase64String(abyteTmp1)
                        strFoldedEncParam &= " =?" & charsetEnc.WebName & "?B?" & sTmp2 & "?=" & ControlChars.CrLf

                    Next lCnt1

                    strFoldedEncParam = strFoldedEncParam.TrimEnd(ControlChars.Lf)
                    strFoldedEncParam = strFoldedEncParam.TrimEnd(ControlChars.Cr)
                    strFoldedEncParam = strFoldedEncParam.Trim()
                    ' ----------------------------------------------
                    ' name="=?shift_jis?B?xxxxxxxxxxxxx?="
                    ' ----------------------------------------------
                    strFoldedEncParam = sParamName & "=""" & strFoldedEncParam & """"
                    Return strFoldedEncParam

                ' This case is left empty so that RFC 2231 falls out of the Select into the
                ' segment loop below.
                Case AwHeaderEncodingType.RFC2231

                ' Any other encoding type returns an empty string, since nothing has been appended
                ' yet.
                Case Else
                    Return strFoldedEncParam

            End Select

            ' Each chunk is converted to bytes in the target charset. Digits and ASCII letters
            ' stay literal, and every other byte, space and "%" included, becomes "%" with two
            ' uppercase hex digits, so a space becomes "%20".
            For lCnt1 = 0 To lCntEachParamArray - 1

                abyteTmp1 = charsetEnc.GetBytes(asTmp1(lCnt1))
                sTmp2 = ""
                For lCnt2 = 0 To abyteTmp1.Length - 1

                    If (&H30 <= abyteTmp1(lCnt2) AndAlso abyteTmp1(lCnt2) <= &H39) Then
                        ' -----------------------------------------------------------
                        ' 0-9
                        ' -----------------------------------------------------------
                        sTmp2 &= ChrW(abyteTmp1(lCnt2))

                    ElseIf (&H41 <= abyteTmp1(lCnt2) AndAlso abyteTmp1(lCnt2) <= &H5A) Then
                        ' -----------------------------------------------------------
                        ' A-Z
                        ' -----------------------------------------------------------
                        sTmp2 &= ChrW(abyteTmp1(lCnt2))

                    ElseIf (&H61 <= abyteTmp1(lCnt2) AndAlso abyteTmp1(lCnt2) <= &H7A) Then
                        ' -----------------------------------------------------------
                        ' a-z
                        ' -----------------------------------------------------------
                        sTmp2 &= ChrW(abyteTmp1(lCnt2))

                    Else
                        ' -----------------------------------------------------------
                        ' NOT 0-9,A-Z,a-z
                        ' -----------------------------------------------------------
                        sTmp2 &= "%" & abyteTmp1(lCnt2).ToString("X2")

                    End If
                Next lCnt2

                ' One chunk gives filename*=utf-8''%E3%81%82. Several chunks give
                ' "name*0*=charset''...;" with CRLF first, then " name*N*=...;" with CRLF for
                ' middle ones, and " name*N*=..." with no semicolon last. Only segment 0 names the
                ' charset, and the language part between the apostrophes is left empty.
                If (lCntEachParamArray = 1) Then
                    ' -----------------------------------------------------------
                    ' Below condition.
                    ' * Only single field
                    ' -----------------------------------------------------------
                    strFoldedEncParam = sParamName & "*=" & charsetEnc.WebName & "''" & sTmp2
                ElseIf (lCnt1 = 0) Then
                    ' -----------------------------------------------------------
                    ' Below condition.
                    ' * First field in two fields.
                    ' -----------------------------------------------------------
                    strFoldedEncParam = sParamName & "*" & lCnt1.ToString() & "*=" & charsetEnc.WebName & "''" & sTmp2 & ";" & CRLF
                ElseIf (lCnt1 = lCntEachParamArray - 1) Then
                    ' -----------------------------------------------------------
                    ' Below condition.
                    ' * End field in two fields.
                    ' -----------------------------------------------------------
                    strFoldedEncParam = strFoldedEncParam & " " & sParamName & "*" & lCnt1.ToString() & "*=" & sTmp2
                Else
                    ' -----------------------------------------------------------
                    ' Below condition.
                    ' * Two fields or more.
                    ' -----------------------------------------------------------
                    strFoldedEncParam = strFoldedEncParam & " " & sParamName & "*" & lCnt1.ToString() & "*=" & sTmp2 & ";" & CRLF
                End If

            Next

            ' For RFC 2231 the result is not quoted. Percent escapes never need quoting.
            Return strFoldedEncParam

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Unfolded Decoded Text for encoding B/Q
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified text containing encoding procedure of Base64/Quoted-Printable to a unfolded and decoded text.
        ''' </summary>
        ''' <param name="srcText">Text</param>
        ''' <returns>Decoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToUnfoldedDecodedTextForEncodingBQ( _
        ByVal srcText As String _
        ) As String

            Dim strUnfoldedDecTextBQ As String = ""

            Dim lCnt1 As Integer
            Dim sPattern As String
            Dim addTxtRegExp As Text.RegularExpressions.Regex
            Dim AddTxtCol As Text.RegularExpressions.MatchCollection
            Dim asAddedTextArrayImp() As String
            Dim bolPreviousAddTxtMatched As Boolean
            Dim as1EndOfFldNameFrmEngArray() As String
            Dim s1EndOfFldNameFrmEngArrayImp As String

            Dim qpConverter As AwQuotedPrintable
            Dim s0FileNameCharSet As String
            Dim s0Encoding As String
            Dim s0EncodedFileName As String
            Dim s0DecodedFileName As String
            Dim CharSetEnc As Encoding
            Dim byteTextBase64() As Byte

            ' -----------------------------------------------
            ' Delete additional text from the value of field 
            ' -----------------------------------------------
            ' #2005/10/11# Inserted
            sPattern = "(?i)=\?.+?\?(b|q)\?.+?\?="
            ' Matches one encoded word, case-insensitively: "=?", a charset, "?", B or Q, "?", the
            ' payload and "?=". Lazy quantifiers stop each word at its own "?=".
            addTxtRegExp = New Regex(sPattern)

            ' Tabs become spaces first, so the only tabs left afterwards mark former CRLFs.
            ' Splitting on them then yields the physical lines, and original tabs cannot cause
            ' extra splits.
            srcText = srcText.Replace(ControlChars.Tab, " ")
            srcText = srcText.Replace(CRLF, ControlChars.Tab)
            asAddedTextArrayImp = srcText.Split(ControlChars.Tab)

            bolPreviousAddTxtMatched = False
            ' Unfolds by concatenating the physical lines without their CRLFs. A continuation line
            ' keeps its leading space, except between two encoded words, where the space is
            ' dropped because it only separated the words. "=?utf-8?B?QUJD?=", CRLF, "
            ' =?utf-8?B?REVG?=" joins to two adjacent words that decode to "ABCDEF".
            For lCnt1 = 0 To asAddedTextArrayImp.Length - 1

                AddTxtCol = addTxtRegExp.Matches(asAddedTextArrayImp(lCnt1))

                ' The space is dropped only if the line is a single space followed directly by its
                ' first encoded word and the line before ended with an encoded word.
                If (0 < AddTxtCol.Count AndAlso asAddedTextArrayImp(lCnt1).StartsWith(" " & AddTxtCol(0).Value)) Then

                    If (bolPreviousAddTxtMatched) Then
                        strUnfoldedDecTextBQ &= asAddedTextArrayImp(lCnt1).Substring(1)
                        ' #2005/10/11#
                    Else
                        strUnfoldedDecTextBQ &= asAddedTextArrayImp(lCnt1)
                    End If
                Else
                    strUnfoldedDecTextBQ &= asAddedTextArrayImp(lCnt1)
                End If

                ' Records for the next line whether this line ends with its last encoded word. A
                ' line with no word resets the flag.
                If (0 < AddTxtCol.Count AndAlso asAddedTextArrayImp(lCnt1).EndsWith(AddTxtCol(AddTxtCol.Count - 1).Value)) Then
                    bolPreviousAddTxtMatched = True
                Else
                    bolPreviousAddTxtMatched = False
                End If

            Next lCnt1

            qpConverter = New AwQuotedPrintable()

            ' #2005/10/11# =Start
            AddTxtCol = addTxtRegExp.Matches(strUnfoldedDecTextBQ)
            ' Encoded words are found again in the joined text. Splitting a word on "?" gives "=",
            ' the charset, the B or Q letter, the payload and "=", which are indexes 0 to 4.
            For lCnt1 = 0 To AddTxtCol.Count - 1

                s1EndOfFldNameFrmEngArrayImp = AddTxtCol(lCnt1).Value
                as1EndOfFldNameFrmEngArray = s1EndOfFldNameFrmEngArrayImp.Split(CType("?", Char))  'RFC2047

                s0FileNameCharSet = as1EndOfFldNameFrmEngArray(1)
                s0Encoding = as1EndOfFldNameFrmEngArray(2)
                s0EncodedFileName = as1EndOfFldNameFrmEngArray(3)

                s0DecodedFileName = ""

                ' Any failure, such as an unknown charset or malformed Base64, is swallowed, so
                ' the decoded text stays empty and the word is left in place.
                Try
                    ' -----------------------------------------------------------
                    ' Get the original data by encode of below converting.
                    ' This data is converted by encoding. (Such as IBM932, UTF-8)
                    ' This data is not be able to process by encode.VB.
                    ' -----------------------------------------------------------
                    CharSetEnc = System.Text.Encoding.GetEncoding(s0FileNameCharSet)

                    ' The letter is compared case-insensitively. Q payloads go through the
                    ' AwQuotedPrintable decoder with the named charset, and B payloads are
                    ' Base64-decoded and then read with that charset.
                    Select Case s0Encoding.ToLower()
                        Case CType("q", String)
                            s0DecodedFileName = qpConverter.DecodeToSting(s0EncodedFileName, CharSetEnc)
                        Case CType("b", String)
                            byteTextBase64 = Convert.FromBase64String(s0EncodedFileName)
                            s0DecodedFileName = CharSetEnc.GetString(byteTextBase64)
                    End Select
                Catch
                End Try

                ' A word that failed or decoded to nothing is kept literally. Replace swaps every
                ' copy of the same word at once, so a repeated word is decoded on its first pass.
                If (s0DecodedFileName <> "") Then
                    strUnfoldedDecTextBQ = strUnfoldedDecTextBQ.Replace(AddTxtCol(lCnt1).Value, s0DecodedFileName)
                End If
            Next lCnt1
            ' #2005/10/11# =End

            Return strUnfoldedDecTextBQ

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Field Array
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified text to an array of fields.
        ''' </summary>
        ''' <param name="header">Text which is field or header of mail message</param>
        ''' <returns>Processed Array</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToFieldArray( _
        ByVal header As String _
        ) As String()

            Dim asFieldArray() As String
            Dim lCntLine As Integer
            Dim lCnt2 As Integer
            Dim lCntFldArray As Integer

            Dim asTmp1() As String
            Dim sTmp1 As String

            ' -----------------------------------------------------------------------
            ' A line which starts with TAB(09) or SPACE continues the previous field.
            ' lCntLine : index of the current field.
            ' -----------------------------------------------------------------------
            sTmp1 = header.Replace(CRLF, ControlChars.Cr)
            ' CRLF is collapsed to CR and the text is split on CR. A bare CR also ends a line,
            ' while a bare LF stays inside the line.
            asTmp1 = sTmp1.Split(ControlChars.Cr)
            ReDim asFieldArray(asTmp1.Length - 1)

            lCntLine = 0
            lCntFldArray = 0

            ' A line starting with a space or tab is appended to the previous field with CRLF
            ' restored. Decrementing and then incrementing lCntLine leaves the index on that
            ' field. The first line must not start with whitespace, since there is no earlier
            ' field to append to.
            For lCnt2 = 0 To asTmp1.Length - 1

                If (asTmp1(lCnt2).StartsWith(" ") OrElse asTmp1(lCnt2).StartsWith(ControlChars.Tab)) Then
                    lCntLine -= 1
                    asFieldArray(lCntLine) &= CRLF & asTmp1(lCnt2)
                Else
                    asFieldArray(lCntLine) = asTmp1(lCnt2)
                    lCntFldArray += 1
                End If

                lCntLine += 1

            Next

            ' lCntFldArray counts the fields started, which is how many slots were filled.
            ' "Subject: a", CRLF, " b", CRLF, "To: x" gives two fields. A trailing CRLF gives an
            ' empty last field.
            asFieldArray = AwArrayConvert.ConvertArrayLength(asFieldArray, lCntFldArray)

            Return asFieldArray

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Address Array
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified field value of Address type to an array of addresses.
        ''' </summary>
        ''' <param name="fieldValue">Field Value</param>
        ''' <returns>Processed Array</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToAddressArray( _
        ByVal fieldValue As String _
        ) As String()

            Dim lCnt1 As Integer
            Dim sPattern As String
            Dim rex As Regex
            Dim matCol As MatchCollection

            Dim asTmp1() As String
            Dim sReplaceToken As String

            Dim sTmp1 As String
            Dim sTmp2 As String
            Dim sTmp3 As String

            Dim retAddrArray() As String

            retAddrArray = Nothing

            ' Both an empty value and Nothing give Nothing, because VB compares Nothing as equal
            ' to "".
            If (fieldValue <> "") Then

                ' Finds every double-quoted string, lazily and across line breaks, so that commas
                ' inside display names can be protected before splitting.
                sPattern = """(.|\n)*?"""
                rex = New Regex(sPattern)
                matCol = rex.Matches(fieldValue)

                ' A fresh GUID string serves as the comma placeholder, as text that will not occur
                ' in the value.
                sReplaceToken = System.Guid.NewGuid().ToString()

                For lCnt1 = 0 To matCol.Count - 1
                    ' ----------------------------------------------
                    ' Replace the value of text quoted by ".
                    ' Because the value contains substitute characters.
                    ' eg. To: =?shift_jis?B?1111,2222?= <aaa@xxx.ne.jp>
                    '     To: 1111, 2222, =?shift_jis?B?1111,2222?= <aaa@xxx.ne.jp>
                    ' ----------------------------------------------
                    sTmp1 = matCol(lCnt1).Value
                    ' String.Replace rewrites every copy of the quoted text in the whole value
                    ' with its commas hidden.
                    sTmp1 = sTmp1.Replace(",", sReplaceToken)
                    fieldValue = fieldValue.Replace(matCol(lCnt1).Value, sTmp1)
                Next lCnt1

                sTmp3 = fieldValue
                asTmp1 = sTmp3.Split(","c)

                For lCnt1 = 0 To asTmp1.Length - 1
                    sTmp2 = asTmp1(lCnt1).Trim()
                    sTmp2 = sTmp2.Replace(sReplaceToken, ",")
                    asTmp1(lCnt1) = sTmp2
                Next lCnt1
                retAddrArray = asTmp1
            End If

            Return retAddrArray

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Folded Encoded Field which type is Address
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified field value of Address type to a folded encoded value.
        ''' </summary>
        ''' <param name="fieldValue">Field Value</param>
        ''' <param name="charsetEnc">Encoding(Character set)</param>
        ''' <param name="fieldEncodingType">Field Encoding Type</param>
        ''' <returns>Encoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToFoldedEncodedAddressFieldValue( _
        ByVal fieldValue As String, _
        ByVal charsetEnc As Encoding, _
        ByVal fieldEncodingType As AwHeaderEncodingType _
        ) As String

            '#2005/10/11#
            Dim lCnt1 As Integer
            Dim lCnt2 As Integer

            Dim sReplacedAngleBracketsToken1 As String
            Dim sReplacedAngleBracketsToken2 As String


            Dim sTmp5 As String

            Dim retAddrFldVal As String = ""
            Dim asTmp3() As String

            ' Two GUID strings stand in for "<" and ">" inside quoted strings and comments. The
            ' angle-bracket search then finds only the real address brackets.
            sReplacedAngleBracketsToken1 = System.Guid.NewGuid().ToString()
            sReplacedAngleBracketsToken2 = System.Guid.NewGuid().ToString()

            ' #2005/10/11# Start
            Dim sQuotedPattern As String
            Dim quotedRegeExp As System.Text.RegularExpressions.Regex
            Dim quotedCol As System.Text.RegularExpressions.MatchCollection
            Dim sQuotedTmp5 As String

            Dim sAngleBracketsPattern As String
            Dim AngleBracketsRegExp As System.Text.RegularExpressions.Regex
            Dim AngleBracketsMatch As System.Text.RegularExpressions.Match
            Dim sAngleBracketsTmp1 As String
            Dim lIndex1 As Integer
            Dim sDisplayName As String

            Dim sCommentPattern As String
            Dim commentRegExp As System.Text.RegularExpressions.Regex
            Dim commentMatch As System.Text.RegularExpressions.Match
            Dim lCommentIndex As Integer
            Dim sCommentTmp4 As String
            Dim sCommentTmp5 As String

            Dim asNoReplacTmp1() As String

            ' ConvertToAddressArray returns Nothing for an empty value, which gives no addresses.
            asTmp3 = AwMessageProcessing.ConvertToAddressArray(fieldValue)
            If asTmp3 Is Nothing Then asTmp3 = New String() {}

            ' Matches from a double quote or an open parenthesis to the next double quote or close
            ' parenthesis, lazily. This covers both quoted display names and comments.
            sQuotedPattern = "(""|\()(.|\n)*?(""|\))"
            quotedRegeExp = New Regex(sQuotedPattern)

            For lCnt1 = 0 To asTmp3.Length - 1

                quotedCol = quotedRegeExp.Matches(asTmp3(lCnt1))
                ' Brackets inside each quoted or commented part are hidden. Replacing the part's
                ' text rewrites every identical copy in the entry.
                For lCnt2 = 0 To quotedCol.Count - 1
                    sQuotedTmp5 = quotedCol(lCnt2).Value
                    sQuotedTmp5 = sQuotedTmp5.Replace("<", sReplacedAngleBracketsToken1)
                    sQuotedTmp5 = sQuotedTmp5.Replace(">", sReplacedAngleBracketsToken2)
                    asTmp3(lCnt1) = asTmp3(lCnt1).Replace(quotedCol(lCnt2).Value, sQuotedTmp5)
                Next

                ' The first <...> in the entry is taken as the address, and everything before it
                ' as the display name.
                sAngleBracketsPattern = "<.*?>"
                AngleBracketsRegExp = New Regex(sAngleBracketsPattern)
                AngleBracketsMatch = AngleBracketsRegExp.Match(asTmp3(lCnt1))

                If (AngleBracketsMatch.Success) Then
                    sAngleBracketsTmp1 = AngleBracketsMatch.Value
                    lIndex1 = asTmp3(lCnt1).IndexOf(sAngleBracketsTmp1)
                    ' The display name keeps its quotes. The placeholders are turned back into
                    ' real brackets before encoding.
                    sDisplayName = asTmp3(lCnt1).Substring(0, lIndex1)
                    sDisplayName = sDisplayName.Trim()
                    sDisplayName = sDisplayName.Replace(sReplacedAngleBracketsToken1, "<")
                    sDisplayName = sDisplayName.Replace(sReplacedAngleBracketsToken2, ">")

                    ' A non-ASCII name is encoded as a field with an empty name, because ":" is
                    ' prefixed. The first-line budget then reserves only one character, and the
                    ' resulting ": " prefix is stripped. The name may come back as several encoded
                    ' words on CRLF-separated lines.
                    If (Not AwMessageProcessing.IsPureAllowedAscii(sDisplayName)) Then
                        sDisplayName = AwMessageProcessing.ConvertToFoldedEncodedField(":" & sDisplayName, charsetEnc, fieldEncodingType)
                        sDisplayName = sDisplayName.TrimStart(":"c, " "c)
                    End If
                    ' #2005/10/11# End
                    If (LINE_LEN_MAX < sDisplayName.Length + sAngleBracketsTmp1.Length + 6) Then
                        retAddrFldVal &= sDisplayName & CRLF & " " & sAngleBracketsTmp1
                    Else
                        retAddrFldVal &= sDisplayName & " " & sAngleBracketsTmp1
                    End If
                Else
                    ' #2005/10/11# Start
                    ' -----------------------------------------------------------
                    ' mail address has not <>
                    ' -----------------------------------------------------------
                    sCommentPattern = "\(.*?\)"
                    ' Without angle brackets the entry is treated as "address (comment)" or
                    ' "(comment) address", using the first parenthesized part.
                    commentRegExp = New Regex(sCommentPattern)
                    commentMatch = commentRegExp.Match(asTmp3(lCnt1))

                    If (commentMatch.Success) Then
                        lCommentIndex = asTmp3(lCnt1).IndexOf(commentMatch.Value)
                        If (lCommentIndex = 0) Then
                            sCommentTmp4 = asTmp3(lCnt1).Substring(commentMatch.Value.Length).Trim()
                        Else
                            sCommentTmp4 = asTmp3(lCnt1).Substring(0, lCommentIndex).Trim()
                        End If
                        ' Trim removes all outer parentheses, and the comment's hidden brackets
                        ' are restored before the ASCII test.
                        sCommentTmp5 = asTmp3(lCnt1).Substring(lCommentIndex, commentMatch.Value.Length)
                        sCommentTmp5 = sCommentTmp5.Trim("("c, ")"c)

                        sCommentTmp5 = sCommentTmp5.Replace(sReplacedAngleBracketsToken1, "<")
                        sCommentTmp5 = sCommentTmp5.Replace(sReplacedAngleBracketsToken2, ">")

                        ' A non-ASCII comment is encoded like a display name and then placed back
                        ' inside parentheses.
                        If (Not AwMessageProcessing.IsPureAllowedAscii(sCommentTmp5)) Then
                            sCommentTmp5 = AwMessageProcessing.ConvertToFoldedEncodedField(":" & sCommentTmp5, charsetEnc, fieldEncodingType)
                            sCommentTmp5 = sCommentTmp5.TrimStart(":"c, " "c)
                        End If
                        ' #2005/10/11# End
                        If (LINE_LEN_MAX < sCommentTmp5.Length + sCommentTmp4.Length + 8) Then
                            ' The comment moves to a continuation line when comment plus address
                            ' plus 8 exceeds 78.
                            retAddrFldVal &= sCommentTmp4 & CRLF & " (" & sCommentTmp5 & ")"
                        Else
                            retAddrFldVal &= sCommentTmp4 & " (" & sCommentTmp5 & ")"
                        End If
                    Else
                        ' -----------------------------------------------------------
                        ' Input the value of address which not fold, not base64 encode.
                        ' Ex. To: aaa1@xxx.ne.jp , aaa2@xxx.ne.jp , aaa3@xxx.ne.jp 
                        ' -----------------------------------------------------------
                        sTmp5 = ""
                        ' An entry with neither brackets nor a comment is split on single spaces.
                        ' Each non-ASCII word is encoded on its own, and the words are rejoined
                        ' with single spaces.
                        asNoReplacTmp1 = asTmp3(lCnt1).Split(" "c)
                        For lCnt2 = 0 To asNoReplacTmp1.Length - 1

                            If (Not AwMessageProcessing.IsPureAllowedAscii(asNoReplacTmp1(lCnt2))) Then
                                asNoReplacTmp1(lCnt2) = AwMessageProcessing.ConvertToFoldedEncodedField(":" & asNoReplacTmp1(lCnt2), charsetEnc, fieldEncodingType)
                                asNoReplacTmp1(lCnt2) = asNoReplacTmp1(lCnt2).TrimStart(":"c, " "c)
                            End If

                            ' sTmp5.Length is the length of everything gathered so far, not of the
                            ' current line. Once it passes the limit, each later word starts a new
                            ' continuation line.
                            If (LINE_LEN_MAX < sTmp5.Length + asNoReplacTmp1(lCnt2).Length + 6) Then
                                sTmp5 &= CRLF & " " & asNoReplacTmp1(lCnt2)
                            Else
                                sTmp5 &= " " & asNoReplacTmp1(lCnt2)
                            End If
                        Next lCnt2
                        ' #2005/10/11# End
                        retAddrFldVal &= sTmp5.Trim()
                    End If
                End If

                ' Entries are separated by a comma, CRLF and space, so every address after the
                ' first starts its own continuation line. The last entry gets no separator.
                If (lCnt1 < asTmp3.Length - 1) Then
                    retAddrFldVal &= "," & CRLF & " "
                End If

            Next lCnt1
            ' #2005/10/11# End
            Return retAddrFldVal

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Q Encoded Text
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified text to a Q encoded text.
        ''' </summary>
        ''' <param name="srcText">Text</param>
        ''' <param name="srcEnc">Encoding(Character set)</param>
        ''' <returns>Encoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToQEncodedText( _
        ByVal srcText As String, _
        ByVal srcEnc As Encoding _
        ) As String

            Dim lCnt1 As Integer
            Dim srcByte As Byte()
            Dim s1Tmp As String

            ' Works on the bytes of the given encoding, so multi-byte characters become several
            ' escapes.
            srcByte = srcEnc.GetBytes(srcText)

            s1Tmp = ""
            ' Only digits and ASCII letters stay literal. Every other byte, space included,
            ' becomes "=" and two uppercase hex digits, so "a b" gives "a=20b". One byte therefore
            ' yields either one or three characters, which is why the Q budgets divide by 3.
            For lCnt1 = 0 To srcByte.Length - 1

                If (&H30 <= srcByte(lCnt1) AndAlso srcByte(lCnt1) <= &H39) Then
                    ' -----------------------------------------------------------
                    ' 0-9
                    ' -----------------------------------------------------------
                    s1Tmp &= ChrW(srcByte(lCnt1))

                ElseIf (&H41 <= srcByte(lCnt1) AndAlso srcByte(lCnt1) <= &H5A) Then
                    ' -----------------------------------------------------------
                    ' A-Z
                    ' -----------------------------------------------------------
                    s1Tmp &= ChrW(srcByte(lCnt1))

                ElseIf (&H61 <= srcByte(lCnt1) AndAlso srcByte(lCnt1) <= &H7A) Then
                    ' -----------------------------------------------------------
                    ' a-z
                    ' -----------------------------------------------------------
                    s1Tmp &= ChrW(srcByte(lCnt1))

                Else
                    ' -----------------------------------------------------------
                    ' NOT 0-9,A-Z,a-z
                    ' -----------------------------------------------------------
                    s1Tmp &= "=" & srcByte(lCnt1).ToString("X2")

                End If

            Next lCnt1

            Return s1Tmp

        End Function

        ' -----------------------------------------------------------
        ' Method - Get RFC Date Value
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Gets the value of RFC defining Date type.
        ''' </summary>
        ''' <param name="fieldValue">Field Value</param>
        ''' <returns>Value of RFC</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function GetRfcDateValue(ByVal fieldValue As String) As String

            Dim sPattern As String
            Dim datetimeRegExp As Text.RegularExpressions.Regex
            Dim datetimeMatch As Text.RegularExpressions.Match
            Dim strRFCDate As String

            ' -----------------------------------------------------------------------
            ' Pick up RFC date from the input field value.
            ' 0 : Week
            ' 1 : Day
            ' 2 : Month
            ' 3 : Year
            ' 4 : Time
            ' 5 : tZone
            ' -----------------------------------------------------------------------


            sPattern = "(?i)((Mon|Tue|Wed|Thu|Fri|Sat|Sun),\s+)?\d{1,2}\s+(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+(\d{4}|\d{2})\s+\d{2}:\d{2}(:\d{2})?(\s+((GMT|UT|JST)|((\+|-)(\d{4}|\d{2}))))?"

            ' The pattern has an optional weekday and comma, a one- or two-digit day, a month
            ' abbreviation, a four- or two-digit year, HH:MM with optional seconds, and an
            ' optional zone (GMT, UT, JST, or a sign with four or two digits). It is
            ' case-insensitive.
            datetimeRegExp = New Regex(sPattern)
            datetimeMatch = datetimeRegExp.Match(fieldValue)
            ' Returns the first match anywhere in the value. Text around it, such as a
            ' parenthesized zone name after a numeric offset, is dropped. With no match Value is
            ' an empty string.
            strRFCDate = datetimeMatch.Value

            Return strRFCDate

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Single Dot Start
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts to single-dot-start text from double-dot-start.
        ''' </summary>
        ''' <param name="srcText">Text</param>
        ''' <returns>Converted String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToSingleDotStart( _
        ByVal srcText As String _
        ) As String

            ' Removes one dot from a ".." at the very start and from every ".." right after a
            ' CRLF, so "A", CRLF, "...B" becomes "A", CRLF, "..B". Lines split by a bare LF or CR
            ' are not touched.
            Dim convertedText As String = srcText

            ' -----------------------------------------------------------
            ' Delete the first dot.
            '   : Ex. "..Test" -> ".Test"
            ' -----------------------------------------------------------
            If (convertedText.StartsWith("..")) Then
                convertedText = convertedText.Substring(1)
            End If

            ' -----------------------------------------------------------
            ' Delete after the second dot.
            '   : Ex. ABC<CRLF>..DEF -> Ex. ABC<CRLF>.DEF
            ' -----------------------------------------------------------
            convertedText = convertedText.Replace(CRLF & "..", CRLF & ".")

            Return convertedText

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert to Double Dot Start
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts to double-dot-start text from single-dot-start.
        ''' </summary>
        ''' <param name="srcText">Text</param>
        ''' <returns>Converted String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertToDoubleDotStart( _
        ByVal srcText As String _
        ) As String

            Dim convertedText As String = srcText

            ' Text without any dot is returned as is. Its line endings are then not normalised,
            ' unlike the path below.
            If (convertedText.IndexOf(".") < 0) Then
                Return convertedText
            End If

            ' -----------------------------------------------------------
            ' Add the first dot.
            '   : Ex. ".Test" -> "..Test"
            ' -----------------------------------------------------------
            If (convertedText.StartsWith(".")) Then
                ' A dot at the very start has no line break before it, so it is doubled
                ' separately.
                convertedText = "." & convertedText
            End If

            ' -----------------------------------------------------------
            ' Add after the second dot.
            '   : Ex. ABC<CRLF>.DEF -> Ex. ABC<CRLF>..DEF
            ' -----------------------------------------------------------
            convertedText = convertedText.Replace(CRLF, ControlChars.Cr)
            ' CRLF, then bare LF, become CR, so every line ending is a single CR. "A", LF, ".B"
            ' becomes "A", CR, ".B".
            convertedText = convertedText.Replace(ControlChars.Lf, ControlChars.Cr)
            ' Doubles the dot after each line ending, so "A", CR, ".B" becomes "A", CR, "..B".
            convertedText = convertedText.Replace(ControlChars.Cr & ".", ControlChars.Cr & "..")
            ' Every line ending goes back out as CRLF, so the result uses CRLF throughout,
            ' whatever the input used.
            convertedText = convertedText.Replace(ControlChars.Cr, CRLF)

            Return convertedText

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert HTML to Normal Text
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified text of HTML document to a normal text.
        ''' </summary>
        ''' <param name="srcHTML">HTML</param>
        ''' <returns>Normal Text</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertHtmlToNormalText(ByVal srcHTML As String) As String

            Dim lCnt1 As Integer
            Dim whiteSpacPattern As String
            Dim whiteSpacRegEx As Regex
            Dim headTagPattern As String
            Dim headTagRegEx As Regex
            Dim commentTagPattern As String
            Dim commentTagRegEx As Regex
            Dim AllTagPattern As String
            Dim AllTagRegEx As Regex
            Dim tagcol As MatchCollection
            Dim convertedText As String = srcHTML


            ' HTML to normal text
            ' *********** #Start
            ' Trim CRLF
            convertedText = convertedText.Replace(CRLF, "")
            ' All line breaks are removed before any pattern runs. The text becomes one line, so
            ' "<.*?>" also matches tags that were split across lines.
            convertedText = convertedText.Replace(ControlChars.Cr, "")
            convertedText = convertedText.Replace(ControlChars.Lf, "")

            ' Reduce whitespaces from 2 to 1
            whiteSpacPattern = "\s{2,}"
            ' Any run of two or more whitespace characters, tabs included, becomes one space.
            whiteSpacRegEx = New Regex(whiteSpacPattern)
            convertedText = whiteSpacRegEx.Replace(convertedText, " ")

            ' Delete between <head></head>
            headTagPattern = "(?i)<head>(.|\n)*?</head>"
            ' Only a bare "<head>" opening tag matches, case-insensitively. A head tag with
            ' attributes is left for the general tag pass, which removes only the tags and keeps
            ' the head's text.
            headTagRegEx = New Regex(headTagPattern)
            convertedText = headTagRegEx.Replace(convertedText, "")

            ' Delete Comment
            commentTagPattern = "<!--(.|\n)*?-->"
            ' Comments are removed before tags are collected, so tags inside comments do not reach
            ' the tag list.
            commentTagRegEx = New Regex(commentTagPattern)
            convertedText = commentTagRegEx.Replace(convertedText, "")

            ' Trim all HTML tags
            AllTagPattern = "<.*?>"
            AllTagRegEx = New Regex(AllTagPattern)
            ' Tags are collected before "</td>" is replaced below. The replacement is
            ' case-sensitive, so "</TD>" stays in the text and is later removed by the Case Else
            ' branch.
            tagcol = AllTagRegEx.Matches(convertedText)

            ' Lowercase table cell ends become tabs so that cell text stays separated.
            convertedText = convertedText.Replace("</td>", ControlChars.Tab)


            For lCnt1 = 0 To tagcol.Count - 1

                ' Each Replace rewrites every copy of that exact tag text, so a repeated tag is
                ' fully handled on its first occurrence in the list.
                Select Case tagcol(lCnt1).Value.ToLower()

                    ' The match is on the whole lowercased tag, so "<BR>" becomes CRLF, but
                    ' "<br/>" or "<p class=x>" matches none of these and is removed without a line
                    ' break.
                    Case "<br>", "<p>", "</p>", "<div>", "</div>", "</tr>", "<li>"
                        ' These tags replace to CRLF
                        convertedText = convertedText.Replace(tagcol(lCnt1).Value, CRLF)

                    ' A "</td>" match reaches here after its text was already replaced by tabs, so
                    ' its Replace finds nothing.
                    Case Else

                        ' Other tags replace to ""
                        convertedText = convertedText.Replace(tagcol(lCnt1).Value, "")

                End Select

            Next

            ' HTML to normal text
            ' *********** #End

            ' HTML Decode
            ' This text is replacing some code by HTML.
            ' "&lt;xxxx&gt;a@a.com" -> <xxx>a@a.com
            convertedText = System.Web.HttpUtility.HtmlDecode(convertedText)

            ' Entities were decoded only after all tags were gone. "&lt;b&gt;" therefore stays as
            ' the text "<b>" instead of being stripped as a tag.
            Return convertedText

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert File to Folded Encoded Text
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified file to a folded encoded text.
        ''' </summary>
        ''' <param name="filePath">Path</param>
        ''' <param name="fileEncodingType">Encoding Type</param>
        ''' <returns>Encoded String</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertFileToFoldedEncodedText(ByVal filePath As String, _
                                             ByVal fileEncodingType As AwContentTransferEncodingType) As String

            ' A path that does not name an existing file, including Nothing, yields an empty
            ' string instead of an exception.
            If (Not System.IO.File.Exists(filePath)) Then
                Return ""
            End If

            Dim rtnEncodedText As String = ""
            Dim fileText As String
            Dim brReader As BinaryReader
            Dim filestmOutput As FileStream
            Dim bufOutput() As Byte = Nothing

            Try

                ' Opens the file read-only and reads it whole into memory.
                filestmOutput = New FileStream(filePath, FileMode.Open, FileAccess.Read)
                brReader = New BinaryReader(CType(filestmOutput, Stream))

                ' CInt of the stream length throws OverflowException for a file larger than
                ' Integer.MaxValue bytes.
                bufOutput = brReader.ReadBytes(CInt(filestmOutput.Length))
                brReader.Close()
                filestmOutput.Close()

            Catch

                ' --------------------------------------------------------
                ' CHANGE: 2005/10/19
                ' REASON: クリア処理追加
                ' --------------------------------------------------------
                filestmOutput = Nothing
                ' On any failure while opening or reading, the references are cleared, a full
                ' collection is run and finalizers are awaited. The original exception is then
                ' rethrown unchanged.
                brReader = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
                Throw

            End Try


            ' Base64 output is folded into 76-character lines by ConvertBinaryToFoldedBase64Text.
            ' Quoted-printable output comes from AwQuotedPrintable.EncodeFromBytes.
            Select Case fileEncodingType

                Case AwContentTransferEncodingType.Base64
                    fileText = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(bufOutput)
                    rtnEncodedText = fileText

                Case AwContentTransferEncodingType.Quoted_Printable

                    Dim objTmp As Telsano.ExEncoding.AwQuotedPrintable
                    objTmp = New Telsano.ExEncoding.AwQuotedPrintable()

                    fileText = objTmp.EncodeFromBytes(bufOutput)
                    rtnEncodedText = fileText
                Case Else
                    ' Any other type throws, but only after the file has already been read.
                    Throw New Exception("Please select Base64 or Quoted-Printable.    ")
            End Select

            ' --------------------------------------------------------
            ' CHANGE: 2005/10/19
            ' REASON: クリア処理追加
            ' --------------------------------------------------------
            filestmOutput = Nothing
            brReader = Nothing
            ' The same forced collection also runs on success, before the text is returned.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return rtnEncodedText

        End Function

        ' -----------------------------------------------------------
        ' Method - Convert Binary to Folded Base64 Text
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Converts the specified binary data to a folded base64 text.
        ''' </summary>
        ''' <param name="srcBytes">Binary Data</param>
        ''' <returns>Base64</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function ConvertBinaryToFoldedBase64Text( _
        ByVal srcBytes As Byte() _
        ) As String

            Dim lCntLoop As Integer
            ' 76 characters per line. Base64 output has no other line breaks.
            Dim lLineLen As Integer = 76

            Dim sTmp1 As String = ""
            ' Initial capacity of 1048576 characters, whatever the input size.
            Dim sb As New StringBuilder(1048576)

            Dim lEachLineLen As Integer

            sTmp1 = Convert.ToBase64String(srcBytes)

            ' Walks the Base64 text in steps of 76. 100 bytes give 136 characters, which come out
            ' as 76 characters, CRLF, then 60. 57 bytes give exactly 76 characters followed by a
            ' CRLF. Empty input gives an empty string.
            For lCntLoop = 0 To sTmp1.Length - 1 Step lLineLen

                lEachLineLen = lLineLen
                ' Only a final line shorter than 76 characters is written without a CRLF. A full
                ' last line keeps its CRLF.
                If (sTmp1.Length - lCntLoop < lLineLen) Then
                    lEachLineLen = sTmp1.Length - lCntLoop
                    sb.Append(sTmp1.Substring(lCntLoop, lEachLineLen))
                Else
                    sb.Append(sTmp1.Substring(lCntLoop, lEachLineLen) & CRLF)
                End If

            Next

            Return sb.ToString()

        End Function

        ' -----------------------------------------------------------
        ' Method - Check whether the specified text is mail address
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Checks whether the specified text is mail address.
        ''' </summary>
        ''' <param name="targetText">Text</param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function IsMailAddress(ByVal targetText As String) As Boolean

            Dim rtnIsMailAddress As Boolean = False
            Dim pattern As String
            Dim regex As Regex
            Dim match As Match

            ' The local part is word characters, dots and hyphens. The domain is one or more
            ' labels, each followed by a dot, then a word run. "a@b" fails because it has no dot,
            ' and \w also accepts non-ASCII letters.
            pattern = "[\w.-]+\@([\w-]+\.)+\w+"
            regex = New Regex(pattern)
            match = regex.Match(targetText)

            If (match.Success) Then
                If (match.Value.Length = targetText.Length) Then
                    rtnIsMailAddress = True
                End If
            End If

            Return rtnIsMailAddress

        End Function

        ' -----------------------------------------------------------
        ' Method - Check whether the specified text is character text which all is allowed
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Checks whether the specified text is character text which all is allowed.
        ''' </summary>
        ''' <param name="targetText">Text</param>
        ''' <returns>Boolean</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function IsPureAllowedAscii( _
        ByVal targetText As String _
        ) As Boolean

            Dim lCnt1 As Integer
            Dim bolChkFlg As Boolean = True

            Dim lEachCharLen As Integer
            Dim sEachChar As String

            For lCnt1 = 0 To targetText.Length - 1

                sEachChar = targetText.Substring(lCnt1, 1)
                ' Every character is examined by its code. An empty string skips the loop and
                ' counts as allowed.
                lEachCharLen = Convert.ToInt32(Char.Parse(sEachChar))

                ' A character fails only when its code is above 127. The zero and space tests
                ' never change the outcome, since both codes are below 128. "Café" fails at 'é'
                ' (233), while control characters pass.
                If (lEachCharLen <> 0 AndAlso 127 < lEachCharLen AndAlso sEachChar <> " ") Then
                    bolChkFlg = False
                    Exit For
                End If

            Next lCnt1

            Return bolChkFlg

        End Function

        ' -----------------------------------------------------------
        ' Method - Trim the end of character
        ' -----------------------------------------------------------
        ''' <summary>
        ''' Trims the end of character.
        ''' </summary>
        ''' <param name="srcText">Text</param>
        ''' <returns>Trimmed Text</returns>
        ''' <remarks>
        ''' </remarks>
        Public Shared Function TrimEndCrLf(ByVal srcText As String) As String

            Dim rtnText As String = srcText

            ' Repeats while the text ends with CRLF. Each round strips all trailing LFs and then
            ' all trailing CRs. "a" followed by two CRLFs becomes "a" followed by CRLF and CR,
            ' then "a" followed by CRLF, then "a".
            While (rtnText.EndsWith(CRLF))

                ' Because LFs are trimmed before CRs, "a", LF, CR, LF becomes "a", LF, which no
                ' longer ends with CRLF and is returned with its LF.
                rtnText = rtnText.TrimEnd(ControlChars.Lf)
                rtnText = rtnText.TrimEnd(ControlChars.Cr)

            End While

            Return rtnText

        End Function

        ''' <summary>
        ''' Private constructor: every member is Shared, so no instances are ever created.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class

End Namespace
