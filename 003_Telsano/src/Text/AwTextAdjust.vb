Imports System.Text
Imports System.Text.RegularExpressions

Namespace Text
    ''' <summary>
    ''' Adjusts line of texts that are given as string and it's maximum length. Automatically sets new-line character.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class AwTextAdjust

        '****************************************************************************************
        ' Fields  ********************************************************************************
        Private _newLineChar As NewLineCharType = NewLineCharType.CRLF
        ''' <summary>
        ''' Inserted by GetAdjustedText at every line break it adds, and kept in step with
        ''' _newLineChar by the NewLineChar setter. Newline characters already in the source are
        ''' copied unchanged.
        ''' </summary>
        Private _nl As String = ControlChars.CrLf
        ''' <summary>
        ''' Longest ASCII or space run that is moved whole to the next line instead of being split.
        ''' GetAdjustedText clips it to the line length and forces it to 1 when word wrap is off.
        ''' </summary>
        Private _wordMaxLength As Integer = 20
        '****************************************************************************************

        ' Constructor and Destructor *************************************************************
        ''' <summary>
        ''' Constructs an object.
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()

        End Sub
        '****************************************************************************************


        ' Enumeration  ***************************************************************************
        Private Enum textType As Integer
            ''' <summary>
            ''' Character classes used to cut the source into runs. They are stored as plain
            ''' Integers in auTextType.
            ''' </summary>
            Ascii = 0
            Space = 1
            NL = 2
            Other = 3
        End Enum
        '****************************************************************************************


        ' Properties  ****************************************************************************
        ''' <summary>
        ''' Gets or sets new-line character(s).
        ''' </summary>
        Public Property NewLineChar() As NewLineCharType
            Get
                Return (_newLineChar)
            End Get
            Set(ByVal Value As NewLineCharType)
                _newLineChar = Value
                'Update _nl through Select-Case.
                Select Case _newLineChar
                    Case NewLineCharType.CR
                        _nl = ControlChars.Cr
                    Case NewLineCharType.LF
                        _nl = ControlChars.Lf
                    Case NewLineCharType.CRLF
                        _nl = ControlChars.CrLf
                    Case Else
                        _nl = ControlChars.CrLf
                        'If it goes to the case, something is wrong.
                End Select
            End Set
        End Property

        Public Property WordMaxLength() As Integer
            Get
                Return (_wordMaxLength)
            End Get
            Set(ByVal Value As Integer)
                _wordMaxLength = Value
            End Set
        End Property
        '****************************************************************************************


        ' Method  ********************************************************************************
        ''' <summary>
        ''' Adjusts and return line(s) of text that don't exceed lineMaxLength.
        ''' </summary>
        ''' <param name="srcText">String to transform.</param>
        ''' <param name="lineMaxLength">Maximum string length in one line.</param>
        ''' <param name="wordWrapEnabled">False if word wrap is disabled.</param>
        ''' <param name="deleteNewLineChar">True to delete original new line character(s) existing at the end of line.</param>
        ''' <returns>Adjusted string.</returns>
        ''' <remarks></remarks>
        Public Function GetAdjustedText(ByVal srcText As String, ByVal lineMaxLength As Integer, ByVal wordWrapEnabled As Boolean, ByVal deleteNewLineChar As Boolean) As String

            'Declarartion of variables  ---------------------------------------------------------
            'Tentative variables.
            Dim wordMaxLength As Integer = _wordMaxLength
            Dim maxLength As Integer = lineMaxLength

            'Get default encoding.
            'System.Text.Encoding.Default is varied depending on user region setting, that is err prone to develop solid logic.
            'Specify at here.
            Dim enc As System.Text.Encoding = System.Text.Encoding.Default

            '(srcText.Length)-1 is the largest necessary size.
            Dim aTextRow(srcText.Length - 1) As String
            Dim auTextType(srcText.Length - 1) As Integer
            Dim auTextByteSize(srcText.Length - 1) As Integer
            Dim textRowCount As Integer = 0
            Dim sbBuffer As New System.Text.StringBuilder
            Dim sbBuildText As New System.Text.StringBuilder

            Dim str As String
            Dim i As Integer, j As Integer, k As Integer
            Dim beginIdx As Integer, textByteSize As Integer, rowCount As Integer
            Dim rollbackAtByLength As Integer, rollbackAtbyTypeLength As Integer

            'http://www.w3.org/TR/REC-html40/bdo.html (For extended ascii.)
            Dim matchAscii As Regex = New Regex("[" + Chr(&H20) + "-" + Chr(&H7E) + "]+")
            Dim tempType As Integer, preType As Integer, tempIdx As Integer, preIdx As Integer, reachedIndex As Integer
            Dim willBeLength As Integer

            'General use.
            Dim oneLineIdx As Integer

            'Begin processing  ------------------------------------------------------------------
            'Creating one line to Array.
            beginIdx = 0
            textByteSize = 0
            reachedIndex = 0

            preIdx = -1
            preType = -1

            For oneLineIdx = 0 To srcText.Length - 1
                str = srcText.Substring(oneLineIdx, 1)
                ' Ascii and Space weigh one byte, CR and LF weigh zero, and any other character
                ' weighs its byte count in Encoding.Default. Non-ASCII characters of different
                ' byte counts therefore land in separate runs.
                If matchAscii.Match(str).Value IsNot "" Then
                    'Ascii string
                    If str = " " Then
                        tempType = textType.Space
                        tempIdx = 1  'Ascii index
                    Else
                        tempType = textType.Ascii
                        tempIdx = 1
                    End If
                Else
                    ' CR and LF share one class and weight, so "\r\n" becomes a single run.
                    If str = ControlChars.Lf OrElse str = ControlChars.Cr Then
                        tempType = textType.NL
                        tempIdx = 0
                    Else
                        tempType = textType.Other
                        tempIdx = enc.GetByteCount(str)
                    End If
                End If

                'When there is no previous value.
                If preIdx = -1 OrElse preType = -1 Then
                    preIdx = tempIdx
                    preType = tempType
                End If

                'Check
                If preType = tempType AndAlso preIdx = tempIdx Then
                    ' At the final character the open run, now including it, is closed here.
                    If oneLineIdx = srcText.Length - 1 Then 'Reached to the last character and no changes in type happenned.
                        aTextRow(textRowCount) = srcText.Substring(beginIdx)
                        auTextType(textRowCount) = preType
                        auTextByteSize(textRowCount) = preIdx
                        textRowCount = textRowCount + 1
                        beginIdx = oneLineIdx
                        textByteSize = 0
                    End If
                Else
                    ' Class or weight changed, so the run of textByteSize characters starting at
                    ' beginIdx is closed; textByteSize counts characters, not bytes. For example,
                    ' "ab cd\r\n" gives the runs "ab", " ", "cd" and "\r\n".
                    aTextRow(textRowCount) = srcText.Substring(beginIdx, textByteSize)
                    auTextType(textRowCount) = preType
                    auTextByteSize(textRowCount) = preIdx
                    textRowCount = textRowCount + 1
                    beginIdx = oneLineIdx
                    textByteSize = 0
                    ' A final character that differs from its predecessor forms a one-character
                    ' run of its own.
                    If oneLineIdx = srcText.Length - 1 Then 'The last character starts a new type of its own.
                        aTextRow(textRowCount) = srcText.Substring(oneLineIdx)
                        auTextType(textRowCount) = tempType
                        auTextByteSize(textRowCount) = tempIdx
                        textRowCount = textRowCount + 1
                    End If
                End If

                ' Counts the current character into the run still open.
                textByteSize = textByteSize + 1
                preType = tempType
                preIdx = tempIdx
            Next

            reachedIndex = textRowCount

            'Adjust Text.
            If lineMaxLength < wordMaxLength Then wordMaxLength = lineMaxLength
            If wordWrapEnabled = False Then wordMaxLength = 1

            For rowCount = 0 To reachedIndex - 1
                str = sbBuffer.ToString() + aTextRow(rowCount)
                ' Byte length of the line so far plus this whole run.
                rollbackAtByLength = enc.GetByteCount(str)
                ' When the run fits, text runs wait in sbBuffer. An NL run flushes the line
                ' together with itself, or, with deleteNewLineChar, is dropped so the following
                ' text continues the same line.
                If rollbackAtByLength <= lineMaxLength Then
                    If auTextType(rowCount) = textType.NL Then
                        If deleteNewLineChar = False Then  'If or not delete new-line character.
                            sbBuildText.Append(sbBuffer.ToString())
                            sbBuffer.Length = 0
                            sbBuildText.Append(aTextRow(rowCount))
                        End If
                    Else
                        sbBuffer.Append(aTextRow(rowCount))
                    End If

                Else
                    Select Case auTextType(rowCount)
                        Case textType.Ascii, textType.Space
                            ' A short run moves whole to the next line. For example, with
                            ' lineMaxLength 10, buffer "hello " plus run "world!" makes 12 bytes,
                            ' so "hello " + _nl is emitted and "world!" starts the new buffer.
                            If aTextRow(rowCount).Length <= wordMaxLength Then
                                sbBuildText.Append(sbBuffer.ToString() + _nl)
                                sbBuffer.Length = 0
                                sbBuffer.Append(aTextRow(rowCount))
                            Else
                                ' ASCII characters weigh one byte, so the remaining byte room
                                ' equals characters. With lineMaxLength 10, buffer "ab " and a
                                ' 25-character run, 7 characters finish the line, the next 10 form
                                ' a full line, and the last 8 stay in sbBuffer for later runs.
                                rollbackAtByLength = lineMaxLength - enc.GetByteCount(sbBuffer.ToString())
                                j = 0
                                sbBuildText.Append(sbBuffer.ToString())
                                sbBuffer.Length = 0
                                sbBuildText.Append(aTextRow(rowCount).Substring(0, rollbackAtByLength) + _nl)
                                j = rollbackAtByLength
                                Do
                                    If lineMaxLength < aTextRow(rowCount).Length - j Then
                                        sbBuildText.Append(aTextRow(rowCount).Substring(j, lineMaxLength) + _nl)
                                        j = j + lineMaxLength
                                    Else
                                        sbBuffer.Append(aTextRow(rowCount).Substring(j))
                                        Exit Do
                                    End If
                                Loop
                            End If

                        Case textType.NL
                            ' Treated exactly as in the fitting case above.
                            If deleteNewLineChar = False Then  'If or not delete new-line character.
                                sbBuildText.Append(sbBuffer.ToString())
                                sbBuffer.Length = 0
                                sbBuildText.Append(aTextRow(rowCount))
                            End If

                        Case textType.Other
                            rollbackAtByLength = lineMaxLength - enc.GetByteCount(sbBuffer.ToString())
                            ' Room is counted in whole characters as floor(remaining bytes /
                            ' weight). With weight 2, lineMaxLength 10, a 4-byte buffer and a
                            ' 12-character run (24 bytes): 3 characters close the line, k = 18
                            ' gives a line of 5, j becomes 8, and k = 8 sends the last 4
                            ' characters to sbBuffer.
                            rollbackAtbyTypeLength = Math.Floor(rollbackAtByLength / auTextByteSize(rowCount))
                            willBeLength = enc.GetByteCount(aTextRow(rowCount))
                            j = 0
                            sbBuildText.Append(sbBuffer.ToString())
                            sbBuffer.Length = 0
                            sbBuildText.Append(aTextRow(rowCount).Substring(0, rollbackAtbyTypeLength) + _nl)
                            j = rollbackAtbyTypeLength

                            Do
                                ' Bytes of this run not yet emitted.
                                k = willBeLength - j * auTextByteSize(rowCount)
                                If lineMaxLength < k Then
                                    rollbackAtByLength = Math.Floor(lineMaxLength / auTextByteSize(rowCount))
                                    If j + rollbackAtByLength <= aTextRow(rowCount).Length Then
                                        sbBuildText.Append(aTextRow(rowCount).Substring(j, rollbackAtByLength) + _nl)
                                        j = j + rollbackAtByLength
                                    Else
                                        If j <= aTextRow(rowCount).Length Then
                                            sbBuffer.Append(aTextRow(rowCount).Substring(j))
                                        Else
                                            Exit Do
                                        End If
                                        Exit Do
                                    End If
                                Else
                                    If j <= aTextRow(rowCount).Length Then
                                        sbBuffer.Append(aTextRow(rowCount).Substring(j))
                                    Else
                                        Exit Do
                                    End If
                                    Exit Do
                                End If
                            Loop

                    End Select
                End If
            Next

            ' The last partial line is appended with no trailing _nl.
            sbBuildText.Append(sbBuffer.ToString())
            sbBuffer.Length = 0
            Return (sbBuildText.ToString())
        End Function


    End Class

End Namespace
