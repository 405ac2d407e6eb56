' Prepares and drives the main mail window: at load it makes sure the message, cache and workspace
' folders and the data file exist, checks the file's format, restores layout and account settings
' from the ini store, fills three tables into views shared through AppCommon, builds the folder
' tree and message list, and may start timed receiving. Import copies chosen .eml files into the
' source-message store under new Guids and builds cache and database rows in the selected folder;
' export copies the selected messages' source files out, named from their Subject column.
' setupMenu and setupControlsForCurrentEdition set which commands are available from the
' selection, the focus and AppValue.EditionName, and setupStatusBar shows the selected folder's
' path.
#Region " Imports "

Imports System.IO
Imports System.Data.Odbc
Imports Microsoft.Win32
Imports Telsano.Data
Imports Telsano.IO
Imports Telsano.Net
Imports Telsano.Setting
Imports Telsano.Debug
Imports Telsano.Text
Imports Telsano.Html
Imports Telsano.Security
Imports Telsano.Mail
Imports Telsano.ComponentExtension
Imports Telsano.Utility
Imports Telsano.Dialup

#End Region

Namespace MailMgr

Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

#Region " Member Variables "

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Yes imports every .eml file in one folder, No lets the user pick files, and Cancel at any
    ''' prompt ends the import before anything is copied. Each file gets a new Guid, so importing
    ''' the same file twice stores two separate messages.
    ''' </summary>
    Private Sub import()

        Dim messageCount As Integer
        Dim dr As DialogResult
        Dim dialogPath As String
        Dim fileList() As String = Nothing

        Dim i As Integer

        Dim mes As String = "Do you import existing all eml files in a specified folder?    "

        dr = MessageBox.Show(mes, "Confirmation", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Information)

        If dr = DialogResult.Cancel Then
            Exit Sub
        End If

        If dr = DialogResult.Yes Then

            Dim folderDialog As New AwFolderDialog

            dialogPath = folderDialog.GetDirectory("Selection", "Please select a target folder.", "")

            If dialogPath = "" Then
                Exit Sub
            End If

            ' Searches only the chosen folder itself, not its subfolders.
            fileList = System.IO.Directory.GetFiles(dialogPath, "*.eml")

        Else

            fileList = AwFileDialog.GetOpenFileNames("Import", "", "eml files (*.eml)|*.eml")

        End If

        ' Either source can leave the list as Nothing; an empty array goes on to the "no message"
        ' notice instead.
        If fileList Is Nothing Then
            Exit Sub
        End If

        messageCount = fileList.Length

        If messageCount = 0 Then

            mes = "There is not a message which can import in the selected folder.    "

            MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        Else

            mes = "Imports messages. Are you all right?    "

            dr = MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)

            If dr = DialogResult.Cancel Then
                Exit Sub
            End If

            Cursor.Current = Cursors.WaitCursor

            For i = 0 To messageCount - 1

                ' 1-based for display, so the third of five files shows "3 / 5".
                Dim intBuf As Integer = i + 1

                statusBar1.Text = "Importing.  " & intBuf.ToString & " / " & _
                                    messageCount.ToString

                Dim id As Guid = Guid.NewGuid

                Dim localFileName As String = AppCommon.GetSrcMessagePath(id, True)

                ' The destination name comes from the new Guid, so overwrite is allowed here.
                File.Copy(fileList(i), localFileName, True)

                ' Clears attributes carried over from the source, such as read-only, and stamps
                ' the stored copy with the import time instead of the source file's times.
                File.SetAttributes(localFileName, FileAttributes.Normal)
                File.SetCreationTime(localFileName, DateTime.Now)
                File.SetLastWriteTime(localFileName, DateTime.Now)

                ' Runs before the copied file is read again by the encoding, cache and database
                ' steps below.
                GC.Collect()
                GC.WaitForPendingFinalizers()

                Dim enc As System.Text.Encoding

                enc = AppCommon.GetSrcMessageEncoding(id, True)

                ' When no encoding is found in the source, the application-wide charset encoding
                ' is used instead.
                If enc Is Nothing Then
                    enc = AppCommon.CharsetEnc
                End If

                ' Cache and database rows are built from the same id and encoding; the rows go to
                ' _currentNodeId, so imported messages land in the folder selected now.
                AppCommon.CreateCacheMessage(id, True, enc)

                AppCommon.SetupMdbDataFromSrcMessage(id, True, enc, _currentNodeId)

            Next

            ' The list and status bar are rebuilt once, after all files, not per file.
            setupMessageListView(True)

            setupStatusBar()

            mes = "Completed the import.    "

            MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

            ' An exception in the loop ends the import partway: files already stored stay, and the
            ' list is not refreshed.
            Cursor.Current = Cursors.Default

        End If

    End Sub

    ''' <summary>
    ''' Copies the source .eml of each selected message into a chosen folder; rtn is only the True
    ''' value used in comparisons.
    ''' </summary>
    Private Sub export()

        Dim rtn As Boolean = True

        Dim messageCount As Integer
        Dim dr As DialogResult
        Dim dialogPath As String
        Dim errorCount As Integer = 0
        Dim folderDialog As AwFolderDialog
        Dim i As Integer
        Dim mes As String

        If listViewMessage.SelectedIndices.Count = 0 Then

            mes = "There is not a target message of the export.    "

            MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub

        End If

        ' Items are taken by position in SelectedItems, in selection order.
        messageCount = listViewMessage.SelectedItems.Count

        mes = "Exports messages. Are you all right?    "

        dr = MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OKCancel, MessageBoxIcon.Information)

        If dr = DialogResult.Cancel Then
            Exit Sub
        End If

        folderDialog = New AwFolderDialog

        dialogPath = folderDialog.GetDirectory("Selection", "Please select a destination folder.", "")

        If dialogPath = "" Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        For i = 0 To messageCount - 1

            Dim intBuf As Integer = i + 1

            statusBar1.Text = "Exporting.  " & intBuf.ToString & " / " & _
                                messageCount.ToString

            Dim originalFileName As String

            ' SubItems(1) is the Subject column, as the columns are added at load.
            originalFileName = listViewMessage.SelectedItems(i).SubItems(1).Text

            ' The subject is made file-name safe and cut to 32 characters, so a 40-character
            ' subject keeps its first 32 before ".eml" is added.
            originalFileName = AwFileProcessing.ConvertToAllowedFileName(originalFileName)

            If 32 < originalFileName.Length Then
                originalFileName = originalFileName.Substring(0, 32)
            End If

            Dim exportFilePath As String = dialogPath & "\" & originalFileName & ".eml"

            ' File.Copy below is called without overwrite, so it throws if exportFilePath already
            ' exists.
            exportFilePath = AwFileProcessing.ConvertToUniquePath(exportFilePath)

            Dim itemTag As MessageListViewItemTag = _
                CType(listViewMessage.SelectedItems(i).Tag, MessageListViewItemTag)

            ' A missing source file shows a notice and counts an error, and the loop goes on with
            ' the next message.
            If AppCommon.GetSrcMessageExists(itemTag.MessageDataId, True) = rtn Then

                Dim srcFileName As String = AppCommon.GetSrcMessagePath(itemTag.MessageDataId, True)

                File.Copy(srcFileName, exportFilePath)

            Else

                mes = "The source message is not found.    "

                MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                errorCount += 1

            End If

        Next

        setupStatusBar()

        GC.Collect()
        GC.WaitForPendingFinalizers()

        Cursor.Current = Cursors.Default

        ' The final message tells only whether any error occurred, not how many.
        If errorCount = 0 Then
            mes = "Completed the export.    "
        Else
            mes = "An error occurred.    "
        End If

        MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Builds four flags from the selection and focus, sets the main menu items from them, then
    ''' rebuilds the three context menus to match. An editable message allows only Edit; any other
    ''' message allows Reply, Forward and the opened/unopened marks.
    ''' </summary>
    Private Sub setupMenu()

        Dim rtn As Boolean = True

        Dim fMessageController As Boolean = False
        Dim fReplyForward As Boolean = False
        Dim fEdit As Boolean = False
        Dim fAttachmentController As Boolean = False

        fReplyForward = False
        fEdit = False
        fAttachmentController = False

        ' Only the first selected item's tag decides, so a mixed selection follows that item.
        If 0 < listViewMessage.Items.Count AndAlso 0 < listViewMessage.SelectedItems.Count Then

            Dim itemTag As MessageListViewItemTag = New MessageListViewItemTag
            itemTag = CType(listViewMessage.SelectedItems(0).Tag, MessageListViewItemTag)

            If itemTag.MessageEditable = rtn Then
                fEdit = True
                fReplyForward = False
            Else
                fEdit = False
                fReplyForward = True
            End If

            fMessageController = True

        Else
            fMessageController = False
            fEdit = False
            fReplyForward = False
        End If

        ' Attachment commands need both a selection and keyboard focus in the attachment list, so
        ' they are disabled on the next call once focus leaves it.
        If listViewPartMessage.Focused = rtn AndAlso 0 < listViewPartMessage.SelectedItems.Count Then
            fAttachmentController = True
        Else
            fAttachmentController = False
        End If

        menuMailRe.Enabled = fReplyForward
        menuMailFw.Enabled = fReplyForward

        menuMailEdit.Enabled = fEdit
        ' Opened and Unopened follow fReplyForward, so an editable message cannot be marked.
        menuMailOpened.Enabled = fReplyForward
        menuMailUnopened.Enabled = fReplyForward

        menuMailOpenAttachment.Enabled = fAttachmentController
        menuMailSaveAttachment.Enabled = fAttachmentController
        menuMailDeleteAttachment.Enabled = fAttachmentController
        menuMailDevelopAttachedMessage.Enabled = fAttachmentController

        menuMailDelete.Enabled = fMessageController
        menuMailSource.Enabled = fMessageController
        menuMailReloadFromSource.Enabled = fMessageController

        ' Context menus are cleared and refilled on each call with CloneMenu copies, because a
        ' WinForms MenuItem has only one parent menu and adding it elsewhere would take it out of
        ' the main menu.
        _cmenuTreeView.MenuItems.Clear()

        _cmenuTreeView.MenuItems.Add(menuFolderNew.CloneMenu)

        If Not treeView1.SelectedNode Is Nothing Then

            Dim nodeTag As TreeNodeTag = CType(treeView1.SelectedNode.Tag, TreeNodeTag)

            ' Nodes with an empty NodeName get Delete and Rename; named nodes get neither, and
            ' only the one named "Trash" gets the empty-trash item.
            If nodeTag.NodeName <> "" Then
                If nodeTag.NodeName.Equals("Trash") Then
                    _cmenuTreeView.MenuItems.Add(menuFolderEmptyTrashBox.CloneMenu)
                End If
            Else
                _cmenuTreeView.MenuItems.Add(menuFolderDelete.CloneMenu)
                _cmenuTreeView.MenuItems.Add(menuFolderRename.CloneMenu)
            End If

        End If

        _cmenuMessage.MenuItems.Clear()

        If fReplyForward = rtn Then
            _cmenuMessage.MenuItems.Add(menuMailRe.CloneMenu)
            _cmenuMessage.MenuItems.Add(menuMailFw.CloneMenu)
        End If

        If fEdit = rtn Then
            _cmenuMessage.MenuItems.Add(menuMailEdit.CloneMenu)
        End If

        If fReplyForward = rtn Then
            _cmenuMessage.MenuItems.Add(menuMailOpened.CloneMenu)
            _cmenuMessage.MenuItems.Add(menuMailUnopened.CloneMenu)
        End If

        If fMessageController = rtn Then
            _cmenuMessage.MenuItems.Add(menuMailDelete.CloneMenu)
            _cmenuMessage.MenuItems.Add(menuMailSource.CloneMenu)
        End If

        _cmenuAttachmentListView.MenuItems.Clear()

        If fAttachmentController = rtn Then

            _cmenuAttachmentListView.MenuItems.Add(menuMailOpenAttachment.CloneMenu)
            _cmenuAttachmentListView.MenuItems.Add(menuMailSaveAttachment.CloneMenu)
            _cmenuAttachmentListView.MenuItems.Add(menuMailDeleteAttachment.CloneMenu)


            'ProfessionalEditionの場合に添付メッセージの展開メニューを使用可能にする。
            If AppValue.EditionName = "Professional Edition" Then
                ' "-" adds a separator before the develop-attached-message item.
                _cmenuAttachmentListView.MenuItems.Add("-")
                _cmenuAttachmentListView.MenuItems.Add(menuMailDevelopAttachedMessage.CloneMenu)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Any edition string other than "Professional Edition" loses import, export, developing
    ''' attached messages, the update check and column-click sorting; "Light Edition" also loses the
    ''' address book, dial-up items and toolBarButton8. At load it runs after setupMenu, which also
    ''' sets menuMailDevelopAttachedMessage.Enabled, so this value holds at startup.
    ''' </summary>
    Private Sub setupControlsForCurrentEdition()

        If AppValue.EditionName <> "Professional Edition" Then

            menuFileImport.Enabled = False
            menuFileExport.Enabled = False
            menuMailDevelopAttachedMessage.Enabled = False
            menuHelpUpdateCheck.Enabled = False
            listViewMessage.HeaderStyle = ColumnHeaderStyle.Nonclickable
            If AppValue.EditionName = "Light Edition" Then
                menuToolAddressBook.Enabled = False
                menuToolBeginDialup.Enabled = False
                menuToolEndDialup.Enabled = False
                toolBarButton8.Enabled = False
            End If

        End If

    End Sub

    Private Sub setupStatusBar()

        ' Skipped while sending or receiving, so progress text written during those runs is not
        ' replaced.
        If _isSending = False AndAlso _isReceiving = False Then

            'StatusBar.Textの設定--------------------------------------------------

            Dim treeNode As TreeNode
            Dim fullPath As String
            Dim buf As String
            Dim paths As String
            Dim parts() As Char

            treeNode = Me.treeView1.SelectedNode

            ' Needs a selected node; with none, reading Text throws.
            fullPath = treeNode.Text
            buf = treeNode.Text

            ' Walks up to the root, prefixing each parent, then drops the root's text. For "Inbox"
            ' under root "Mail": fullPath "Mail/Inbox", buf "Mail", Substring(4) gives "/Inbox",
            ' trimmed to "Inbox"; selecting the root itself gives an empty path.
            Do Until treeNode.Parent Is Nothing
                treeNode = treeNode.Parent
                buf = treeNode.Text
                fullPath = buf & "/" & fullPath
            Loop

            paths = fullPath.Substring(buf.Length)

            ReDim parts(0)

            parts(0) = "/"c
            fullPath = paths.TrimStart(parts)

            ' The selection count is shown only when more than one message is selected.
            If 1 < listViewMessage.SelectedItems.Count Then
                Me.statusBar1.Text = fullPath & "    Count of selected mails. " & _
                                        listViewMessage.SelectedItems.Count.ToString
            Else
                Me.statusBar1.Text = fullPath
            End If

        End If

    End Sub

    ''' <summary>
    ''' Safe to call from a worker thread: the delegate wraps this same method, so Invoke runs it
    ''' again on the UI thread where InvokeRequired is False. Invoke waits, so the caller blocks
    ''' until the text is set.
    ''' </summary>
    Private Sub setStatusBarText(ByVal text As String)

        If Me.InvokeRequired Then

            Dim d As New d_setStatusBarText(AddressOf setStatusBarText)

            Me.Invoke(d, New Object() {text})

        Else

            statusBar1.Text = text

        End If

    End Sub

    ''' <summary>
    ''' Returns True at once when already connected; otherwise it needs a stored entry name and a
    ''' successful dial dialog, and returns False after a notice when either fails.
    ''' </summary>
    Private Function dialupConnect() As Boolean

        If _dialup.Connected = False Then

            Dim dr As Boolean

            If AppCommon.ConnectEntryName = "" Then

                Dim mes As String = "Please set an entry name of dial-up connection.    "

                MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return False

            End If

            dr = _dialup.ShowInternetDialDialog(Me.Handle, AppCommon.ConnectEntryName)

            If dr = False Then

                Dim mes As String = "Cannot begin dial-up connection.    "

                MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Return False

            End If

        End If

        Return True

    End Function

#End Region

#Region " Started up API "

    ''' <summary>
    ''' Order matters: data wrappers, folders and data file come first, then the format check,
    ''' settings, mail clients, table fills, tree, list and menus. Every exit path ends the splash
    ''' before showing a message box, so the box is not hidden behind it.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim rtn As Boolean = True

        Dim splash As AwSplash = New AwSplash

        splash.BeginSplash(New FormSplash)

        '起動時の処理-------------------------------
        AppCommon.MainForm = Me

        Dim ini As AwIni = New AwIni

        'データ関連の設定-------------------------------------------------------

        AppCommon.DbExDataMd1 = New AwDbExData(AppCommon.DataFileName, "md1tbl")
        ' The three wrappers share one data file, each bound to its own table; they are only
        ' created here and are filled later, after the file has been checked.
        AppCommon.DbExDataMd2 = New AwDbExData(AppCommon.DataFileName, "md2tbl")
        AppCommon.DbExDataSgn = New AwDbExData(AppCommon.DataFileName, "sgntbl")

        Dim sql As String

        ' Missing folders are created; CreateDirectory also makes any missing parent folders.
        If Not Directory.Exists(AppCommon.AppSrcMessagePath) Then
            Dim di As DirectoryInfo = Directory.CreateDirectory(AppCommon.AppSrcMessagePath)
        End If


        If Not Directory.Exists(AppCommon.AppCachePath) Then
            Dim di As DirectoryInfo = Directory.CreateDirectory(AppCommon.AppCachePath)
        End If

        If Not Directory.Exists(AppCommon.AppWorkSpacePath) Then
            Dim di As DirectoryInfo = Directory.CreateDirectory(AppCommon.AppWorkSpacePath)
        End If

        ' A new data file is made only when none exists; an existing one is then checked, and a
        ' bad format closes the splash and stops startup before settings are read.
        If Not File.Exists(AppCommon.DataFileName) Then
            createNewDataFile(AppCommon.DataFileName)
        End If

        If getDataFileEnabled(AppCommon.DataFileName) = False Then
            splash.EndSplash()
            Me.Activate()
            Dim mes As String
            mes = "Cannot start software because the format of the data file is not right.    " & vbCr
            mes += "Please delete or rename the data file.    "
            MessageBox.Show(mes, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            ' Application.Exit returns to this method, so Exit Sub is still needed to stop the
            ' rest of the load.
            Exit Sub
        End If

        Dim formSetting As AwFormSetting

        formSetting = New AwFormSetting
        formSetting.RestoreLocation(Me)
        formSetting.RestoreSize(Me)

        Try
            ' The current designer sizes are the defaults; both reads share one Try, so a bad
            ' TreeViewNodeWidth also skips ListViewMessageHeight.
            treeView1.Width = Integer.Parse(ini.GetValue(Me.Name, "TreeViewNodeWidth", treeView1.Width.ToString))
            listViewMessage.Height = Integer.Parse(ini.GetValue(Me.Name, "ListViewMessageHeight", listViewMessage.Height.ToString))

        Catch
        End Try

        Dim popPassword As String
        Dim popPasswordEncrypted As String
        Dim srcByte() As Byte

        popPassword = ""
        ' The stored value is Base64 of encrypted Unicode bytes and is decoded in reverse; any
        ' exception along the way leaves popPassword empty.
        popPasswordEncrypted = ini.GetValue(Application.ProductName, "PopPassword", "")

        Try
            srcByte = Convert.FromBase64String(popPasswordEncrypted)
            Dim destByte() As Byte = AwCryptogram.Decrypt(srcByte, AppCommon.CryptogramKey)
            popPassword = System.Text.Encoding.Unicode.GetString(destByte)
        Catch
        End Try

        Dim smtpPassword As String
        Dim smtpPasswordEncrypted As String

        smtpPassword = ""
        smtpPasswordEncrypted = ini.GetValue(Application.ProductName, "SmtpPassword", "")

        Try
            srcByte = Convert.FromBase64String(smtpPasswordEncrypted)
            Dim destByte() As Byte = AwCryptogram.Decrypt(srcByte, AppCommon.CryptogramKey)
            smtpPassword = System.Text.Encoding.Unicode.GetString(destByte)
        Catch
        End Try

        ' One Try wraps every setting, so the first failed parse stops all later reads. For
        ' example, AutoReceiveInterval "abc" throws, and LanguageIndex, Charset, the encodings,
        ' AdjustLen and SgnIndex are not read.
        Try

            AppCommon.FromName = ini.GetValue(Application.ProductName, "FromName", "")

            AppCommon.FromAddress = ini.GetValue(Application.ProductName, "FromAddress", "")

            AppCommon.PopServer = ini.GetValue(Application.ProductName, "PopServer", "")

            AppCommon.SmtpServer = ini.GetValue(Application.ProductName, "SmtpServer", "")

            AppCommon.PopUserId = ini.GetValue(Application.ProductName, "PopUserId", "")

            AppCommon.PopPassword = popPassword

            AppCommon.ConnectDialup = Boolean.Parse(ini.GetValue(Application.ProductName, "ConnectDialup", "False"))

            AppCommon.ConnectEntryName = ini.GetValue(Application.ProductName, "ConnectEntryName", "")

            AppCommon.PopBeforSmtp = Boolean.Parse(ini.GetValue(Application.ProductName, "PopBeforSmtp", "False"))

            AppCommon.SmtpAuth = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuth", "False"))

            AppCommon.SmtpAuthCramMd5 = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthCramMd5", "False"))

            AppCommon.SmtpAuthLogin = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthLogin", "False"))

            AppCommon.SmtpAuthPlain = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthPlain", "False"))

            AppCommon.SmtpUser = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpUser", "False"))

            AppCommon.SmtpUserId = ini.GetValue(Application.ProductName, "SmtpUserId", "False")

            AppCommon.SmtpPassword = smtpPassword

            AppCommon.Apop = Boolean.Parse(ini.GetValue(Application.ProductName, "Apop", "False"))


            AppCommon.AutoReceive = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceive", "False"))

            AppCommon.AutoReceiveInterval = Integer.Parse(ini.GetValue(Application.ProductName, "AutoReceiveInterval", "10"))

            AppCommon.AutoReceiveDialog = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceiveDialog", "False"))

            AppCommon.AutoReceiveSound = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceiveSound", "False"))

            AppCommon.LeaveMessage = Boolean.Parse(ini.GetValue(Application.ProductName, "LeaveMessage", "False"))

            AppCommon.LanguageIndex = Integer.Parse(ini.GetValue(Application.ProductName, "LanguageIndex", "0"))

            AppCommon.Charset = ini.GetValue(Application.ProductName, "Charset", "us-ascii")

            AppCommon.ContentTransferEncodingIndex = Integer.Parse(ini.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"))

            AppCommon.SetupCurrentEncoding()

            AppCommon.FieldEncodingIndex = Integer.Parse(ini.GetValue(Application.ProductName, "FieldEncodingIndex", "0"))

            AppCommon.ParameterEncodingIndex = Integer.Parse(ini.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"))

            AppCommon.AttachmentEncodingIndex = Integer.Parse(ini.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"))

            AppCommon.SetupFieldEncoding()

            AppCommon.SetupParameterEncoding()

            AppCommon.SetupAttachmentEncoding()


            AppCommon.AdjustLen = Integer.Parse(ini.GetValue(Application.ProductName, "AdjustLen", (70).ToString()))

            AppCommon.SgnIndex = Integer.Parse(ini.GetValue(Application.ProductName, "SgnIndex", "0"))

        Catch

        End Try


        ' The clients are set from AppCommon after the Try, so a partly failed read leaves them
        ' with whatever AppCommon already held.
        _pop.Server = AppCommon.PopServer
        _pop.UserId = AppCommon.PopUserId
        _pop.Password = AppCommon.PopPassword
        _pop.Apop = AppCommon.Apop


        _smtp.Server = AppCommon.SmtpServer
        _smtp.Auth = AppCommon.SmtpAuth
        _smtp.AuthCramMd5 = AppCommon.SmtpAuthCramMd5
        _smtp.AuthLogin = AppCommon.SmtpAuthLogin
        _smtp.AuthPlain = AppCommon.SmtpAuthPlain

        ' Without separate SMTP credentials, the POP user id and password are reused for SMTP.
        If AppCommon.SmtpUser = rtn Then
            _smtp.UserId = AppCommon.SmtpUserId
            _smtp.Password = AppCommon.SmtpPassword
        Else
            _smtp.UserId = AppCommon.PopUserId
            _smtp.Password = AppCommon.PopPassword
        End If


        'メール関連の設定-------------------------------------------------------

        sql = "SELECT * FROM md1tbl"

        AppCommon.DbExDataMd1.Fill(sql)

        sql = "SELECT * FROM md2tbl"

        AppCommon.DbExDataMd2.Fill(sql)

        ' A DefaultValue is fixed once, so rows added later in this session get the load time as
        ' their dates, not the time they are added. New rows default to the Receive node.
        AppCommon.DbExDataMd1.View.Table.Columns("md1_messageid").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_subject").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_from").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_to").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date1").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date2").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date3").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_size").DefaultValue = 0
        AppCommon.DbExDataMd1.View.Table.Columns("md1_attachment").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_opened").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_permitedit").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_permitsend").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_nodeid").DefaultValue = AppSystemNodeId.Receive

        AppCommon.DbExDataMd2.View.Table.Columns("md2_text").DefaultValue = ""


        AppCommon.DvMd1 = AppCommon.DbExDataMd1.View
        ' Newest first by md1_date3, ties broken by md1_date2, then md1_date1.
        AppCommon.DvMd1.Sort = "md1_date3 DESC, md1_date2 DESC, md1_date1 DESC"

        AppCommon.DvMd2 = AppCommon.DbExDataMd2.View

        '署名関連の設定---------------------------------------------------------

        sql = "SELECT * FROM sgntbl"

        AppCommon.DbExDataSgn.Fill(sql)

        AppCommon.DvSgn = AppCommon.DbExDataSgn.View

        'treeView-------------------------------------------------------------

        setupTreeView()


        Dim iniData As String
        ' Restores the selected folder by its Guid; an empty value or one that is not a valid Guid
        ' selects the first root node.
        iniData = ini.GetValue(Me.Name, "TreeViewSelectedNode", "")
        If iniData = "" Then
            treeView1.SelectedNode = treeView1.Nodes(0)
        Else
            Try
                Dim treeNodeId As Guid = New Guid(iniData)

                Dim treeNode As TreeNode = getNode(treeView1.Nodes, treeNodeId)

                treeView1.SelectedNode = treeNode

            Catch
                treeView1.SelectedNode = treeView1.Nodes(0)
            End Try
        End If


        'listViewMessage------------------------------------------------------

        listViewMessage.Columns.Add(" ", 20, HorizontalAlignment.Left)
        ' Column order fixes SubItems indexes used elsewhere: Subject is 1, read by export, and
        ' Received Date is 6, used for the first sort.
        listViewMessage.Columns.Add("Subject", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("Sender", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("To", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("Sent Date", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("Delivered Date", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("Received Date", 100, HorizontalAlignment.Left)
        listViewMessage.Columns.Add("Size", 100, HorizontalAlignment.Right)

        Try
            ' One Try covers all widths, so a bad stored value stops setting the columns after it.
            listViewMessage.Columns(0).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_0", "20"))
            listViewMessage.Columns(1).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_1", "100"))
            listViewMessage.Columns(2).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_2", "100"))
            listViewMessage.Columns(3).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_3", "100"))
            listViewMessage.Columns(4).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_4", "100"))
            listViewMessage.Columns(5).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_5", "100"))
            listViewMessage.Columns(6).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_6", "100"))
            listViewMessage.Columns(7).Width = Integer.Parse(ini.GetValue(Me.Name, "ListColWidth_7", "100"))
        Catch
        End Try

        _listViewMessageSort = New AwListViewSort(listViewMessage)

        ' The first sort is descending on Received Date as DateTime; switching to Toggle
        ' afterwards makes later header clicks alternate the order.
        _listViewMessageSort.SortType = AwListViewSortType.Descending

        _listViewMessageSort.Sort(6, AwListViewColumnType.DateTime)

        _listViewMessageSort.SortType = AwListViewSortType.Toggle

        ' The context menus are attached once here; their items are refilled by setupMenu.
        Me.treeView1.ContextMenu = _cmenuTreeView
        Me.listViewMessage.ContextMenu = _cmenuMessage
        Me.richDisplayText.ContextMenu = _cmenuMessage
        Me.listViewPartMessage.ContextMenu = _cmenuAttachmentListView

        setupMenu()
        setupControlsForCurrentEdition()

        Dim enableSetting As Boolean = False

        ' Any of the five values empty prompts for setup; an empty PopPassword counts too, so a
        ' stored password that failed to decrypt also brings up the prompt.
        If AppCommon.FromAddress = "" Then
            enableSetting = True
        End If

        If AppCommon.PopServer = "" Then
            enableSetting = True
        End If

        If AppCommon.SmtpServer = "" Then
            enableSetting = True
        End If

        If AppCommon.PopUserId = "" Then
            enableSetting = True
        End If

        If AppCommon.PopPassword = "" Then
            enableSetting = True
        End If

        If enableSetting = rtn Then

            splash.EndSplash()
            Me.Activate()

            Dim mes As String
            mes = "Required information for the sending and receiving of mail was not found. Do you set it?    "
            Dim dr As DialogResult = MessageBox.Show(mes, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            If dr = DialogResult.Yes Then
                ' The setup handler is called directly with Nothing for its sender and event
                ' arguments.
                menuToolSetup_Click(Nothing, Nothing)
            End If

        End If

        If AppCommon.AutoReceive = rtn Then
            ' Minutes to milliseconds: 10 gives 600,000. A stored 0 or negative value makes the
            ' Interval setter throw, and a large value overflows the Integer product.
            timerAutoReceive.Interval = AppCommon.AutoReceiveInterval * 60 * 1000
            timerAutoReceive.Start()
        End If

        ' Also reached after the settings prompt branch, so EndSplash runs twice on that path.
        splash.EndSplash()
        Me.Activate()

    End Sub

#End Region

End Class

End Namespace
