' Edits an outgoing mail message in a form: it opens a stored message, or builds a reply or
' forward from one, lets the user change addresses, subject, body and attachments, and writes the
' result as a message file when the form closes. On Load, setupMessage fills the controls, and
' Load then snapshots them so getStateMessageChanged can later tell whether anything was edited.
' Attachments are list items whose tags point to encoded text in a part cache, and createMessage
' reads those caches to build the MIME parts. The send and draft commands only set the target node
' and a flag and then close, so FormClosing does all saving and asks the user only when neither
' command was used and something changed.
Imports Telsano
Imports System.IO
Imports Telsano.Utility
Imports Telsano.IO
Imports Telsano.Mail

Namespace MailMgr
    Public Class FormMailEdit

        ''' <summary>
        ''' Line break used in built headers and quoted text; it has the same value as vbCrLf, and
        ''' both are used below.
        ''' </summary>
        Const CRLF As String = vbCrLf

        'Use With Reply, Forward, Application Exit, etc...
        Private _originalMessageDataId As Guid = Guid.Empty

        ''' <summary>
        ''' Id of the message being edited: Load reads the stored message under it and FormClosing
        ''' writes under it, so after a reply or forward it holds a fresh id and the source file
        ''' isn't overwritten.
        ''' </summary>
        Private _messageDataId As Guid = Guid.Empty

        ''' <summary>
        ''' Target node for the save; Guid.Empty means none chosen yet, which FormClosing turns into
        ''' the draft node. The send and draft commands set it before closing.
        ''' </summary>
        Private _messageNodeId As Guid = Guid.Empty

        ''' <summary>
        ''' Chooses how setupMessage fills the form: Normal copies the stored message, Re builds a
        ''' quoted reply without attachments, and Fw builds a forward that keeps attachments.
        ''' </summary>
        Private _messageType As AppMessageType = AppMessageType.Normal

        ''' <summary>
        ''' Copied into the new message's In-Reply-To header; setupMessage fills it only for a
        ''' reply.
        ''' </summary>
        Private _in_Reply_To As String = ""

        ''' <summary>
        ''' Copied into the new message's References header; setupMessage fills it only for a reply.
        ''' </summary>
        Private _references As String = ""

        ''' <summary>
        ''' The _old fields snapshot the controls right after Load, so closing can tell whether the
        ''' user edited anything.
        ''' </summary>
        Private _oldTo As String = ""

        Private _oldCc As String = ""

        Private _oldBcc As String = ""

        Private _oldSubject As String = ""

        Private _oldDisplayText As String = ""

        ''' <summary>
        ''' Set when an attachment is added or deleted, because list changes aren't covered by the
        ''' text snapshots.
        ''' </summary>
        Private _attachmentChanged As Boolean = False

        ''' <summary>
        ''' True when the send or draft command started the close, which makes FormClosing save
        ''' without asking.
        ''' </summary>
        Private _saveButtonPushed As Boolean = False

        ''' <summary>
        ''' Context menus that setupMenu rebuilds on each call; Load attaches them to the body box
        ''' and the attachment list.
        ''' </summary>
        Private _cmenuDisplayText As New ContextMenuStrip
        Private _cmenuAttachmentListView As New ContextMenuStrip


        'The use of the case of new message creation
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' A new message gets a fresh id and no node. With no stored message under that id,
            ' Load leaves the form blank.
            _messageDataId = Guid.NewGuid
            _messageNodeId = Guid.Empty
            _messageType = AppMessageType.Normal
        End Sub

        Public Sub New(ByVal srcId As Guid, ByVal nodeId As Guid, ByVal messageType As AppMessageType)
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' An empty source id is swapped for a new one, so Guid.Empty is never used as the
            ' message key.
            If srcId = Guid.Empty Then
                srcId = Guid.NewGuid
            End If

            _messageDataId = srcId
            _messageNodeId = nodeId
            _messageType = messageType
        End Sub

        ''' <summary>
        ''' Reads or replaces the message id. A value set before Load decides which stored message
        ''' is opened and where the result is saved.
        ''' </summary>
        Public Property SrcId As Guid
            Get
                Return _messageDataId
            End Get
            Set(ByVal value As Guid)
                _messageDataId = value
            End Set
        End Property

        ''' <summary>
        ''' Wrappers over the address boxes so callers can preset recipients; the text is normalised
        ''' only when a box loses focus or a toolbar item is clicked.
        ''' </summary>
        Public Property [To]() As String
            Get
                Return textTo.Text
            End Get
            Set(ByVal value As String)
                textTo.Text = value
            End Set
        End Property

        Public Property Cc As String
            Get
                Return textCc.Text
            End Get
            Set(ByVal value As String)
                textCc.Text = value
            End Set
        End Property

        Public Property Bcc As String
            Get
                Return textBcc.Text
            End Get
            Set(ByVal value As String)
                textBcc.Text = value
            End Set
        End Property

        ''' <summary>
        ''' Rebuilds both context menus and sets the attachment commands. These commands are enabled
        ''' only when the list has focus and at least one item is selected; when the list lacks
        ''' focus they are disabled even if items are selected.
        ''' </summary>
        Private Sub setupMenu()
            Dim attachmentSelected As Boolean = False

            If (listViewPartMessage.Focused) Then
                If (1 <= listViewPartMessage.SelectedItems.Count) Then
                    attachmentSelected = True
                Else
                    attachmentSelected = False
                End If
            End If
            menuMailOpenAttachment.Enabled = attachmentSelected
            menuMailSaveAttachment.Enabled = attachmentSelected
            menuMailDeleteAttachment.Enabled = attachmentSelected
            ' The menu is cleared before it is refilled, so repeated calls from Activated,
            ' SelectedIndexChanged and Leave don't stack duplicate entries.
            _cmenuAttachmentListView.Items.Clear()
            If (attachmentSelected = True) Then
                _cmenuAttachmentListView.Items.Add(menuMailOpenAttachment.Text, Nothing, AddressOf menuMailOpenAttachment_Click)
                _cmenuAttachmentListView.Items.Add(menuMailSaveAttachment.Text, Nothing, AddressOf menuMailSaveAttachment_Click)
                _cmenuAttachmentListView.Items.Add(menuMailDeleteAttachment.Text, Nothing, AddressOf menuMailDeleteAttachment_Click)

            End If

            Me.menuMailSelectedSgn.DropDownItems.Clear()

            Me._cmenuDisplayText.Items.Clear()
            _cmenuDisplayText.Items.Add(menuEditUndo.Text, Nothing, AddressOf menuEditUndo_Click)
            _cmenuDisplayText.Items.Add(menuEditRedo.Text, Nothing, AddressOf menuEditRedo_Click)
            _cmenuDisplayText.Items.Add("-")
            ' These two parent items get no click handler; their submenus are attached next, by
            ' index.
            _cmenuDisplayText.Items.Add(menuEditAdjustAll.Text, Nothing)
            _cmenuDisplayText.Items.Add(menuEditAdjustSelected.Text, Nothing)
            Dim item As ToolStripMenuItem
            ' Indexes 3 and 4 depend on the order above (Undo, Redo, separator, then the two
            ' adjust items); inserting an item earlier would shift these casts, and casting the
            ' separator to ToolStripMenuItem throws.
            item = CType(_cmenuDisplayText.Items(3), ToolStripMenuItem)
            item.DropDownItems.Add(menuEditAdjustAllLeave.Text, Nothing, AddressOf menuEditAdjustAllLeave_Click)
            item.DropDownItems.Add(menuEditAdjustAllDelete.Text, Nothing, AddressOf menuEditAdjustAllDelete_Click)

            item = CType(_cmenuDisplayText.Items(4), ToolStripMenuItem)
            item.DropDownItems.Add(menuEditAdjustSelectedLfLeave.Text, Nothing, AddressOf menuEditAdjustSelectedLfLeave_Click)
            item.DropDownItems.Add(menuEditAdjustSelectedLfDelete.Text, Nothing, AddressOf menuEditAdjustSelectedLfDelete_Click)

        End Sub

        ''' <summary>
        ''' Disables features by comparing the edition name string. Any edition other than the
        ''' professional one loses the adjust and signature menus, and the light edition also loses
        ''' the address book and the To/Cc/Bcc buttons. This method only disables; it never turns
        ''' these controls back on.
        ''' </summary>
        Private Sub setupControlStateForCurrentEdition()
            If AppValue.EditionName <> "Professional Edition" Then
                Me.menuEditAdjustAll.Enabled = False
                Me.menuEditAdjustSelected.Enabled = False
                Me.menuMailSgn.Enabled = False
                Me.menuMailSelectedSgn.Enabled = False
                If AppValue.EditionName = "Light Edition" Then
                    menuToolAddressBook.Enabled = False
                    buttonTo.Enabled = False
                    buttonCc.Enabled = False
                    buttonBcc.Enabled = False
                End If
            End If
        End Sub

        ''' <summary>
        ''' Loads the stored message for _messageDataId and fills the controls according to
        ''' _messageType. The message is read from its cache file, which is created first if
        ''' missing, using the encoding recorded for the message or the app default when none is
        ''' recorded.
        ''' </summary>
        Private Sub setupMessage()
            Dim srcMessageText As String
            Dim message As String = ""
            Dim srcMessageEncoding As System.Text.Encoding
            Dim srcMessage As AwMessageRead

            srcMessageEncoding = AppCommon.GetSrcMessageEncoding(_messageDataId, True)
            If srcMessageEncoding Is Nothing Then
                srcMessageEncoding = AppCommon.CharsetEnc
            End If

            If AppCommon.GetSrcMessageCacheExists(_messageDataId, True) = False Then
                AppCommon.CreateCacheMessage(_messageDataId, True, srcMessageEncoding)
            End If

            srcMessageText = AppCommon.GetSrcMessageCachePath(_messageDataId, True)
            ' The cached text is parsed into header, body and part messages, which every case
            ' below reads from.
            srcMessage = New AwMessageRead(AwFileProcessing.ReadText(srcMessageText, srcMessageEncoding), srcMessageEncoding)

            Dim displayText() As String
            Dim displayText2 As String
            Dim displayTextIdx As Integer
            Dim referencesData() As String
            Dim content() As Byte
            Dim filename As String
            Dim extension As String
            Dim filePath As String
            Select Case _messageType
                Case AppMessageType.Normal
                    textTo.Text = srcMessage.Header.[To]
                    textCc.Text = srcMessage.Header.Cc
                    textBcc.Text = srcMessage.Header.Bcc
                    textSubject.Text = srcMessage.Header.Subject
                    richDisplayText.Text = srcMessage.Body.DisplayText
                    _in_Reply_To = ""
                    _references = ""

                Case AppMessageType.Re
                    ' A reply goes to Reply-To when that header is present, otherwise to From; Cc
                    ' and Bcc start empty.
                    If srcMessage.Header.Reply_To <> "" Then
                        textTo.Text = srcMessage.Header.Reply_To
                    Else
                        textTo.Text = srcMessage.Header.From
                    End If
                    textCc.Text = ""
                    textBcc.Text = ""
                    ' The prefix test ignores case, so "RE: x" is kept as it is while "x" becomes
                    ' "Re: x".
                    If srcMessage.Header.Subject.ToLower().StartsWith("re:") = False Then
                        textSubject.Text = "Re: " + srcMessage.Header.Subject
                    Else
                        textSubject.Text = srcMessage.Header.Subject
                    End If
                    message += vbCrLf
                    message += "------------------ Original Message Start ------------------" + vbCrLf
                    message += "Date:    " + srcMessage.Header.Date + CRLF
                    message += "From:    " + srcMessage.Header.From + CRLF
                    message += "To:      " + srcMessage.Header.[To] + CRLF
                    If srcMessage.Header.Cc <> "" Then
                        message += "Cc:      " + srcMessage.Header.Cc + CRLF
                    End If
                    message += "Subject: " + srcMessage.Header.Subject + CRLF
                    message += "---------" + vbCrLf

                    ' CRLF is folded to CR before splitting on CR, so both CRLF and a lone CR end
                    ' a line, and each line gets a ">" prefix. Example: body "a" CRLF "b" CRLF
                    ' splits into "a", "b", "", giving ">a", ">b" and a final bare ">" line.
                    displayText2 = srcMessage.Body.DisplayText.Replace(vbCrLf, vbCr)

                    displayText = displayText2.Split(CChar(vbCr))
                    For displayTextIdx = 0 To displayText.Length - 1
                        message += ">" + displayText(displayTextIdx) + CRLF
                    Next
                    message += "------------------- Original Message End -------------------"
                    richDisplayText.Text = message
                    ' In-Reply-To is the source Message-Id. References keeps only the last id of
                    ' the source References plus the source Message-Id: References "<a> <b>" with
                    ' Message-Id "<c>" gives "<b> <c>".
                    _in_Reply_To = srcMessage.Header.Message_Id
                    If srcMessage.Header.References <> "" Then
                        referencesData = srcMessage.Header.References.Trim.Split(New Char(0) {" "c})
                        _references = referencesData(referencesData.Length - 1) + " " + srcMessage.Header.Message_Id
                    Else
                        _references = srcMessage.Header.Message_Id
                    End If

                Case AppMessageType.Fw
                    textTo.Text = ""
                    textCc.Text = ""
                    textBcc.Text = ""
                    ' The forward checks for an existing "fw:" prefix in the same case-insensitive
                    ' way as the reply.
                    If srcMessage.Header.Subject.ToLower().StartsWith("fw:") = False Then
                        textSubject.Text = "Fw: " + srcMessage.Header.Subject
                    Else
                        textSubject.Text = srcMessage.Header.Subject
                    End If
                    ' A forward quotes the header lines and the body verbatim, without ">"
                    ' prefixes, and leaves all recipients empty.
                    message += vbCrLf
                    message += "------------------ Original Message Start ------------------" + vbCrLf
                    message += "Date:    " + srcMessage.Header.Date + CRLF
                    message += "From:    " + srcMessage.Header.From + CRLF
                    message += "To:      " + srcMessage.Header.[To] + CRLF
                    If srcMessage.Header.Cc <> "" Then
                        message += "Cc:      " + srcMessage.Header.Cc + CRLF
                    End If
                    message += "Subject: " + srcMessage.Header.Subject + CRLF
                    message += "---------" + vbCrLf
                    message += srcMessage.Body.DisplayText + CRLF
                    message += "------------------- Original Message End -------------------"
                    richDisplayText.Text = message
                    _in_Reply_To = ""
                    _references = ""
            End Select

            ' A reply or forward gets a new id only after the source has been read, so the later
            ' save creates a new message and the source id stays in _originalMessageDataId.
            If (Me._messageType <> AppMessageType.Normal) Then
                _originalMessageDataId = _messageDataId
                _messageDataId = Guid.NewGuid
            End If

            ' A reply returns before the attachment loop, so replies carry no attachments; Normal
            ' and Fw go on.
            If (Me._messageType = AppMessageType.Re) Then
                Exit Sub
            End If

            'setup file attachments.
            If srcMessage.Body.PartMessages IsNot Nothing Then
                For i As Integer = 0 To srcMessage.Body.PartMessages.Length - 1
                    If (srcMessage.Body.PartMessages(i).Header.Filename <> "") Then
                        Dim item As New ListViewItem
                        Dim itemTag As New AppPartMessageListViewItemTag
                        filename = srcMessage.Body.PartMessages(i).Header.Filename
                        extension = Path.GetExtension(filename)
                        ' A file named "dummy" with the attachment's extension is written in the
                        ' workspace and its icon is taken, so the icon follows the extension
                        ' without writing the attachment itself.
                        filePath = AppCommon.AppWorkSpacePath + "\dummy" + extension
                        content = Nothing
                        AwFileProcessing.WriteBytes(filePath, content)
                        imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath))

                        itemTag.Type = ""
                        itemTag.FileName = filename
                        itemTag.Encoding = srcMessage.Body.PartMessages(i).Header.Content_Transfer_Encoding
                        itemTag.CacheId = srcMessage.Body.PartMessages(i).Header.GetFieldValue("X-MailMgr-PartCacheId")

                        item.Text = System.IO.Path.GetFileNameWithoutExtension(itemTag.FileName)
                        item.Tag = itemTag
                        ' The item uses the icon just added, which is the last one in the image
                        ' list.
                        item.ImageIndex = imageListPartMessage.Images.Count - 1
                        listViewPartMessage.Items.Add(item)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Encodes a file, caches the encoded text and adds a list item whose tag holds the file
        ''' name, the encoding label and the cache id. An empty path adds nothing. A failure to load
        ''' the icon is ignored, while a failure to encode shows a message and adds no item.
        ''' </summary>
        Private Sub addAttachment(ByVal filePath As String, ByVal fileEncodingType As AwContentTransferEncodingType)
            Dim item As New ListViewItem
            Dim itemTag As New AppPartMessageListViewItemTag
            Dim fileData As String

            fileData = ""
            If (filePath <> "") Then
                Dim fileName As String
                Dim partCacheId As String
                Dim partDataFilePath As String

                fileName = Path.GetFileName(filePath)

                Try
                    imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath))
                Catch
                End Try

                Try
                    fileData = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType)
                Catch
                    Dim message As String = "Was not able to add attachment.    "
                    MessageBox.Show(message, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End Try

                ' The cache id is a hash of the encoded text. Adding the same file again with the
                ' same encoding maps to the same cache file and rewrites identical content.
                partCacheId = AwHash.GetHashString(fileData, System.Text.Encoding.ASCII)
                partDataFilePath = AppCommon.GetSrcMessagePartCachePath(partCacheId)
                AwFileProcessing.WriteText(partDataFilePath, System.Text.Encoding.ASCII, fileData)
                itemTag.Type = ""
                itemTag.FileName = fileName
                ' Only Base64 and quoted-printable get a label. Any other type stores an empty
                ' label, and createMessage then labels the part from the global setting in force
                ' at save time.
                Select Case fileEncodingType
                    Case AwContentTransferEncodingType.Base64
                        itemTag.Encoding = "base64"

                    Case AwContentTransferEncodingType.Quoted_Printable
                        itemTag.Encoding = "quoted-printable"

                    Case Else
                        itemTag.Encoding = ""
                End Select
                itemTag.CacheId = partCacheId
                item.Text = System.IO.Path.GetFileNameWithoutExtension(itemTag.FileName)
                item.Tag = itemTag
                item.ImageIndex = imageListPartMessage.Images.Count - 1
                listViewPartMessage.Items.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' Builds a complete message from the current controls and attachment list and writes it to
        ''' the path AppCommon gives for _messageDataId and the eml flag. Each call creates a new
        ''' Date and Message-Id. The closing handler passes True; the attachment open and save
        ''' commands pass False and then give AppCommon the same flag.
        ''' </summary>
        Private Sub createMessage(ByVal eml As Boolean)
            Dim filePath As String

            Dim message As New AwMessageWrite(AppCommon.CharsetEnc, AppCommon.FieldEncodingType, AppCommon.ParameterEncodingType, AppCommon.ContentTransferEncodingType)

            Dim slash1Idx As Integer

            ' Format "r" prints local time with a literal "GMT" suffix; that suffix is replaced by
            ' the local offset with its colon removed, so an offset of "+09:00" becomes "+0900".
            Dim now As String = DateTime.Now.ToString("r")
            Dim gmt As String = DateTime.Now.ToString("zzz").Replace(":", "")
            Dim [date] As String = now.Replace("GMT", gmt)

            Dim [from] As String
            ' From is the quoted name plus the address in angle brackets when both are set, the
            ' bare address when only the address is set, and otherwise empty.
            If (AppCommon.FromName <> "" AndAlso AppCommon.FromAddress <> "") Then
                [from] = "" + Chr(34) + AppCommon.FromName + Chr(34) + " <" + AppCommon.FromAddress + ">"
            ElseIf (AppCommon.FromAddress <> "") Then
                [from] = AppCommon.FromAddress
            Else
                [from] = ""
            End If

            Dim [at] As String = ""
            ' The Message-Id's domain is the from address from "@" onward. An address without "@"
            ' is used whole after an added "@", and an empty address gives an id made of the Guid
            ' in angle brackets alone.
            slash1Idx = AppCommon.FromAddress.IndexOf("@")
            If (0 <= slash1Idx) Then
                [at] = AppCommon.FromAddress.Substring(slash1Idx).Trim
            ElseIf (AppCommon.FromAddress.Trim <> "") Then
                [at] = "@" + AppCommon.FromAddress
            End If

            Dim message_id As String = "<" + Guid.NewGuid.ToString() + [at] + ">"

            message.Header.Date = [date]
            message.Header.From = [from]
            message.Header.Subject = textSubject.Text
            message.Header.Sender = ""
            message.Header.[To] = textTo.Text
            message.Header.Cc = textCc.Text
            message.Header.Bcc = textBcc.Text
            message.Header.Reply_To = ""
            message.Header.Message_Id = message_id
            message.Header.In_Reply_To = Me._in_Reply_To
            message.Header.References = Me._references

            Dim asm As System.Reflection.Assembly = Reflection.Assembly.GetEntryAssembly()
            Dim ver As Version = asm.GetName.Version
            ' X-Mailer carries the entry assembly's version.
            message.Header.AddField("X-Mailer: MailMgr " + ver.ToString)

            ' The rich text box ends lines with LF only, so each LF is turned into CRLF for the
            ' message body.
            message.Body.DisplayText = richDisplayText.Text.Replace(vbLf, CRLF)

            Dim fileName As String
            Dim fileNameData() As Byte
            Dim contentDescription As String
            Dim name As String
            Dim filename_ As String
            Dim partDataText As String
            Dim partDataFilePath As String
            Dim partMessageIdx As Integer
            Dim itemTag As AppPartMessageListViewItemTag

            For partMessageIdx = 0 To Me.listViewPartMessage.Items.Count - 1
                itemTag = CType(listViewPartMessage.Items(partMessageIdx).Tag, AppPartMessageListViewItemTag)

                fileName = itemTag.FileName
                ' The name is round-tripped through the message charset, so characters the charset
                ' can't encode come back as its replacement character before the name is made into
                ' an allowed file name.
                fileNameData = AppCommon.CharsetEnc.GetBytes(fileName)
                fileName = AppCommon.CharsetEnc.GetString(fileNameData)
                fileName = AwFileProcessing.ConvertToAllowedFileName(fileName)
                name = "name=" + Chr(34) + fileName + Chr(34)
                ' The name and filename parameters come from the same cleaned name, and each is
                ' encoded and folded according to the parameter encoding setting.
                name = AwMessageProcessing.ConvertToFoldedEncodedParameter(name, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType)
                filename_ = "filename=" + Chr(34) + fileName + Chr(34)
                filename_ = AwMessageProcessing.ConvertToFoldedEncodedParameter(filename_, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType)
                contentDescription = "Content-Type: application/octet-stream;" + vbCrLf
                contentDescription += " " + name + CRLF
                contentDescription = contentDescription + "Content-Disposition: attachment;" + vbCrLf
                contentDescription += " " + filename_ + CRLF
                ' A part header is labelled with the encoding stored in the item's tag, else with
                ' the current global attachment encoding. Any other setting throws out of
                ' createMessage, so nothing is written.
                If itemTag.Encoding <> "" Then
                    contentDescription += "Content-Transfer-Encoding: " + itemTag.Encoding
                Else
                    Select Case AppCommon.AttachmentEncodingType
                        Case AwContentTransferEncodingType.Base64
                            contentDescription += "Content-Transfer-Encoding: base64"

                        Case AwContentTransferEncodingType.Quoted_Printable
                            contentDescription += "Content-Transfer-Encoding: quoted-printable"

                        Case Else
                            Throw New Exception("Please select Base64 or Quoted-Printable.    ")
                    End Select
                End If

                ' The part body is the encoded text from the part cache, which addAttachment wrote
                ' or the source part header named. It follows a blank line that ends the part
                ' header.
                partDataFilePath = AppCommon.GetSrcMessagePartCachePath(itemTag.CacheId)
                partDataText = AwFileProcessing.ReadText(partDataFilePath, AppCommon.CharsetEnc)

                message.Body.AddPartMessage(contentDescription + vbCrLf + vbCrLf + partDataText)
            Next

            filePath = AppCommon.GetSrcMessagePath(_messageDataId, eml)
            ' The whole message is written with the message charset, replacing any earlier file at
            ' that path.
            AwFileProcessing.WriteText(filePath, AppCommon.CharsetEnc, message.GetMessage())
            message = Nothing
        End Sub

        ''' <summary>
        ''' Compares the controls with the snapshot taken at Load; any difference, or any attachment
        ''' added or deleted, counts as a change. Text is compared exactly, so whitespace edits
        ''' count, and so does address rewriting on focus loss when it alters the text.
        ''' </summary>
        Private Function getStateMessageChanged() As Boolean
            If (_oldTo <> textTo.Text) Then
                Return True
            End If
            If (_oldCc <> textCc.Text) Then
                Return True
            End If
            If (_oldBcc <> textBcc.Text) Then
                Return True
            End If
            If (_oldSubject <> textSubject.Text) Then
                Return True
            End If
            If (_oldDisplayText <> richDisplayText.Text) Then
                Return True
            End If
            Return _attachmentChanged

        End Function

        ''' <summary>
        ''' Normalises a recipient list: runs of spaces collapse, ";" and ":" become commas, spaces
        ''' next to commas are dropped, each comma then gets one trailing space, and outer spaces
        ''' and commas are trimmed. Example: "a;  b :c ," becomes "a, b ,c ,", then "a,b,c,", then
        ''' "a, b, c, ", and finally "a, b, c". Colons inside display names are converted too.
        ''' </summary>
        Private Function getCorrectAddressesText(ByVal srcAddressesText As String) As String
            Dim destAddressesText As String = srcAddressesText

            ' The replace is repeated because one pass halves a run rather than removing it: four
            ' spaces become two.
            While (0 <= destAddressesText.IndexOf("  "))
                destAddressesText = destAddressesText.Replace("  ", " ")
            End While
            destAddressesText = destAddressesText.Replace(";", ",")
            destAddressesText = destAddressesText.Replace(":", ",")
            destAddressesText = destAddressesText.Replace(" ,", ",")
            destAddressesText = destAddressesText.Replace(", ", ",")
            destAddressesText = destAddressesText.Replace(",", ", ")
            ' Only the ends are trimmed, so an empty entry in the middle stays: "a,,b" becomes "a,
            ' , b".
            destAddressesText = destAddressesText.Trim(Chr(32))
            destAddressesText = destAddressesText.Trim(Chr(44)) ' ,

            Return destAddressesText
        End Function

        ''' <summary>
        ''' Restores the window placement and fills the controls only when a stored message exists
        ''' for the id. The snapshot is taken after setupMessage so loaded text isn't seen as an
        ''' edit.
        ''' </summary>
        Private Sub FormMailEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Dim formSetting As New AwFormSetting
            formSetting.RestoreLocation(Me)
            formSetting.RestoreSize(Me)

            If (AppCommon.GetSrcMessageExists(_messageDataId, True) = True) Then
                setupMessage()
            End If

            _oldTo = textTo.Text
            _oldCc = textCc.Text
            _oldBcc = textBcc.Text
            _oldSubject = textSubject.Text
            _oldDisplayText = richDisplayText.Text

            ' Menus are attached here, and setupMenu fills them next.
            richDisplayText.ContextMenuStrip = _cmenuDisplayText
            Me.listViewPartMessage.ContextMenuStrip = _cmenuAttachmentListView

            setupMenu()

            setupControlStateForCurrentEdition()

        End Sub

        ''' <summary>
        ''' Saves the window placement and then decides whether to write the message. For the send
        ''' node, the database row for the id is marked as permitted to send before any saving; when
        ''' Find returns no row, nothing is marked.
        ''' </summary>
        Private Sub FormMailEdit_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
                Handles MyBase.FormClosing
            Dim messageEncoding As System.Text.Encoding
            Dim formSetting As New AwFormSetting
            formSetting.SaveLocation(Me)
            formSetting.SaveSize(Me)

            Dim message As String

            If (Me._messageNodeId = AppSystemNodeId.Send) Then
                Dim row As DataRow
                row = AppCommon.DvMd1.Table.Rows.Find(Me._messageDataId)
                If (row IsNot Nothing) Then
                    row.Item("md1_permitsend") = True
                    AppCommon.DbExDataMd1.Update()
                End If
                row = Nothing
            End If

            ' Without the send or draft command, an unchanged message closes without writing;
            ' otherwise the user is asked. A message with no node is given the draft node, and the
            ' prompt says so. No closes without writing, Cancel keeps the form open, and Yes falls
            ' through to the save.
            If (Me._saveButtonPushed = False) Then
                If (getStateMessageChanged() = False) Then
                    Exit Sub
                End If
                If (_messageNodeId = Guid.Empty) Then
                    _messageNodeId = AppSystemNodeId.Draft
                    message = "Do you save this message to the draft?    "
                Else
                    message = "Do you save this message?    "
                End If
                Select Case (MessageBox.Show(message, "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information))
                    Case Windows.Forms.DialogResult.Yes
                        'Continue from here.
                    Case Windows.Forms.DialogResult.No
                        Exit Sub
                    Case Windows.Forms.DialogResult.Cancel
                        e.Cancel = True
                        Exit Sub
                End Select
            End If
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            ' Save order: write the eml file, rebuild its cache with its recorded encoding or the
            ' default, then fill the database data from it under the chosen node. The cache is
            ' rebuilt unconditionally here, unlike in setupMessage, because the file was just
            ' rewritten.
            createMessage(True)

            messageEncoding = AppCommon.GetSrcMessageEncoding(_messageDataId, True)
            If messageEncoding Is Nothing Then
                messageEncoding = AppCommon.CharsetEnc
            End If
            AppCommon.CreateCacheMessage(_messageDataId, True, messageEncoding)
            AppCommon.SetupMdbDataFromSrcMessage(_messageDataId, True, AppCommon.CharsetEnc, _messageNodeId)

            AppCommon.NeedControlsUpdate = True

            Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        Private Sub FormMailEdit_Activated(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles MyBase.Activated
            ' Refreshes the menu states each time the form becomes active.
            setupMenu()

            setupControlStateForCurrentEdition()

        End Sub

        Private Sub menuFileClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuFileClose.Click
            Close()
        End Sub

        Private Sub menuEditUndo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditUndo.Click
            ' Undoes one step while keeping the caret index and scroll point. If that step leaves
            ' the box empty, one more undo is applied. The box is disabled during the change and
            ' re-enabled at the end.
            richDisplayText.Enabled = False
            Dim p As Point = AwControlUtility.GetPoint(richDisplayText)
            Dim pos As Integer = richDisplayText.SelectionStart

            richDisplayText.Undo()

            If (richDisplayText.Text = "") Then
                richDisplayText.Undo()
            End If
            richDisplayText.SelectionStart = pos
            richDisplayText.SelectionLength = 0
            AwControlUtility.SetPoint(richDisplayText, p)
            richDisplayText.Enabled = True

        End Sub

        Private Sub menuEditRedo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditRedo.Click
            ' Mirrors undo with Redo, including the second step when the text ends up empty.
            richDisplayText.Enabled = False
            Dim p As Point = AwControlUtility.GetPoint(richDisplayText)
            Dim pos As Integer = richDisplayText.SelectionStart

            richDisplayText.Redo()

            If (richDisplayText.Text = "") Then
                richDisplayText.Redo()
            End If
            richDisplayText.SelectionStart = pos
            richDisplayText.SelectionLength = 0
            AwControlUtility.SetPoint(richDisplayText, p)
            richDisplayText.Enabled = True

        End Sub

        Private Sub menuEditAdjustAllLeave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditAdjustAllLeave.Click
        End Sub

        Private Sub menuEditAdjustAllDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditAdjustAllDelete.Click
        End Sub

        Private Sub menuEditAdjustSelectedLfLeave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditAdjustSelectedLfLeave.Click

        End Sub

        Private Sub menuEditAdjustSelectedLfDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuEditAdjustSelectedLfDelete.Click

        End Sub

        Private Sub menuMailSaveSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailSaveSend.Click
            ' To must be non-blank after trimming, but Subject only needs to be non-empty, so a
            ' subject of spaces passes.
            If (Me.textTo.Text.Trim = "") Then
                Dim message As String = "Please set a destination.    "
                MessageBox.Show(message, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.textTo.Focus()
                Exit Sub
            End If

            If (Me.textSubject.Text = "") Then
                Dim message As String = "Please set a subject.    "
                MessageBox.Show(message, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Me.textSubject.Focus()
                Exit Sub
            End If

            ' Close runs FormClosing, which saves under the send node without asking because the
            ' flag is set.
            _messageNodeId = AppSystemNodeId.Send
            _saveButtonPushed = True
            Me.Close()
            AppCommon.MainForm.Activate()

        End Sub

        Private Sub menuMailSaveDraft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailSaveDraft.Click
            ' Same as send but without checks and with the draft node.
            _messageNodeId = AppSystemNodeId.Draft
            _saveButtonPushed = True
            Me.Close()
            AppCommon.MainForm.Activate()

        End Sub

        Private Sub menuMailAttachFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailAttachFile.Click
            Dim filePaths() As String
            Dim fileIdx As Integer

            ' Every chosen file is encoded with the current global attachment encoding, and a
            ' cancelled dialog leaves the list untouched. _attachmentChanged is set for each
            ' returned path, including one whose encoding failed.
            filePaths = AwFileDialog.GetOpenFileNames("Attach Files", "", "")

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            If (Not filePaths Is Nothing) Then
                For fileIdx = 0 To filePaths.Length - 1
                    addAttachment(filePaths(fileIdx), AppCommon.AttachmentEncodingType)
                    _attachmentChanged = True
                Next fileIdx
            End If
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Sub

        Private Sub menuMailOpenAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailOpenAttachment.Click

            If (1 > listViewPartMessage.SelectedItems.Count) Then
                Dim message As String = "Please select a file.    "
                MessageBox.Show(message, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' The current state, attachments included, is written first under the non-eml path, so
            ' AppCommon opens parts from that file using the same id and flag.
            createMessage(False)
            Dim i As Integer
            For i = 0 To listViewPartMessage.SelectedItems.Count - 1
                AppCommon.OpenAttachment(Me._messageDataId, False, CType(Me.listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag))
            Next
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Sub

        Private Sub menuMailSaveAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailSaveAttachment.Click

            If (1 > listViewPartMessage.SelectedItems.Count) Then
                Dim message As String = "Please select a file.    "
                MessageBox.Show(message, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If

            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' As with opening, the message is written first so the save reads the current parts.
            createMessage(False)
            Dim i As Integer
            For i = 0 To listViewPartMessage.SelectedItems.Count - 1
                AppCommon.SaveAttachment(Me._messageDataId, False, CType(Me.listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag))
            Next
            System.Windows.Forms.Cursor.Current = Cursors.Default

        End Sub

        Private Sub menuMailDeleteAttachment_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailDeleteAttachment.Click
            ' Removes every selected item. The index moves on only when the item stays, because a
            ' removal shifts the next item into the same index: with items 0 and 1 selected, both
            ' are removed at index 0. The cache files are left in place.
            Dim i As Integer = 0
            While (i < listViewPartMessage.Items.Count)
                If (listViewPartMessage.Items(i).Selected = True) Then
                    listViewPartMessage.Items(i).Remove()
                    _attachmentChanged = True
                Else
                    i += 1
                End If
            End While
        End Sub

        Private Sub menuMailSgn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMailSgn.Click

        End Sub

        Private Sub menuMailSgnSub_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        End Sub

        Private Sub menuToolAddressBook_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuToolAddressBook.Click
        End Sub

        Private Sub toolStrip1_ItemClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) _
                Handles toolStrip1.ItemClicked

            ' Each toolbar click first normalises the three address boxes, so a save triggered
            ' here sees cleaned lists.
            textTo.Text = getCorrectAddressesText(textTo.Text)
            textCc.Text = getCorrectAddressesText(textCc.Text)
            textBcc.Text = getCorrectAddressesText(textBcc.Text)

            ' Dispatch is by the clicked item's position, and positions not listed do nothing
            ' here, so reordering the toolbar changes which command runs.
            Select Case toolStrip1.Items.IndexOf(e.ClickedItem)
                Case 0
                    menuMailSaveSend_Click(Nothing, Nothing)
                Case 1
                    menuMailSaveDraft_Click(Nothing, Nothing)
                Case 3
                    menuMailAttachFile_Click(Nothing, Nothing)
                Case 5
                    menuEditUndo_Click(Nothing, Nothing)
                Case 6
                    menuEditRedo_Click(Nothing, Nothing)
            End Select

        End Sub

        Private Sub buttonTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles buttonTo.Click
        End Sub

        Private Sub buttonCc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles buttonCc.Click
        End Sub

        Private Sub buttonBcc_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles buttonBcc.Click
        End Sub

        Private Sub textTo_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles textTo.Leave
            ' Normalises on focus loss so the send checks and the change check see the cleaned
            ' list.
            textTo.Text = getCorrectAddressesText(textTo.Text)

        End Sub

        Private Sub textCc_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles textCc.Leave
            textCc.Text = getCorrectAddressesText(textCc.Text)
        End Sub

        Private Sub textBcc_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles textBcc.Leave
            textBcc.Text = getCorrectAddressesText(textBcc.Text)
        End Sub

        Private Sub listViewPartMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
                Handles listViewPartMessage.KeyDown
            ' The Delete key removes the selected attachments, the same as the menu command.
            If (e.KeyCode = Keys.Delete) Then
                menuMailDeleteAttachment_Click(Nothing, Nothing)
            End If
        End Sub

        Private Sub listViewPartMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles listViewPartMessage.SelectedIndexChanged

            ' Selection changes re-enable or disable the attachment commands.
            setupMenu()

            setupControlStateForCurrentEdition()

        End Sub

        Private Sub listViewPartMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles listViewPartMessage.DoubleClick
            ' Double-click opens the selected attachments; with none selected, the user is asked
            ' to pick a file.
            menuMailOpenAttachment_Click(Nothing, Nothing)
        End Sub

        Private Sub listViewPartMessage_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
                Handles listViewPartMessage.Leave

            ' Refreshes the menu state when focus leaves the list.
            setupMenu()

            setupControlStateForCurrentEdition()

        End Sub

        Private Sub listViewPartMessage_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) _
                Handles listViewPartMessage.DragEnter

        End Sub

        Private Sub listViewPartMessage_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) _
                Handles listViewPartMessage.DragDrop


        End Sub


    End Class
End Namespace
