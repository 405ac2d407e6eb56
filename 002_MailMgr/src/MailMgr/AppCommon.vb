' Keeps process-wide settings, folder paths and data views in shared fields, and turns raw message
' files named by a Guid into a cache copy, table rows and openable attachment files.
' CreateCacheMessage rewrites a source message into the cache folder, moving attachment and HTML
' bodies into their own files named by a hash and tagging their headers with
' X-MailMgr-PartCacheId; GetSrcMessageCacheExists checks that every tagged file is still there.
' SetupMdbDataFromSrcMessage reads only the cache, so the cache must be built first, and fills
' DvMd2 and DvMd1 before saving through the matching AwDbExData objects. OpenOrSaveAttachment
' picks the encoding with GetSrcMessageEncoding, falling back to CharsetEnc, rebuilds the cache
' when needed and decodes the tagged part file. The Setup*Encoding routines turn stored index
' settings into the encoding fields that other code reads.
Imports Telsano.IO
Imports Telsano.Mail
Imports Telsano.ExEncoding
Imports Telsano.Utility.AwHash
Imports Telsano.Data
Imports System.Data
Imports System.Text
Imports System.IO

Namespace MailMgr
''' <summary>
''' Every member is Shared, so the fields act as one set of values for the whole process and the
''' methods need no instance.
''' </summary>
Public Class AppCommon
    Public Const MAILER_NAME As String = "MailMgr"

    Public Shared DataFileName As String

    ''' <summary>
    ''' Each folder path is used without a trailing separator, because the path helpers below append
    ''' "\" before the file name.
    ''' </summary>
    Public Shared AppSrcMessagePath As String
    Public Shared AppCachePath As String
    Public Shared AppWorkSpacePath As String

    Public Shared MinDate As DateTime
    ''' <summary>
    ''' SetupMdbDataFromSrcMessage stores MaxDate as text in md1_date2 when LastReceivedDate is
    ''' missing or cannot be parsed, and in md1_date3 when it is missing.
    ''' </summary>
    Public Shared MaxDate As DateTime
    Public Shared CacheKeepDays As Integer

    ''' <summary>
    ''' SetupMdbDataFromSrcMessage finds rows through DvMd1.Table.Rows.Find and
    ''' DvMd2.Table.Rows.Find, which needs a primary key on each table, then calls Update on the
    ''' matching AwDbExData to save the change.
    ''' </summary>
    Public Shared DbExDataMd1 As AwDbExData
    Public Shared DvMd1 As DataView
    Public Shared DbExDataMd2 As AwDbExData
    Public Shared DvMd2 As DataView

    Public Shared MainForm As FormMain

    Public Shared NeedControlsUpdate As Boolean

    Public Shared CryptogramKey() As Byte

    'Setting
    Public Shared FromName As String
    Public Shared FromAddress As String
    Public Shared PopServer As String
    Public Shared SmtpServer As String
    Public Shared PopUserId As String
    Public Shared PopPassword As String
    Public Shared LeaveMessage As Boolean

    'Encoding
    Public Shared LanguageIndex As Integer
    ''' <summary>
    ''' Charset names the encoding that SetupCurrentEncoding resolves into CharsetEnc; it is ignored
    ''' while LanguageIndex is 0.
    ''' </summary>
    Public Shared Charset As String
    Public Shared ContentTransferEncodingIndex As Integer
    ''' <summary>
    ''' CharsetEnc is the fallback wherever a message declares no charset that resolves, as in
    ''' GetSrcMessageCacheExists and OpenOrSaveAttachment.
    ''' </summary>
    Public Shared CharsetEnc As System.Text.Encoding
    Public Shared ContentTransferEncodingType As AwContentTransferEncodingType
    ''' <summary>
    ''' The three index fields are turned into the matching *Type fields by SetupFieldEncoding,
    ''' SetupParameterEncoding and SetupAttachmentEncoding; the type fields change only when those
    ''' routines run.
    ''' </summary>
    Public Shared FieldEncodingIndex As Integer
    Public Shared ParameterEncodingIndex As Integer
    Public Shared AttachmentEncodingIndex As Integer
    Public Shared FieldEncodingType As AwHeaderEncodingType
    Public Shared ParameterEncodingType As AwHeaderEncodingType
    Public Shared AttachmentEncodingType As AwContentTransferEncodingType

