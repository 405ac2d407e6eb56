' Edits a mail message in a form and saves it as a stored source message. On load, an existing
' source message is read from its cache and turned into a fresh copy, a reply or a forward,
' depending on the message type. The header fields and body are then snapshotted so that closing
' can tell whether anything changed. Each attachment is encoded once when added and kept in a part
' cache keyed by a hash of its text; the list item's tag carries the name, transfer encoding and
' cache id that createMessage uses to rebuild the part. The Send and Draft commands only set the
' target node and close, so the Closing handler does the saving.
Imports System.IO
Imports System.Text
Imports Telsano.Mail
Imports Telsano.Utility
Imports Telsano.Text
Imports Telsano.IO

Namespace MailMgr
Public Class FormMailEdit

#Region " Constructor "

    ''' <summary>
    ''' Creates an editor for a new message. It gets a fresh data id and an empty node id, which the
    ''' Closing handler later treats as the draft folder.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        _messageDataId = Guid.NewGuid()
        _messageNodeId = Guid.Empty
        _messageType = AppMessageType.Normal
    End Sub

    ''' <summary>
    ''' Opens an editor on an existing source message. An empty srcId is replaced by a new id, so
    ''' the form never works under Guid.Empty.
    ''' </summary>
    Public Sub New(ByVal srcId As Guid, ByVal nodeId As Guid, ByVal messageType As AppMessageType)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        If srcId.Equals(Guid.Empty) = True Then
            srcId = Guid.NewGuid()
        End If
        ' For Re and Fw types, setupMessage later moves this id to _originalMessageDataId and
        ' takes a new one, so a reply or forward is saved as a separate message.
        _messageDataId = srcId
        _messageNodeId = nodeId
        _messageType = messageType
    End Sub

#End Region

#Region " Member Variables "

    ''' <summary>
    ''' Set only for replies and forwards, to the id of the message they were built from.
    ''' </summary>
    Private _originalMessageDataId As Guid = Guid.Empty
    ''' <summary>
    ''' Key for the stored source message that this form reads on load and writes on close.
    ''' Attachment open and save, and the database update in Closing, use the same key.
    ''' </summary>
    Private _messageDataId As Guid = Guid.Empty
    ''' <summary>
    ''' Target folder node. Send and Draft overwrite it, and Closing compares it with the Send node
    ''' and with Guid.Empty.
    ''' </summary>
    Private _messageNodeId As Guid = Guid.Empty
    Private _messageType As AppMessageType = AppMessageType.Normal

    ''' <summary>
    ''' Threading header values. setupMessage fills them only for replies, and createMessage copies
    ''' them into the outgoing header.
    ''' </summary>
    Private _in_Reply_To As String = ""
    Private _references As String = ""

    ''' <summary>
    ''' Snapshot of the editable fields, taken in Load after setupMessage has filled them.
    ''' getStateMessageChanged compares against it, so the prefilled reply or forward text does not
    ''' count as an edit.
    ''' </summary>
    Private _oldTo As String = ""
    Private _oldCc As String = ""
    Private _oldBcc As String = ""
    Private _oldSubject As String = ""
    Private _oldDisplayText As String = ""
    ''' <summary>
    ''' Set by adding or deleting attachments, because the list view has no snapshot of its own.
    ''' </summary>
    Private _attachmentChanged As Boolean = False
    ''' <summary>
    ''' True when Send or Draft closed the form. Closing then saves without asking or checking for
    ''' changes.
    ''' </summary>
    Private _saveButtonPushed As Boolean = False

    ''' <summary>
    ''' Parallel arrays rebuilt by setupMenu: entry i of each belongs to the i-th signature row and
    ''' to submenu item i.
    ''' </summary>
    Private _sgnsName() As String
    Private _sgnsBody() As String
    Private _sgnBodyStandard As String = ""
    Private _menuMailSgnsSelectSub() As MenuItem

    ''' <summary>
    ''' Context menus are attached once in Load. setupMenu only clears and refills their items,
    ''' which are clones of the main menu items.
    ''' </summary>
    Private _cmenuDisplayText As New ContextMenu
    Private _cmenuAttachmentListView As New ContextMenu

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns the current data id. After setupMessage runs for a reply or forward, that is the
    ''' newly created id, not the one passed to the constructor.
    ''' </summary>
    Public Property SrcId() As Guid
        Get
            Return _messageDataId
        End Get
        Set(ByVal Value As Guid)
            _messageDataId = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the To box directly, without address normalization; the Cc and Bcc
    ''' properties below behave the same way.
    ''' </summary>
    Public Property [To]() As String
        Get
            Return Me.textTo.Text
        End Get
        Set(ByVal Value As String)
            Me.textTo.Text = Value
        End Set
    End Property

    Public Property Cc() As String
        Get
            Return Me.textCc.Text
        End Get
        Set(ByVal Value As String)
            Me.textCc.Text = Value
        End Set
    End Property

    Public Property Bcc() As String
        Get
            Return Me.textBcc.Text
        End Get
        Set(ByVal Value As String)
            Me.textBcc.Text = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the enabled states, the signature submenu and both context menus from current
    ''' state. It runs on load, on activation and on attachment list focus or selection changes,
    ''' because each of these can change what is allowed.
    ''' </summary>
    Private Sub setupMenu()

        Dim flagAttachmentOperationEnabled As Boolean = False

        ' Attachment commands need the list itself to have focus as well as a selection. A
        ' selection left behind after focus moves elsewhere disables them.
        If Me.listViewPartMessage.Focused AndAlso 0 < Me.listViewPartMessage.SelectedItems.Count Then
            flagAttachmentOperationEnabled = True
        Else
            flagAttachmentOperationEnabled = False
        End If

        Me.menuMailOpenAttachment.Enabled = flagAttachmentOperationEnabled
        Me.menuMailSaveAttachment.Enabled = flagAttachmentOperationEnabled
        Me.menuMailDeleteAttachment.Enabled = flagAttachmentOperationEnabled

        ' The cleared context menu stays empty when no attachment operation is allowed, so
        ' right-clicking the list then shows nothing.
        Me._cmenuAttachmentListView.MenuItems.Clear()
        If flagAttachmentOperationEnabled = True Then
            Me._cmenuAttachmentListView.MenuItems.Add(Me.menuMailOpenAttachment.CloneMenu())
            Me._cmenuAttachmentListView.MenuItems.Add(Me.menuMailSaveAttachment.CloneMenu())
            Me._cmenuAttachmentListView.MenuItems.Add(Me.menuMailDeleteAttachment.CloneMenu())
        End If

        ' The submenu is cleared before refilling, so each item's Index equals its position in
        ' _sgnsBody; menuMailSgnSub_Click depends on this.
        Me.menuMailSelectedSgn.MenuItems.Clear()
        Dim sgnCount As Integer = AppCommon.DvSgn.Count
        If sgnCount = 0 Then
            Me.menuMailSgn.Enabled = False
            Me.menuMailSelectedSgn.Enabled = False
        Else
            Me.menuMailSgn.Enabled = True
            Me.menuMailSelectedSgn.Enabled = True

            ReDim Me._sgnsName(sgnCount - 1)
            ReDim Me._sgnsBody(sgnCount - 1)
            ReDim Me._menuMailSgnsSelectSub(sgnCount - 1)

            Dim i As Integer
            For i = 0 To sgnCount - 1
                Me._sgnsName(i) = AppCommon.DvSgn(i)("sgn_name").ToString()
                Me._sgnsBody(i) = AppCommon.DvSgn(i)("sgn_body").ToString()

                ' Only the first ten signatures get an access key, "(&0)" through "(&9)". For
                ' example, index 3 named "Work" becomes "Work(&3)", and later ones show the plain
                ' name.
                If i < 10 Then
                    Me._menuMailSgnsSelectSub(i) = New MenuItem(Me._sgnsName(i) + "(&" + i.ToString() + ")")
                Else
                    Me._menuMailSgnsSelectSub(i) = New MenuItem(Me._sgnsName(i))
                End If

                AddHandler Me._menuMailSgnsSelectSub(i).Click, AddressOf menuMailSgnSub_Click
            Next

            Me.menuMailSelectedSgn.MenuItems.AddRange(Me._menuMailSgnsSelectSub)

            If 0 < sgnCount Then
                ' The default signature body is the entry at AppCommon.SgnIndex, which must lie
                ' within 0 to sgnCount - 1.
                Me._sgnBodyStandard = Me._sgnsBody(AppCommon.SgnIndex)
            End If
        End If

        ' The body's context menu is rebuilt every time, with undo, redo, a separator and the two
        ' adjust commands.
        Me._cmenuDisplayText.MenuItems.Clear()
        Me._cmenuDisplayText.MenuItems.Add(Me.menuEditUndo.CloneMenu())
        Me._cmenuDisplayText.MenuItems.Add(Me.menuEditRedo.CloneMenu())
        Me._cmenuDisplayText.MenuItems.Add("-")
        Me._cmenuDisplayText.MenuItems.Add(Me.menuEditAdjustAll.CloneMenu())
        Me._cmenuDisplayText.MenuItems.Add(Me.menuEditAdjustSelected.CloneMenu())

    End Sub

    ''' <summary>
    ''' Applies edition limits after setupMenu, and must run after it, because setupMenu re-enables
    ''' the signature menus. Professional keeps everything. Every other edition loses text adjusting
    ''' and signatures, and the Light edition also loses the address book.
    ''' </summary>
    Private Sub setupControlStateForCurrentEdition()

        If AppValue.EditionName = "Professional Edition" Then
            Return
        End If

        Me.menuEditAdjustAll.Enabled = False
        Me.menuEditAdjustSelected.Enabled = False
        Me.menuMailSgn.Enabled = False
        Me.menuMailSelectedSgn.Enabled = False

        If AppValue.EditionName <> "Light Edition" Then
            Return
        End If

        Me.menuToolAddressBook.Enabled = False
        Me.buttonTo.Enabled = False
        Me.buttonCc.Enabled = False
        Me.buttonBcc.Enabled = False

    End Sub


