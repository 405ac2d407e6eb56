' Holds shared application state and the routines that work on raw message files, which are stored
' as GUID-named .eml or .tmp files. The state covers folder paths, account and encoding settings,
' data views and forms. CreateCacheMessage rewrites a source message into a cache copy. In that
' copy, each named or HTML part body moves into its own hash-named part file and is referenced by
' an X-MailMgr-PartCacheId header field. SetupMdbDataFromSrcMessage parses the cache copy to fill
' the Md1 and Md2 rows, and OpenOrSaveAttachment rebuilds the cache when needed before decoding a
' part file into the workspace. CharsetEnc, the fallback encoding for messages without a usable
' charset, is only set by SetupCurrentEncoding, so that must run after the settings are loaded.
Imports System.IO
Imports System.Text
Imports System.Text.RegularExpressions
Imports Telsano
Imports Telsano.Data
Imports Telsano.ExEncoding
Imports Telsano.Mail
Imports Telsano.IO
Imports Telsano.Utility

Namespace MailMgr
''' <summary>
''' Every member is Shared, so the fields act as one process-wide store that forms and message
''' routines read and write directly; nothing here synchronises access.
''' </summary>
Public Class AppCommon
    '-------------
    'Variables (Public Constants)
    '-------------
    Public Const MAILER_NAME As String = "MailMgr"

    '-------------
    'Variables (App.config)
    '-------------
    'File Path
    Public Shared DataFileName As String = Application.StartupPath & "\MailMgrData.mdb"
    ''' <summary>
    ''' Source messages live here as &lt;guid&gt;.eml or &lt;guid&gt;.tmp, as built by
    ''' GetSrcMessagePath.
    ''' </summary>
    Public Shared AppSrcMessagePath As String = Application.StartupPath & "\SrcMessage"
    ''' <summary>
    ''' Holds the cache copy of each message under the same file name as its source, plus the part
    ''' files named by their hash cache id.
    ''' </summary>
    Public Shared AppCachePath As String = Application.StartupPath & "\Cache"
    ''' <summary>
    ''' Decoded attachments are written here before being opened in place or moved to a location the
    ''' user chooses.
    ''' </summary>
    Public Shared AppWorkSpacePath As String = Application.StartupPath & "\WorkSpace"

    'SystemLimit
    Public Shared MinDate As DateTime = New DateTime(100, 1, 1)
    ''' <summary>
    ''' Stored in md1_date2 and md1_date3 for messages without a Received date, and in md1_date2
    ''' when the last Received date cannot be parsed.
    ''' </summary>
    Public Shared MaxDate As DateTime = DateTime.MaxValue
    Public Shared CacheKeepDays As Integer = 1

    '-------------
    'Variables (Dataview)
    '-------------
    'Table: Md1Message
    Public Shared DbExDataMd1 As AwDbExData
    ''' <summary>
    ''' SetupMdbDataFromSrcMessage looks rows up with Table.Rows.Find(id), which needs the table's
    ''' primary key to be the GUID id column.
    ''' </summary>
    Public Shared DvMd1 As DataView
    'Table: Md2MessageBody
    Public Shared DbExDataMd2 As AwDbExData
    ''' <summary>
    ''' Found by message GUID in the same way as Md1, with one body row per message.
    ''' </summary>
    Public Shared DvMd2 As DataView
    'Table: Sgn1Sign
    Public Shared DbExDataSgn As AwDbExData
    Public Shared DvSgn As DataView

    '-------------
    'Variables (Form Object)
    '-------------
    Public Shared MainForm As FormMain
    Public Shared AddressBookForm As FormAddressBook
    'Reload Dataview and Update Controls
    Public Shared NeedControlsUpdate As Boolean

    '-------------
    'Variables (App.config: AccountSetting)
    '-------------
    Public Shared CryptogramKey() As Byte = Encoding.ASCII.GetBytes("CHANGEME")
    'Tab1
    Public Shared FromName As String
    Public Shared FromAddress As String
    Public Shared PopServer As String
    Public Shared SmtpServer As String
    'Tab2
    Public Shared PopUserId As String
    Public Shared PopPassword As String
    'Tab3
    Public Shared ConnectDialup As Boolean
    Public Shared ConnectEntryName As String
    Public Shared PopBeforSmtp As Boolean
    Public Shared SmtpAuth As Boolean
    Public Shared SmtpAuthCramMd5 As Boolean
    Public Shared SmtpAuthLogin As Boolean
    Public Shared SmtpAuthPlain As Boolean
    Public Shared SmtpUser As Boolean
    Public Shared SmtpUserId As String
    Public Shared SmtpPassword As String
    Public Shared Smtps As Boolean
    Public Shared Apop As Boolean
    Public Shared Pop3s As Boolean
    Public Shared AutoReceive As Boolean
    Public Shared AutoReceiveInterval As Integer
    Public Shared AutoReceiveDialog As Boolean
    Public Shared AutoReceiveSound As Boolean
    Public Shared LeaveMessage As Boolean

    '-------------
    'Variables (App.config: SendMailSetting)
    '-------------
    Public Shared LanguageIndex As Integer
    ''' <summary>
    ''' Passed to Encoding.GetEncoding by SetupCurrentEncoding, and only when LanguageIndex is not
    ''' zero.
    ''' </summary>
    Public Shared Charset As String
    Public Shared ContentTransferEncodingIndex As Integer
    ''' <summary>
    ''' Used whenever a source message declares no charset or an unknown one, so it must be set
    ''' before any message is opened or cached.
    ''' </summary>
    Public Shared CharsetEnc As Encoding
    Public Shared ContentTransferEncodingType As AwContentTransferEncodingType

    ''' <summary>
    ''' These three indexes are mapped to the encoding types below by SetupFieldEncoding,
    ''' SetupParameterEncoding and SetupAttachmentEncoding.
    ''' </summary>
    Public Shared FieldEncodingIndex As Integer
    Public Shared ParameterEncodingIndex As Integer
    Public Shared AttachmentEncodingIndex As Integer
    Public Shared FieldEncodingType As AwHeaderEncodingType
    Public Shared ParameterEncodingType As AwHeaderEncodingType
    Public Shared AttachmentEncodingType As AwContentTransferEncodingType

    Public Const ADJUST_DEFAULT_LEN As Integer = 70
    Public Shared AdjustLen As Integer

    '-------------
    'Variables (App.config: SignEditSetting)
    '-------------
    Public Shared SgnIndex As Integer

    '-------------
    'Methods Read/Write Message: Root path
    '-------------
    Public Shared Function GetSrcMessagePath( _
        ByVal id As Guid, _
        ByVal eml As Boolean _
    ) As String
        ' Messages are keyed only by GUID; the eml flag picks the extension, e.g. GUID g with eml
        ' False gives AppSrcMessagePath\g.tmp. Whether the file exists is not checked.
        Dim path As String
        If (eml = True) Then
            path = AppSrcMessagePath + "\" + (id.ToString + ".eml")
        Else
            path = AppSrcMessagePath + "\" + (id.ToString + ".tmp")
        End If

        'Return value
        Return path
    End Function

    ''' <summary>
    ''' Same naming as GetSrcMessagePath under the cache folder, so a source file and its cache copy
    ''' always share a file name.
    ''' </summary>
    Public Shared Function GetSrcMessageCachePath( _
        ByVal id As Guid, _
        ByVal eml As Boolean _
    ) As String
        Dim path As String
        If (eml = True) Then
            path = AppCachePath + "\" + (id.ToString + ".eml")
        Else
            path = AppCachePath + "\" + (id.ToString + ".tmp")
        End If

        'Return value
        Return path
    End Function

    Public Shared Function GetSrcMessagePartCachePath( _
        ByVal partCacheId As String _
    ) As String
        Dim path As String
        ' The id is read back from X-MailMgr-PartCacheId header fields in message files, so it is
        ' joined as given and only checked after resolution.
        path = AppCachePath + "\" + partCacheId

        'The part cache file must stay inside the cache folder
        Dim baseFullPath As String = System.IO.Path.GetFullPath(AppCachePath + "\")
        Dim fullPath As String = System.IO.Path.GetFullPath(path)
        If (fullPath.StartsWith(baseFullPath, StringComparison.OrdinalIgnoreCase) = False) Then
            ' Existence checks catch this ArgumentException and treat the part as missing. When
            ' the check passes, the joined path is returned, not the normalised one.
            Throw New ArgumentException("Invalid part cache id.", "partCacheId")
        End If

        'Return value
        Return path
    End Function

    Public Shared Function GetSrcMessageExists( _
        ByVal id As Guid, _
        ByVal eml As Boolean _
    ) As Boolean
        Dim path As String

        path = GetSrcMessagePath(id, eml)
        ' Checks only the source file and says nothing about its cache copy or part files.
        Return File.Exists(path)
    End Function

    Public Shared Function GetSrcMessageCacheExists( _
        ByVal id As Guid, _
        ByVal eml As Boolean _
    ) As Boolean
        Dim path As String

        path = GetSrcMessageCachePath(id, eml)
        ' The cache counts as usable only if the cache copy exists and every part file it
        ' references exists too; any missing piece returns False, so OpenOrSaveAttachment rebuilds
        ' the whole cache.
        If (File.Exists(path) = False) Then
            Return False
        End If

        'Get Encoding of File
        Dim enc As Encoding
        ' Same choice of encoding that OpenOrSaveAttachment passes to CreateCacheMessage: the
        ' source charset, or CharsetEnc when there is none. The cache copy is therefore read back
        ' in the encoding it was written in.
        enc = GetSrcMessageEncoding(id, eml)
        If (enc Is Nothing) Then
            enc = CharsetEnc
        End If

        'Read string from file
        Dim text As String
        text = AwFileProcessing.ReadText(path, enc)

        'Create AwMessageRead class
        Dim message As AwMessageRead
        message = New AwMessageRead(text, enc)

        ' Only part headers are examined; for a single-part message, the existence of the cache
        ' copy alone decides the result.
        If (Not message.Body.PartMessages Is Nothing) Then
            Dim cnt As Integer

            For cnt = 0 To message.Body.PartMessages.Length - 1
                Dim pcPath As String
                pcPath = message.Body.PartMessages(cnt).Header.GetFieldValue("X-MailMgr-PartCacheId")
                ' A part without a cache id is inline text kept inside the cache copy, so it has
                ' no file to check.
                If (pcPath <> "") Then
                    Dim pcExists As Boolean
                    Try
                        pcExists = File.Exists(GetSrcMessagePartCachePath(pcPath))
                    Catch ex As ArgumentException
                        pcExists = False
                    End Try
                    If (pcExists = False) Then
                        Return False
                    End If
                End If
            Next
        End If

        Return True
    End Function

    Public Shared Function GetSrcMessageEncoding( _
        ByVal id As Guid, _
        ByVal eml As Boolean _
    ) As Encoding
        ' Returns the Encoding named by the first charset found: the root header's, or else the
        ' first part header that declares one. Returns Nothing when the file is missing, no
        ' charset is found, or the name is unknown to Encoding.GetEncoding; callers then fall back
        ' to CharsetEnc.
        Dim enc As Encoding = Nothing
        Dim strb1 As StringBuilder = New StringBuilder(1024)

        'Read Root Header
        Dim path As String = GetSrcMessagePath(id, eml)
        If (GetSrcMessageExists(id, eml) = False) Then
            Return Nothing
        End If
        ' Read as ASCII because only header lines are inspected; charset and boundary values are
        ' ASCII, and other bytes merely decode to question marks.
        Using sr As StreamReader = New StreamReader(path, System.Text.Encoding.ASCII)

        'Read Root Header String
        Do Until (0 > sr.Peek)
            Dim str1 As String = sr.ReadLine
            ' The first blank line ends the root header, and the reader stays positioned at the
            ' start of the body.
            If (str1 = "") Then
                Exit Do
            End If

            strb1.Append(str1 + vbCrLf)
        Loop

        'Create AwHeaderRead Class(Root)
        Dim header1 As AwHeaderRead = New AwHeaderRead(strb1.ToString, System.Text.Encoding.ASCII)
        ' A root charset ends the search even when its name is unknown, which yields Nothing
        ' rather than trying the parts.
        If (header1.Charset <> "") Then
            Try
                enc = Encoding.GetEncoding(header1.Charset)
            Catch
                enc = Nothing
            End Try

            Return enc

        ElseIf (header1.Boundary = "") Then
            ' No charset and no boundary means a single-part message without a declared charset.
            enc = Nothing
            Return enc

        End If

        ' Each pass skips to the next line beginning with --boundary, collects that part's header
        ' up to its blank line, and checks its charset. Example: root boundary B, first part
        ' without charset, second part with charset=utf-8, gives UTF-8.
        Do Until (0 > sr.Peek)
            Do Until (0 > sr.Peek)
                Dim str2 As String = sr.ReadLine
                ' StartsWith also matches the closing --boundary-- line, after which any epilogue
                ' lines are read as a header.
                If (str2.StartsWith("--" + header1.Boundary)) Then
                    Exit Do
                End If
            Loop

            Dim strb2 As StringBuilder = New StringBuilder(1024)
            Do Until (0 > sr.Peek)
                Dim str3 As String = sr.ReadLine
                If (str3 = "") Then
                    Exit Do
                End If

                strb2.Append(str3 + vbCrLf)
            Loop

            'Read Encoding Charset
            Dim header2 As AwHeaderRead = New AwHeaderRead(strb2.ToString, System.Text.Encoding.ASCII)
            If (header2.Charset <> "") Then
                Try
                    enc = Encoding.GetEncoding(header2.Charset)
                Catch
                    enc = Nothing
                End Try

                Return enc

            End If
        Loop

        ' Reached when no part declared a charset, so enc is still Nothing here.
        Return enc
        End Using
    End Function

    Public Shared Sub CreateCacheMessage( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal enc As Encoding _
    )
        ' Rebuilds the cache copy from the source. Header lines are kept and plain text parts stay
        ' inline. Each named or HTML body goes into a hash-named part file, with an
        ' X-MailMgr-PartCacheId header field in its place; HTML bodies are also kept inline.
        ' Nothing happens when the source is missing, and an existing cache copy is overwritten.
        Dim str1 As String = ""
        Dim msgType As String = ""
        Dim boundary As String = ""
        Dim msgCharset As String = ""
        Dim name As String = ""

        Dim strb1 As StringBuilder = New StringBuilder(1024)

        'Src/Cache message path
        Dim msgPathSrc As String = GetSrcMessagePath(id, eml)
        Dim msgPathCache As String = GetSrcMessageCachePath(id, eml)

        'Check for existence of src message
        If (GetSrcMessageExists(id, eml) = False) Then
            Exit Sub
        End If

        'Open the src message
        Dim sr As StreamReader = New StreamReader(msgPathSrc, enc)

        'Read the src message header
        Do Until (0 > sr.Peek)
            ' Unlike the other header readers, the blank separator line is appended too, so strb1
            ' ends with two CRLFs; the Insert at Length - 2 below relies on this to land just
            ' before the blank line.
            str1 = sr.ReadLine()

            strb1.Append(str1 + vbCrLf)
            If (str1 = "") Then
                Exit Do
            End If
        Loop

        'Read information
        Dim header1 As AwHeaderRead = New AwHeaderRead(strb1.ToString, enc)
        ' The Filename value takes precedence over Name; an empty name after both means the body
        ' is plain display text.
        msgType = header1.Content_Type
        boundary = header1.Boundary
        msgCharset = header1.Charset
        name = header1.Filename
        If (name = "") Then
            name = header1.Name
        End If

        If (boundary = "") Then
            'this message has no part messages
            Dim isHtml As Boolean = msgType.Trim.ToLower.StartsWith("text/html")
            If (name = "" And isHtml = True) Then
                name = "html"
            End If

            If (name = "") Then
                'Text message
                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    strb1.Append(str1)
                    ' The Peek after each read tells whether another line follows, so the body is
                    ' joined without a trailing CRLF; the part file and its hash use that exact
                    ' text.
                    If (0 <= sr.Peek) Then
                        strb1.Append(vbCrLf)
                    End If
                Loop

            Else
                'Html or other message
                Dim strb2 As StringBuilder = New StringBuilder(1024)
                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    strb2.Append(str1)
                    If (0 <= sr.Peek) Then
                        strb2.Append(vbCrLf)
                    End If
                Loop

                ' The returned id is the hash of the body, so identical bodies map to the same
                ' part file.
                Dim cacheId As String = createCacheMessage_CreateAttachment(strb2.ToString, enc, msgCharset)
                ' Inserting at Length - 2 places the field after the last header line and before
                ' the blank separator, e.g. "Subject: x CRLF CRLF" becomes "Subject: x CRLF
                ' X-MailMgr-PartCacheId: id CRLF CRLF".
                strb1.Insert(strb1.Length - 2, "X-MailMgr-PartCacheId: " + cacheId + vbCrLf)

                ' HTML bodies are also kept inline so the cache copy still shows them; other named
                ' bodies live only in their part file.
                If (isHtml = True) Then
                    strb1.Append(strb2.ToString + vbCrLf)
                End If
            End If

        Else
            'this message has part messages
            Dim displayTextFound As Boolean = False
            ' Nesting starts at level 0. The root boundary is passed as both arguments so the
            ' recursion can tell the top level apart from nested containers.
            createCacheMessage_ReadPartMessage(sr, strb1, boundary, boundary, enc, 0, displayTextFound)
        End If

        ' Written in the encoding the source was read with, so every later reader of the cache
        ' copy must be given that same encoding.
        AwFileProcessing.WriteText(msgPathCache, enc, strb1.ToString)

        sr.Close()
        sr = Nothing
    End Sub

    Public Shared Sub DeleteSrcMessageAttachment( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal enc As Encoding, _
        ByVal filename As String, _
        ByVal cacheId As String _
    )
        Dim str1 As String
        Dim boundary As String
        Dim isDeleted As Boolean

        Dim strb1 As StringBuilder = New StringBuilder(1024)
        Dim strbHead As StringBuilder = New StringBuilder(1024)
        Dim strbAttach As StringBuilder = New StringBuilder(1024)
        Dim strbBody As StringBuilder = New StringBuilder(1024)
        Dim strbMsg As StringBuilder = New StringBuilder(1024)

        Dim srcHeadContentType As String = ""
        Dim srcCid As String = ""
        Dim srcFilename As String = ""
        Dim newPartMailboxCnt As Integer = 0

        'Src message path
        Dim msgPathSrc As String = GetSrcMessagePath(id, eml)
        isDeleted = False
        newPartMailboxCnt = 0
        If (GetSrcMessageExists(id, eml) = False) Then
            Exit Sub
        End If

        'Open the src message
        Dim sr As StreamReader = New StreamReader(msgPathSrc, enc)

        'Read the src message header
        Do Until (0 > sr.Peek)
            str1 = sr.ReadLine()

            ' Unlike CreateCacheMessage, the blank separator is not kept in strb1; it is put back
            ' when strbMsg is assembled at the end.
            If (str1 = "") Then
                Exit Do
            End If

            strb1.Append(str1 + vbCrLf)
        Loop

        'Read information
        Dim rootHeader As AwHeaderRead = New AwHeaderRead(strb1.ToString, enc)
        boundary = rootHeader.Boundary
        srcFilename = rootHeader.Filename

        ' When the header gives no filename, the name parameter of Content-Type is used, the same
        ' lookup the part loop applies to each part.
        If (srcFilename = "") Then
            Dim fileNameMarcedName As String = AwMessageProcessing.GetParameterValue(rootHeader.Content_Type, "name")
            If (fileNameMarcedName <> "") Then
                srcFilename = fileNameMarcedName
            End If
        End If

        rootHeader = Nothing

        ' Single-part case: the whole body is the attachment, and it is removed only if the root
        ' name matches.
        If (boundary = "") Then
            'this message has no part messages
            If (srcFilename = filename) Then
                'Text or Html message
                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    ' Lines are joined without a final CRLF, the same form CreateCacheMessage
                    ' hashed for a single-part body, so the computed id can equal cacheId.
                    If (0 <= sr.Peek) Then
                        strbHead.Append(str1 + vbCrLf)
                    Else
                        strbHead.Append(str1)
                    End If
                Loop

                'Create Cache Id
                Dim srcBodyText As String = strbHead.ToString
                Dim srcCacheId As String
                ' Same fallback as createCacheMessage_CreateAttachment: an empty hash computed
                ' with enc is retried with Encoding.Default.
                srcCacheId = AwHash.GetHashString(srcBodyText, enc)
                If (srcCacheId = "") Then
                    srcCacheId = AwHash.GetHashString(srcBodyText, Encoding.Default)
                End If

                'Replace the content fields
                If (srcCacheId = cacheId) Then
                    ' The body is dropped by clearing strbHead, and the content fields are rebuilt
                    ' with only a text/plain Content-Type, leaving a header-only text message.
                    Dim partFields() As String
                    partFields = AwMessageProcessing.ConvertToFieldArray(strb1.ToString)
                    strb1.Length = 0
                    strbHead.Length = 0

                    Dim cntM As Integer
                    For cntM = 0 To partFields.Length - 1

                        ' Content-Transfer-Encoding, Content-Disposition and empty entries fall
                        ' into the empty branches and are dropped.
                        If (partFields(cntM).StartsWith("Content-Type") = True) Then
                            strb1.Append("Content-Type: text/plain;" + vbCrLf)

                        ElseIf (partFields(cntM).StartsWith("Content-Transfer-Encoding") = True) Then
                        ElseIf (partFields(cntM).StartsWith("Content-Disposition") = True) Then
                        ElseIf (partFields(cntM) = "") Then
                        Else
                            strb1.Append(partFields(cntM) + vbCrLf)

                        End If
                    Next

                    'Deleted
                    isDeleted = True
                End If
            End If

        Else
            'this message has part messages
            Dim boundaryLine As String = ""
            ' The preamble is copied up to the first exact --boundary line; that line itself is
            ' written again before each kept part.
            Do Until (0 > sr.Peek)
                str1 = sr.ReadLine

                If (str1 = "--" + boundary) Then
                    Exit Do
                End If

                strbHead.Append(str1 + vbCrLf)
            Loop
            ' Each pass reads one part: its header into strbAttach, then its body into strbBody up
            ' to the next line starting with --boundary, which is kept in boundaryLine.
            Do Until (0 > sr.Peek)
                strbAttach.Length = 0
                strbBody.Length = 0
                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    If (str1 = "") Then
                        Exit Do
                    End If

                    strbAttach.Append(str1 + vbCrLf)
                Loop

                'Get Filename On Part Message
                Dim header As AwHeaderRead = New AwHeaderRead(strbAttach.ToString, enc)
                Dim mailBoxFilename As String = header.Filename
                If (mailBoxFilename = "") Then
                    Dim mailBoxMarcedName As String = AwMessageProcessing.GetParameterValue(header.Content_Type, "name")
                    If (mailBoxMarcedName <> "") Then
                        mailBoxFilename = mailBoxMarcedName
                    End If
                End If
                header = Nothing

                ' Only the first part matching both name and hash is removed; once isDeleted is
                ' set, later parts with the same name take the keep branch.
                If (mailBoxFilename = filename And isDeleted = False) Then
                    Do Until (0 > sr.Peek)
                        str1 = sr.ReadLine()

                        If (str1.StartsWith("--" + boundary)) Then
                            boundaryLine = str1
                            Exit Do
                        End If

                        strbBody.Append(str1 + vbCrLf)
                    Loop
                    Dim srcBodyText As String = strbBody.ToString
                    ' Trimming LF and then CR drops exactly one final CRLF: "abc CRLF CRLF"
                    ' becomes "abc CRLF", because the CR trim stops at the remaining LF.
                    srcBodyText = srcBodyText.TrimEnd(vbLf)
                    srcBodyText = srcBodyText.TrimEnd(vbCr)

                    ' The part cache id was made from the body with its final CRLF.
                    Dim srcCacheId As String
                    srcCacheId = AwHash.GetHashString(strbBody.ToString, enc)
                    If (srcCacheId = "") Then
                        srcCacheId = AwHash.GetHashString(strbBody.ToString, Encoding.Default)
                    End If

                    ' A part with the right name but a different hash, for example one changed
                    ' since caching, is kept like any other part.
                    If (srcCacheId = cacheId) Then
                        isDeleted = True

                    Else
                        strbHead.Append("--" + boundary + vbCrLf)
                        strbHead.Append(strbAttach.ToString)
                        strbHead.Append(vbCrLf)
                        strbHead.Append(srcBodyText + vbCrLf)

                        ' The header and body of the last kept part are remembered so the message
                        ' can be flattened if that part turns out to be the only one left.
                        srcHeadContentType = strbAttach.ToString
                        srcCid = srcBodyText
                        newPartMailboxCnt += 1
                    End If

                    ' The closing line is written here only when at least one part has been kept.
                    If (newPartMailboxCnt > 0 And boundaryLine = "--" + boundary + "--") Then
                        strbHead.Append(boundaryLine + vbCrLf)
                        Exit Do
                    End If

                Else
                    Do Until (0 > sr.Peek)
                        str1 = sr.ReadLine()

                        If (str1.StartsWith("--" + boundary)) Then
                            boundaryLine = str1
                            Exit Do
                        End If

                        strbBody.Append(str1 + vbCrLf)
                    Loop
                    Dim bodyText As String = strbBody.ToString
                    bodyText = bodyText.TrimEnd(vbLf)
                    bodyText = bodyText.TrimEnd(vbCr)

                    strbHead.Append("--" + boundary + vbCrLf)
                    strbHead.Append(strbAttach.ToString)
                    strbHead.Append(vbCrLf)
                    strbHead.Append(bodyText + vbCrLf)

                    srcHeadContentType = strbAttach.ToString
                    srcCid = bodyText
                    newPartMailboxCnt += 1

                    ' A closing --boundary-- ends the part loop, and any epilogue after it is not
                    ' copied.
                    If (boundaryLine = "--" + boundary + "--") Then
                        strbHead.Append(boundaryLine + vbCrLf)
                        Exit Do
                    End If
                End If
            Loop

            ' With one or no part left, the multipart wrapper is dropped. The root Content-Type is
            ' replaced by the saved part header, whose fields end with their own CRLFs, and the
            ' saved body replaces the parts. Example: text part plus one removed attachment
            ' becomes a plain message with the text part's header fields. With no part kept, both
            ' saved values are empty.
            If (newPartMailboxCnt <= 1) Then
                Dim fields() As String
                fields = AwMessageProcessing.ConvertToFieldArray(strb1.ToString)
                strb1.Length = 0
                strbHead.Length = 0

                Dim cnt As Integer
                For cnt = 0 To fields.Length - 1

                    If (fields(cnt).StartsWith("Content-Type") = True) Then
                        strb1.Append(srcHeadContentType)

                    ElseIf (fields(cnt).StartsWith("Content-Transfer-Encoding") = True) Then
                    ElseIf (fields(cnt).StartsWith("Content-Disposition") = True) Then
                    ElseIf (fields(cnt) = "") Then
                    Else
                        strb1.Append(fields(cnt) + vbCrLf)
                    End If
                Next

                strbHead.Append(srcCid)
            End If
        End If

        ' Output order is root header, the blank separator line, then the body or the rebuilt
        ' parts.
        strbMsg.Append(strb1.ToString)
        strbMsg.Append(vbCrLf)
        strbMsg.Append(strbHead.ToString)

        sr.Close()
        sr = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' The file is rewritten only when a part was actually removed; otherwise the source stays
        ' untouched.
        If (isDeleted = True) Then
            Dim utTime As DateTime
            Dim sw As StreamWriter
            ' The last-write time is saved and restored because SetupMdbDataFromSrcMessage stores
            ' it as md1_date3 for received messages.
            utTime = File.GetLastWriteTime(msgPathSrc)

            sw = New StreamWriter(msgPathSrc, False, enc)
            sw.Write(strbMsg.ToString())

            sw.Close()
            sw = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()

            File.SetLastWriteTime(msgPathSrc, utTime)
        End If
    End Sub

    Public Shared Sub ReplaceSrcMessageHeaderFieldValue( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal enc As Encoding, _
        ByVal targetField As String, _
        ByVal newValue As String _
    )
        ' Replaces the first header line starting with targetField, together with its folded
        ' continuation lines, by one "targetField: newValue" line, and copies the remainder
        ' unchanged. Matching is a case-sensitive prefix test on the raw line. If the field is
        ' absent, the content is copied as it is but the file is still rewritten.
        Dim str1 As String
        Dim strb1 As StringBuilder = New StringBuilder(1024)

        'Src message path
        Dim msgPathSrc As String = GetSrcMessagePath(id, eml)

        'Check for existence of src message
        If (GetSrcMessageExists(id, eml) = False) Then
            Exit Sub
        End If

        'Open the src message
        Dim sr As StreamReader = New StreamReader(msgPathSrc, enc)

        'Read the src message header
        Do Until (0 > sr.Peek)
            str1 = sr.ReadLine()

            'Replace Value              =>Field
            If (str1.StartsWith(targetField) = True) Then
                ' newValue is written as given, so any header encoding or folding it needs must
                ' already be applied.
                strb1.Append(targetField + ": " + newValue + vbCrLf)

                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    ' Continuation lines start with a space or tab and are dropped. The first
                    ' other line is kept, and ReadToEnd then drains the reader, which ends both
                    ' loops.
                    If (str1.StartsWith(" ") = False And str1.StartsWith(vbTab) = False) Then
                        strb1.Append(str1 + vbCrLf)

                        'Add rest of message
                        strb1.Append(sr.ReadToEnd())
                    End If
                Loop

                'Replace Value              =>Separetor
            ElseIf (str1 = "") Then
                ' Reaching the blank separator first means the field is absent; the separator and
                ' the whole body are copied unchanged.
                strb1.Append(vbCrLf)

                'Add rest of message
                strb1.Append(sr.ReadToEnd())

                'Replace Value              =>Header
            Else
                strb1.Append(str1 + vbCrLf)
            End If
        Loop

        sr.Close()
        sr = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' The source is overwritten in the given encoding, and unlike DeleteSrcMessageAttachment
        ' its last-write time is not restored.
        Dim sw As StreamWriter = New StreamWriter(msgPathSrc, False, enc)
        sw.Write(strb1.ToString())

        sw.Close()
        sw = Nothing
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    Public Shared Sub SetupMdbDataFromSrcMessage( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal enc As Encoding, _
        ByVal nodeId As Guid)
        ' Fills one Md2 body row and one Md1 summary row for the message, both keyed by its GUID,
        ' from the cache copy made by CreateCacheMessage. The cache must exist and be readable in
        ' enc. Per-part values are gathered into tab-separated lists in the same order, so the nth
        ' entries of md2_type, md2_filename, md2_encoding and md2_cacheid describe the same part.
        Dim strbMdbContentType As StringBuilder = New StringBuilder()
        Dim strbMdbFilename As StringBuilder = New StringBuilder()
        Dim strbMdbEncoding As StringBuilder = New StringBuilder()
        Dim strbMdbCacheId As StringBuilder = New StringBuilder()

        Dim mdbContentType As String = ""
        Dim mdbFilename As String = ""
        Dim mdbEncoding As String = ""
        Dim mdbCacheId As String = ""

        Dim md2_contentType As String = ""
        Dim md2_filename As String = ""
        Dim md2_encoding As String = ""
        Dim md2_cacheId As String = ""
        Dim md2_sizes As Integer = 0

        Dim md1_from As String
        Dim md1_sender As String
        Dim md1_replyTo As String
        Dim md1_to As String
        Dim md1_cc As String
        Dim md1_bcc As String
        Dim md1_subject As String

        Dim row2 As DataRow
        Dim row1 As DataRow

        'Open cach message
        Dim msgPathSrc As String = GetSrcMessagePath(id, eml)
        Dim msgPathCache As String = GetSrcMessageCachePath(id, eml)
        ' The cache copy is parsed rather than the source because only it carries the
        ' X-MailMgr-PartCacheId fields.
        Dim msgText As String = AwFileProcessing.ReadText(msgPathCache, enc)
        Dim mr3 As AwMessageRead = New AwMessageRead(msgText, enc)

        'Register to Columns: md2_text, Others
        If (mr3.Body.PartMessages Is Nothing) Then
            ' Only the media type is kept, trimmed and lower-cased: "text/HTML; charset=utf-8"
            ' gives text/html.
            md2_contentType = mr3.Header.GetFieldValue("Content-Type").Split(";")(0).Trim.ToLower()
            md2_filename = mr3.Header.Filename
            If (md2_filename = "") Then
                md2_filename = mr3.Header.Name
            End If
            ' A nameless HTML body gets a generated name, which for a single-part message is
            ' always 1-HTML.htm.
            If (md2_filename = "" And md2_contentType = "text/html") Then
                md2_filename = GetFileNameFromContentType(md2_contentType, 1)
            End If
            md2_encoding = mr3.Header.GetFieldValue("Content-Transfer-Encoding")
            md2_cacheId = mr3.Header.GetFieldValue("X-MailMgr-PartCacheId")

            ' Only entries with both a name and a part cache id are listed, so inline text bodies
            ' never appear in the lists.
            If (md2_filename <> "" And md2_cacheId <> "") Then
                strbMdbContentType.Append(md2_contentType + vbTab)
                strbMdbFilename.Append(md2_filename + vbTab)
                strbMdbEncoding.Append(md2_encoding + vbTab)
                strbMdbCacheId.Append(md2_cacheId + vbTab)
            End If

            ' md2_sizes counts only real Filename or Name values, so a generated HTML name does
            ' not mark the message as having an attachment.
            If (mr3.Header.Filename <> "" Or mr3.Header.Name <> "") Then
                md2_sizes += 1
            End If
        Else
            ' Once a part is left out of the lists, displayTextFound makes later nameless parts
            ' get generated names. Example: nameless text/plain, text/html and image/png parts
            ' give no entry, then 1-HTML.htm, then 2-image-png.txt.
            Dim displayTextFound As Boolean = False
            Dim displayTextCount As Integer = 0
            Dim cnt3 As Integer
            For cnt3 = 0 To mr3.Body.PartMessages.Length - 1
                md2_contentType = mr3.Body.PartMessages(cnt3).Header.GetFieldValue("Content-Type").Split(";")(0).Trim.ToLower()
                md2_filename = mr3.Body.PartMessages(cnt3).Header.Filename
                If (md2_filename = "") Then
                    md2_filename = mr3.Body.PartMessages(cnt3).Header.Name
                End If
                If (md2_filename = "" And md2_contentType = "text/html") Then
                    displayTextCount += 1
                    md2_filename = GetFileNameFromContentType(md2_contentType, displayTextCount)
                End If
                If (md2_filename = "" And displayTextFound = True) Then
                    displayTextCount += 1
                    md2_filename = GetFileNameFromContentType(md2_contentType, displayTextCount)
                End If
                md2_encoding = mr3.Body.PartMessages(cnt3).Header.GetFieldValue("Content-Transfer-Encoding")
                md2_cacheId = mr3.Body.PartMessages(cnt3).Header.GetFieldValue("X-MailMgr-PartCacheId")

                If (md2_filename <> "" And md2_cacheId <> "") Then
                    strbMdbContentType.Append(md2_contentType + vbTab)
                    strbMdbFilename.Append(md2_filename + vbTab)
                    strbMdbEncoding.Append(md2_encoding + vbTab)
                    strbMdbCacheId.Append(md2_cacheId + vbTab)
                Else
                    displayTextFound = True
                End If

                If (mr3.Body.PartMessages(cnt3).Header.Filename <> "" Or mr3.Body.PartMessages(cnt3).Header.Name <> "") Then
                    md2_sizes += 1
                End If
            Next
        End If

        ' Each list ends with a tab, which is cut off here; a list stays empty when no part
        ' qualified.
        If (strbMdbContentType.Length > 0) Then
            mdbContentType = strbMdbContentType.ToString(0, strbMdbContentType.Length - 1)
        End If
        If (strbMdbFilename.Length > 0) Then
            mdbFilename = strbMdbFilename.ToString(0, strbMdbFilename.Length - 1)
        End If
        If (strbMdbEncoding.Length > 0) Then
            mdbEncoding = strbMdbEncoding.ToString(0, strbMdbEncoding.Length - 1)
        End If
        If (strbMdbCacheId.Length > 0) Then
            mdbCacheId = strbMdbCacheId.ToString(0, strbMdbCacheId.Length - 1)
        End If

        ' An existing row is updated in place, so running this again after the cache is rebuilt
        ' refreshes the same id instead of adding a row.
        row2 = DvMd2.Table.Rows.Find(id)
        If (row2 Is Nothing) Then
            row2 = DvMd2.Table.NewRow
            row2.BeginEdit()
            row2("md2_id") = id
            row2("md2_text") = mr3.Body.DisplayText
            row2("md2_type") = mdbContentType
            row2("md2_filename") = mdbFilename
            row2("md2_encoding") = mdbEncoding
            row2("md2_cacheid") = mdbCacheId
            row2.EndEdit()
            DvMd2.Table.Rows.Add(row2)
        Else
            row2.BeginEdit()
            row2("md2_text") = mr3.Body.DisplayText
            row2("md2_type") = mdbContentType
            row2("md2_filename") = mdbFilename
            row2("md2_encoding") = mdbEncoding
            row2("md2_cacheid") = mdbCacheId
            row2.EndEdit()
        End If
        ' The Md2 changes are pushed to the database through DbExDataMd2 before the Md1 row is
        ' touched.
        DbExDataMd2.Update()

        'Register to Columns: Others
        md1_from = mr3.Header.From
        md1_sender = mr3.Header.Sender
        md1_replyTo = mr3.Header.Reply_To
        md1_to = mr3.Header.To
        md1_cc = mr3.Header.Cc
        md1_bcc = mr3.Header.Bcc
        md1_subject = mr3.Header.Subject
        Dim rightNow As DateTime
        Dim md1_date1 As String
        ' md1_date1 is the Date header converted to local time; a missing date, or one
        ' GetLocalDateTime cannot parse, falls back to the current time.
        If (mr3.Header.Date <> "") Then
            Try
                rightNow = GetLocalDateTime(mr3.Header.Date)
                md1_date1 = rightNow.ToString
            Catch
                rightNow = Now
                md1_date1 = rightNow.ToString
            End Try
        Else
            rightNow = Now
            md1_date1 = rightNow.ToString
        End If

        'Register to Columns: Others (Timezone correction)
        Dim md1_date2 As String
        Dim md1_date3 As String
        Dim isReceived As Boolean
        ' A Received date marks the message as received. md1_date2 is then the last Received time
        ' in local time and md1_date3 the source file's last-write time; otherwise both hold
        ' MaxDate.
        If (mr3.Header.LastReceivedDate <> "") Then
            Try
                rightNow = GetLocalDateTime(mr3.Header.LastReceivedDate)
                md1_date2 = rightNow.ToString
            Catch
                md1_date2 = MaxDate.ToString
            End Try

            ' Comes from the source file, whose time DeleteSrcMessageAttachment keeps when it
            ' rewrites the file.
            rightNow = AwFileProcessing.GetLastWriteTime(msgPathSrc)
            md1_date3 = rightNow.ToString
            isReceived = True
        Else
            md1_date2 = MaxDate.ToString
            md1_date3 = MaxDate.ToString
            isReceived = False
        End If

        'Register to Columns: md1_attachment
        Dim md1_attachment As Boolean = False
        If (md2_sizes > 0) Then
            md1_attachment = True
        End If

        'Register to Columns: Others
        row1 = DvMd1.Table.Rows.Find(id)
        ' A new row gets its flags from isReceived. Received messages start unopened and locked
        ' against editing and sending. Others start opened and editable, and are marked sendable
        ' only when nodeId equals AppSystemNodeId.Send. Existing rows keep their flags.
        If (row1 Is Nothing) Then
            row1 = DvMd1.Table.NewRow
            row1.BeginEdit()
            row1("md1_id") = id
            row1("md1_from") = md1_from
            row1("md1_sender") = md1_sender
            row1("md1_replyto") = md1_replyTo
            row1("md1_to") = md1_to
            row1("md1_cc") = md1_cc
            row1("md1_bcc") = md1_bcc
            row1("md1_subject") = md1_subject
            row1("md1_messageid") = mr3.Header.Message_Id
            row1("md1_inreplyto") = mr3.Header.In_Reply_To
            row1("md1_references") = mr3.Header.References
            row1("md1_date1") = md1_date1
            row1("md1_date2") = md1_date2
            row1("md1_date3") = md1_date3
            row1("md1_size") = AwFileProcessing.GetSize(msgPathSrc)
            row1("md1_attachment") = md1_attachment
            If (isReceived = True) Then
                row1("md1_opened") = False
                row1("md1_permitedit") = False
                row1("md1_permitsend") = False
            Else
                row1("md1_opened") = True
                row1("md1_permitedit") = True
                If (nodeId.Equals(AppSystemNodeId.Send)) Then
                    row1("md1_permitsend") = True
                End If
            End If
            row1("md1_nodeid") = nodeId
            row1.EndEdit()
            DvMd1.Table.Rows.Add(row1)
        Else
            row1.BeginEdit()
            row1("md1_from") = md1_from
            row1("md1_sender") = md1_sender
            row1("md1_replyto") = md1_replyTo
            row1("md1_to") = md1_to
            row1("md1_cc") = md1_cc
            row1("md1_bcc") = md1_bcc
            row1("md1_subject") = md1_subject
            row1("md1_messageid") = mr3.Header.Message_Id
            row1("md1_inreplyto") = mr3.Header.In_Reply_To
            row1("md1_references") = mr3.Header.References
            row1("md1_date1") = md1_date1
            row1("md1_date2") = md1_date2
            row1("md1_date3") = md1_date3
            row1("md1_size") = AwFileProcessing.GetSize(msgPathSrc)
            row1("md1_attachment") = md1_attachment
            row1("md1_nodeid") = nodeId
            row1.EndEdit()
        End If

        DbExDataMd1.Update()
    End Sub

    Public Shared Sub OpenAttachment( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal lviTag As AppPartMessageListViewItemTag _
    )
        ' Open mode: the decoded file is started with the program associated with it.
        OpenOrSaveAttachment(id, eml, lviTag, True)
    End Sub

    Public Shared Sub SaveAttachment( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal lviTag As AppPartMessageListViewItemTag _
    )
        ' Save mode: the user picks a destination and the decoded workspace file is moved there.
        OpenOrSaveAttachment(id, eml, lviTag, False)
    End Sub

    Private Shared Sub createCacheMessage_ReadPartMessage( _
        ByVal sr As StreamReader, _
        ByVal messageBuffer As StringBuilder, _
        ByVal rootBoundary As String, _
        ByVal currentBoundary As String, _
        ByVal enc As Encoding, _
        ByVal nestLevel As Integer, _
        ByRef displayTextFound As Boolean _
    )
        ' Recursive reader for one multipart level. It copies part headers and inline text to
        ' messageBuffer, moves named and HTML bodies into part files, and tags each part header
        ' with X-MailMgr-NestLevel. Nested containers are flattened: their own headers and
        ' preambles are dropped, and inner boundary lines are rewritten to the root boundary.
        ' displayTextFound is ByRef so the first inline text part, at any depth, affects the
        ' naming of every later part.
        Dim str1 As String = ""
        Dim strb1 As StringBuilder = New StringBuilder(1024)

        'Read the boundary at the start of the message
        Do Until (0 > sr.Peek)
            str1 = sr.ReadLine()

            ' At the root level the preamble and first boundary line are copied; at a nested level
            ' they are discarded by clearing strb1.
            If (str1 = "--" + currentBoundary) Then
                If (rootBoundary = currentBoundary) Then
                    strb1.Append(str1 + vbCrLf)
                    messageBuffer.Append(strb1.ToString)
                End If
                strb1.Length = 0
                Exit Do
            End If

            strb1.Append(str1 + vbCrLf)
        Loop

        Do Until (0 > sr.Peek)
            'Read the part header
            Do Until (0 > sr.Peek)
                str1 = sr.ReadLine()

                If (str1 = "") Then
                    ' The nest level goes in as the last header field, just before the blank line,
                    ' which is kept so messageBuffer later ends with it.
                    strb1.Append("X-MailMgr-NestLevel: " + nestLevel.ToString + vbCrLf)
                    strb1.Append(str1 + vbCrLf)
                    Exit Do
                End If

                strb1.Append(str1 + vbCrLf)
            Loop
            Dim header As AwHeaderRead = New AwHeaderRead(strb1.ToString, enc)
            Dim msgType As String = header.Content_Type
            Dim partCharset As String = header.Charset
            Dim name As String = header.Filename

            ' A multipart part is not copied itself. Its children are read one level deeper, then
            ' input is skipped up to the next exact --currentBoundary line, which is copied so the
            ' following sibling starts correctly.
            If (msgType.Trim.ToLower.StartsWith("multipart")) Then
                'contained part messages
                strb1.Length = 0
                createCacheMessage_ReadPartMessage(sr, messageBuffer, rootBoundary, header.Boundary, enc, nestLevel + 1, displayTextFound)

                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    If (str1 = "--" + currentBoundary) Then
                        messageBuffer.Append(str1 + vbCrLf)
                        Exit Do
                    End If
                Loop

            Else
                ' The part header is written before the body is read, so the later Insert at
                ' Length - 2 lands inside this header.
                messageBuffer.Append(strb1.ToString)
                strb1.Length = 0

                Dim isHtml As Boolean = msgType.Trim.ToLower.StartsWith("text/html")

                If (name = "") Then
                    name = header.Name
                End If
                ' Nameless HTML becomes html; any other nameless part after the first inline text
                ' becomes other. Example: three nameless parts text/plain, text/plain and
                ' image/png give inline, other, other.
                If (name = "") Then
                    If (isHtml = True) Then
                        name = "html"
                    End If
                    If (displayTextFound = True And name = "") Then
                        name = "other"
                    End If
                End If

                'Read the part body
                Do Until (0 > sr.Peek)
                    str1 = sr.ReadLine()

                    ' A line starting with the current boundary ends the body; at a nested level
                    ' it is rewritten with the root boundary, so --inner becomes --outer and
                    ' --inner-- becomes --outer--.
                    If (str1.StartsWith("--" + currentBoundary)) Then
                        If (rootBoundary = currentBoundary) Then
                            Exit Do
                        Else
                            str1 = str1.Replace(currentBoundary, rootBoundary)
                            Exit Do
                        End If
                    Else
                        ' Body lines keep their CRLF, so the hashed text ends with one.
                        ' DeleteSrcMessageAttachment depends on this when it hashes the untrimmed
                        ' strbBody.
                        strb1.Append(str1 + vbCrLf)
                    End If
                Loop

                If (name = "") Then
                    'Text message
                    messageBuffer.Append(strb1.ToString)
                    strb1.Length = 0
                    displayTextFound = True

                Else
                    'Html or other message
                    Dim cacheId As String = createCacheMessage_CreateAttachment(strb1.ToString, enc, partCharset)
                    ' messageBuffer ends with the header's blank line, so the id goes in just
                    ' before it; the extra CRLF then leaves two blank lines ahead of any inline
                    ' HTML body.
                    messageBuffer.Insert(messageBuffer.Length - 2, "X-MailMgr-PartCacheId: " + cacheId + vbCrLf)
                    messageBuffer.Append(vbCrLf)
                    If (isHtml = True) Then
                        messageBuffer.Append(strb1.ToString + vbCrLf)
                    End If

                    strb1.Length = 0
                End If

                ' The root closing line ends this level and is written only by the root call, so
                ' it appears once; any other boundary line is copied and the next part is read.
                If (str1 = "--" + rootBoundary + "--") Then
                    If (rootBoundary = currentBoundary) Then
                        messageBuffer.Append(str1 + vbCrLf)
                    End If
                    Exit Do
                Else
                    messageBuffer.Append(str1 + vbCrLf)
                End If
            End If
        Loop
    End Sub

    Private Shared Function createCacheMessage_CreateAttachment( _
        ByVal bodyText As String, _
        ByVal enc As Encoding, _
        ByVal bodyCharset As String _
    ) As String
        ' The part file is named by the hash of the body, so equal bodies share one file and
        ' rewriting the same body overwrites it. If hashing with enc gives an empty string,
        ' Encoding.Default is tried instead.
        Dim cacheId As String = AwHash.GetHashString(bodyText, enc)
        If (cacheId = "") Then
            cacheId = AwHash.GetHashString(bodyText, Encoding.Default)
        End If

        Dim path As String = GetSrcMessagePartCachePath(cacheId)
        ' The file is written in the part's own charset when Encoding.GetEncoding accepts it; an
        ' unknown name, or a failed write, falls back to the message encoding.
        If (bodyCharset <> "") Then
            Try
                Dim bodyEnc As Encoding = Encoding.GetEncoding(bodyCharset)
                AwFileProcessing.WriteText(path, bodyEnc, bodyText)
            Catch
                AwFileProcessing.WriteText(path, enc, bodyText)
            End Try
        Else
            AwFileProcessing.WriteText(path, enc, bodyText)
        End If

        Return cacheId
    End Function

    Private Shared Sub OpenOrSaveAttachment( _
        ByVal id As Guid, _
        ByVal eml As Boolean, _
        ByVal lviTag As AppPartMessageListViewItemTag, _
        ByVal isOpenMode As Boolean _
    )
        Cursor.Current = Cursors.WaitCursor

        'Check for existence of src message
        If (GetSrcMessageExists(id, eml) = False) Then
            Dim msg As String = "The source message is not found.    "
            MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        'Open the src message
        Dim srcMsgCharsetEnc As Encoding = GetSrcMessageEncoding(id, eml)
        ' Same encoding choice as GetSrcMessageCacheExists, so the cache is checked and rebuilt
        ' with one encoding.
        If (srcMsgCharsetEnc Is Nothing) Then
            srcMsgCharsetEnc = AppCommon.CharsetEnc
        End If
        Dim contents As Byte() = Nothing

        ' Rebuilds the cache copy and all part files when the copy or any referenced part file is
        ' missing.
        If (GetSrcMessageCacheExists(id, eml) = False) Then
            CreateCacheMessage(id, eml, srcMsgCharsetEnc)
        End If
        Dim workPath As String
        Dim bodyPath As String

        'Decode the attachment
        Try
            bodyPath = GetSrcMessagePartCachePath(lviTag.CacheId)
            ' The part file still holds the body in its transfer encoding. Base64 and
            ' quoted-printable text is read as ASCII and decoded to bytes; any other encoding is
            ' turned back into bytes with the message charset.
            Select Case (lviTag.Encoding.ToLower)
                Case ("base64")
                    contents = Convert.FromBase64String(AwFileProcessing.ReadText(bodyPath, System.Text.Encoding.ASCII))

                Case ("quoted-printable")
                    Dim qp As AwQuotedPrintable = New AwQuotedPrintable
                    contents = qp.DecodeToBytes(AwFileProcessing.ReadText(bodyPath, System.Text.Encoding.ASCII))

                Case Else
                    contents = srcMsgCharsetEnc.GetBytes(AwFileProcessing.ReadText(bodyPath, srcMsgCharsetEnc))

            End Select
        Catch
            ' Any failure to resolve, read or decode the part file, including an id outside the
            ' cache folder, ends here.
            Dim msg As String = "Cannot decode a message.    "
            MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Cursor.Current = Cursors.Default

            Exit Sub

        End Try

        'Write the attachment
        Dim attachFilename As String = AwFileProcessing.ConvertToAllowedFileName(lviTag.FileName)
        ' The tag's name is first converted to an allowed file name. If writing under it fails, a
        ' GUID name with the same extension is used, e.g. report.pdf becomes <guid>.pdf.
        workPath = AppWorkSpacePath + "\" + attachFilename
        Dim result As Boolean = AwFileProcessing.WriteBytes(workPath, contents)

        If (result = False) Then
            Dim ext As String = ""
            Try
                ext = System.IO.Path.GetExtension(workPath)
            Catch
                ' If GetExtension throws, .txt is used as the extension instead.
                ext = ".txt"
            End Try
            workPath = AppWorkSpacePath + "\" + Guid.NewGuid.ToString + ext
            AwFileProcessing.WriteBytes(workPath, contents)
        End If

        'Show the attachment
        If (isOpenMode = True) Then
            Try
                ' Starting a file path opens it with the program associated with its extension;
                ' the workspace copy stays in place.
                Process.Start(workPath)
            Catch
                Dim msg As String = "Cannot open a file.    "
                MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End Try

        Else
            Dim pathSaveAs As String
            pathSaveAs = AwFileDialog.GetSaveFileName("Save", "", workPath, "")
            ' An empty result leaves the workspace copy where it is.
            If (pathSaveAs <> "") Then
                AwFileProcessing.Move(workPath, pathSaveAs)
            End If

        End If

        Cursor.Current = Cursors.Default
    End Sub

    '-------------
    'Methods LocalTime
    '-------------
    Public Shared Function GetLocalDateTime( _
        ByVal srcDateText As String _
    ) As DateTime

        ' Takes the day, month name, year and time via the first regex, and as the zone the first
        ' sign followed by two or four digits. It shifts to UTC by the zone offset, then adds the
        ' machine's UTC offset in force now. Example: 10:00 +0930 gives offset -9.5, 00:30 UTC,
        ' and 09:30 at UTC+9. Parse errors are rethrown to callers.
        Try
            'Take date and time
            Dim pattern As String = "(?i)\d{1,2}\s+(Jan|Feb|Mar|Apr|May|Jun|Jul|Aug|Sep|Oct|Nov|Dec)\s+(\d{4}|\d{2})\s+\d{2}:\d{2}(:\d{2})?"
            Dim reg As Regex = New Regex(pattern)
            Dim regMatch As Match = reg.Match(srcDateText)
            ' With no match, Value is empty and DateTime.Parse throws, which the caller's catch
            ' turns into the current time.
            Dim destDateTime As DateTime = DateTime.Parse(regMatch.Value)

            'Take Timezone
            pattern = "(\+|-)(\d{4}|\d{2})"
            reg = New Regex(pattern)
            ' The first sign-and-digits run anywhere in the text is taken as the zone, and without
            ' one the offset stays zero.
            regMatch = reg.Match(srcDateText)
            Dim srcTimeZone As String = regMatch.Value
            Dim offsetHours As Double = 0

            If (srcTimeZone <> "") Then
                Dim span As String = srcTimeZone.Substring(0, 1)
                Dim hoursA As String = srcTimeZone.Substring(1, 2)
                ' Two digits are whole hours; with four digits, minutes of 30 add half an hour and
                ' any other minute value adds nothing.
                offsetHours = Double.Parse(Integer.Parse(hoursA).ToString)
                Dim hoursB As String
                If (srcTimeZone.Length = 5) Then
                    hoursB = srcTimeZone.Substring(3, 2)
                    If (hoursB = "30") Then
                        offsetHours += 0.5
                    End If
                End If
                If (span = "+") Then
                    ' Zones east of UTC are subtracted to reach UTC, e.g. +0900 gives -9, while a
                    ' - zone is added.
                    offsetHours *= -1
                End If
            End If

            'Create LocalDateTime
            Dim utcDateTime As DateTime = destDateTime.AddHours(offsetHours)
            Dim offsetTime As TimeSpan = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now)
            Dim destDateLocal As DateTime = utcDateTime.Add(offsetTime)

            Return destDateLocal

        Catch
            Throw

        End Try
    End Function

    '-------------
    'Methods File
    '-------------
    Public Shared Function GetFileNameFromContentType( _
        ByVal contentTypeValue As String, _
        ByVal fileNum As Integer _
    ) As String
        ' Builds a numbered placeholder name. text/html gives 3-HTML.htm for fileNum 3. Other
        ' values keep the media type up to the first space or semicolon, with / turned into - and
        ' .txt appended: "image/png; name=x" gives 2-image-png.txt and an empty value gives
        ' 1-file.txt. The text/html test is case-sensitive.
        Dim destFilename As String = ""

        If (0 <= contentTypeValue.IndexOf("text/html")) Then
            destFilename = fileNum.ToString + "-HTML.htm"
        Else
            Dim ext As String = contentTypeValue.Trim
            ext = ext.Split(" ")(0)
            ext = ext.Split(";")(0)
            ext = ext.Replace("/", "-")
            If (ext = "") Then
                ext = "file"
            End If
            destFilename = fileNum.ToString + "-" + ext + ".txt"
        End If

        Return destFilename
    End Function

    '-------------
    'Methods Common
    '-------------
    Public Shared Sub SetupCurrentEncoding()
        ' LanguageIndex 0 forces ASCII and 7bit whatever Charset and ContentTransferEncodingIndex
        ' hold. Otherwise an unknown Charset falls back to ASCII, and indexes 0 to 3 map to 7bit,
        ' 8bit, Base64 and quoted-printable, with any other index giving 7bit.
        If (LanguageIndex = 0) Then
            CharsetEnc = Encoding.ASCII
            ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
        Else
            Try
                CharsetEnc = System.Text.Encoding.GetEncoding(Charset)
            Catch
                CharsetEnc = System.Text.Encoding.ASCII
            End Try

            Select Case (ContentTransferEncodingIndex)
                Case (0)
                    ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
                Case (1)
                    ContentTransferEncodingType = AwContentTransferEncodingType.EightBit
                Case (2)
                    ContentTransferEncodingType = AwContentTransferEncodingType.Base64
                Case (3)
                    ContentTransferEncodingType = AwContentTransferEncodingType.Quoted_Printable
                Case Else
                    ContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
            End Select
        End If
    End Sub

    Public Shared Sub SetupFieldEncoding()
        ' Indexes 0 and 1 both give B encoding and 2 gives Q; any other value leaves
        ' FieldEncodingType as it was.
        Select Case (FieldEncodingIndex)
            Case (0)
                FieldEncodingType = AwHeaderEncodingType.B
            Case (1)
                FieldEncodingType = AwHeaderEncodingType.B
            Case (2)
                FieldEncodingType = AwHeaderEncodingType.Q
        End Select
    End Sub

    Public Shared Sub SetupParameterEncoding()
        ' Indexes 0 and 3 give RFC 2231 parameter encoding, 1 gives B and 2 gives Q; other values
        ' keep the previous setting.
        Select Case (ParameterEncodingIndex)
            Case (0)
                ParameterEncodingType = AwHeaderEncodingType.RFC2231
            Case (1)
                ParameterEncodingType = AwHeaderEncodingType.B
            Case (2)
                ParameterEncodingType = AwHeaderEncodingType.Q
            Case (3)
                ParameterEncodingType = AwHeaderEncodingType.RFC2231
        End Select
    End Sub

    Public Shared Sub SetupAttachmentEncoding()
        ' Indexes 0 and 1 give Base64 and 2 gives quoted-printable; any other value leaves
        ' AttachmentEncodingType unchanged.
        Select Case (AttachmentEncodingIndex)
            Case (0)
                AttachmentEncodingType = AwContentTransferEncodingType.Base64
            Case (1)
                AttachmentEncodingType = AwContentTransferEncodingType.Base64
            Case (2)
                AttachmentEncodingType = AwContentTransferEncodingType.Quoted_Printable
        End Select
    End Sub
End Class
End Namespace