#Region "Path"

    ''' <summary>
    ''' Builds the source path from the Guid's default text form: with eml True the name ends in
    ''' ".eml", otherwise in ".tmp", so one id can name two different source files.
    ''' </summary>
    Public Shared Function GetSrcMessagePath(ByVal id As Guid, ByVal eml As Boolean) As String
        Dim newPath As String
        If eml Then
            newPath = AppSrcMessagePath & "\" & id.ToString & ".eml"
        Else
            newPath = AppSrcMessagePath & "\" & id.ToString & ".tmp"
        End If
        Return newPath
    End Function

    ''' <summary>
    ''' Uses the same name and extension rule as GetSrcMessagePath but in AppCachePath, so each
    ''' source file has exactly one cache file with a matching name.
    ''' </summary>
    Public Shared Function GetSrcMessageCachePath(ByVal id As Guid, ByVal eml As Boolean) As String
        Dim newPath As String
        If eml Then
            newPath = AppCachePath & "\" & id.ToString & ".eml"
        Else
            newPath = AppCachePath & "\" & id.ToString & ".tmp"
        End If
        Return newPath
    End Function


    ''' <summary>
    ''' Part cache files sit beside the message cache files, named by the bare id from
    ''' createCacheMessage_CreateAttachment with no extension added.
    ''' </summary>
    Public Shared Function GetSrcMessagePartCachePath(ByVal partCacheId As String) As String
        Return AppCachePath & "\" & partCacheId
    End Function

    ''' <summary>
    ''' GetSrcMessageEncoding, CreateCacheMessage, DeleteSrcMessageAttachment and
    ''' ReplaceSrcMessageHeaderFieldValue all return without doing anything when this is False.
    ''' </summary>
    Public Shared Function GetSrcMessageExists(ByVal id As Guid, ByVal eml As Boolean) As Boolean
        Dim srcPath As String = GetSrcMessagePath(id, eml)
        Return File.Exists(srcPath)
    End Function

    ''' <summary>
    ''' A cache counts as present only when the cache file exists and every part whose header
    ''' carries X-MailMgr-PartCacheId still has its part file; a single-part cache, where
    ''' PartMessages is Nothing, is judged by the cache file alone.
    ''' </summary>
    Public Shared Function GetSrcMessageCacheExists(ByVal id As Guid, ByVal eml As Boolean) As Boolean
        Dim exists As Boolean = True
        Dim srcPath As String = GetSrcMessageCachePath(id, eml)

        If Not File.Exists(srcPath) Then
            Return False
        End If

        ' The encoding is chosen exactly as OpenOrSaveAttachment chooses it before calling
        ' CreateCacheMessage, so the cache is read back with the encoding it was written in.
        Dim srcEncoding As System.Text.Encoding = GetSrcMessageEncoding(id, eml)
        If srcEncoding Is Nothing Then
            srcEncoding = CharsetEnc
        End If
        Dim srcMessage As String = AwFileProcessing.ReadText(srcPath, srcEncoding)
        Dim srcRead As New AwMessageRead(srcMessage, srcEncoding)

        ' Parts without the X-MailMgr-PartCacheId field, such as display text, are skipped; the
        ' loop stops at the first missing part file.
        If srcRead.Body.PartMessages IsNot Nothing Then
            Dim partCacheId As String
            Dim i As Integer
            For i = 0 To srcRead.Body.PartMessages.Length - 1
                partCacheId = srcRead.Body.PartMessages(i).Header.GetFieldValue("X-MailMgr-PartCacheId")
                If partCacheId <> "" Then
                    If System.IO.File.Exists(GetSrcMessagePartCachePath(partCacheId)) = False Then
                        exists = False
                        Exit For
                    End If
                End If
            Next
        End If

        Return exists
    End Function

#End Region


#Region "Encoding"

    ''' <summary>
    ''' Returns the encoding named by the message's charset parameter, or Nothing when the file is
    ''' missing, no charset is found or Encoding.GetEncoding rejects the name. The top header is
    ''' tried first; for a multipart message with no top-level charset, part headers are tried in
    ''' order and the first one carrying a charset decides.
    ''' </summary>
    Public Shared Function GetSrcMessageEncoding(ByVal id As Guid, ByVal eml As Boolean) As System.Text.Encoding
        Dim srcEncoding As System.Text.Encoding = Nothing

        Dim buffer As New StringBuilder(1024)

        Dim srcPath As String = GetSrcMessagePath(id, eml)

        If Not GetSrcMessageExists(id, eml) Then
            Return Nothing
        End If

        ' The file is read as ASCII, which turns any byte above 127 into "?"; header names and
        ' charset values are ASCII, so the parse is unaffected.
        Using sr As New StreamReader(srcPath, System.Text.Encoding.ASCII)

        While sr.Peek >= 0

            Dim line As String = sr.ReadLine()
            ' The first empty line ends the header block and is not copied; the reader is left at
            ' the start of the body, which the multipart scan below relies on.
            If line = "" Then
                Exit While
            Else
                buffer.Append(line & vbCrLf)
            End If
        End While

        Dim srcHeader As New AwHeaderRead(buffer.ToString, System.Text.Encoding.ASCII)

        ' For example "Content-Type: text/plain; charset=utf-8" gives the UTF-8 encoding, while an
        ' unrecognised name makes GetEncoding throw and the result is Nothing rather than an
        ' error.
        If srcHeader.Charset <> "" Then
            Try
                srcEncoding = System.Text.Encoding.GetEncoding(srcHeader.Charset)
            Catch
                srcEncoding = Nothing
            End Try
        ElseIf srcHeader.Boundary = "" Then
            srcEncoding = Nothing
        Else

            ' Each pass skips to the next line beginning with "--" plus the boundary and reads the
            ' part header that follows; only parts directly under the top-level boundary are
            ' examined, since nested part headers lie inside bodies that are skipped.
            While sr.Peek >= 0

                While sr.Peek >= 0

                    Dim line As String = sr.ReadLine()
                    ' StartsWith also matches the closing "--boundary--" line, after which the
                    ' header read consumes whatever follows up to a blank line or the end of the
                    ' file.
                    If line.StartsWith("--" & srcHeader.Boundary) Then
                        Exit While
                    End If
                End While

                Dim sb As New StringBuilder(1024)

                While sr.Peek >= 0

                    Dim line As String = sr.ReadLine()
                    If line = "" Then
                        Exit While
                    Else
                        sb.Append(line & vbCrLf)
                    End If
                End While

                Dim partHeader As New AwHeaderRead(sb.ToString, System.Text.Encoding.ASCII)
                If partHeader.Charset <> "" Then
                    Try
                        srcEncoding = System.Text.Encoding.GetEncoding(partHeader.Charset)
                    Catch
                        srcEncoding = Nothing
                    End Try
                    ' The first part with a charset ends the search even when GetEncoding rejected
                    ' it, so later parts are not tried.
                    Exit While
                End If
            End While
        End If
        End Using

        Return srcEncoding
    End Function

#End Region

    ''' <summary>
    ''' Writes the cache copy of a source message, overwriting any earlier one. The top header is
    ''' copied as is; a single-part body is either copied as display text or moved to a part file,
    ''' and a multipart body is rewritten by createCacheMessage_ReadPartMessage. The enc argument
    ''' decodes the source, is passed down for hashing and is the encoding the cache file is written
    ''' in.
    ''' </summary>
    Public Shared Sub CreateCacheMessage( _
    ByVal id As Guid, _
    ByVal eml As Boolean, _
    ByVal enc As Text.Encoding)

        Dim line As String = ""

        Dim contentType As String
        Dim boundary As String
        Dim charSet As String
        Dim fileName As String

        Dim srcHeaderBuilder As New StringBuilder(1024)

        Dim srcPath As String = GetSrcMessagePath(id, eml)
        Dim cachePath As String = GetSrcMessageCachePath(id, eml)
        If Not GetSrcMessageExists(id, eml) Then
            Exit Sub
        End If
        Dim sr As StreamReader = New StreamReader(srcPath, enc)

        ' Unlike GetSrcMessageEncoding, the blank line that ends the header is copied too, so the
        ' builder ends in two CRLFs; the insert at Length - 2 below depends on that.
        While sr.Peek >= 0
            line = sr.ReadLine()
            srcHeaderBuilder.Append(line & vbCrLf)
            If line = "" Then
                Exit While
            End If
        End While

        Dim srcHeader As New AwHeaderRead(srcHeaderBuilder.ToString, enc)
        contentType = srcHeader.Content_Type
        boundary = srcHeader.Boundary
        charSet = srcHeader.Charset
        fileName = srcHeader.Filename
        If fileName = "" Then
            fileName = srcHeader.Name
        End If

        If boundary = "" Then
            Dim isHtml As Boolean = contentType.Trim.ToLower.StartsWith("text/html")
            ' An HTML body without a file name gets the placeholder "html", which sends it down
            ' the attachment branch so its text also lands in a part file.
            If fileName = "" Then
                If isHtml Then
                    fileName = "html"
                Else
                    'nop
                End If
            End If

            If fileName = "" Then
                'Display Text
                While sr.Peek >= 0
                    line = sr.ReadLine
                    srcHeaderBuilder.Append(line)
                    If sr.Peek >= 0 Then
                        srcHeaderBuilder.Append(vbCrLf)
                    End If
                End While
            Else
                'Attachment Only
                Dim attachmentBuilder As New StringBuilder(1024)
                ' The body is collected with the same joining rule, no trailing CRLF, which
                ' DeleteSrcMessageAttachment repeats for a single-part message so its hash of the
                ' same body matches the stored id.
                While sr.Peek >= 0
                    line = sr.ReadLine
                    attachmentBuilder.Append(line)
                    If sr.Peek >= 0 Then
                        attachmentBuilder.Append(vbCrLf)
                    End If
                End While
                Dim partCacheId As String = createCacheMessage_CreateAttachment(attachmentBuilder.ToString, enc, charSet)
                ' Inserting before the final CRLF puts the new field after the last header field
                ' and before the blank line: "Subject: a" CRLF CRLF becomes "Subject: a" CRLF
                ' "X-MailMgr-PartCacheId: id" CRLF CRLF.
                srcHeaderBuilder.Insert(srcHeaderBuilder.Length - 2, "X-MailMgr-PartCacheId: " & partCacheId & vbCrLf)
                ' HTML is kept inline as well as in the part file; any other attachment leaves
                ' only its header in the cache.
                If isHtml Then
                    srcHeaderBuilder.Append(attachmentBuilder.ToString & vbCrLf)
                End If
            End If
        Else
            'Multi-Part
            Dim displayText As Boolean = False
            ' displayText starts False, so across the whole multipart tree the first part with no
            ' file name becomes the display text and later unnamed non-HTML parts are named
            ' "other". The same boundary is passed as root and current so the top level keeps its
            ' own delimiters.
            createCacheMessage_ReadPartMessage(sr, srcHeaderBuilder, boundary, boundary, enc, 0, displayText)
        End If

        'Write Cache (Overwrite)
        AwFileProcessing.WriteText(cachePath, enc, srcHeaderBuilder.ToString)

        'Release
        sr.Close()
        sr = Nothing

    End Sub

    ''' <summary>
    ''' Copies the parts of one multipart level from the reader into messageBuffer, recursing into
    ''' nested multiparts. Nested containers are flattened: their own headers and preambles are
    ''' dropped and their delimiters are rewritten to rootBoundary, so all leaf parts end up as
    ''' siblings under the root boundary, each tagged with X-MailMgr-NestLevel. displayTextFound is
    ''' ByRef so the first display text found anywhere in the tree is seen by every level.
    ''' </summary>
    Private Shared Sub createCacheMessage_ReadPartMessage( _
    ByVal sr As StreamReader, _
    ByVal messageBuffer As StringBuilder, _
    ByVal rootBoundary As String, _
    ByVal currentBoundary As String, _
    ByVal enc As Text.Encoding, _
    ByVal nestLevel As Integer, _
    ByRef displayTextFound As Boolean)


        Dim line As String = ""
        Dim lineBuffer As New StringBuilder(1024)

        ' The preamble up to the first exact "--" + currentBoundary line is written out only at
        ' the root level; at a nested level both the preamble and this delimiter are discarded.
        While sr.Peek >= 0
            line = sr.ReadLine
            If line = "--" & currentBoundary Then
                If rootBoundary = currentBoundary Then
                    lineBuffer.Append(line & vbCrLf)
                    messageBuffer.Append(lineBuffer.ToString())
                End If
                lineBuffer.Length = 0
                Exit While
            Else

                lineBuffer.Append(line & vbCrLf)
            End If
        End While

        While sr.Peek >= 0

            'Read Part Header
            While sr.Peek >= 0
                line = sr.ReadLine()
                If line = "" Then
                    ' The nesting depth is added as the last header field, before the blank line,
                    ' so the cache records how deep each part sat before flattening.
                    lineBuffer.Append("X-MailMgr-NestLevel: " & nestLevel.ToString & vbCrLf)
                    lineBuffer.Append(line & vbCrLf)
                    Exit While
                Else
                    lineBuffer.Append(line & vbCrLf)
                End If
            End While

            Dim partHeader As New AwHeaderRead(lineBuffer.ToString, enc)

            Dim contentType As String = partHeader.Content_Type
            Dim charSet As String = partHeader.Charset
            Dim fileName As String = partHeader.Filename

            ' A nested container's own header is discarded here; only its children, read by the
            ' recursive call, reach messageBuffer.
            If contentType.Trim.ToLower.StartsWith("multipart") Then

                lineBuffer.Length = 0
                createCacheMessage_ReadPartMessage(sr, messageBuffer, rootBoundary, partHeader.Boundary, enc, nestLevel + 1, displayTextFound)

                ' After the nested call returns, lines are skipped up to the next exact "--" +
                ' currentBoundary line, which is copied out; a closing delimiter ending in "--"
                ' does not match, so when the nested part was the last one the skip runs to the
                ' end of the stream.
                While sr.Peek >= 0
                    line = sr.ReadLine
                    If line = "--" & currentBoundary Then
                        messageBuffer.Append(line & vbCrLf)
                        Exit While
                    End If
                End While
            Else

                messageBuffer.Append(lineBuffer.ToString)
                lineBuffer.Length = 0

                Dim isHtml As Boolean = contentType.Trim.ToLower.StartsWith("text/html")
                If fileName = "" Then
                    fileName = partHeader.Name
                End If
                ' Naming order is Filename, then Name, then "html" for HTML, then "other" once
                ' display text has been seen; a part still unnamed is written inline as display
                ' text.
                If fileName = "" Then
                    If isHtml Then
                        fileName = "html"
                    End If
                    If displayTextFound Then
                        If fileName = "" Then
                            fileName = "other"
                        End If
                    End If
                End If

                'Read Body
                While sr.Peek >= 0
                    line = sr.ReadLine
                    ' Any line beginning with the delimiter ends the body, the closing one
                    ' included; each body line was stored with a CRLF, so a non-empty collected
                    ' body always ends in CRLF.
                    If line.StartsWith("--" & currentBoundary) Then
                        If rootBoundary = currentBoundary Then
                            Exit While
                        Else
                            ' Replacing the nested boundary with the root one turns "--inner" into
                            ' "--outer" and "--inner--" into "--outer--", so the flattened parts
                            ' share the root delimiters.
                            line = line.Replace(currentBoundary, rootBoundary)
                            Exit While
                        End If
                    Else
                        lineBuffer.Append(line & vbCrLf)
                    End If
                End While

                If fileName = "" Then
                    'Display Text
                    'Write
                    messageBuffer.Append(lineBuffer.ToString())
                    lineBuffer.Length = 0
                    ' Setting the flag makes every later unnamed non-HTML part, at any level, an
                    ' attachment named "other".
                    displayTextFound = True
                Else
                    'Attachment
                    'Cache
                    Dim bodyText As String = lineBuffer.ToString()
                    ' The body hashed here ends in CRLF, which is the form
                    ' DeleteSrcMessageAttachment hashes in its multipart branch when it looks for
                    ' a matching cacheId.
                    Dim partCacheId As String = createCacheMessage_CreateAttachment(bodyText, enc, charSet)

                    ' messageBuffer ends with the part header's blank line, so inserting two
                    ' characters from the end places the field inside the header; the appended
                    ' CRLF then stands for the now empty body.
                    messageBuffer.Insert(messageBuffer.Length - 2, "X-MailMgr-PartCacheId: " & partCacheId & vbCrLf)
                    messageBuffer.Append(vbCrLf)
                    If isHtml Then
                        messageBuffer.Append(bodyText & vbCrLf)
                    Else
                        'nop
                    End If

                    'Release
                    lineBuffer.Length = 0
                End If

                'Read Special Line
                If line = "--" & rootBoundary & "--" Then
                    ' At a nested level this line is the rewritten inner closing delimiter and is
                    ' dropped, so only the root level writes a closing delimiter; either way the
                    ' loop ends and control returns to the caller.
                    If rootBoundary = currentBoundary Then
                        messageBuffer.Append(line & vbCrLf)
                    End If
                    Exit While
                Else
                    ' Any other delimiter opens the next part, so it is written out and the loop
                    ' goes on to read that part's header.
                    messageBuffer.Append(line & vbCrLf)
                End If

            End If
        End While

    End Sub

    ''' <summary>
    ''' Stores an attachment body, still in its transfer encoding such as Base64 text, in a part
    ''' file and returns the file's id, a hash of the body text. When hashing with enc returns an
    ''' empty string the hash is retried with the system default encoding. The file is written in
    ''' the part's own charset when Encoding.GetEncoding accepts it, otherwise in enc.
    ''' </summary>
    Private Shared Function createCacheMessage_CreateAttachment( _
    ByVal bodyText As String, _
    ByVal enc As System.Text.Encoding, _
    ByVal charSet As String) As String
        Dim partCacheId As String = GetHashString(bodyText, enc)
        If partCacheId = "" Then
            partCacheId = GetHashString(bodyText, System.Text.Encoding.Default)
        End If
        Dim partCachePath As String = GetSrcMessagePartCachePath(partCacheId)
        If charSet <> "" Then
            Try
                Dim cancEnc As System.Text.Encoding = System.Text.Encoding.GetEncoding(charSet)
                AwFileProcessing.WriteText(partCachePath, cancEnc, bodyText)
            Catch
                AwFileProcessing.WriteText(partCachePath, enc, bodyText)
            End Try
        Else
            AwFileProcessing.WriteText(partCachePath, enc, bodyText)
        End If
        Return partCacheId
    End Function

    ''' <summary>
    ''' Removes from the source message the first part whose name equals filename and whose body
    ''' hashes to cacheId, rewriting the file in place. Kept parts are re-emitted in order; when one
    ''' part or none is left, the multipart wrapper is dropped and that part's header and body
    ''' become the message's own. The file is written only if a match was found, and its last write
    ''' time is put back afterwards.
    ''' </summary>
    Public Shared Sub DeleteSrcMessageAttachment( _
    ByVal id As Guid, _
    ByVal eml As Boolean, _
    ByVal enc As System.Text.Encoding, _
    ByVal filename As String, _
    ByVal cacheId As String)

        Dim baseHeaderBuilder As New StringBuilder(1024)
        Dim oldHeaderBuilder As New StringBuilder(1024)
        Dim targetBodyBuilder As New StringBuilder(1024)
        Dim newBodyBuilder As New StringBuilder(1024)
        Dim resultBuilder As New StringBuilder(1024)

        Dim targetHeader As String = ""
        Dim targetBody As String = ""

        Dim srcPath As String = GetSrcMessagePath(id, eml)
        Dim found As Boolean = False
        Dim attachedNum As Integer = 0

        If Not GetSrcMessageExists(id, eml) Then
            Exit Sub
        End If

        Dim sr As StreamReader = New StreamReader(srcPath, enc)

        While sr.Peek >= 0
            Dim line As String = sr.ReadLine
            If line = "" Then
                Exit While
            Else
                baseHeaderBuilder.Append(line & vbCrLf)
            End If
        End While

        ' Filename is tried first; the Content-Type name parameter is read through
        ' GetParameterValue only when it is empty.
        Dim baseHeader As New AwHeaderRead(baseHeaderBuilder.ToString, enc)
        Dim boundary As String = baseHeader.Boundary
        Dim baseFileName As String = baseHeader.Filename
        If baseFileName = "" Then
            Dim name As String = AwMessageProcessing.GetParameterValue(baseHeader.Content_Type, "name")
            If name <> "" Then
                baseFileName = name
            End If
        End If

        baseHeader = Nothing

        ' A single-part message is changed only when its whole body is the attachment, its name
        ' matches and its hash equals cacheId.
        If boundary = "" Then
            If baseFileName = filename Then
                ' Lines are rejoined without a trailing CRLF, the same form CreateCacheMessage
                ' hashed for a single-part attachment, so equal bodies give equal ids.
                While sr.Peek >= 0
                    Dim line As String = sr.ReadLine
                    If sr.Peek >= 0 Then
                        newBodyBuilder.Append(line & vbCrLf)
                    Else
                        newBodyBuilder.Append(line)
                    End If
                End While

                Dim bodyText As String = newBodyBuilder.ToString
                Dim pickedCacheId As String = GetHashString(bodyText, enc)

                If pickedCacheId = "" Then
                    pickedCacheId = GetHashString(bodyText, System.Text.Encoding.Default)
                End If

                If pickedCacheId = cacheId Then
                    ' The header is rebuilt as a plain-text one: Content-Type becomes
                    ' "text/plain;", Content-Transfer-Encoding and Content-Disposition are
                    ' dropped, and the body is emptied, leaving a message with no content.
                    Dim fieldArray() As String = AwMessageProcessing.ConvertToFieldArray(baseHeaderBuilder.ToString)
                    baseHeaderBuilder.Length = 0
                    newBodyBuilder.Length = 0
                    For i As Integer = 0 To fieldArray.Length - 1
                        If fieldArray(i).StartsWith("Content-Type") Then
                            baseHeaderBuilder.Append("Content-Type: text/plain;" & vbCrLf)
                        ElseIf fieldArray(i).StartsWith("Content-Transfer-Encoding") Then
                            'nop
                        ElseIf fieldArray(i).StartsWith("Content-Disposition") Then
                            'nop
                        ElseIf fieldArray(i) = "" Then
                            'nop
                        Else
                            baseHeaderBuilder.Append(fieldArray(i) & vbCrLf)
                        End If
                    Next
                    found = True
                End If
            End If
        Else
            'Multi-Part

            Dim firstRootLine As String = ""

            ' The preamble before the first delimiter is kept as the start of the new body.
            While sr.Peek >= 0
                Dim line As String = sr.ReadLine
                If line = "--" & boundary Then
                    Exit While
                Else
                    newBodyBuilder.Append(line & vbCrLf)
                End If
            End While

            While sr.Peek >= 0
                oldHeaderBuilder.Length = 0
                targetBodyBuilder.Length = 0

                While sr.Peek >= 0
                    Dim line As String = sr.ReadLine
                    If line = "" Then
                        Exit While
                    Else
                        oldHeaderBuilder.Append(line & vbCrLf)
                    End If
                End While

                Dim partHeader As New AwHeaderRead(oldHeaderBuilder.ToString, enc)

                Dim partFileName As String = partHeader.Filename
                If partFileName = "" Then
                    Dim name As String = AwMessageProcessing.GetParameterValue(partHeader.Content_Type, "name")
                    If name <> "" Then
                        partFileName = name
                    End If
                End If

                partHeader = Nothing

                ' A part with the target name is hashed only while no match has been found; once a
                ' part has been removed, later parts with the same name are kept.
                If partFileName = filename AndAlso Not found Then
                    While sr.Peek >= 0
                        Dim line As String = sr.ReadLine
                        If line.StartsWith("--" & boundary) Then
                            firstRootLine = line
                            Exit While
                        End If
                        targetBodyBuilder.Append(line & vbCrLf)
                    End While

                    Dim partBody As String = targetBodyBuilder.ToString
                    ' Trimming LF and then CR removes the CRLF that preceded the next delimiter,
                    ' so a kept part is re-emitted with a single CRLF before the delimiter written
                    ' for the next part.
                    partBody = partBody.TrimEnd(ControlChars.Lf)
                    partBody = partBody.TrimEnd(ControlChars.Cr)

                    ' The hash uses the untrimmed text, each line plus CRLF, the same form
                    ' createCacheMessage_ReadPartMessage hashed, so it can match a stored id; the
                    ' trimmed partBody is used only when the part is kept.
                    Dim pickedId As String = GetHashString(targetBodyBuilder.ToString, enc)
                    If pickedId = "" Then
                        pickedId = GetHashString(targetBodyBuilder.ToString, System.Text.Encoding.Default)
                    End If

                    If pickedId = cacheId Then
                        found = True
                    Else
                        newBodyBuilder.Append("--" & boundary & vbCrLf)
                        newBodyBuilder.Append(oldHeaderBuilder.ToString)
                        newBodyBuilder.Append(vbCrLf)
                        newBodyBuilder.Append(partBody & vbCrLf)
                        ' targetHeader and targetBody always hold the last kept part, which the
                        ' collapse below uses when it is the only one left.
                        targetHeader = oldHeaderBuilder.ToString
                        targetBody = partBody
                        attachedNum += 1
                    End If
                Else
                    While sr.Peek >= 0
                        Dim line As String = sr.ReadLine
                        If line.StartsWith("--" & boundary) Then
                            firstRootLine = line
                            Exit While
                        Else
                            targetBodyBuilder.Append(line & vbCrLf)
                        End If
                    End While

                    Dim partBody As String = targetBodyBuilder.ToString
                    partBody = partBody.TrimEnd(ControlChars.Lf)
                    partBody = partBody.TrimEnd(ControlChars.Cr)

                    newBodyBuilder.Append("--" & boundary & vbCrLf)
                    newBodyBuilder.Append(oldHeaderBuilder.ToString)
                    newBodyBuilder.Append(vbCrLf)
                    newBodyBuilder.Append(partBody & vbCrLf)
                    targetHeader = oldHeaderBuilder.ToString
                    targetBody = partBody
                    attachedNum += 1
                End If

                ' Reading stops at the closing delimiter only after at least one part has been
                ' kept; the delimiter is copied so the rewritten body still ends with it.
                If attachedNum > 0 AndAlso firstRootLine = "--" & boundary & "--" Then
                    newBodyBuilder.Append(firstRootLine & vbCrLf)
                    Exit While
                End If
            End While

            ' With one part left, for example a text part after a PDF was removed, the top
            ' Content-Type line is replaced by that part's whole header and the body becomes its
            ' text, dropping the preamble and delimiters; with none left targetHeader is empty, so
            ' the message ends up with no Content-Type and an empty body.
            If attachedNum <= 1 Then
                Dim fieldArray() As String = AwMessageProcessing.ConvertToFieldArray(baseHeaderBuilder.ToString)
                baseHeaderBuilder.Length = 0
                newBodyBuilder.Length = 0
                For i As Integer = 0 To fieldArray.Length - 1
                    If fieldArray(i).StartsWith("Content-Type") Then
                        baseHeaderBuilder.Append(targetHeader)
                    ElseIf fieldArray(i).StartsWith("Content-Transfer-Encoding") Then
                        'nop
                    ElseIf fieldArray(i).StartsWith("Content-Disposition") Then
                        'nop
                    ElseIf fieldArray(i) = "" Then
                        'nop
                    Else
                        baseHeaderBuilder.Append(fieldArray(i) & vbCrLf)
                    End If
                Next
                newBodyBuilder.Append(targetBody)
            End If

        End If

        'Result Buffer
        resultBuilder.Append(baseHeaderBuilder.ToString)
        resultBuilder.Append(vbCrLf)
        resultBuilder.Append(newBodyBuilder.ToString)

        'Release
        sr.Close()
        sr = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

        'Write Source
        If found Then
            ' Restoring the previous last write time keeps the date that
            ' SetupMdbDataFromSrcMessage stores in md1_date3 from moving when an attachment is
            ' removed.
            Dim srcLastWriteTime As DateTime = System.IO.File.GetLastWriteTime(srcPath)
            Dim sw As StreamWriter = New StreamWriter(srcPath, False, enc)
            sw.Write(resultBuilder.ToString)
            sw.Close()
            sw = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            System.IO.File.SetLastWriteTime(srcPath, srcLastWriteTime)
        End If
    End Sub

    ''' <summary>
    ''' Replaces the first header line that starts with targetField by "targetField: newValue" and
    ''' drops its continuation lines, those starting with a space or tab. Matching is a
    ''' case-sensitive prefix test, so "To" would also match a field such as "Token". When the blank
    ''' line comes first, the rest is copied and no field is added. The file is always rewritten,
    ''' and unlike DeleteSrcMessageAttachment its last write time is not restored.
    ''' </summary>
    Public Shared Sub ReplaceSrcMessageHeaderFieldValue( _
    ByVal id As Guid, _
    ByVal eml As Boolean, _
    ByVal enc As Text.Encoding, _
    ByVal targetField As String, _
    ByVal newValue As String)

        Dim line As String

        Dim headerBuilder As New StringBuilder(1024)

        Dim srcPath As String = GetSrcMessagePath(id, eml)

        'Read Source
        If Not GetSrcMessageExists(id, eml) Then
            Exit Sub
        End If
        Dim sr As StreamReader = New StreamReader(srcPath, enc)

        While sr.Peek >= 0
            line = sr.ReadLine()
            If line.StartsWith(targetField) Then
                headerBuilder.Append(targetField & ": " & newValue & vbCrLf)
                While sr.Peek >= 0
                    line = sr.ReadLine()
                    If line.StartsWith(" ") Then
                        'nop
                    ElseIf line.StartsWith(vbTab) Then
                        'nop
                    Else
                        ' The first line that is not a continuation ends the old value; it and the
                        ' rest of the file are copied unchanged, which also empties the reader and
                        ' ends both loops.
                        headerBuilder.Append(line & vbCrLf)
                        headerBuilder.Append(sr.ReadToEnd)
                    End If
                End While
            ElseIf line = "" Then
                ' Reaching the blank line means the header has ended; copying the remainder here
                ' keeps body lines from being tested against targetField.
                headerBuilder.Append(vbCrLf)
                headerBuilder.Append(sr.ReadToEnd)
            Else
                headerBuilder.Append(line & vbCrLf)
            End If
        End While

        'Release
        sr.Close()
        sr = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

        'Write Source
        Dim sw As StreamWriter = New StreamWriter(srcPath, False, enc)
        sw.Write(headerBuilder.ToString)
        sw.Close()
        sw = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' Decodes the attachment into the workspace folder and opens it with the associated program.
    ''' </summary>
    Public Shared Sub OpenAttachment(ByVal id As Guid, ByVal eml As Boolean, ByVal lviTag As AppPartMessageListViewItemTag)
        OpenOrSaveAttachment(id, eml, lviTag, True)
    End Sub

    ''' <summary>
    ''' Decodes the attachment into the workspace folder and moves it to a place the user picks.
    ''' </summary>
    Public Shared Sub SaveAttachment(ByVal id As Guid, ByVal eml As Boolean, ByVal lviTag As AppPartMessageListViewItemTag)
        OpenOrSaveAttachment(id, eml, lviTag, False)
    End Sub

    ''' <summary>
    ''' Builds the DvMd2 row, holding display text plus tab-separated lists of type, file name,
    ''' transfer encoding and cache id for each listed attachment, and the DvMd1 row of header,
    ''' date, size and flag columns, inserting or updating each by id and saving it through its
    ''' AwDbExData. It reads the cache file, not the source, so CreateCacheMessage must have run
    ''' with the same enc; the source path is used only for size and last write time.
    ''' </summary>
    Public Shared Sub SetupMdbDataFromSrcMessage( _
    ByVal id As Guid, _
    ByVal eml As Boolean, _
    ByVal enc As Text.Encoding, _
    ByVal nodeId As Guid)

        Dim contentType As String = ""
        Dim lrdCacheId As String = ""

        Dim ltSnd As New System.Text.StringBuilder
        Dim ltFn As New System.Text.StringBuilder
        Dim ltCte As New System.Text.StringBuilder
        Dim ltCId As New System.Text.StringBuilder

        Dim contentTypes As String = ""
        Dim filename As String = ""
        Dim contentEncoding As String = ""
        Dim cacheIds As String = ""
        Dim snCte As String = ""
        Dim snFn As String = ""
        Dim lrCTe As String = ""
        Dim lrFn As String = ""

        Dim snd_cnt As Integer = 0


        'Message File
        Dim path As String = GetSrcMessagePath(id, eml)
        Dim cachePath As String = GetSrcMessageCachePath(id, eml)
        Dim cacheContent As String = AwFileProcessing.ReadText(cachePath, enc)
        Dim cacheRead As New AwMessageRead(cacheContent, enc)

        If cacheRead.Body.PartMessages Is Nothing Then

            'Not multipart

            Dim ctlist As String

            ctlist = cacheRead.Header.GetFieldValue("Content-Type")
            ' Only the media type is kept, lower-cased: "Text/HTML; charset=utf-8" becomes
            ' "text/html".
            contentType = ctlist.Split(";"c)(0).Trim.ToLower

            lrFn = cacheRead.Header.Filename
            If lrFn = "" Then
                lrFn = cacheRead.Header.Name
            End If
            If lrFn = "" Then
                If contentType = "text/html" Then
                    ' An unnamed HTML body gets the generated name "1-HTML.htm", matching the
                    ' "html" placeholder CreateCacheMessage used to move it into a part file.
                    lrFn = GetFileNameFromContentType(contentType, 1)
                End If
            End If


            lrCTe = cacheRead.Header.GetFieldValue("Content-Transfer-Encoding")
            lrdCacheId = cacheRead.Header.GetFieldValue("X-MailMgr-PartCacheId")

            ' A part is listed only when it has both a name and a part cache id, and all four
            ' lists are appended together, so they stay aligned entry by entry.
            If lrFn <> "" AndAlso lrdCacheId <> "" Then
                ltSnd.Append(contentType & vbTab)
                ltFn.Append(lrFn & vbTab)
                ltCte.Append(lrCTe & vbTab)
                ltCId.Append(lrdCacheId & vbTab)
            End If

            ' snd_cnt counts only names found in the header, so generated names such as
            ' "1-HTML.htm" do not set md1_attachment.
            If cacheRead.Header.Filename <> "" OrElse cacheRead.Header.Name <> "" Then
                snd_cnt += 1
            End If

        Else

            'Multipart

            Dim displayTextAppearedRootLv1 As Boolean = False
            Dim htmlCount As Integer = 0

            For i As Integer = 0 To cacheRead.Body.PartMessages.Length - 1

                Dim ctlist As String

                ctlist = cacheRead.Body.PartMessages(i).Header.GetFieldValue("Content-Type")
                contentType = ctlist.Split(";"c)(0).Trim.ToLower
                snFn = cacheRead.Body.PartMessages(i).Header.Filename
                If snFn = "" Then
                    snFn = cacheRead.Body.PartMessages(i).Header.Name
                End If
                ' htmlCount numbers every generated name, so an unnamed HTML part gets
                ' "1-HTML.htm" and a later unnamed text/plain part after the display text gets
                ' "2-text-plain.txt".
                If snFn = "" AndAlso contentType = "text/html" Then
                    htmlCount += 1
                    snFn = GetFileNameFromContentType(contentType, htmlCount)
                End If

                If snFn = "" Then
                    ' This mirrors the "other" rule in createCacheMessage_ReadPartMessage: once an
                    ' unlisted part has been seen, further unnamed parts are treated as
                    ' attachments.
                    If displayTextAppearedRootLv1 Then
                        htmlCount += 1
                        snFn = GetFileNameFromContentType(contentType, htmlCount)
                    End If
                End If

                snCte = cacheRead.Body.PartMessages(i).Header.GetFieldValue("Content-Transfer-Encoding")
                lrdCacheId = cacheRead.Body.PartMessages(i).Header.GetFieldValue("X-MailMgr-PartCacheId")

                If snFn <> "" AndAlso lrdCacheId <> "" Then
                    ltSnd.Append(contentType & vbTab)
                    ltFn.Append(snFn & vbTab)
                    ltCte.Append(snCte & vbTab)
                    ltCId.Append(lrdCacheId & vbTab)
                Else
                    ' Any part that is not listed, whether display text or a named part without a
                    ' cache id, sets the flag.
                    displayTextAppearedRootLv1 = True
                End If

                If cacheRead.Body.PartMessages(i).Header.Filename <> "" OrElse cacheRead.Body.PartMessages(i).Header.Name <> "" Then
                    snd_cnt += 1
                End If

            Next i

        End If

        'Message Body Table
        If ltSnd.Length > 0 Then
            ' Each list ends in a tab, which is cut off: "text/html" TAB "image/png" TAB becomes
            ' "text/html" TAB "image/png"; an empty builder leaves the value as "".
            contentTypes = ltSnd.ToString(0, ltSnd.Length - 1)
        End If
        If ltFn.Length > 0 Then
            filename = ltFn.ToString(0, ltFn.Length - 1)
        End If
        If ltCte.Length > 0 Then
            contentEncoding = ltCte.ToString(0, ltCte.Length - 1)
        End If
        If ltCId.Length > 0 Then
            cacheIds = ltCId.ToString(0, ltCId.Length - 1)
        End If


        ' Rows.Find looks the Guid up in the table's primary key, so an existing row is updated in
        ' place instead of a duplicate being added.
        Dim md2_dr As DataRow = DvMd2.Table.Rows.Find(id)
        If md2_dr Is Nothing Then
            md2_dr = DvMd2.Table.NewRow()
            md2_dr.BeginEdit()
            md2_dr("md2_id") = id
            md2_dr("md2_text") = cacheRead.Body.DisplayText
            md2_dr("md2_type") = contentTypes
            md2_dr("md2_filename") = filename
            md2_dr("md2_encoding") = contentEncoding
            md2_dr("md2_cacheid") = cacheIds
            md2_dr.EndEdit()
            DvMd2.Table.Rows.Add(md2_dr)
        Else
            md2_dr.BeginEdit()
            md2_dr("md2_text") = cacheRead.Body.DisplayText
            md2_dr("md2_type") = contentTypes
            md2_dr("md2_filename") = filename
            md2_dr("md2_encoding") = contentEncoding
            md2_dr("md2_cacheid") = cacheIds
            md2_dr.EndEdit()
        End If
        DbExDataMd2.Update()


        Dim fromList As String
        Dim senderList As String
        Dim replyToList As String
        Dim toList As String
        Dim ccList As String
        Dim bccList As String
        Dim subjectText As String
        Dim sendDateParam As String
        Dim lastReceivedDateParam As String
        Dim fileLastWriteDateParam As String
        Dim attachmentFlag As Boolean
        Dim lastReceivedDateExists As Boolean
        Dim md1_dr As DataRow

        'Header
        fromList = cacheRead.Header.From
        senderList = cacheRead.Header.Sender
        replyToList = cacheRead.Header.Reply_To
        toList = cacheRead.Header.To
        ccList = cacheRead.Header.Cc
        bccList = cacheRead.Header.Bcc
        subjectText = cacheRead.Header.Subject
        ' A missing Date header, or one GetLocalDateTime cannot parse, is recorded as the current
        ' time; every date is stored as DateTime.ToString text in the current culture.
        If cacheRead.Header.Date <> "" Then
            Try
                sendDateParam = GetLocalDateTime(cacheRead.Header.Date).ToString
            Catch ex As Exception
                sendDateParam = DateTime.Now.ToString
            End Try
        Else
            sendDateParam = DateTime.Now.ToString
        End If

        ' When LastReceivedDate cannot be parsed it falls back to MaxDate, but the source's last
        ' write time is still recorded and the message still takes the received branch below.
        If cacheRead.Header.LastReceivedDate <> "" Then
            Try
                lastReceivedDateParam = GetLocalDateTime(cacheRead.Header.LastReceivedDate).ToString
            Catch ex As Exception
                lastReceivedDateParam = AppCommon.MaxDate.ToString
            End Try
            fileLastWriteDateParam = AwFileProcessing.GetLastWriteTime(path).ToString
            lastReceivedDateExists = True
        Else
            ' With no LastReceivedDate both date columns hold MaxDate and the new row takes the
            ' opened and editable branch below.
            lastReceivedDateParam = AppCommon.MaxDate.ToString
            fileLastWriteDateParam = AppCommon.MaxDate.ToString
            lastReceivedDateExists = False
        End If

        If snd_cnt > 0 Then
            attachmentFlag = True
        Else
            attachmentFlag = False
        End If

        md1_dr = DvMd1.Table.Rows.Find(id)

        If md1_dr Is Nothing Then
            md1_dr = DvMd1.Table.NewRow()
            md1_dr.BeginEdit()
            md1_dr("md1_id") = id
            md1_dr("md1_from") = fromList
            md1_dr("md1_sender") = senderList
            md1_dr("md1_replyto") = replyToList
            md1_dr("md1_to") = toList
            md1_dr("md1_cc") = ccList
            md1_dr("md1_bcc") = bccList
            md1_dr("md1_subject") = subjectText
            md1_dr("md1_messageid") = cacheRead.Header.Message_Id
            md1_dr("md1_inreplyto") = cacheRead.Header.In_Reply_To
            md1_dr("md1_references") = cacheRead.Header.References
            md1_dr("md1_date1") = sendDateParam
            md1_dr("md1_date2") = lastReceivedDateParam
            md1_dr("md1_date3") = fileLastWriteDateParam
            md1_dr("md1_size") = AwFileProcessing.GetSize(path)
            md1_dr("md1_attachment") = attachmentFlag

            ' Messages with a LastReceivedDate start unopened and can be neither edited nor sent;
            ' the rest start opened and editable, and are sendable only when nodeId equals
            ' AppSystemNodeId.Send, otherwise md1_permitsend keeps the column default.
            If lastReceivedDateExists Then
                md1_dr("md1_opened") = False
                md1_dr("md1_permitedit") = False
                md1_dr("md1_permitsend") = False
            Else
                md1_dr("md1_opened") = True
                md1_dr("md1_permitedit") = True
                If nodeId = AppSystemNodeId.Send Then
                    md1_dr("md1_permitsend") = True
                End If
            End If

            md1_dr("md1_nodeid") = nodeId
            md1_dr.EndEdit()
            DvMd1.Table.Rows.Add(md1_dr)
        Else
            ' An existing row keeps its md1_opened and permission values; only header data, dates,
            ' size, attachment flag and node are refreshed.
            md1_dr.BeginEdit()
            md1_dr("md1_from") = fromList
            md1_dr("md1_sender") = senderList
            md1_dr("md1_replyto") = replyToList
            md1_dr("md1_to") = toList
            md1_dr("md1_cc") = ccList
            md1_dr("md1_bcc") = bccList
            md1_dr("md1_subject") = subjectText
            md1_dr("md1_messageid") = cacheRead.Header.Message_Id
            md1_dr("md1_inreplyto") = cacheRead.Header.In_Reply_To
            md1_dr("md1_references") = cacheRead.Header.References
            md1_dr("md1_date1") = sendDateParam
            md1_dr("md1_date2") = lastReceivedDateParam
            md1_dr("md1_date3") = fileLastWriteDateParam
            md1_dr("md1_size") = AwFileProcessing.GetSize(path)
            md1_dr("md1_attachment") = attachmentFlag
            md1_dr("md1_nodeid") = nodeId
            md1_dr.EndEdit()
        End If

        DbExDataMd1.Update()
    End Sub


    ''' <summary>
    ''' Converts mail-header date text to local time. The day, month, year and time are cut out with
    ''' a regex and parsed; the first "+" or "-" followed by two or four digits gives the zone
    ''' offset. Only whole hours count, plus half an hour when the minutes are "30", so "+0545" is
    ''' read as 5 hours. Any parse failure is rethrown to the caller.
    ''' </summary>
    Public Shared Function GetLocalDateTime(ByVal srcDateText As String) As DateTime
        Try
            Dim otherDate As DateTime

            Dim matchString As String = "(?i)\d{1,2}\s+(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+(\d{4}|\d{2})\s+\d{2}:\d{2}(:\d{2})?"
            Dim re As New System.Text.RegularExpressions.Regex(matchString)
            Dim mc As System.Text.RegularExpressions.Match = re.Match(srcDateText)
            ' When no date is found mc.Value is "", so DateTime.Parse throws and the Catch
            ' rethrows it.
            otherDate = DateTime.Parse(mc.Value)

            matchString = "(\+|-)(\d{4}|\d{2})"
            re = New System.Text.RegularExpressions.Regex(matchString)
            mc = re.Match(srcDateText)

            Dim ot As String = mc.Value
            Dim ohd As String
            Dim omd As String
            Dim ohm As Double = 0

            If ot <> "" Then
                ohd = ot.Substring(0, 1)
                omd = ot.Substring(1, 2)
                ohm = Double.Parse(Integer.Parse(omd).ToString)
                If ot.Length = 5 Then
                    Dim omi As String = ot.Substring(3, 2)
                    If omi = "30" Then
                        ohm = ohm + 0.5
                    End If
                End If
                ' A positive zone is ahead of UTC, so its hours are subtracted: "10:00 +0930"
                ' gives 10:00 minus 9.5 hours, which is 00:30 UTC.
                If ohd = "+" Then
                    ohm *= -1
                End If
            End If

            Dim otherDateGMT As DateTime = otherDate.AddHours(ohm)
            ' The local offset is taken for the current moment, not for the message date; in a
            ' zone at UTC+1, 00:30 UTC becomes 01:30.
            Dim relatedOffset As TimeSpan = System.TimeZone.CurrentTimeZone.GetUtcOffset(System.DateTime.Now)
            Dim otherDaoOffset As DateTime = otherDateGMT.Add(relatedOffset)

            Return otherDaoOffset

        Catch ex As Exception
            Throw
        End Try
    End Function


    ''' <summary>
    ''' Builds a placeholder name for an unnamed part, numbered by fileNum. Any value containing
    ''' "text/html" gives e.g. "1-HTML.htm"; otherwise the media type up to the first space or ";"
    ''' has "/" replaced by "-" and gets ".txt", so "image/png; x" with 2 gives "2-image-png.txt"
    ''' and an empty value gives "2-file.txt".
    ''' </summary>
    Public Shared Function GetFileNameFromContentType( _
    ByVal contentTypeValue As String, _
    ByVal fileNum As Integer) As String

        Dim calculatedFileName As String = ""
        If contentTypeValue.IndexOf("text/html") >= 0 Then
            calculatedFileName = fileNum.ToString & "-" & "HTML" & ".htm"
        Else
            Dim src As String = contentTypeValue.Trim
            src = src.Split(" "c)(0)
            src = src.Split(";"c)(0)
            src = src.Replace("/", "-")
            If src = "" Then
                src = "file"
            End If
            calculatedFileName = fileNum.ToString & "-" & src & ".txt"
        End If

        Return calculatedFileName
    End Function

    ''' <summary>
    ''' LanguageIndex 0 forces ASCII with 7bit transfer encoding and ignores Charset and
    ''' ContentTransferEncodingIndex. Otherwise Charset is resolved, with ASCII as fallback when
    ''' GetEncoding rejects it, and index 0 to 3 selects 7bit, 8bit, Base64 or quoted-printable,
    ''' with 7bit for any other index.
    ''' </summary>
    Public Shared Sub SetupCurrentEncoding()
        If LanguageIndex = 0 Then
            CharsetEnc = System.Text.Encoding.ASCII
            ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
        Else
            Try
                CharsetEnc = System.Text.Encoding.GetEncoding(Charset)
            Catch
                CharsetEnc = System.Text.Encoding.ASCII
            End Try

            Select Case ContentTransferEncodingIndex
                Case 0
                    ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
                Case 1
                    ContentTransferEncodingType = AwContentTransferEncodingType.EightBit
                Case 2
                    ContentTransferEncodingType = AwContentTransferEncodingType.Base64
                Case 3
                    ContentTransferEncodingType = AwContentTransferEncodingType.Quoted_Printable
                Case Else
                    ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Indexes 0 and 1 both give B encoding and 2 gives Q; any other value leaves FieldEncodingType
    ''' unchanged because there is no Case Else.
    ''' </summary>
    Public Shared Sub SetupFieldEncoding()
        Select Case FieldEncodingIndex
            Case 0
                FieldEncodingType = AwHeaderEncodingType.B
            Case 1
                FieldEncodingType = AwHeaderEncodingType.B
            Case 2
                FieldEncodingType = AwHeaderEncodingType.Q
        End Select
    End Sub

    ''' <summary>
    ''' Indexes 0 and 3 both give RFC2231, 1 gives B and 2 gives Q; other values leave
    ''' ParameterEncodingType as it was.
    ''' </summary>
    Public Shared Sub SetupParameterEncoding()
        Select Case ParameterEncodingIndex
            Case 0
                ParameterEncodingType = AwHeaderEncodingType.RFC2231
            Case 1
                ParameterEncodingType = AwHeaderEncodingType.B
            Case 2
                ParameterEncodingType = AwHeaderEncodingType.Q
            Case 3
                ParameterEncodingType = AwHeaderEncodingType.RFC2231
        End Select
    End Sub

    ''' <summary>
    ''' Indexes 0 and 1 give Base64 and 2 gives quoted-printable; other values leave
    ''' AttachmentEncodingType as it was.
    ''' </summary>
    Public Shared Sub SetupAttachmentEncoding()
        Select Case AttachmentEncodingIndex
            Case 0, 1
                AttachmentEncodingType = AwContentTransferEncodingType.Base64
            Case 2
                AttachmentEncodingType = AwContentTransferEncodingType.Quoted_Printable
        End Select
    End Sub

