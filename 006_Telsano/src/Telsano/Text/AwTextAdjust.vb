Option Explicit On
Option Strict On


Imports System.Text
Imports System.Text.RegularExpressions


Namespace Telsano.Text

    ''' <summary>Provides methods to enable to adjust a multi-byte character text.</summary>
    Public Class AwTextAdjust

#Region " Private Enumulations "
        Private Enum textType
            Ascii = 0
            Space = 1
            NL = 2
            Other = 3
        End Enum
#End Region

#Region " Private Variables "

        Private _newLineChar As NewLineCharType = NewLineCharType.CRLF
        Private _nl As String = ControlChars.CrLf

        Private _wordMaxLength As Integer = 20

#End Region

#Region " Public Properties "

        ''' <summary>Expression of newline charactor.</summary>
        Public Property NewLineChar() As NewLineCharType
            Get
                Return _newLineChar
            End Get

            Set(ByVal Value As NewLineCharType)
                _newLineChar = Value

                Select Case _newLineChar
                    Case NewLineCharType.CR
                        _nl = ControlChars.Cr
                    Case NewLineCharType.LF
                        _nl = ControlChars.Lf
                    Case NewLineCharType.CRLF
                        _nl = ControlChars.CrLf
                    Case Else
                        _nl = ControlChars.CrLf
                End Select
            End Set
        End Property

        ''' <summary>The maximum length of a word (space, comma, period, and so on).</summary>
        Public Property WordMaxLength() As Integer
            Get
                Return _wordMaxLength
            End Get

            Set(ByVal Value As Integer)
                _wordMaxLength = Value
            End Set
        End Property

#End Region

#Region " Public Methods "

        ''' <summary>Gets an adjusted text.</summary>
        Public Function GetAdjustedText( _
                ByVal srcText As String, _
                ByVal lineMaxLength As Integer, _
                ByVal wordWrapEnabled As Boolean, _
                ByVal deleteNewLineChar As Boolean _
                ) As String

            ' Adjusts the sub-string of specified byte count line by line
            '
            ' 1. Analyzes: Text character(Word) per line
            ' 2. Adjusts: One line per RichTextBox handles

            Dim i, prevIndex, segIndex, segLen As Integer
            Dim srcCharCount As Integer
            Dim coorSx, coorEx, coorSy, coorEy As Integer
            Dim segWordCount As Integer
            Dim curTemp, curStart As String

            ' Text Analysis
            Dim maxWordLength As Integer = _wordMaxLength

            Dim byteCount As Integer = lineMaxLength
            Dim enc As Encoding = Encoding.Default

            ' Word segment array
            Dim segWordText(srcText.Length - 1) As String
            Dim segWordType(srcText.Length - 1) As Integer
            Dim segWordLen(srcText.Length - 1) As Integer


            segWordCount = 0
            Dim sbTemp As New StringBuilder()
            Dim sbDst As New StringBuilder()

            ' Regex Init
            Dim regexAscii As New Regex("[" & _
                " " & "-" & "~" & _
                "]+")

            srcCharCount = 0
            prevIndex = 0
            segIndex = 0

            coorSy = -1
            coorSx = -1

            ' Processes each one word(text) from the head to the tail in the text data
            ' charactor by character is word, separate by character One character.

            For i = 0 To srcText.Length - 1

                curTemp = srcText.Substring(i, 1)
                If regexAscii.Match(curTemp).Value IsNot "" Then
                    ' One byte character
                    If curTemp = " " Then
                        coorEy = textType.Space
                        coorEx = 1 ' one just special
                    Else
                        coorEy = textType.Ascii
                        coorEx = 1
                    End If

                ElseIf curTemp = ControlChars.Lf OrElse curTemp = ControlChars.Cr Then
                    coorEy = textType.NL
                    coorEx = 0
                Else
                    ' Other multi-byte character
                    coorEy = textType.Other
                    coorEx = enc.GetByteCount(curTemp)
                End If


                If coorSy = -1 OrElse coorSx = -1 Then
                    coorSy = coorEy
                    coorSx = coorEx
                End If

                If coorSy <> coorEy OrElse coorSx <> coorEx Then
                    ' Stores datas in each array that the character is other than in a word
                    segWordText(srcCharCount) = srcText.Substring(prevIndex, segIndex)
                    segWordType(srcCharCount) = coorSy
                    segWordLen(srcCharCount) = coorSx
                    srcCharCount += 1

                    ' Stores a pointer
                    prevIndex = i
                    segIndex = 0

                    If i = srcText.Length - 1 Then
                        ' Stores the last character as a word by itself
                        segWordText(srcCharCount) = srcText.Substring(i)
                        segWordType(srcCharCount) = coorEy
                        segWordLen(srcCharCount) = coorEx
                        srcCharCount += 1
                    End If
                Else
                    ' Stores datas in each array that the character is in a word
                    If i = srcText.Length - 1 Then
                        segWordText(srcCharCount) = srcText.Substring(prevIndex)
                        segWordType(srcCharCount) = coorSy
                        segWordLen(srcCharCount) = coorSx
                        srcCharCount += 1

                        ' Store a pointer
                        prevIndex = i
                        segIndex = 0

                    End If
                End If

                segIndex += 1
                coorSy = coorEy
                coorSx = coorEx
            Next


            segWordCount = srcCharCount

            If byteCount < maxWordLength Then
                maxWordLength = byteCount
            End If

            If wordWrapEnabled = False Then
                maxWordLength = 1
            End If


            ' Holds a text object per one word(text) and once carriage-returned 
            ' in "sbTemp" StringBulder object and repeat.
            ' Holds a text object per one word.
            ' The one word is required to hold in "sbDst".

            For i = 0 To segWordCount - 1

                curStart = sbTemp.ToString() + segWordText(i)  ' same

                segLen = enc.GetByteCount(curStart)
                If segLen <= byteCount Then
                    If segWordType(i) = textType.NL Then
                        If deleteNewLineChar = False Then
                            sbDst.Append(sbTemp.ToString())
                            sbTemp.Length = 0
                            sbDst.Append(segWordText(i))
                        End If
                    Else
                        sbTemp.Append(segWordText(i))
                    End If
                Else

                    ' When extract the actual string length is longer than the row the maximum length

                    Select Case segWordType(i)

                        Case textType.Ascii, textType.Space
                            ' Ascii, Space, Not in the ascii
                            ' The one word can reserve in single charcater line
                            ' The previous string can reserve in field

                            If segWordText(i).Length <= maxWordLength Then
                                sbDst.Append(sbTemp.ToString() + _nl)
                                sbTemp.Length = 0
                                sbTemp.Append(segWordText(i))
                            Else

                                ' The word can not reserve in single line, the word must be cutted and insert CR before a space of the first charcater in the line.

                                Dim offset1 As Integer = byteCount - enc.GetByteCount(sbTemp.ToString())
                                Dim sum1 As Integer = 0

                                sbDst.Append(sbTemp.ToString())
                                sbTemp.Length = 0

                                sbDst.Append(segWordText(i).Substring(0, offset1) + _nl)
                                sum1 += offset1

                                While True
                                    If byteCount < (segWordText(i).Length - sum1) Then
                                        sbDst.Append(segWordText(i).Substring(sum1, byteCount) + _nl)
                                        sum1 += byteCount
                                    Else
                                        sbTemp.Append(segWordText(i).Substring(sum1))
                                        Exit While
                                    End If
                                End While

                            End If

                        Case textType.NL
                            ' New Line, space of items and lines
                            If deleteNewLineChar = False Then
                                sbDst.Append(sbTemp.ToString())
                                sbTemp.Length = 0
                                sbDst.Append(segWordText(i))
                            End If

                        Case textType.Other


                            ' Other(multibyte charactor) cut the word to the charactor's unit, and insert CR before the first charactor in the line.
                            ' The unit cutting char that was the smallest recently.

                            Dim offset As Integer
                            offset = byteCount - enc.GetByteCount(sbTemp.ToString())

                            Dim len1 As Integer = CInt(Math.Floor(offset / segWordLen(i)))
                            Dim textLen As Integer = enc.GetByteCount(segWordText(i))
                            Dim sum As Integer = 0

                            sbDst.Append(sbTemp.ToString())
                            sbTemp.Length = 0
                            sbDst.Append(segWordText(i).Substring(0, len1) + _nl)
                            sum += len1

                            While True

                                Dim remnantLen As Integer = textLen - (sum * segWordLen(i))

                                If byteCount < remnantLen Then
                                    Dim len2 As Integer = CInt(Math.Floor(byteCount / segWordLen(i)))

                                    If sum + len2 <= segWordText(i).Length Then
                                        sbDst.Append(segWordText(i).Substring(sum, len2) + _nl)
                                        sum += len2
                                        Continue While
                                    Else
                                        If sum > segWordText(i).Length Then
                                            Exit While
                                        End If

                                        sbTemp.Append(segWordText(i).Substring(sum))
                                        Exit While
                                    End If
                                Else
                                    If sum > segWordText(i).Length Then
                                        Exit While
                                    End If

                                    sbTemp.Append(segWordText(i).Substring(sum))
                                    Exit While
                                End If

                            End While

                    End Select

                End If
            Next

            sbDst.Append(sbTemp.ToString())
            sbTemp.Length = 0

            Return sbDst.ToString()
        End Function


#End Region

    End Class

End Namespace
