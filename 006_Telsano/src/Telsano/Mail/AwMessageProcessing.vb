Namespace Telsano.Mail
    ''' <summary>
    ''' Shared helpers for reading and writing message header text; the private constructor below
    ''' means the class is never instantiated.
    ''' </summary>
    Public Class AwMessageProcessing

        Private Const CRLF As String = vbCrLf
        ''' <summary>
        ''' Upper bound for a header line without its CRLF, the 78-character limit recommended for
        ''' Internet message lines; all word-size budgets below are derived from it.
        ''' </summary>
        Private Const LINE_LEN_MAX As Integer = 78

#Region " Value Acquisition "

        ''' <summary>Acquires a Field name from the specified title line.</summary>
        ''' <param name="field">The title line (with header).</param>
        ''' <returns>Field name.</returns>
        Public Shared Function GetFieldName(ByVal field As String) As String

            Dim fieldName As String = ""

            Dim index As Integer = field.IndexOf(":")
            If 0 <= index Then
                fieldName = field.Substring(0, index)
            End If

            Return fieldName

        End Function


        ''' <summary>Acquires a Field value from the specified header.</summary>
        ''' <param name="field">A full header or a title line (with header).</param>
        ''' <returns>Field value.</returns>
        Public Shared Function GetFieldValue(ByVal field As String) As String

            Dim fieldValue As String = ""

            Dim index As Integer = field.IndexOf(":")
            If 0 <= index Then
                fieldValue = field.Substring(index + 1).Trim
            End If

            ' Convert unfolding and decoding.
            fieldValue = ConvertToUnfoldedDecodedTextForEncodingBQ(fieldValue)

            Return fieldValue

        End Function


        ''' <summary>Acquires the specified Parameter value from a Field value.</summary>
        ''' <param name="field">Header or Field value.</param>
        ''' <param name="parameterName">Target Parameter.</param>
        ''' <returns>Specified Parameter value.</returns>
        ''' <remarks>If nothing matched, 0-length [String] is returned.</remarks>
        Public Shared Function GetParameterValue( _
                                    ByVal [field] As String, _
                                    ByVal parameterName As String) As String

            Dim parameterValue As String


            ' [Byte Stream Pattern]
            Dim strPattern As String

            ' Matches name=value, case-insensitive. The value is either a quoted string, taken
            ' lazily up to the next quote and allowed to span lines, or a run of characters up to
            ' the next ';'.
            strPattern = "(?i)" & parameterName _
                    & "\s*=\s*((""(.|\n)+?"")|([^;]+))"
            Dim br As New System.Text.RegularExpressions.Regex( _
                                    strPattern)
            Dim mch As System.Text.RegularExpressions.Match

            mch = br.Match([field])
            If mch.Success = True Then
                Dim matchValue As String = mch.Value
                Dim confirmPos As Integer


                ' Acquires a parameter value.
                ' 
                ' ["ex" --> ex]
                ' [ex       --> ex]

                Dim tempValue As String = ""
                ' The pattern requires an '=', so confirmPos is at least 1 whenever a match
                ' exists.
                confirmPos = matchValue.IndexOf("=") + 1
                If 0 <= confirmPos Then
                    tempValue = matchValue.Substring(confirmPos).Trim
                    tempValue = tempValue.Trim(""""c)
                End If

                ' Convert unfolding and decoding.
                parameterValue = ConvertToUnfoldedDecodedTextForEncodingBQ(tempValue)


            Else

                ' [Multi-Byte Stream Pattern]
                ' File[0], File[1]

                strPattern = "(?i)" & parameterName & "\*[^;\r\n]+"
                ' Matches RFC 2231 parts such as name*0*=... up to the next ';' or line end. The
                ' ';' itself is not part of the match.
                br = New System.Text.RegularExpressions.Regex(strPattern)
                Dim colMch As System.Text.RegularExpressions.MatchCollection _
                            = br.Matches([field])

                ' Acquires a parameter(File[0], File[1]) value.
                Dim tempValue As String = ""
                Dim i As Integer
                For i = 0 To colMch.Count - 1
                    tempValue = tempValue + colMch(i).Value & " "
                Next i
                tempValue = tempValue.Trim

                If 0 < colMch.Count Then

                    ' The split strips each "name...=" prefix and leaves only the part values,
                    ' which are trimmed and joined. Example: "filename*0*=utf-8''%E3%81" and
                    ' "filename*1*=%82" join to "utf-8''%E3%81%82".
                    strPattern = "(?i)" & parameterName & ".+?="
                    br = New System.Text.RegularExpressions.Regex(strPattern)
                    Dim ary_Temp1() As String = br.Split(tempValue)

                    tempValue = ""
                    For i = 0 To ary_Temp1.Length - 1
                        If ary_Temp1(i) <> "" Then
                            ary_Temp1(i) = ary_Temp1(i).Trim
                            tempValue = tempValue + ary_Temp1(i)
                        End If
                    Next i

                    ' Splitting on the apostrophe yields charset, language and data. In the
                    ' example this is "utf-8", "" and "%E3%81%82", so the first item names the
                    ' encoding and the last item holds the bytes.
                    Dim ary_Temp2() As String = tempValue.Split("'"c)

                    ' Without an apostrophe there is no charset prefix, and the joined value is
                    ' returned undecoded.
                    If 1 < ary_Temp2.Length Then

                        ' Specify encoding.
                        Dim strEncodingName As String = ary_Temp2(0)


                        ' Acquire Bytes from the encoded text.
                        Dim strSrcBytesHex As String _
                                = ary_Temp2(ary_Temp2.Length - 1)
                        ' Each source character yields at most one byte, so the string length is
                        ' an upper bound. j counts the bytes actually written, and only those are
                        ' copied at the decode step.
                        Dim srcBytes As Byte() _
                                = New Byte(strSrcBytesHex.Length - 1) {}

                        Dim cnt As Integer = 0
                        Dim j As Integer = 0

                        Do While cnt < strSrcBytesHex.Length
                            If strSrcBytesHex.Substring(cnt, 1) = "%" Then
                                srcBytes(j) _
                                    = System.Convert.ToByte( _
                                        strSrcBytesHex.Substring(cnt + 1, 2), _
                                        16)
                                j += 1
                                cnt += 3
                            Else
                                Dim strBytes As String = strSrcBytesHex.Substring(cnt, 1)
                                ' A character outside %XX is taken as its own code; Convert.ToByte
                                ' throws for a character above 255.
                                srcBytes(j) _
                                    = System.Convert.ToByte(System.Char.Parse(strBytes))
                                j += 1
                                cnt += 1
                            End If
                        Loop
                        Dim SrcEncoding As System.Text.Encoding _
                            = System.Text.Encoding.GetEncoding(strEncodingName)


                        ' Decode by using encoding.
                        Dim srcBytes2 As Byte() = New Byte(j - 1) {}
                        System.Array.Copy(srcBytes, 0, srcBytes2, 0, j)
                        parameterValue = SrcEncoding.GetString(srcBytes2)

                    Else
                        parameterValue = tempValue
                    End If


                Else
                    parameterValue = ""
                End If

            End If

            ' Trim ["ex" -> ex]
            parameterValue = parameterValue.Trim
            ' Surrounding quotes are removed on every path, including the RFC 2231 one.
            parameterValue = parameterValue.Trim(""""c)

            Return parameterValue

        End Function

#End Region

#Region " Converter - Folded and encoded text "

        ''' <summary>Converts the specified unfolded text 
        ''' to the folded encoded Field for the Header.</summary>
        ''' <param name="field">The title line (with header).</param>
        ''' <param name="charsetEnc">Encoding.</param>
        ''' <param name="fieldEncodingType">Header Encoding Type.</param>
        ''' <returns>Processed Header Field.</returns>
        ''' <remarks>Please specify the encoding according to the Field.</remarks>
        Public Shared Function ConvertToFoldedEncodedField( _
                                    ByVal [field] As String, _
                                    ByVal charsetEnc As System.Text.Encoding, _
                                    ByVal fieldEncodingType As AwHeaderEncodingType) As String

            Dim srcText As String = ""
            Dim fieldName As String = ""
            Dim fieldValue As String = ""
            Dim resultText As String = ""


            ' Separate Field Name and Value.
            fieldName = GetFieldName([field])
            Dim index As Integer = [field].IndexOf(":")

            If 0 <= index Then
                fieldValue = [field].Substring(index + 1).Trim
            End If


            ' Replace TAB with a space.
            fieldValue = fieldValue.Replace(ControlChars.Tab, " ")


            ' An empty or all-ASCII value returns the original field unchanged, tabs included, so
            ' an empty value never reaches the array sizing below.
            If IsPureAllowedAscii(fieldValue) = True Then
                ' If all are in the range of available ASCII, 
                ' it assumes the original Field.

                srcText = [field]

            Else

                ' If included Multi-Byte Characters, 
                ' it is encoded by the Fold and Encodes.


                ' Specify size of encoding wordset.
                ' Length of single char is specified the UTF8 only 
                ' in regard to: [....... =?utf-8?Q?????????....?=....]. 
                ' Segment Length is made into the maximum of 75 without line feed 
                ' of the Header Field more than the limited length.
                ' 
                ' (75) = 
                ' "=?" + "utf-8" + "?Q/B?" + "?out of the range?" + "?="
                '   =>   "=?" + VariableLength + "?Q/B?" + "?out of the range?" + "?="

                ' Multiple of 3 Maximum number of Q-Encoding processing is 25.
                ' "=?" + (1 * 25) + "?Q/B?" + "xxxxxxxxxxxxxxxxxxxxxxxxx" + "?="

                Dim wordSetLen As Integer
                Dim wordSetLen_0 As Integer

                ' The limits are in bytes of charsetEnc. For Q with "utf-8" (5 characters) the
                ' limit is Floor((78 - 15) / 3) = 21 bytes, since each byte can grow to three
                ' characters "=XX".
                If fieldEncodingType = AwHeaderEncodingType.Q Then
                    ' Q-Encoding
                    wordSetLen _
                        = CType(Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) / 3), _
                                Integer)
                    ' The first word shares its line with "Name:", so its budget shrinks by the
                    ' name length plus the colon. For "Subject" this gives 21 - 8 = 13 bytes.
                    wordSetLen_0 _
                        = wordSetLen - (fieldName.Length + 1)

                Else
                    ' B-Encoding
                    wordSetLen _
                        = CType(Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) _
                                            * 0.75), _
                                Integer)
                    ' For B with "utf-8" the limit is Floor(63 * 0.75) = 47 bytes, which Base64
                    ' turns into 64 characters.
                    wordSetLen_0 _
                        = wordSetLen - (fieldName.Length + 1)

                End If

                Dim wordSets(fieldValue.Length - 1) As String

                Dim cnt As Integer = 0
                Dim startPos As Integer = 0
                Dim iEncodeCount As Integer = 0

                Dim decisionLen As Integer
                For i As Integer = 0 To fieldValue.Length - 1

                    decisionLen = wordSetLen
                    If cnt = 0 Then
                        decisionLen = wordSetLen_0
                    End If

                    ' The byte count of the candidate word is measured in the target charset, so a
                    ' character that takes several bytes is counted at its encoded size.
                    Dim cnv As Integer _
                            = charsetEnc.GetByteCount( _
                                fieldValue.Substring(startPos, i + 1 - startPos))

                    ' When adding character i would exceed the budget, the word ends before it and
                    ' character i starts the next word. Words break only between string
                    ' characters.
                    If decisionLen < cnv Then

                        wordSets(cnt) = fieldValue.Substring(startPos, i - startPos)

                        startPos = i
                        cnt += 1

                    End If

                Next i
                ' The remaining tail is always the last word, so cnt + 1 is the number of words.
                wordSets(cnt) = fieldValue.Substring(startPos)

                cnt += 1
                iEncodeCount = cnt

                Dim i2 As Integer

                Select Case fieldEncodingType
                    Case AwHeaderEncodingType.Q
                        For i2 = 0 To iEncodeCount - 1
                            Dim qEncText As String _
                                    = ConvertToQEncodedText(wordSets(i2), charsetEnc)

                            ' Each word gets a leading space and a trailing CRLF, so every word
                            ' after the first becomes a folded continuation line.
                            resultText = resultText _
                                & " " _
                                & "=?" & charsetEnc.WebName & "?Q?" & qEncText _
                                & "?=" & vbCrLf
                        Next

                    Case AwHeaderEncodingType.B
                        For i2 = 0 To iEncodeCount - 1
                            Dim srcBytes As Byte() = charsetEnc.GetBytes(wordSets(i2))
                            Dim bEncText As String = System.Convert.ToBase64String(srcBytes)

                            resultText = resultText _
                                & " " _
                                & "=?" & charsetEnc.WebName & "?B?" & bEncText _
                                & "?=" & vbCrLf
                        Next
                End Select

                ' Removes the end of a line feed code.
                resultText = resultText.TrimEnd(ControlChars.Lf)
                ' The final CRLF and the first leading space are dropped, giving "Name:
                ' =?cs?Q?...?=" CRLF " =?cs?Q?...?=". Only Q and B produce words here; any other
                ' type leaves resultText empty.
                resultText = resultText.TrimEnd(ControlChars.Cr)

                resultText = resultText.Trim

                srcText = fieldName & ": " & resultText

            End If

            Return srcText

        End Function


        ''' <summary>Converts the specified unfolded text to the folded encoded Parameter.</summary>
        ''' <param name="parameter">Header or Field value.</param>
        ''' <param name="charsetEnc">Encoding.</param>
        ''' <param name="parameterEncodingType">Parameter Encoding Type.</param>
        ''' <returns>Processed Header Parameter.</returns>
        ''' <remarks>
        ''' <para>Please specify the encoding according to the Parameter.</para>
        ''' <para>If the specified Parameter enclosed the Name of "file" etc., 
        ''' it always process as a Parameter of the wrapped format.</para>
        ''' </remarks>
        Public Shared Function ConvertToFoldedEncodedParameter( _
                                    ByVal parameter As String, _
                                    ByVal charsetEnc As System.Text.Encoding, _
                                    ByVal parameterEncodingType As AwHeaderEncodingType) As String

            Dim srcText As String = ""
            Dim parameterName As String = ""
            Dim parameterValue As String = ""
            Dim resultText As String = ""
            Dim i As Integer


            ' Separate Name and Value of Parameter.
            Dim index As Integer = parameter.IndexOf("=")

            ' Name and value are split at the first '='. With no '=' both stay empty, and the
            ' empty value takes the ASCII path that returns the parameter unchanged.
            If 0 <= index Then
                parameterName = parameter.Substring(0, index)
                parameterValue = parameter.Substring(index + 1).Trim
                ' Trim
                parameterValue = parameterValue.Trim(""""c)
            End If


            ' Replace TAB with a space.
            parameterValue = parameterValue.Replace(ControlChars.Tab, " ")


            If IsPureAllowedAscii(parameterValue) = True Then
                ' If all are in the range of available ASCII, 
                ' it assumes the original Parameter.

                srcText = parameter

            Else

                ' If included Multi-Byte Characters, 
                ' it is encoded by the Fold and Encodes.


                ' Specify size of encoding wordset.

                ' Specify Length of single char by Q-Encode or B-Encode.
                ' (75) = 
                ' "=?" + "utf-8" + "?Q/B?" + "?out of the range?" + "?="
                '   =>   "=?" + VariableLength + "?Q/B?" + "?out of the range?" + "?="

                ' Multiple of 3 Maximum number of Q-Encoding processing is 25.
                ' "=?" + (1 * 25) + "?Q/B?" + "xxxxxxxxxxxxxxxxxxxxxxxxx" + "?="

                ' Specify Length of single char by Wrapped Format of RFC-2231.
                ' It seems to be the standard to specify the encoding with a 
                ' folded name by the Wrapped Format.
                ' (75) = (Parameter Name) + "*" + "0" + "*=" + "utf-8" 
                '                                    + "'" + "?" + "'" + "?out of the range?"
                '   =>   (Parameter Name) + "*" +  "0" + "*=" + (VariableLength)
                '                                    + "'" + "'" +     "utf-8"


                Dim wordSetLen As Integer
                Dim wordSetLen_0 As Integer

                Select Case parameterEncodingType
                    Case AwHeaderEncodingType.Q
                        ' Q-Encoding.
                        wordSetLen _
                            = CType(Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) / 3), _
                                    Integer)
                        wordSetLen_0 _
                            = wordSetLen - (parameterName.Length + 1)

                    ' For RFC 2231 each byte may become "%XX", hence the division by 3. With
                    ' "filename" (8 characters) the limit is Floor((78 - 16) / 3) = 20 bytes.
                    Case AwHeaderEncodingType.RFC2231
                        ' Wrapped Format of RFC-2231.
                        wordSetLen _
                            = CType(Math.Floor((LINE_LEN_MAX - (parameterName.Length + 8)) / 3), _
                                    Integer)
                        ' Only the first part carries the charset name and the two apostrophes, so
                        ' its budget shrinks by the charset name length. For "utf-8" this gives 20
                        ' - 6 = 14 bytes.
                        wordSetLen_0 _
                            = wordSetLen - (charsetEnc.WebName.Length + 1)

                    Case Else
                        ' B-Encoding, Etc.
                        wordSetLen _
                            = CType(Math.Floor((LINE_LEN_MAX - (charsetEnc.WebName.Length + 10)) * 0.75), _
                                    Integer)
                        wordSetLen_0 _
                            = wordSetLen - (parameterName.Length + 1)
                End Select

                Dim wordSets(parameterValue.Length - 1) As String

                Dim cnt As Integer = 0
                Dim startPos As Integer = 0
                Dim iEncodeCount As Integer = 0
                Dim decisionLen As Integer
                Dim cnv As Integer
                For i = 0 To parameterValue.Length - 1

                    decisionLen = wordSetLen
                    If cnt = 0 Then
                        decisionLen = wordSetLen_0
                    End If
                    cnv _
                        = charsetEnc.GetByteCount( _
                            parameterValue.Substring(startPos, i + 1 - startPos))
                    If decisionLen < cnv Then
                        wordSets(cnt) = parameterValue.Substring(startPos, i - startPos)
                        startPos = i
                        cnt += 1
                    End If

                Next i
                wordSets(cnt) = parameterValue.Substring(startPos)
                cnt += 1

                iEncodeCount = cnt

                Select Case parameterEncodingType
                    Case AwHeaderEncodingType.Q
                        For i = 0 To iEncodeCount - 1
                            Dim qEncText As String _
                                    = ConvertToQEncodedText(wordSets(i), charsetEnc)
                            resultText = resultText _
                                & " " _
                                & "=?" & charsetEnc.WebName & "?Q?" & qEncText _
                                & "?=" & vbCrLf
                        Next
                        resultText = resultText.TrimEnd(ControlChars.Lf)
                        resultText = resultText.TrimEnd(ControlChars.Cr)
                        resultText = resultText.Trim
                        ' In Q and B mode the encoded words, joined by CRLF and a space, are
                        ' wrapped in one pair of quotes.
                        srcText = parameterName & "=" & """" _
                            & resultText _
                            & """"

                    Case AwHeaderEncodingType.B
                        For i = 0 To iEncodeCount - 1
                            Dim srcBytes As Byte() = charsetEnc.GetBytes(wordSets(i))
                            Dim bEncText As String = System.Convert.ToBase64String(srcBytes)
                            resultText = resultText _
                                & " " _
                                & "=?" & charsetEnc.WebName & "?B?" & bEncText _
                                & "?=" & vbCrLf
                        Next
                        resultText = resultText.TrimEnd(ControlChars.Lf)
                        resultText = resultText.TrimEnd(ControlChars.Cr)
                        resultText = resultText.Trim
                        srcText = parameterName & "=" & """" _
                                                               & resultText _
                                                               & """"

                    Case AwHeaderEncodingType.RFC2231
                        ' Wrapped Format of RFC-2231.
                        ' [Parameter Name]*[Cnt]* = [Encoding Name] '' [Encoded Text]
                        ' Description: [Cnt] = [0,1,2,3...]

                        For i = 0 To iEncodeCount - 1
                            Dim srcBytes As Byte() = charsetEnc.GetBytes(wordSets(i))
                            Dim qEncText As String = ""

                            ' Only ASCII digits and letters stay literal. Every other byte becomes
                            ' "%" plus two uppercase hex digits, so a space is "%20" and UTF-8 "あ"
                            ' is "%E3%81%82".
                            For j As Integer = 0 To srcBytes.Length - 1
                                If 48 <= srcBytes(j) AndAlso srcBytes(j) <= 57 Then
                                    qEncText += ChrW(srcBytes(j))

                                ElseIf 65 <= srcBytes(j) AndAlso srcBytes(j) <= 90 Then
                                    qEncText += ChrW(srcBytes(j))

                                ElseIf 97 <= srcBytes(j) AndAlso srcBytes(j) <= 122 Then
                                    qEncText += ChrW(srcBytes(j))

                                Else
                                    qEncText += "%" & srcBytes(j).ToString("X2")

                                End If
                            Next j


                            ' A single part is written as name*=charset''data, without an index.
                            If iEncodeCount = 1 Then
                                srcText = parameterName _
                                        & "*=" _
                                        & charsetEnc.WebName _
                                        & "''" _
                                        & qEncText

                            Else
                                ' With several parts, only part 0 carries the charset and the
                                ' empty language. Every part except the last ends with ';' and
                                ' CRLF, and parts after the first start with a space.
                                If i = 0 Then
                                    srcText = parameterName _
                                            & "*" _
                                            & i.ToString _
                                            & "*=" _
                                            & charsetEnc.WebName _
                                            & "''" _
                                            & qEncText _
                                            & ";" & vbCrLf
                                ElseIf i = iEncodeCount - 1 Then
                                    srcText = srcText _
                                            & " " _
                                            & parameterName _
                                            & "*" _
                                            & i.ToString _
                                            & "*=" _
                                            & qEncText
                                Else
                                    srcText = srcText _
                                            & " " _
                                            & parameterName _
                                            & "*" _
                                            & i.ToString _
                                            & "*=" _
                                            & qEncText _
                                            & ";" & vbCrLf
                                End If

                            End If

                        Next i

                End Select

            End If
            Return srcText

        End Function

#End Region

#Region " Converter - Unfolded and decoded text "

        ''' <summary>Converts from encoding the text and decodes 
        ''' the text encoded by the Folding and the Encodes.</summary>
        ''' <param name="srcText">Encoded text.</param>
        ''' <returns>Text decoded from the source text.</returns>
        ''' <remarks>Convert only Encoding-B/Q words.</remarks>
        Public Shared Function ConvertToUnfoldedDecodedTextForEncodingBQ( _
                                ByVal srcText As String) As String

            Dim resulText As String = ""
            Dim i As Integer


            ' Pattern of Encode-Words.
            Dim strPattern As String = "(?i)" _
                        & "=\?" _
                        & ".+?" _
                        & "\?(b|q)" _
                        & "\?" _
                        & ".+?" _
                        & "\?=" _
                        & ""
            Dim br As New System.Text.RegularExpressions.Regex(strPattern)
            Dim mch As System.Text.RegularExpressions.MatchCollection

            ' Replace TAB with a space -> Remove TAB.
            Dim sourceText As String = srcText.Replace(ControlChars.Tab, " ")
            ' Tabs become spaces before CRLF becomes a tab, so after this step a tab can only mean
            ' a line break. The split below relies on that order.
            sourceText = sourceText.Replace(CRLF, ControlChars.Tab)

            ' Remove unwanted spaces.
            ' Space is removed since it is ignored by Decoding in BASE64 and QUOTED-PRINTABLE.
            ' Therefore, it is OK to remove the space of 
            ' before and after of the Encode-Words.
            Dim ary_AcceptLine As String() _
                    = sourceText.Split(ControlChars.Tab)
            Dim iDelete As Boolean = False

            For i = 0 To ary_AcceptLine.Length - 1

                mch = br.Matches(ary_AcceptLine(i))

                ' A line that starts with exactly one space followed by an encoded word loses that
                ' space only when the previous line ended with an encoded word. Whitespace between
                ' two adjacent encoded words is not part of the decoded text, so the two words are
                ' joined without a gap.
                If 0 < mch.Count _
                    AndAlso ary_AcceptLine(i).StartsWith(" " & mch(0).Value) = True Then
                    ' When delete a space, it is the part of the Encode-Words.

                    If iDelete = True Then
                        ' The lines are concatenated without CRLF, so the result is unfolded.
                        resulText = resulText + ary_AcceptLine(i).Substring(1)
                    Else
                        resulText = resulText + ary_AcceptLine(i)
                    End If

                Else
                    ' Otherwise.
                    resulText = resulText + ary_AcceptLine(i)

                End If


                ' Check that last letter of these words, is the Encode-Words.
                If 0 < mch.Count _
                    AndAlso ary_AcceptLine(i).EndsWith(mch(mch.Count - 1).Value) = True Then
                    iDelete = True
                Else
                    iDelete = False
                End If

            Next i

            ' Do Decoding.

            ' Decoding class.
            Dim qp As New Telsano.ExEncoding.AwQuotedPrintable()
            Dim posMch As System.Text.RegularExpressions.MatchCollection _
                    = br.Matches(resulText)
            For i = 0 To posMch.Count - 1

                Dim matchValue As String = posMch(i).Value
                ' For "=?utf-8?B?xyz?=" the split gives "=", "utf-8", "B", "xyz", "=", so indexes
                ' 1 to 3 are charset, mode and payload.
                Dim ary_Value() As String = matchValue.Split("?"c)
                Dim targetCharaCode As String = ary_Value(1)
                Dim decoderMode As String = ary_Value(2)
                Dim srcDecText As String = ary_Value(3)

                Dim destText As String = ""
                ' An unknown charset or a malformed Base64 payload is swallowed here. destText
                ' stays empty and the encoded word is left in the text as it was.
                Try

                    Dim tgtDecEnc As System.Text.Encoding _
                        = System.Text.Encoding.GetEncoding(targetCharaCode)

                    Select Case decoderMode.ToLower
                        Case "q"
                            ' Q Decode.
                            destText = qp.DecodeToSting(srcDecText, tgtDecEnc)
                        Case "b"
                            ' BASE64 Decode.
                            Dim srcBytes As Byte() _
                                    = System.Convert.FromBase64String(srcDecText)
                            destText = tgtDecEnc.GetString(srcBytes)
                    End Select

                Catch
                End Try

                If destText <> "" Then
                    ' Replace changes every occurrence of this encoded word at once. A later
                    ' identical match then finds nothing left to replace.
                    resulText = resulText.Replace(matchValue, destText)
                End If

            Next i

            ' Return a value.
            Return resulText

        End Function


        ''' <summary>Returns the List array when formatting PE-Pattern 
        ''' Header from Unfolded text.</summary>
        ''' <param name="header">Unfolded Header.</param>
        ''' <returns>Array List.</returns>
        Public Shared Function ConvertToFieldArray(ByVal header As String) As String()

            ' Confirm the beginning of the folding.
            Dim ary_Temp1 As String() = Nothing
            Dim ary_Temp2 As String()


            Dim end_Index1 As Integer
            Dim end_Index2 As Integer
            Dim i As Integer


            ' Combine a line before and after Tab.
            Dim retText As String = header.Replace(CRLF, ControlChars.Cr)
            ' Both CRLF and a lone CR end a line here, while a lone LF does not.
            ary_Temp1 = retText.Split(ControlChars.Cr)

            ' Perform the folding.
            ReDim ary_Temp2(ary_Temp1.Length - 1)
            ' end_Index1 is the next write slot and end_Index2 counts the fields written so far.
            ' ary_Temp2 is sized for the case where every line is its own field.
            end_Index1 = 0
            end_Index2 = 0

            For i = 0 To ary_Temp1.Length - 1

                ' A line starting with a space or tab continues the previous field. It is appended
                ' with its CRLF kept, so the entries stay folded.
                If ary_Temp1(i).StartsWith(" ") = True _
                    OrElse ary_Temp1(i).StartsWith(ControlChars.Tab) = True Then
                    ' Append the folded line to the previous line.
                    end_Index1 = end_Index1 - 1
                    ary_Temp2(end_Index1) = ary_Temp2(end_Index1) + CRLF + ary_Temp1(i)

                Else
                    ary_Temp2(end_Index1) = ary_Temp1(i)
                    ' Only the first end_Index2 entries hold fields, and that count is passed on
                    ' for the output length.
                    end_Index2 = end_Index2 + 1

                End If

                end_Index1 = end_Index1 + 1

            Next i


            ' Configures the output array length.
            ary_Temp1 = Telsano.Utility.AwArrayConvert.ConvertArrayLength( _
                            ary_Temp2, _
                            end_Index2)
            Return ary_Temp1

        End Function

#End Region

#Region " Converter - Address List "

        ''' <summary>Converts into the StringArray of the 
        ''' Mail Address separated by a comma.</summary>
        ''' <param name="fieldValue">List of Mail Address.</param>
        ''' <returns>Separated List Array.</returns>
        ''' <remarks>It can process both a single Mail Address and a Multi-Mail Address.</remarks>
        Public Shared Function ConvertToAddressArray(ByVal fieldValue As String) As String()

            Dim ary_AddressList() As String = Nothing

            ' Empty input returns Nothing rather than an empty array.
            If fieldValue <> "" Then
                ' Convert if not empty string only.

                ' Pattern of Double-Quotation.
                Dim doubleQ_Pattern As String = """(.|\n)*?"""
                Dim br As New System.Text.RegularExpressions.Regex(doubleQ_Pattern)
                Dim colMch As System.Text.RegularExpressions.MatchCollection = br.Matches(fieldValue)


                ' Save id that is to be replaced.
                Dim replaceID As String = System.Guid.NewGuid.ToString


                ' Replace the comma in Double-Quotation into replacement ID.
                For i As Integer = 0 To colMch.Count - 1

                    ' Commas inside quoted display names are hidden behind a GUID token so the
                    ' comma split does not cut a name in two. A GUID is not expected to occur in
                    ' real header text.
                    Dim tempValue As String = colMch(i).Value
                    tempValue = tempValue.Replace(",", replaceID)
                    ' Replace changes every occurrence of the same quoted text, including repeats
                    ' in other addresses.
                    fieldValue = fieldValue.Replace(colMch(i).Value, tempValue)

                Next i


                ' Separated by commas.
                Dim ary_AddressList_0 As String() = fieldValue.Split(","c)

                ' Re-do the replacement ID by a comma.
                Dim tempID As String
                ' Each entry is trimmed before the token is turned back into a comma.
                For i As Integer = 0 To ary_AddressList_0.Length - 1
                    tempID = ary_AddressList_0(i).Trim
                    tempID = tempID.Replace(replaceID, ",")
                    ary_AddressList_0(i) = tempID
                Next i

                ary_AddressList = ary_AddressList_0

            End If

            ' Return a value.
            Return ary_AddressList

        End Function


        ''' <summary>Converts into the formatted Field of the Mail Address.</summary>
        ''' <param name="fieldValue">List of Mail Address.</param>
        ''' <param name="charsetEnc">Encoding.</param>
        ''' <param name="fieldEncodingType">Header Encoding Type.</param>
        ''' <returns>Converted formatted Field of the Mail Address.</returns>
        Public Shared Function ConvertToFoldedEncodedAddressFieldValue(ByVal fieldValue As String, ByVal charsetEnc As System.Text.Encoding, ByVal fieldEncodingType As AwHeaderEncodingType) As String

            Dim retValue As String = ""
            Dim replaceID_1 As String
            Dim replaceID_2 As String
            Dim i, j As Integer


            ' Save id that is to be replaced.
            replaceID_1 = System.Guid.NewGuid.ToString
            replaceID_2 = System.Guid.NewGuid.ToString


            ' Input.
            Dim mailList As String() = ConvertToAddressArray(fieldValue)
            If mailList Is Nothing Then mailList = New String() {}


            ' ==================================================
            ' Replace the parenthesis '<' and '>' and process it.

            Dim dblParen_Pattern As String _
                        = "(""|\()(.|\n)*?(""|\))"
            ' Matches quoted strings and parenthesised comments. Their '<' and '>' are swapped for
            ' tokens so the angle-bracket search finds only the real address.
            Dim br As New System.Text.RegularExpressions.Regex(dblParen_Pattern)
            Dim colMch As System.Text.RegularExpressions.MatchCollection
            Dim br_1 As System.Text.RegularExpressions.Regex
            Dim mch_1 As System.Text.RegularExpressions.Match

            ' Replace the Mail-Address included parenthesis into the replacement ID.
            For i = 0 To mailList.Length - 1
                colMch = br.Matches(mailList(i))
                For j = 0 To colMch.Count - 1

                    Dim tempValue As String = colMch(j).Value
                    tempValue = tempValue.Replace("<", replaceID_1)
                    tempValue = tempValue.Replace(">", replaceID_2)
                    mailList(i) = mailList(i).Replace(colMch(j).Value, tempValue)

                Next j

                Dim mailP1 As String
                Dim mailP1_Start As Integer
                Dim mailP2 As String

                ' Only Mail-Address.
                Dim onlyMail_Pattern As String = "<.*?>"
                br_1 = New System.Text.RegularExpressions.Regex(onlyMail_Pattern)
                mch_1 = br_1.Match(mailList(i))

                If mch_1.Success = True Then

                    mailP2 = mch_1.Value
                    ' The display name is everything before "<...>". Text after the closing '>' is
                    ' not copied to the output.
                    mailP1_Start = mailList(i).IndexOf(mailP2)
                    mailP1 = mailList(i).Substring(0, mailP1_Start)
                    mailP1 = mailP1.Trim

                    ' Reconvert an index.
                    mailP1 = mailP1.Replace(replaceID_1, "<")
                    mailP1 = mailP1.Replace(replaceID_2, ">")


                    ' The whole header is evaluated.
                    If IsPureAllowedAscii(mailP1) = False Then

                        ' The ":" prefix makes an empty field name, so the first encoded word
                        ' loses only one character of budget. The TrimStart below removes the
                        ' leftover ": ".
                        mailP1 = ConvertToFoldedEncodedField(":" & mailP1, charsetEnc, fieldEncodingType)
                        mailP1 = mailP1.TrimStart(":"c, " "c)

                    End If


                    ' Not only ASCII.
                    ' Convert a linecord length to less than 80 ch.
                    If LINE_LEN_MAX < (mailP1.Length + mailP2.Length + 6) Then
                        ' The 6 characters are reserved for the separator and the trailing ",". If
                        ' the name and address would exceed 78, the address moves to a
                        ' continuation line.
                        retValue = retValue _
                            + mailP1 _
                            + vbCrLf _
                            + " " _
                            + mailP2

                        ' Not more than 80 ch.
                    Else
                        retValue = retValue _
                            + mailP1 _
                            + " " _
                            + mailP2
                    End If


                Else

                    ' ==================================================
                    ' There is not the Angle Bracket.

                    Dim only_Pattern As String = "\(.*?\)"
                    Dim br_2 As New System.Text.RegularExpressions.Regex(only_Pattern)
                    Dim mch_2 As System.Text.RegularExpressions.Match = br_2.Match(mailList(i))

                    If mch_2.Success = True Then

                        Dim commentStart_Index As Integer _
                            = mailList(i).IndexOf(mch_2.Value)

                        Dim leftVal As String
                        Dim rightVal As String

                        ' Decision code it changes from Comment Format.
                        If commentStart_Index = 0 Then
                            ' When the comment comes first, the rest of the entry is the address.
                            ' Either way the output is written as "address (comment)".
                            leftVal = mailList(i).Substring(mch_2.Value.Length)
                            leftVal = leftVal.Trim
                            rightVal = mailList(i).Substring(commentStart_Index, mch_2.Value.Length)
                        Else
                            leftVal = mailList(i).Substring(0, commentStart_Index)
                            leftVal = leftVal.Trim
                            rightVal = mailList(i).Substring(commentStart_Index, mch_2.Value.Length)
                        End If

                        ' Trim removes every leading '(' and trailing ')', not just one of each.
                        rightVal = rightVal.Trim("("c, ")"c)
                        rightVal = rightVal.Replace(replaceID_1, "<")
                        rightVal = rightVal.Replace(replaceID_2, ">")

                        If IsPureAllowedAscii(rightVal) = False Then

                            rightVal = ConvertToFoldedEncodedField(":" & rightVal, charsetEnc, fieldEncodingType)
                            rightVal = rightVal.TrimStart(":"c, " "c)

                        End If

                        ' Not only ASCII.
                        ' Convert a linecord length to less than 80 ch.
                        If LINE_LEN_MAX < (rightVal.Length + leftVal.Length + 8) Then
                            retValue = retValue _
                                + leftVal _
                                + vbCrLf _
                                + " (" _
                                + rightVal _
                                + ")"

                            ' Not more than 80 ch.
                        Else
                            retValue = retValue _
                                + leftVal _
                                + " (" _
                                + rightVal _
                                + ")"
                        End If

                    Else   ' mch_2.Success <> True

                        ' ==================================================
                        ' There is not the Comment Format.

                        ' Output value.
                        Dim destValue As String = ""

                        ' Separate it by each one word.
                        Dim aryTemp As String() = mailList(i).Split(" "c)

                        ' Evaluate each word individually.
                        For j = 0 To aryTemp.Length - 1

                            ' The whole header is evaluated.
                            If IsPureAllowedAscii(aryTemp(j)) = False Then
                                ' Each space-separated word is checked and encoded on its own, so
                                ' ASCII words stay readable.
                                aryTemp(j) = ConvertToFoldedEncodedField(":" & aryTemp(j), charsetEnc, fieldEncodingType)
                                aryTemp(j) = aryTemp(j).TrimStart(":"c, " "c)
                            End If

                            ' Not only ASCII.
                            ' Convert a linecord length to less than 80 ch.
                            If LINE_LEN_MAX < (destValue.Length + aryTemp(j).Length + 6) Then
                                destValue = destValue _
                                    + vbCrLf _
                                    + " " _
                                    + aryTemp(j)

                                ' Not more than 80 ch.
                            Else
                                destValue = destValue _
                                    + " " _
                                    + aryTemp(j)
                            End If

                        Next j

                        retValue = retValue + destValue.Trim

                    End If  ' Comment Format.

                End If   ' Angle Bracket Format.

                ' Addresses are joined by "," CRLF and a space, so each one after the first starts
                ' a folded line.
                If i < mailList.Length - 1 Then
                    retValue += "," & vbCrLf & " "
                End If

            Next i  ' Next item of Accept line.

            ' Return a value.
            Return retValue

        End Function

#End Region

#Region " Converter Q-Encoding "

        ''' <summary>Converts from encoding the text and do the Q-Encoding.</summary>
        ''' <param name="srcText">Source text.</param>
        ''' <param name="srcEnc">Source Encoding.</param>
        ''' <returns>Result of the encoded text.</returns>
        ''' <remarks>
        ''' <para>Line folding is not performed.</para>
        ''' <para>Only alphanumeric ASCII characters are left unencoded.</para>
        ''' </remarks>
        Public Shared Function ConvertToQEncodedText( _
                    ByVal srcText As String, _
                    ByVal srcEnc As System.Text.Encoding) As String

            Dim i As Integer
            Dim srcBytes As Byte() = srcEnc.GetBytes(srcText)
            Dim retText As String = ""

            ' Only 0-9, A-Z and a-z stay literal. Everything else, space included, becomes "=XX",
            ' so "a b" gives "a=20b" and the output can be three times the byte count.
            For i = 0 To srcBytes.Length - 1
                If 48 <= srcBytes(i) AndAlso srcBytes(i) <= 57 Then
                    retText += ChrW(srcBytes(i))
                ElseIf 65 <= srcBytes(i) AndAlso srcBytes(i) <= 90 Then
                    retText += ChrW(srcBytes(i))
                ElseIf 97 <= srcBytes(i) AndAlso srcBytes(i) <= 122 Then
                    retText += ChrW(srcBytes(i))
                Else
                    retText += "=" & srcBytes(i).ToString("X2")
                End If
            Next i

            Return retText

        End Function

#End Region

#Region " Format collation "

        ''' <summary>Acquires RFC-Date-Format from Field-Value.</summary>
        ''' <param name="fieldValue">Header or Field-Value.</param>
        ''' <returns>The string of RFC-Date-Format.</returns>
        Public Shared Function GetRfcDateValue(ByVal fieldValue As String) As String

            ' Pattern of RFC-Date-Format.
            Dim regexString As String = "(?i)" _
                & "((Mon|Tue|Wed|Thu|Fri|Sat|Sun),\s+)?" _
                & "\d{1,2}" _
                & "\s+" _
                & "(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)" _
                & "\s+" _
                & "(\d{4}|\d{2})" _
                & "\s+" _
                & "\d{2}:\d{2}(:\d{2})?" _
                & "(\s+((GMT|UT|JST)|((\+|-)(\d{4}|\d{2}))))?"
            ' Accepts an optional weekday, a 2- or 4-digit year, optional seconds, and a zone of
            ' GMT, UT, JST, ±hhmm or ±hh.
            Dim br As New System.Text.RegularExpressions.Regex(regexString)
            Dim mch As System.Text.RegularExpressions.Match

            ' Get match value.
            mch = br.Match(fieldValue)

            ' Returns the first matching substring unparsed; without a match Match.Value is an
            ' empty string.
            Return mch.Value

        End Function


        ''' <summary>Converts Dot at the beginning of a line to Single-Dot.</summary>
        ''' <param name="srcText">Source text.</param>
        ''' <returns>Result text.</returns>
        Public Shared Function ConvertToSingleDotStart(ByVal srcText As String) As String

            Dim retText As String = srcText

            ' Replace a line included Double-Dot to Single-Dot.
            If retText.StartsWith("..") = True Then
                ' A leading ".." at the very start of the text counts as a line start.
                retText = retText.Substring(1)
            End If
            ' Only lines ending in CRLF are treated as line starts; a dot after a lone LF is left
            ' as it is.
            retText = retText.Replace(vbCrLf + "..", vbCrLf + ".")


            ' Return a value.
            Return retText

        End Function


        ''' <summary>Converts Dot at the beginning of a line to Double-Dot.</summary>
        ''' <param name="srcText">Source text.</param>
        ''' <returns>Result text.</returns>
        Public Shared Function ConvertToDoubleDotStart(ByVal srcText As String) As String

            Dim retText As String = srcText
            ' Text without any dot is returned untouched, so mixed line endings are kept there.
            If retText.IndexOf(".") <> -1 Then
                ' Process only if included Dot. 

                ' If Dot start it of a line, Prefix Dot.
                If retText.StartsWith(".") = True Then
                    retText = "." + retText
                End If

                ' CRLF must be collapsed before lone LF is handled, or each CRLF would become two
                ' line breaks. All line ends then come back as CRLF.
                retText = retText.Replace(CRLF, ControlChars.Cr)
                retText = retText.Replace(vbLf, ControlChars.Cr) ' For *nix.
                ' Double-Dot of the line head.
                retText = retText.Replace(vbCr + ".", vbCr + "..")

                retText = retText.Replace(ControlChars.Cr, CRLF)
            End If

            ' Return a value.
            Return retText

        End Function


        ''' <summary>Converts the HTML to the normal text.</summary>
        ''' <param name="srcHTML">Mail text in HTML.</param>
        ''' <returns>Converted text.</returns>
        Public Shared Function ConvertHtmlToNormalText(ByVal srcHTML As String) As String


            ' The steps run in a fixed order. Line breaks are removed first, so only tags create
            ' breaks. HtmlDecode runs last, so decoded "&lt;" text is never taken for a tag.
            Dim i As Integer

            ' ==================================================
            ' [Delete the Line Code]

            Dim retText As String = srcHTML
            retText = retText.Replace(CRLF, "")
            retText = retText.Replace(ControlChars.Cr, "")
            retText = retText.Replace(ControlChars.Lf, "")


            ' ==================================================
            ' [Remove unwanted whitespace.]

            Dim ws_Pattern As String _
                        = "\s{2,}"
            Dim br_spc As New System.Text.RegularExpressions.Regex(ws_Pattern)
            ' Runs of whitespace, tabs included, become one space before tags are processed.
            retText = br_spc.Replace(retText, " ")


            ' ==================================================
            ' [Remove Html-Head]

            Dim Head_Pattern As String _
                        = "(?i)<head>(.|\n)*?</head>"
            Dim br_Head As New System.Text.RegularExpressions.Regex(Head_Pattern)
            ' The head is removed before the generic tag pass, so title and style text do not
            ' survive.
            retText = br_Head.Replace(retText, "")


            ' ==================================================
            ' [Remove the Comment]

            Dim cmt_Pattern As String _
                = "<!--(.|\n)*?-->"
            Dim br_Cmt As New System.Text.RegularExpressions.Regex(cmt_Pattern)
            ' Comments go before the generic tag pass, because "<.*?>" would stop at the first '>'
            ' inside a comment and leave its text behind.
            retText = br_Cmt.Replace(retText, "")


            ' ==================================================
            ' [Remove the Tag]

            Dim tag_Pattern As String _
                        = "<.*?>"
            Dim br_Tag As New System.Text.RegularExpressions.Regex(tag_Pattern)
            ' Get a Tag list.
            Dim colMch As System.Text.RegularExpressions.MatchCollection _
                    = br_Tag.Matches(retText)

            ' Replacing.
            retText = retText.Replace("</td>", ControlChars.Tab)

            ' The tag list was collected before "</td>" became a tab. Only the exact lowercase
            ' "</td>" is replaced that way.
            For i = 0 To colMch.Count - 1
                Dim tagWord As String _
                        = colMch(i).Value.ToLower
                ' Only tags written exactly like these, without attributes or "/>", become CRLF.
                ' All other tags are removed.
                If tagWord = "<br>" _
                    OrElse tagWord = "<p>" OrElse tagWord = "</p>" _
                    OrElse tagWord = "<div>" OrElse tagWord = "</div>" _
                    OrElse tagWord = "</tr>" OrElse tagWord = "<li>" Then
                    ' Line Break Tag.
                    retText = retText.Replace(colMch(i).Value, CRLF)
                Else
                    ' Remove unnecessary Tag.
                    retText = retText.Replace(colMch(i).Value, "")
                End If
            Next

            ' Change character entity to normal characters.
            retText = System.Web.HttpUtility.HtmlDecode(retText)

            ' Return a value.
            Return retText

        End Function

#End Region

#Region " File Encoding "

        ''' <summary>Reads a file and converts it into a Folded Encoded String 
        ''' with the specified Encoding Type.</summary>
        ''' <param name="filePath">File path.</param>
        ''' <param name="fileEncodingType">File Encoding Type.</param>
        ''' <returns>Encoded String.</returns>
        Public Shared Function ConvertFileToFoldedEncodedText( _
                        ByVal filePath As String, _
                        ByVal fileEncodingType As AwContentTransferEncodingType) As String

            ' When the file is not existent, it returns a 0-length string.
            If System.IO.File.Exists(filePath) = False Then
                ' A missing file yields an empty string rather than an exception.
                Return ""
            End If

            Dim retValue As String = ""
            Dim fileBytes As Byte() = Nothing


            ' Create a File-Stream object for reading.
            Dim fs As System.IO.FileStream
            Dim br As System.IO.BinaryReader
            Try

                fs = New System.IO.FileStream( _
                            filePath, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                ' The whole file is read at once; a length of 2 GB or more makes the conversion to
                ' Integer throw.
                br = New System.IO.BinaryReader(fs)

                ' Read binary data from the file.
                fileBytes = br.ReadBytes(CType(fs.Length, Integer))

                ' Release.
                br.Close()
                fs.Close()

            Catch
                fs = Nothing
                br = Nothing
                GC.Collect()
                GC.WaitForPendingFinalizers()
                ' A read failure is rethrown unchanged to the caller.
                Throw
            End Try


            Select Case fileEncodingType
                Case AwContentTransferEncodingType.Base64
                    ' Convert to the folded BASE64 encoding.
                    retValue = ConvertBinaryToFoldedBase64Text(fileBytes)

                Case AwContentTransferEncodingType.Quoted_Printable
                    Dim qp As New Telsano.ExEncoding.AwQuotedPrintable()
                    retValue = qp.EncodeFromBytes(fileBytes)

                Case Else
                    ' Only Base64 and Quoted-Printable are accepted; for other types the file has
                    ' already been read when this throws.
                    Throw New System.Exception( _
                                "Please select Base64 or Quoted-Printable.    ")

            End Select


            ' Release.
            fs = Nothing
            br = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return retValue

        End Function


        ''' <summary>Convert to the folded BASE64 encoding.</summary>
        ''' <param name="srcBytes">Source Bytes.</param>
        ''' <returns>BASE64 encoded String.</returns>
        Public Shared Function ConvertBinaryToFoldedBase64Text( _
                    ByVal srcBytes As Byte()) As String

            ' Length of the BASE64 encoding folding.
            Const maxComputeLen As Integer _
                        = 76

            Dim i As Integer
            ' The StringBuilder starts with room for 1,048,576 characters to avoid regrowth on
            ' large files.
            Dim base64Text As String = ""

            ' Introduce the High-Speed String Manipulation. 
            Dim sb As New System.Text.StringBuilder(1048576)

            ' [BASE64 to convert the value]
            base64Text = System.Convert.ToBase64String(srcBytes)

            ' [BASE64 folding].
            Dim computeLen As Integer
            ' Lines are 76 characters with CRLF between them. For example, 100 bytes give 136
            ' characters: one 76-character line, CRLF, then 60 characters.
            For i = 0 To base64Text.Length - 1 Step maxComputeLen
                computeLen = maxComputeLen

                ' Only a shorter final chunk is written without CRLF. When the length is an exact
                ' multiple of 76, the output ends with CRLF, and empty input gives "".
                If base64Text.Length - i < maxComputeLen Then
                    ' When the last line the length is shorter than the specified length.
                    computeLen = base64Text.Length - i
                    sb.Append(base64Text.Substring(i, computeLen))

                Else
                    sb.Append(base64Text.Substring(i, computeLen) + CRLF)

                End If
            Next i

            ' Return a value.
            Return sb.ToString

        End Function

#End Region

#Region " Check character string "

        ''' <summary>Confirms character string, when it is Mail Address.</summary>
        ''' <param name="targetText">Target Strings.</param>
        ''' <returns><para>True: Accept the inspection.</para><para>False: Reject the inspection.</para></returns>
        ''' <remarks>
        ''' Judges simply whether the whole String matches "aaa@aaaa.aaa".
        ''' </remarks>
        Public Shared Function IsMailAddress(ByVal targetText As String) As Boolean

            Dim blnRet As Boolean = False


            ' Pattern of Username@Domain.TopLevelDomain.
            Dim mailAddress_Pattern As String _
                        = "[\w.-]+" _
                        & "\@([\w-]+\.)+\w+"
            Dim br As New System.Text.RegularExpressions.Regex(mailAddress_Pattern)
            Dim mch As System.Text.RegularExpressions.Match


            ' Original letter count not to remain in the delete array match part.
            mch = br.Match(targetText)
            If mch.Success = True Then
                ' The first match must span the whole text, so surrounding text fails the check.
                ' An empty string never matches.
                If mch.Value.Length = targetText.Length Then
                    blnRet = True
                End If
            End If
            ' There is room in the delete array match,
            ' it is considered that it is not the original Mail Address.
            Return blnRet

        End Function


        ''' <summary>Confirms the character string that is characterized by only acceptable ASCII.</summary>
        ''' <param name="targetText">Target Strings.</param>
        ''' <returns><para>True: Accept the inspection.</para><para>False: Reject the inspection.</para></returns>
        ''' <remarks>It is evaluated whether the character code is from 0 to 127.
        ''' (Single-byte alphanumeric and a space and the control code is evaluated "True".)</remarks>
        Public Shared Function IsPureAllowedAscii( _
                                    ByVal targetText As String) As Boolean

            Dim i As Integer
            Dim retValue As Boolean = True


            ' Either one letter included the part that was out of the ASCII range, 
            ' it judges "False".
            Dim ret As Integer
            Dim srcWord As String
            For i = 0 To targetText.Length - 1

                srcWord = targetText.Substring(i, 1)
                ret = System.Convert.ToInt32(System.Char.Parse(srcWord))
                ' Character 0 and every code from 1 to 127 pass, control characters included. Any
                ' code above 127 fails, and empty text returns True.
                If ret <> 0 Then
                    If 127 < ret Then
                        If srcWord <> " " Then
                            retValue = False
                            Exit For
                        End If
                    End If
                End If

            Next i

            Return retValue

        End Function

#End Region

#Region " The Trim process "

        ''' <summary>Delete the extra code of end of the Message data.</summary>
        ''' <param name="srcText">Source string.</param>
        ''' <returns>Result string.</returns>
        Public Shared Function TrimEndCrLf(ByVal srcText As String) As String

            Dim retValue As String = srcText


            ' Delete the code of end of the line feed repeats consecutive.
            Do While retValue.EndsWith(CRLF) = True
                ' Each pass trims all trailing LFs, then all trailing CRs. "abc" CRLF CRLF becomes
                ' "abc" after two passes. The loop stops once the text no longer ends with CRLF,
                ' so a lone trailing CR or LF can remain.
                retValue = retValue.TrimEnd(ControlChars.Lf)
                retValue = retValue.TrimEnd(ControlChars.Cr)
            Loop


            Return retValue

        End Function

#End Region

        ''' <summary>
        ''' The constructor is private; every member is Shared.
        ''' </summary>
        Private Sub New()
        End Sub

    End Class
End Namespace