#Region "Open Save Attachment"


    ''' <summary>
    ''' Shared body of OpenAttachment and SaveAttachment. It makes sure the cache and part files
    ''' exist, decodes the part file named by lviTag.CacheId according to lviTag.Encoding, writes
    ''' the bytes to AppWorkSpacePath under a converted form of lviTag.FileName, then either starts
    ''' the file with its associated program or moves it where the user chooses. A missing source, a
    ''' decode error and an open error are reported with a message box rather than thrown.
    ''' </summary>
    Private Shared Sub OpenOrSaveAttachment(ByVal id As Guid, ByVal eml As Boolean, _
    ByVal lviTag As AppPartMessageListViewItemTag, ByVal isOpenMode As Boolean)

        Cursor.Current = Cursors.WaitCursor

        If Not GetSrcMessageExists(id, eml) Then
            Dim msg As String
            msg = "The source message is not found.    "
            MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' The encoding is chosen the same way as in GetSrcMessageCacheExists, so the cache check,
        ' the cache build and the reads below agree.
        Dim enc As Text.Encoding = GetSrcMessageEncoding(id, eml)
        If enc Is Nothing Then
            enc = CharsetEnc
        End If

        'Msg
        Dim decodedBytes() As Byte = Nothing

        'Cache
        If Not GetSrcMessageCacheExists(id, eml) Then
            ' CreateCacheMessage runs when the cache file or any tagged part file is gone, and
            ' rewrites the cache and its part files.
            CreateCacheMessage(id, eml, enc)
        End If

        Dim cachePath As String = GetSrcMessagePartCachePath(lviTag.CacheId)

        Try

            Select Case lviTag.Encoding.ToLower
                Case "base64"
                    ' Base64 and quoted-printable part files hold ASCII text and are decoded back
                    ' to the original bytes; Convert.FromBase64String ignores the line breaks in
                    ' the stored text. Any other encoding, such as 7bit or 8bit, is read as text
                    ' in enc and turned back into bytes with enc.
                    decodedBytes = System.Convert.FromBase64String(AwFileProcessing.ReadText(cachePath, System.Text.Encoding.ASCII))
                Case "quoted-printable"
                    Dim quotedPrintable As New AwQuotedPrintable
                    decodedBytes = quotedPrintable.DecodeToBytes(AwFileProcessing.ReadText(cachePath, System.Text.Encoding.ASCII))
                Case Else
                    decodedBytes = enc.GetBytes(AwFileProcessing.ReadText(cachePath, enc))
            End Select
        Catch
            Dim msg As String
            msg = "Cannot decode a message.    "
            MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Cursor.Current = Cursors.Default
            Exit Sub
        End Try

        'Work

        'File Name
        Dim fileName As String = AwFileProcessing.ConvertToAllowedFileName(lviTag.FileName)
        ' The attachment name passes through ConvertToAllowedFileName before it is joined to the
        ' workspace folder.
        Dim workFilePath As String = AppWorkSpacePath & "\" & fileName

        Dim succeeded As Boolean = AwFileProcessing.WriteBytes(workFilePath, decodedBytes)

        ' If the write fails under the attachment's name, a new Guid name with the same extension
        ' is used, so "report.pdf" becomes "{guid}.pdf"; ".txt" is used when GetExtension throws.
        If Not succeeded Then
            Dim ext As String = ""
            Try
                ext = System.IO.Path.GetExtension(workFilePath)
            Catch
                ext = ".txt"
            End Try
            workFilePath = AppWorkSpacePath & "\" & System.Guid.NewGuid.ToString & ext
            AwFileProcessing.WriteBytes(workFilePath, decodedBytes)
        End If

        If isOpenMode Then
            Try
                ' Process.Start with a file path opens it through the shell with the program
                ' associated with its extension.
                System.Diagnostics.Process.Start(workFilePath)
            Catch
                Dim msg As String
                msg = "Cannot open a file.    "
                MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        Else
            ' The work file path is offered as the default; cancelling returns "" and leaves the
            ' file in the workspace folder.
            Dim specifiedFilePath As String = AwFileDialog.GetSaveFileName("Save", "", workFilePath, "")
            If specifiedFilePath <> "" Then
                AwFileProcessing.Move(workFilePath, specifiedFilePath)
            End If
        End If


        Cursor.Current = Cursors.Default

    End Sub

#End Region

End Class
End Namespace