#End Region

#Region " Private methods "

    Const CRLF = ControlChars.CrLf

    ''' <summary>
    ''' Fills the form from the stored source message. The text is decoded with the message's own
    ''' encoding, or with the application charset if it has none, and the cache file is created
    ''' first if it is missing.
    ''' </summary>
    Private Sub setupMessage()

        Dim messageEncoding As System.Text.Encoding = AppCommon.GetSrcMessageEncoding(Me._messageDataId, True)
        If messageEncoding Is Nothing Then
            messageEncoding = AppCommon.CharsetEnc
        End If
        If AppCommon.GetSrcMessageCacheExists(Me._messageDataId, True) = False Then
            AppCommon.CreateCacheMessage(Me._messageDataId, True, messageEncoding)
        End If

        Dim cacheSrcMessagePath As String = AppCommon.GetSrcMessageCachePath(Me._messageDataId, True)

        Dim sourceMessage As AwMessageRead = New AwMessageRead(AwFileProcessing.ReadText(cacheSrcMessagePath, messageEncoding), messageEncoding)
        Dim s As String = ""
        Select Case Me._messageType
            Case AppMessageType.Normal

                Me.textTo.Text = sourceMessage.Header.To
                Me.textCc.Text = sourceMessage.Header.Cc
                Me.textBcc.Text = sourceMessage.Header.Bcc
                Me.textSubject.Text = sourceMessage.Header.Subject
                Me.richDisplayText.Text = sourceMessage.Body.DisplayText
                Me._in_Reply_To = ""
                Me._references = ""

            Case AppMessageType.Re

                ' A reply goes to Reply-To when present and to From otherwise. Cc and Bcc are
                ' cleared rather than copied.
                If sourceMessage.Header.Reply_To <> "" Then
                    Me.textTo.Text = sourceMessage.Header.Reply_To
                Else
                    Me.textTo.Text = sourceMessage.Header.From
                End If

                Me.textCc.Text = ""
                Me.textBcc.Text = ""

                ' The prefix check ignores case. A subject such as "RE: x" is kept as is, while
                ' "x" becomes "Re: x".
                If sourceMessage.Header.Subject.ToLower.StartsWith("re:") = False Then
                    Me.textSubject.Text = "Re: " + sourceMessage.Header.Subject
                Else
                    Me.textSubject.Text = sourceMessage.Header.Subject
                End If

                s = ""
                s += CRLF
                s += "------------------ Original Message Start ------------------" + CRLF
                s += "Date:    " + sourceMessage.Header.Date + CRLF
                s += "From:    " + sourceMessage.Header.From + CRLF
                s += "To:      " + sourceMessage.Header.To + CRLF
                If sourceMessage.Header.Cc <> "" Then
                    s += "Cc:      " + sourceMessage.Header.Cc + CRLF
                End If
                s += "Subject: " + sourceMessage.Header.Subject + CRLF
                s += "---------" + CRLF
                ' Each CRLF is first turned into a single CR, and the text is split on CR so that
                ' every original line gets a ">" prefix. For example, "a" CRLF "b" yields ">a" and
                ' ">b" on separate lines.
                Dim origText As String = sourceMessage.Body.DisplayText.Replace(CRLF, vbCr)
                Dim lines() As String = origText.Split(vbCr)
                Dim i As Integer
                For i = 0 To lines.Length - 1
                    s += ">" + lines(i) + CRLF
                Next
                s += "------------------- Original Message End -------------------"
                Me.richDisplayText.Text = s
                ' In-Reply-To is the original's Message-Id. References keeps only the last id of
                ' the original's References plus that Message-Id: with References "<a> <b>" and
                ' Message-Id "<m>", the result is "<b> <m>".
                Me._in_Reply_To = sourceMessage.Header.Message_Id
                If Not sourceMessage.Header.References Is "" Then
                    Dim temp() As String = sourceMessage.Header.References.Trim.Split(" ")
                    Me._references = temp(temp.Length - 1) + " " + sourceMessage.Header.Message_Id
                Else
                    Me._references = sourceMessage.Header.Message_Id
                End If

            Case AppMessageType.Fw

                Me.textTo.Text = ""
                Me.textCc.Text = ""
                Me.textBcc.Text = ""

                If sourceMessage.Header.Subject.ToLower.StartsWith("fw:") = False Then
                    Me.textSubject.Text = "Fw: " + sourceMessage.Header.Subject
                Else
                    Me.textSubject.Text = sourceMessage.Header.Subject
                End If

                s = ""
                s += CRLF
                s += "------------------ Original Message Start ------------------" + CRLF
                s += "Date:    " + sourceMessage.Header.Date + CRLF
                s += "From:    " + sourceMessage.Header.From + CRLF
                s += "To:      " + sourceMessage.Header.To + CRLF
                If sourceMessage.Header.Cc <> "" Then
                    s += "Cc:      " + sourceMessage.Header.Cc + CRLF
                End If
                s += "Subject: " + sourceMessage.Header.Subject + CRLF
                s += "---------" + CRLF
                ' A forward copies the original body unquoted, between the same start and end
                ' marker lines used for replies.
                s += sourceMessage.Body.DisplayText + CRLF
                s += "------------------- Original Message End -------------------"
                Me.richDisplayText.Text = s
                Me._in_Reply_To = ""
                Me._references = ""

        End Select

#Region " Apply a edition of mail. "
        ' Replies and forwards get a new id from here on, so the later save creates a new message
        ' instead of overwriting the source.
        If Me._messageType <> AppMessageType.Normal Then
            Me._originalMessageDataId = Me._messageDataId
            Me._messageDataId = Guid.NewGuid()
        End If
        ' Replies stop here, so they never carry the original's attachments. Normal messages and
        ' forwards go on to list them.
        If Me._messageType = AppMessageType.Re Then
            Exit Sub
        End If
#End Region

#Region " Add a attachment to listview. "
        If sourceMessage.Body.PartMessages Is Nothing = False Then
            Dim i As Integer
            For i = 0 To sourceMessage.Body.PartMessages.Length - 1
                ' Only parts with a file name are listed; other parts, such as alternative bodies,
                ' are skipped.
                If sourceMessage.Body.PartMessages(i).Header.Filename <> "" Then
                    Dim lvi As New ListViewItem
                    Dim lvtag As New AppPartMessageListViewItemTag
                    Dim fileName As String = sourceMessage.Body.PartMessages(i).Header.Filename
                    Dim extension As String = Path.GetExtension(fileName)
                    ' A placeholder file named "dummy" plus the attachment's extension is written
                    ' in the workspace, so that the icon for that file type can be taken from it.
                    Dim dummyFilePath As String = AppCommon.AppWorkSpacePath + "\" + "dummy" + extension
                    Dim bytes() As Byte = Nothing
                    AwFileProcessing.WriteBytes(dummyFilePath, bytes)
                    Me.imageListPartMessage.Images.Add(AwIcon.GetIcon(dummyFilePath))

                    lvtag.Type = ""
                    lvtag.FileName = fileName
                    lvtag.Encoding = sourceMessage.Body.PartMessages(i).Header.Content_Transfer_Encoding
                    ' The part's cache id comes from a custom header field of the part.
                    ' createMessage uses it to find the encoded text in the part cache.
                    lvtag.CacheId = sourceMessage.Body.PartMessages(i).Header.GetFieldValue("X-MailMgr-PartCacheId")

                    lvi.Text = System.IO.Path.GetFileNameWithoutExtension(lvtag.FileName)
                    lvi.Tag = lvtag
                    ' Each item points to the icon just appended, which is the last one in the
                    ' image list.
                    lvi.ImageIndex = Me.imageListPartMessage.Images.Count - 1
                    Me.listViewPartMessage.Items.Add(lvi)
                End If
            Next
        End If
#End Region

    End Sub

    ''' <summary>
    ''' Encodes one file as an attachment, stores the encoded text in the part cache and adds a list
    ''' item for it. An empty path does nothing, and an encoding failure shows a message and adds
    ''' nothing.
    ''' </summary>
    Private Sub addAttachment(ByVal filePath As String, ByVal fileEncodingType As AwContentTransferEncodingType)

        Dim lvi As New ListViewItem
        Dim lvtag As New AppPartMessageListViewItemTag
        Dim attachment As String = ""

        If filePath = "" Then
            Exit Sub
        End If

        Dim fileName As String = Path.GetFileName(filePath)

        ' A failure to get the file's icon is ignored, so the attachment is still added.
        Try
            Me.imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath))
        Catch '吸収する
        End Try

        Try
            attachment = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType)
        Catch
            Dim s As String = "Was not able to add attachment.    "
            MessageBox.Show(s, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End Try

        'パートメッセージのキャッシュを作成する
        Dim partCacheId As String = AwHash.GetHashString(attachment, Encoding.ASCII)
        Dim partCachePath As String = AppCommon.GetSrcMessagePartCachePath(partCacheId)
        AwFileProcessing.WriteText(partCachePath, Encoding.ASCII, attachment)

        'パートメッセージのキャッシュID等をタグへ追加し、リストに追加する
        lvtag.Type = ""
        lvtag.FileName = fileName
        ' Only Base64 and Quoted-Printable map to a header token. Any other type leaves Encoding
        ' empty, and createMessage then falls back to the application's attachment encoding
        ' setting.
        Select Case fileEncodingType
            Case AwContentTransferEncodingType.Base64
                lvtag.Encoding = "base64"
            Case AwContentTransferEncodingType.Quoted_Printable
                lvtag.Encoding = "quoted-printable"
            Case Else
                lvtag.Encoding = ""
        End Select
        lvtag.CacheId = partCacheId

        lvi.Text = System.IO.Path.GetFileNameWithoutExtension(lvtag.FileName)
        lvi.Tag = lvtag
        lvi.ImageIndex = Me.imageListPartMessage.Images.Count - 1
        Me.listViewPartMessage.Items.Add(lvi)

    End Sub

    ''' <summary>
    ''' Builds the outgoing message from the form's fields and cached parts, then writes it to the
    ''' source message path for the current data id. The eml flag picks which path: Closing passes
    ''' True, while opening or saving an attachment passes False.
    ''' </summary>
    Private Sub createMessage(ByVal eml As Boolean)

        Dim dateFromHeader As String
        Dim fromAddress As String
        Dim fromDomain As String
        Dim messageId As String
        Dim i As Integer

        Dim destinationMessage As New AwMessageWrite(AppCommon.CharsetEnc, AppCommon.FieldEncodingType, AppCommon.ParameterEncodingType, AppCommon.ContentTransferEncodingType)

        '“Date”フィールドの生成
        Dim currentDate As String = ""
        ' The "r" pattern formats local time without converting to UTC and ends with a literal
        ' "GMT". That label is replaced by the local offset, so "+09:00" from "zzz" becomes
        ' "+0900" and matches the clock time shown.
        currentDate = System.DateTime.Now.ToString("r")
        Dim zone As String = System.DateTime.Now.ToString("zzz").Replace(":", "")
        dateFromHeader = currentDate.Replace("GMT", zone)

        '“From”フィールドの生成
        If AppCommon.FromName <> "" AndAlso AppCommon.FromAddress <> "" Then
            ' With both a name and an address, From becomes the quoted name followed by the
            ' address in angle brackets. With only an address, it is the bare address, and
            ' otherwise it is empty.
            fromAddress = """" + AppCommon.FromName + """" + " <" + AppCommon.FromAddress + ">"
        ElseIf AppCommon.FromAddress <> "" Then
            fromAddress = AppCommon.FromAddress
        Else
            fromAddress = ""
        End If

        'メッセージIDの生成
        fromDomain = ""
        ' The domain part keeps the "@": an address "user@host" gives "@host", and the id becomes
        ' "<" + new GUID + "@host>". An address without "@" is appended whole after "@", and an
        ' empty one leaves just "<GUID>".
        i = AppCommon.FromAddress.IndexOf("@")
        If 0 <= i Then
            fromDomain = AppCommon.FromAddress.Substring(i).Trim
        ElseIf AppCommon.FromAddress.Trim <> "" Then
            fromDomain = "@" + AppCommon.FromAddress
        End If
        messageId = "<" + Guid.NewGuid.ToString() + fromDomain + ">"

        'ヘッダーフィールドの設定
        destinationMessage.Header.Date = dateFromHeader
        destinationMessage.Header.From = fromAddress
        destinationMessage.Header.Subject = Me.textSubject.Text
        destinationMessage.Header.Sender = ""
        destinationMessage.Header.To = Me.textTo.Text
        destinationMessage.Header.Cc = Me.textCc.Text
        destinationMessage.Header.Bcc = Me.textBcc.Text
        destinationMessage.Header.Reply_To = ""
        destinationMessage.Header.Message_Id = messageId
        destinationMessage.Header.In_Reply_To = Me._in_Reply_To
        destinationMessage.Header.References = Me._references

        destinationMessage.Header.AddField("X-Mailer: MailMgr " + System.Windows.Forms.Application.ProductVersion.ToString())

        'ボディの設定
        destinationMessage.Body.DisplayText = Me.richDisplayText.Text.Replace(ControlChars.CrLf, ControlChars.Lf).Replace(ControlChars.Lf, ControlChars.CrLf)
        For i = 0 To Me.listViewPartMessage.Items.Count - 1
            Dim lvtag As AppPartMessageListViewItemTag = CType(Me.listViewPartMessage.Items(i).Tag, AppPartMessageListViewItemTag)
            Dim fileName As String = lvtag.FileName
            'ファイル名をコードページ縛りする
            Dim byteFileName() As Byte = AppCommon.CharsetEnc.GetBytes(fileName)
            fileName = AppCommon.CharsetEnc.GetString(byteFileName)
            'ファイル名をファイル名として正しいものにする
            fileName = AwFileProcessing.ConvertToAllowedFileName(fileName)

            'Content-Typeフィールド及び、Content-Dispositionフィールドを設定してあげる
            Dim parameterName As String = "name=""" + fileName + """"
            parameterName = AwMessageProcessing.ConvertToFoldedEncodedParameter(parameterName, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType)
            Dim parameterFileName As String = "filename=""" + fileName + """"
            parameterFileName = AwMessageProcessing.ConvertToFoldedEncodedParameter(parameterFileName, AppCommon.CharsetEnc, AppCommon.ParameterEncodingType)

            ' Every attachment is declared as application/octet-stream, with the name in both the
            ' Content-Type and the Content-Disposition parameters.
            Dim partHeader As String = "Content-Type: application/octet-stream;" + CRLF
            partHeader += " " + parameterName + CRLF

            partHeader += "Content-Disposition: attachment;" + CRLF
            partHeader += " " + parameterFileName + CRLF

            'Content-Transfer-Encodingフィールドを設定してあげる
            If lvtag.Encoding <> "" Then
                partHeader += "Content-Transfer-Encoding: " + lvtag.Encoding
            Else
                Select Case AppCommon.AttachmentEncodingType
                    Case AwContentTransferEncodingType.Base64
                        partHeader += "Content-Transfer-Encoding: base64"
                    Case AwContentTransferEncodingType.Quoted_Printable
                        partHeader += "Content-Transfer-Encoding: quoted-printable"
                    Case Else
                        ' This exception leaves createMessage uncaught. It is reached only for an
                        ' item with no recorded encoding while the application setting is neither
                        ' Base64 nor Quoted-Printable.
                        Throw New Exception("Please select Base64 or Quoted-Printable.    ")
                End Select
            End If

            'tagから取り出してあげたパートIDをキーに、キャッシュから本文を取り出して、パートメッセージとして追加する
            Dim partCacheFilePath As String
            partCacheFilePath = AppCommon.GetSrcMessagePartCachePath(lvtag.CacheId)
            Dim partText As String = AwFileProcessing.ReadText(partCacheFilePath, AppCommon.CharsetEnc)
            ' The part is its header, a blank line, and the already encoded text read back from
            ' the part cache.
            destinationMessage.Body.AddPartMessage(partHeader + CRLF + CRLF + partText)
        Next

        'メッセージの書き出し
        Dim path As String = AppCommon.GetSrcMessagePath(_messageDataId, eml)
        AwFileProcessing.WriteText(path, AppCommon.CharsetEnc, destinationMessage.GetMessage())
        destinationMessage = Nothing

    End Sub

    ''' <summary>
    ''' Reports whether any field differs from the snapshot taken in Load, or whether the attachment
    ''' list was changed since then.
    ''' </summary>
    Private Function getStateMessageChanged() As Boolean

        If Me._oldTo <> Me.textTo.Text Then
            Return True
        End If
        If Me._oldCc <> Me.textCc.Text Then
            Return True
        End If
        If Me._oldBcc <> Me.textBcc.Text Then
            Return True
        End If
        If Me._oldSubject <> Me.textSubject.Text Then
            Return True
        End If
        If Me._oldDisplayText <> Me.richDisplayText.Text Then
            Return True
        End If

        Return Me._attachmentChanged

    End Function

    ''' <summary>
    ''' Opens the shared address book form, or reuses the one already held by AppCommon, and points
    ''' it at this form. flagNum is 1, 2 or 3 from the To, Cc and Bcc buttons, and the menu command
    ''' passes 1.
    ''' </summary>
    Private Sub showAddressBook(ByVal flagNum As Integer)

        Dim addressBookForm As FormAddressBook = AppCommon.AddressBookForm
        If addressBookForm Is Nothing Then
            addressBookForm = New FormAddressBook
            addressBookForm.To = Me.textTo.Text
            addressBookForm.Cc = Me.textCc.Text
            addressBookForm.Bcc = Me.textBcc.Text
            addressBookForm.EntryTargetForm = Me
            addressBookForm.FlagNumber = flagNum
            addressBookForm.Show()
        Else
            addressBookForm.To = Me.textTo.Text
            addressBookForm.Cc = Me.textCc.Text
            addressBookForm.Bcc = Me.textBcc.Text
            addressBookForm.EntryTargetForm = Me
            addressBookForm.FlagNumber = flagNum
            AwFormUtility.ActivateWithStateNormal(addressBookForm)
        End If

    End Sub

    ''' <summary>
    ''' Normalizes an address list to comma-plus-space separators. For example, "a;  b :c "
    ''' collapses to "a; b :c ", becomes "a, b ,c ", then "a,b,c", then "a, b, c ", and is finally
    ''' trimmed to "a, b, c". A trailing "a," ends as "a".
    ''' </summary>
    Private Function getCorrectAddressesText(ByVal srcAddressesText As String) As String
        Dim s As String = srcAddressesText

        'スペース+スペースは単一のスペースに変換する
        Do Until s.IndexOf("  ") < 0
            s = s.Replace("  ", " ")
        Loop

        ';と:を，文字へ変換する
        s = s.Replace(";", ",")
        s = s.Replace(":", ",")

        '[スペース][,]は[,]に
        s = s.Replace(" ,", ",")

        '[,][スペース]は[,]に
        s = s.Replace(", ", ",")

        '[,]の後に[スペース]を入れる
        s = s.Replace(",", ", ")

        '左右からスペースを除く
        s = s.Trim(" ")

        '左右から[,]を除く
        s = s.Trim(",")

        Return s
    End Function

    ''' <summary>
    ''' Rewraps the whole body, or only the selection, to AppCommon.AdjustLen. The text before and
    ''' after the rewrapped part is kept, and a LF is added where needed so the adjusted text starts
    ''' and ends on its own line.
    ''' </summary>
    Private Sub adjustBodyText(ByVal adjustAll As Boolean, ByVal deleteLineBreak As Boolean)

        Dim FLG_ADJUSTALL As Boolean = True
        Dim s As String = ""

        Dim pre As String
        Dim text As String
        Dim post As String
        Dim caretPos As Point = AwControlUtility.GetPoint(Me.richDisplayText)
        Dim selectionStart As Integer = Me.richDisplayText.SelectionStart

        If adjustAll = FLG_ADJUSTALL Then
            pre = ""
            text = Me.richDisplayText.Text
            post = ""
        Else
            ' The selection range splits the text into three parts: text before the selection, the
            ' selection itself, and text after it. When nothing is selected, the middle part is
            ' empty.
            pre = Me.richDisplayText.Text.Substring(0, Me.richDisplayText.SelectionStart)
            text = Me.richDisplayText.SelectedText
            post = Me.richDisplayText.Text.Substring(Me.richDisplayText.SelectionStart + Me.richDisplayText.SelectionLength)
        End If

        s = pre
        If 0 < pre.Length AndAlso pre.EndsWith(ControlChars.Lf) = False Then
            s += ControlChars.Lf
        End If
        Dim taj As AwTextAdjust = New AwTextAdjust()
        taj.NewLineChar = NewLineCharType.LF
        s += taj.GetAdjustedText(text, AppCommon.AdjustLen, True, deleteLineBreak)
        If 0 < post.Length AndAlso post.StartsWith(ControlChars.Lf) = False Then
            s += ControlChars.Lf
        End If
        s += post

        '作業中です画面
        Dim cover As New Label
        cover.Location = Me.richDisplayText.Location
        cover.Size = Me.richDisplayText.Size
        cover.ForeColor = Me.richDisplayText.BackColor
        Me.richDisplayText.Controls.Add(cover)
        cover.BringToFront()
        ' The whole text is deleted by a key, a step the control can undo, then replaced. SendWait
        ' types into whichever control has focus, so focus and selection must be set first.
        Me.richDisplayText.Focus()
        Me.richDisplayText.SelectAll()
        SendKeys.SendWait("{BS}")

        Me.richDisplayText.SelectedText = s

        ' The scroll point and caret start are restored after the swap, so the view stays where it
        ' was instead of jumping to the end.
        AwControlUtility.SetPoint(Me.richDisplayText, caretPos)
        Me.richDisplayText.SelectionStart = selectionStart

        Me.richDisplayText.Controls.Remove(cover)
    End Sub

#End Region

#Region " Eventhandler "
    ''' <summary>
    ''' Restores the window's position and size, loads the source message when one exists, snapshots
    ''' the fields, and then builds the menus. The snapshot must come after setupMessage, or the
    ''' prefilled text would count as an edit.
    ''' </summary>
    Private Sub FormMailEdit_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim formSetting As AwFormSetting = New AwFormSetting()
        formSetting.RestoreLocation(Me)
        formSetting.RestoreSize(Me)

        If AppCommon.GetSrcMessageExists(Me._messageDataId, True) Then
            Me.setupMessage()
        End If

        Me._oldTo = Me.textTo.Text
        Me._oldCc = Me.textCc.Text
        Me._oldBcc = Me.textBcc.Text
        Me._oldSubject = Me.textSubject.Text
        Me._oldDisplayText = Me.richDisplayText.Text

        Me.richDisplayText.ContextMenu = Me._cmenuDisplayText
        Me.listViewPartMessage.ContextMenu = Me._cmenuAttachmentListView

        Me.setupMenu()
        Me.setupControlStateForCurrentEdition()
    End Sub

    ''' <summary>
    ''' Saves the window placement, then decides whether to save the message. For Send or Draft it
    ''' always saves. Otherwise it saves only when something changed and the user answers Yes;
    ''' Cancel keeps the form open.
    ''' </summary>
    Private Sub FormMailEdit_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        Dim destEncoding As System.Text.Encoding
        Dim formSetting As AwFormSetting = New AwFormSetting()
        formSetting.SaveLocation(Me)
        formSetting.SaveSize(Me)

        ' For the send folder, the row keyed by the current data id is marked as allowed to send,
        ' and the change is written back to the database.
        If Me._messageNodeId.Equals(AppSystemNodeId.Send) Then
            Dim dataRowMd1 As DataRow = AppCommon.DvMd1.Table.Rows.Find(Me._messageDataId)
            If Not dataRowMd1 Is Nothing Then
                dataRowMd1("md1_permitsend") = True
                AppCommon.DbExDataMd1.Update()
            End If
            dataRowMd1 = Nothing
        End If

        If Me._saveButtonPushed = False Then
            If Me.getStateMessageChanged() = False Then
                Exit Sub ' Early Return
            End If
            Dim s As String
            ' A message with no node yet goes to drafts, and the prompt says so.
            If Me._messageNodeId.Equals(Guid.Empty) Then
                Me._messageNodeId = AppSystemNodeId.Draft
                s = "Do you save this message to the draft?    "
            Else
                s = "Do you save this message?    "
            End If
            Select Case MessageBox.Show(s, "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information)
                ' Yes falls through to the save below.
                Case DialogResult.Yes
                Case DialogResult.No
                    Exit Sub ' Early Return
                Case DialogResult.Cancel
                    e.Cancel = True
                    Exit Sub ' Early Return
            End Select
        End If

        Cursor.Current = Cursors.WaitCursor

        ' Writes the message, rebuilds its cache with the saved encoding, and loads its data into
        ' the database under the chosen node. The main window is then flagged to refresh its
        ' controls.
        Me.createMessage(True)

        destEncoding = AppCommon.GetSrcMessageEncoding(Me._messageDataId, True)
        If destEncoding Is Nothing Then
            destEncoding = AppCommon.CharsetEnc
        End If
        AppCommon.CreateCacheMessage(Me._messageDataId, True, destEncoding)

        AppCommon.SetupMdbDataFromSrcMessage(Me._messageDataId, True, AppCommon.CharsetEnc, Me._messageNodeId)

        AppCommon.NeedControlsUpdate = True

        Cursor.Current = Cursors.Default
    End Sub

    Private Sub FormMailEdit_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Activated
        Me.setupMenu()
        Me.setupControlStateForCurrentEdition()
    End Sub

    Private Sub menuFileClose_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileClose.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Undoes one step with the box disabled, then puts back the caret start and the scroll point,
    ''' with an empty selection.
    ''' </summary>
    Private Sub menuEditUndo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditUndo.Click

        Me.richDisplayText.Enabled = False

        Dim pos As Point = AwControlUtility.GetPoint(Me.richDisplayText)
        Dim selectionStart As Integer = Me.richDisplayText.SelectionStart
        Me.richDisplayText.Undo()
        If Me.richDisplayText.Text = "" Then
            'アンドゥで全消去された時の対応。
            'なぜかこの方法でのみ対応可能。
            Me.richDisplayText.Undo()
        End If
        Me.richDisplayText.SelectionStart = selectionStart
        Me.richDisplayText.SelectionLength = 0

        AwControlUtility.SetPoint(Me.richDisplayText, pos)

        Me.richDisplayText.Enabled = True

    End Sub

    ''' <summary>
    ''' Mirrors the undo handler, with the same caret and scroll restore and the same extra call
    ''' when the result is empty.
    ''' </summary>
    Private Sub menuEditRedo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditRedo.Click

        Me.richDisplayText.Enabled = False

        Dim pos As Point = AwControlUtility.GetPoint(Me.richDisplayText)
        Dim selectionStart As Integer = Me.richDisplayText.SelectionStart
        Me.richDisplayText.Redo()
        If Me.richDisplayText.Text = "" Then
            'リドゥで全消去された時の対応。
            'なぜかこの方法でのみ対応可能。
            Me.richDisplayText.Redo()
        End If
        Me.richDisplayText.SelectionStart = selectionStart
        Me.richDisplayText.SelectionLength = 0

        AwControlUtility.SetPoint(Me.richDisplayText, pos)

        Me.richDisplayText.Enabled = True

    End Sub

    ''' <summary>
    ''' The four adjust commands choose between the whole body and the selection, and between
    ''' keeping and removing existing line breaks.
    ''' </summary>
    Private Sub menuEditAdjustAllLeave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditAdjustAllLeave.Click
        Me.adjustBodyText(True, False)
    End Sub

    Private Sub menuEditAdjustAllDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditAdjustAllDelete.Click
        Me.adjustBodyText(True, True)
    End Sub

    Private Sub menuEditAdjustSelectedLfLeave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditAdjustSelectedLfLeave.Click
        Me.adjustBodyText(False, False)
    End Sub

    Private Sub menuEditAdjustSelectedLfDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuEditAdjustSelectedLfDelete.Click
        Me.adjustBodyText(False, True)
    End Sub

    ''' <summary>
    ''' Checks that To is not blank after trimming and that Subject is not empty; a Subject of only
    ''' spaces passes. It then marks the message for sending and closes, which makes Closing save
    ''' it.
    ''' </summary>
    Private Sub menuMailSaveSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSaveSend.Click
        If Me.textTo.Text.Trim = "" Then
            Dim s As String = "Please set a destination.    "
            MessageBox.Show(s, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.textTo.Focus()
            Exit Sub
        End If

        If Me.textSubject.Text = "" Then
            Dim s As String = "Please set a subject.    "
            MessageBox.Show(s, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.textSubject.Focus()
            Exit Sub
        End If

        Me._messageNodeId = AppSystemNodeId.Send

        Me._saveButtonPushed = True

        Me.Close()
        AppCommon.MainForm.Activate()
    End Sub

    ''' <summary>
    ''' Chooses the draft folder and closes. As with Send, the Closing handler does the saving
    ''' without asking.
    ''' </summary>
    Private Sub menuMailSaveDraft_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSaveDraft.Click
        Me._messageNodeId = AppSystemNodeId.Draft
        Me._saveButtonPushed = True
        Me.Close()
        AppCommon.MainForm.Activate()
    End Sub

    ''' <summary>
    ''' Attaches every file the dialog returns with the application's attachment encoding. A
    ''' cancelled dialog yields Nothing and nothing is added.
    ''' </summary>
    Private Sub menuMailAttachFiles_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailAttachFiles.Click

        Dim filePaths() As String = AwFileDialog.GetOpenFileNames("Attach Files", "", "")
        Cursor.Current = Cursors.WaitCursor

        If filePaths Is Nothing = False Then
            Dim i As Integer
            For i = 0 To filePaths.Length - 1
                Me.addAttachment(filePaths(i), AppCommon.AttachmentEncodingType)
                Me._attachmentChanged = True
            Next
        End If

        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' The message is written to its non-eml path first, so the selected attachments are opened
    ''' from the current state of the form.
    ''' </summary>
    Private Sub menuMailOpenAttachment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailOpenAttachment.Click
        If Me.listViewPartMessage.SelectedItems.Count = 0 Then
            Dim s As String = "Please select a file.    "
            MessageBox.Show(s, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub ' Early Return
        End If

        Cursor.Current = Cursors.WaitCursor

        Me.createMessage(False)
        Dim i As Integer
        For i = 0 To Me.listViewPartMessage.SelectedItems.Count - 1
            AppCommon.OpenAttachment(Me._messageDataId, False, CType(Me.listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag))
        Next

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Like opening, this writes the current message first and then saves each selected attachment
    ''' from it.
    ''' </summary>
    Private Sub menuMailSaveAttachment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSaveAttachment.Click
        If Me.listViewPartMessage.SelectedItems.Count = 0 Then
            Dim s As String = "Please select a file.    "
            MessageBox.Show(s, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub ' Early Return
        End If

        Cursor.Current = Cursors.WaitCursor

        Me.createMessage(False)
        Dim i As Integer
        For i = 0 To Me.listViewPartMessage.SelectedItems.Count - 1
            AppCommon.SaveAttachment(Me._messageDataId, False, CType(Me.listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag))
        Next

        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' The index advances only when the item at it is kept, because removal shifts the next item
    ''' into the same index. With items 0 and 1 selected out of three, both are removed at index 0
    ''' and the loop ends after checking the third.
    ''' </summary>
    Private Sub menuMailDeleteAttachment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailDeleteAttachment.Click
        Dim i As Integer
        i = 0
        Do While i < Me.listViewPartMessage.Items.Count
            If Me.listViewPartMessage.Items(i).Selected Then
                Me.listViewPartMessage.Items(i).Remove()
                Me._attachmentChanged = True
            Else
                i = i + 1
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Appends the default signature chosen in setupMenu at the end of the body, whatever the caret
    ''' position.
    ''' </summary>
    Private Sub menuMailSgn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSgn.Click
        Me.richDisplayText.AppendText(Me._sgnBodyStandard)
    End Sub

    ''' <summary>
    ''' The clicked item's Index is its position in the signature submenu, which setupMenu keeps
    ''' equal to its index in _sgnsBody.
    ''' </summary>
    Private Sub menuMailSgnSub_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim subMenuItem As MenuItem = CType(sender, MenuItem)
        Me.richDisplayText.AppendText(Me._sgnsBody(subMenuItem.Index))
    End Sub

    Private Sub menuToolAddressBook_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuToolAddressBook.Click
        Cursor.Current = Cursors.WaitCursor
        showAddressBook(1)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Address fields are normalized before any toolbar action, so a send or save triggered from
    ''' the toolbar uses cleaned lists. Button indexes other than 0, 1, 3, 5 and 6 only normalize.
    ''' </summary>
    Private Sub toolBar1_ButtonClick(ByVal sender As Object, ByVal e As ToolBarButtonClickEventArgs) Handles toolBar1.ButtonClick
        Me.textTo.Text = Me.getCorrectAddressesText(Me.textTo.Text)
        Me.textCc.Text = Me.getCorrectAddressesText(Me.textCc.Text)
        Me.textBcc.Text = Me.getCorrectAddressesText(Me.textBcc.Text)

        Select Case Me.toolBar1.Buttons.IndexOf(e.Button)
            Case 0
                Me.menuMailSaveSend_Click(Nothing, Nothing)
            Case 1
                Me.menuMailSaveDraft_Click(Nothing, Nothing)
            Case 3
                Me.menuMailAttachFiles_Click(Nothing, Nothing)
            Case 5
                Me.menuEditUndo_Click(Nothing, Nothing)
            Case 6
                Me.menuEditRedo_Click(Nothing, Nothing)
        End Select

    End Sub

    Private Sub buttonTo_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonTo.Click
        Cursor.Current = Cursors.WaitCursor
        showAddressBook(1)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub buttonCc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonCc.Click
        Cursor.Current = Cursors.WaitCursor
        showAddressBook(2)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub buttonBcc_Click(ByVal sender As Object, ByVal e As EventArgs) Handles buttonBcc.Click
        Cursor.Current = Cursors.WaitCursor
        showAddressBook(3)
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' Each address box is normalized when it loses focus; the Cc and Bcc handlers below do the
    ''' same.
    ''' </summary>
    Private Sub textTo_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles textTo.Leave
        Me.textTo.Text = Me.getCorrectAddressesText(Me.textTo.Text)
    End Sub

    Private Sub textCc_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles textCc.Leave
        Me.textCc.Text = Me.getCorrectAddressesText(Me.textCc.Text)
    End Sub

    Private Sub textBcc_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles textBcc.Leave
        Me.textBcc.Text = Me.getCorrectAddressesText(Me.textBcc.Text)
    End Sub

    ''' <summary>
    ''' The Delete key removes every selected attachment, the same as the delete command.
    ''' </summary>
    Private Sub listViewPartMessage_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles listViewPartMessage.KeyUp
        If e.KeyCode = Keys.Delete Then
            menuMailDeleteAttachment_Click(Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Attachment commands depend on list focus and selection, so the menus are rebuilt whenever
    ''' either changes.
    ''' </summary>
    Private Sub listViewPartMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listViewPartMessage.SelectedIndexChanged
        setupMenu()
        Me.setupControlStateForCurrentEdition()
    End Sub

    Private Sub listViewPartMessage_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles listViewPartMessage.DoubleClick
        Me.menuMailOpenAttachment_Click(Nothing, Nothing)
    End Sub

    Private Sub listViewPartMessage_Leave(ByVal sender As Object, ByVal e As EventArgs) Handles listViewPartMessage.Leave
        setupMenu()
        Me.setupControlStateForCurrentEdition()
    End Sub

    ''' <summary>
    ''' Only file drops are accepted; any other data shows the no-drop cursor.
    ''' </summary>
    Private Sub listViewPartMessage_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles listViewPartMessage.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop, False) Then
            'ドロップされたデータがリスト変換できる時
            '.Effectプロパティを変更する
            e.Effect = DragDropEffects.Copy
        Else
            'ドロップされたデータがリスト変換できない時
            'しない
            e.Effect = DragDropEffects.None
        End If
    End Sub

    ''' <summary>
    ''' Adds each dropped path that exists as a file; directories and missing paths are skipped.
    ''' Each file is encoded with the application's attachment encoding, like the attach command.
    ''' </summary>
    Private Sub listViewPartMessage_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles listViewPartMessage.DragDrop
        Dim s As String
        Dim filePaths() As String
        Dim d As Object = e.Data.GetData(DataFormats.FileDrop, False)
        If d Is Nothing Then
            Exit Sub
        End If
        If TypeOf d Is String() Then
            filePaths = CType(d, String())
            If filePaths.Length <= 0 Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor
            For Each s In filePaths
                If IO.File.Exists(s) Then
                    Me.addAttachment(s, AppCommon.AttachmentEncodingType)
                    Me._attachmentChanged = True
                End If
            Next
            Cursor.Current = Cursors.Default
        End If
    End Sub

#End Region

End Class
End Namespace
