' Handles the main mail window's form events and menu commands: each menu click either calls a
' helper on the form or works directly on the folder tree, the message list and the shared data
' sets in AppCommon. Folder and message changes follow one order: change the data, Clear and
' Refill DbExDataMd1 and DbExDataMd2, then call the setup methods for the message list, current
' message, menu, edition controls and status bar. Sending and receiving run on a delegate's worker
' while the UI thread pumps messages. The two share flags, so a request made during the other
' transfer is queued and runs when that transfer finishes. Closing the form saves layout to the
' ini, stops a running transfer, prunes temporary files and offers to end dial-up.
Imports Telsano.Data
Imports Telsano.IO
Imports Telsano.Mail
Imports Telsano.Utility
Imports Telsano.Setting
Imports Telsano.Dialup
Imports System.IO
Imports System.Threading
Imports System.ComponentModel
Imports System.Text

Namespace MailMgr
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form


#Region " Private Fields "

#End Region


#Region " Form Events "

    ''' <summary>
    ''' Runs as the window closes. It persists layout first, while the controls still hold their
    ''' sizes, then stops any transfer, prunes files and finally offers to hang up dial-up. Nothing
    ''' here sets e.Cancel, so the close always proceeds.
    ''' </summary>
    Private Sub FormMain_Closing( _
        ByVal sender As Object, _
        ByVal e As System.ComponentModel.CancelEventArgs _
        ) Handles MyBase.Closing

        Dim _ini As New AwIni
        Dim _formset As New AwFormSetting
        _formset.SaveLocation(Me)
        _formset.SaveSize(Me)

        ' Sizes set by the splitters are written by hand under the form's Name as section: the
        ' tree's width and the message list's height; position and size go through AwFormSetting
        ' above.
        _ini.WriteValue(Me.Name, "TreeViewNodeWidth", _
            Me.treeView1.Width.ToString)
        _ini.WriteValue(Me.Name, "ListViewMessageHeight", _
            Me.listViewMessage.Height.ToString)
        Me.saveTreeView()
        _ini.WriteValue(Me.Name, "TreeViewSelectedNode", _
            Me._currentNodeId.ToString)
        ' One key per list column, ListColWidth_0 through ListColWidth_7; the list view must have
        ' at least eight columns or Columns(7) throws.
        _ini.WriteValue(Me.Name, "ListColWidth_0", Me.listViewMessage.Columns(0).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_1", Me.listViewMessage.Columns(1).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_2", Me.listViewMessage.Columns(2).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_3", Me.listViewMessage.Columns(3).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_4", Me.listViewMessage.Columns(4).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_5", Me.listViewMessage.Columns(5).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_6", Me.listViewMessage.Columns(6).Width.ToString)
        _ini.WriteValue(Me.Name, "ListColWidth_7", Me.listViewMessage.Columns(7).Width.ToString)

        ' Reuses the Break menu handler, so a transfer loop that is still pumping messages sees
        ' the break flag.
        menuMailBreak_Click(Nothing, Nothing)

        ' Leftover *.tmp files in the source message folder are deleted whatever their age.
        Dim filesTmp() As String = _
            Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp")
        Dim i As Integer
        For i = 0 To filesTmp.Length - 1
            File.Delete(filesTmp(i))
        Next i

        ' Cache files are kept for AppCommon.CacheKeepDays after their last write. With 7 days, a
        ' file last written 8 days ago gives a limit one day in the past and is deleted, while one
        ' written 3 days ago stays. A file that cannot be deleted (IOException) is left in place.
        Dim filesCache() As String = Directory.GetFiles(AppCommon.AppCachePath)
        Dim dateTimeLastWrite As DateTime
        For i = 0 To filesCache.Length - 1
            dateTimeLastWrite = File.GetLastWriteTime(filesCache(i))
            If dateTimeLastWrite.AddDays(AppCommon.CacheKeepDays) < DateTime.Now Then
                Try
                    File.Delete(filesCache(i))
                Catch ex As IOException
                End Try
            End If
        Next i

        ' Every workspace file is removed; IOException is swallowed so one locked file does not
        ' stop the loop or the close.
        Dim filesWorkspace() As String = Directory.GetFiles(AppCommon.AppWorkSpacePath)
        For i = 0 To filesWorkspace.Length - 1
            Try
                File.Delete(filesWorkspace(i))
            Catch ex As IOException
            End Try
        Next i

        GC.Collect()
        GC.WaitForPendingFinalizers()

        ' Last step: if a dial-up link is up, the user is asked before it is hung up; answering No
        ' keeps the connection, but the form still closes.
        menuToolEndDialup_Click(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' NeedControlsUpdate is a shared flag; when set, the next activation refreshes the list (with
    ''' True), current message, menu, edition controls and status bar once, then clears it so later
    ''' activations skip the work.
    ''' </summary>
    Private Sub FormMain_Activated( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles MyBase.Activated

        If AppCommon.NeedControlsUpdate = True Then
            Me.setupMessageListView(True)
            Me.displayCurrentMessage()
            Me.setupMenu()
            Me.setupControlsForCurrentEdition()
            Me.setupStatusBar()
            AppCommon.NeedControlsUpdate = False
        End If

    End Sub

    ''' <summary>
    ''' Escape gives the same break as the Break menu item, so a running send or receive can be
    ''' stopped from the keyboard.
    ''' </summary>
    Private Sub FormMain_KeyDown( _
        ByVal sender As Object, _
        ByVal e As System.Windows.Forms.KeyEventArgs _
        ) Handles MyBase.KeyDown

        If e.KeyCode = Keys.Escape Then
            Me.menuMailBreak_Click(Nothing, Nothing)
        End If

    End Sub

#End Region


#Region " Menu Events "

    Private Sub menuFileImport_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFileImport.Click

        Me.import()

    End Sub

    Private Sub menuFileExport_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFileExport.Click

        Me.export()

    End Sub

    ''' <summary>
    ''' Compacts the file named by AppCommon.DataFileName; the wait cursor covers only that call,
    ''' and its Boolean result picks the message text.
    ''' </summary>
    Private Sub menuFileCompact_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFileCompact.Click

        Dim _dao As New AwDao
        Dim _result As Boolean
        Dim _msg As String

        Cursor.Current = Cursors.WaitCursor
        _result = _dao.CompactDatabase(AppCommon.DataFileName)
        Cursor.Current = Cursors.Default

        If _result = True Then
            _msg = "Compacted the data file.    "
        Else
            _msg = "An error occurred.    "
        End If
        MessageBox.Show(_msg, "Confirmation", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Manual cleanup. Unlike the close handler, it removes every cache file whatever its age, then
    ''' confirms with a message box.
    ''' </summary>
    Private Sub menuFileDeleteTemp_Click( _
         ByVal sender As Object, _
         ByVal e As System.EventArgs _
         ) Handles menuFileDeleteTemp.Click

        Dim filesTmp() As String = _
            Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp")
        Dim i As Integer
        For i = 0 To filesTmp.Length - 1
            File.Delete(filesTmp(i))
        Next i

        Dim filesCache() As String = _
            Directory.GetFiles(AppCommon.AppCachePath)
        For i = 0 To filesCache.Length - 1
            File.Delete(filesCache(i))
        Next i

        Dim filesWorkspace() As String = _
            Directory.GetFiles(AppCommon.AppWorkSpacePath)
        For i = 0 To filesWorkspace.Length - 1
            File.Delete(filesWorkspace(i))
        Next i

        GC.Collect()
        GC.WaitForPendingFinalizers()

        Dim _msg As String = "Deleted temporary files.    "
        MessageBox.Show(_msg, "Confirmation", _
            MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    ''' <summary>
    ''' Close raises the Closing handler above, so exiting from the menu saves layout and cleans up
    ''' the same way.
    ''' </summary>
    Private Sub menuFileExit_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFileExit.Click

        Me.Close()

    End Sub

    ''' <summary>
    ''' A new folder goes under the selected folder, or at the top level when nothing is selected;
    ''' BeginUpdate and EndUpdate hold off repainting while addNode changes the tree, and the tree
    ''' is saved afterwards.
    ''' </summary>
    Private Sub menuFolderNew_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderNew.Click

        Cursor.Current = Cursors.WaitCursor
        Me.treeView1.Focus()
        Me.treeView1.BeginUpdate()
        Dim _parent As TreeNodeCollection
        If Not (Me.treeView1.SelectedNode Is Nothing) Then
            _parent = Me.treeView1.SelectedNode.Nodes
        Else
            _parent = Me.treeView1.Nodes
        End If
        Me.addNode(_parent)
        Me.treeView1.EndUpdate()
        Me.saveTreeView()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuFolderDelete_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderDelete.Click

        Cursor.Current = Cursors.WaitCursor
        If Not (Me.treeView1.SelectedNode Is Nothing) Then
            ' The parent is captured before deletion because the selected node is gone afterwards;
            ' it is Nothing for a top-level folder.
            Dim _parent As TreeNode = Me.treeView1.SelectedNode.Parent
            Me.deleteNode(Me.treeView1.SelectedNode)
            ' A removed folder leaves no selection under Mono; its parent is selected as on Windows.
            If Me.treeView1.SelectedNode Is Nothing Then Me.treeView1.SelectedNode = _parent
            ' Both data sets are cleared and refilled so the tables reflect what deleteNode
            ' changed before the list is rebuilt and its first item selected.
            AppCommon.DbExDataMd1.Clear()
            AppCommon.DbExDataMd1.Refill()
            AppCommon.DbExDataMd2.Clear()
            AppCommon.DbExDataMd2.Refill()

            Me.setupMessageListView(False)
            Me.setupMessageListViewSelectedIndex(0)
            Me.displayCurrentMessage()
            Me.setupMenu()
            Me.setupControlsForCurrentEdition()
            Me.setupStatusBar()
        End If
        ' The tree is saved even when no folder was selected.
        Me.saveTreeView()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuFolderRename_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderRename.Click

        If Not (Me.treeView1.SelectedNode Is Nothing) Then
            Dim _node As TreeNode = Me.treeView1.SelectedNode
            ' NodeName in the tag decides renaming: an empty name is an ordinary folder, and any
            ' other value is a system folder.
            Dim _nodeTag As TreeNodeTag = _node.Tag
            If Not _nodeTag.NodeName = "" Then
                ' LabelEdit is switched off so the system folder cannot be edited in place by
                ' clicking its label.
                Me.treeView1.LabelEdit = False
                Dim _msg As String = "Cannot rename of the system folders.    "
                MessageBox.Show(_msg, "Confirmation", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            ' LabelEdit must be True before BeginEdit, which opens the in-place editor on the
            ' selected node; editing stays enabled afterwards.
            Me.treeView1.LabelEdit = True
            _node.BeginEdit()
        End If

    End Sub

    Private Sub menuFolderSortAll_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderSortAll.Click

        Cursor.Current = Cursors.WaitCursor
        Me.treeView1.BeginUpdate()
        ' The selected folder's id is taken before sorting, since sortNode may reorder nodes, and
        ' getNode finds the folder again by that id. This handler needs a selected node.
        Dim _tag As TreeNodeTag = Me.treeView1.SelectedNode.Tag
        Dim _id As Guid = _tag.NodeId
        ' The all-folders variant passes the root collection with True; setupNodeExpanded then
        ' reapplies expansion across the whole tree.
        Me.sortNode(Me.treeView1.Nodes, True)
        Me.setupNodeExpanded(Me.treeView1.Nodes)
        Me.treeView1.SelectedNode = Me.getNode(Me.treeView1.Nodes, _id)
        Me.saveTreeView()
        Me.treeView1.EndUpdate()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuFolderSortCurrent_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderSortCurrent.Click

        Cursor.Current = Cursors.WaitCursor
        Me.treeView1.BeginUpdate()
        Dim _tag As TreeNodeTag = Me.treeView1.SelectedNode.Tag
        Dim _id As Guid = _tag.NodeId
        ' Only the collection holding the selected folder, that is, it and its siblings, is
        ' sorted, with False; the reselect searches that same collection.
        Dim _nodes As TreeNodeCollection = _
            Me.getNodeBelongCollection(Me.treeView1.SelectedNode)
        Me.sortNode(_nodes, False)
        Me.setupNodeExpanded(Me.treeView1.Nodes)
        Me.treeView1.SelectedNode = Me.getNode(_nodes, _id)
        ' In both sort handlers saveTreeView runs before EndUpdate, while drawing is still
        ' suspended.
        Me.saveTreeView()
        Me.treeView1.EndUpdate()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuFolderEmptyTrashBox_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuFolderEmptyTrashBox.Click

        ' Button2 makes No the default, so pressing Enter keeps the trash.
        Dim _msg As String = "Do you empty the Trash Box?    "
        Dim _result As DialogResult = _
            MessageBox.Show(_msg, "Confirmation", _
            MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
        If _result = DialogResult.No Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Dim _nodeTrash As TreeNode
        _nodeTrash = Me.getNode(Me.treeView1.Nodes, AppSystemNodeId.Trash)
        ' Messages under the trash node are deleted first and both tables are written back with
        ' Update, before the child folders are removed from the tree.
        Me.deleteMessagesInNode(_nodeTrash, True, False)
        AppCommon.DbExDataMd1.Update()
        AppCommon.DbExDataMd2.Update()
        ' Removing index 0 repeatedly empties the collection, since each Remove shifts the
        ' remaining children down; removing by an upward index would skip nodes.
        Do Until _nodeTrash.Nodes.Count <= 0
            _nodeTrash.Nodes(0).Remove()
        Loop
        ' If the selection was inside the removed subfolders, it falls back to the trash folder
        ' itself.
        If Me.treeView1.SelectedNode Is Nothing Then Me.treeView1.SelectedNode = _nodeTrash
        ' Both tables are reloaded so the list built next shows the emptied trash.
        AppCommon.DbExDataMd1.Clear()
        AppCommon.DbExDataMd1.Refill()
        AppCommon.DbExDataMd2.Clear()
        AppCommon.DbExDataMd2.Refill()

        Me.setupMessageListView(False)
        Me.setupMessageListViewSelectedIndex(0)
        Me.displayCurrentMessage()
        Me.setupMenu()
        Me.setupControlsForCurrentEdition()
        Me.setupStatusBar()
        Me.saveTreeView()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailNew_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailNew.Click

        Cursor.Current = Cursors.WaitCursor
        ' The new-message editor is shown modeless with no owner, and the cursor is reset as soon
        ' as Show returns.
        Dim _form As New FormMailEdit
        _form.Show()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailRe_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailRe.Click

        ' Both checks guard the loop. Each selected message gets its own reply window, and each
        ' missing source gets its own notice: with three selected and one source file missing, two
        ' editors open and one message box appears.
        If Me.listViewMessage.Items.Count = 0 Then Exit Sub
        If Me.listViewMessage.SelectedItems.Count = 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        For _no = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim _tag As MessageListViewItemTag = _
                Me.listViewMessage.SelectedItems(_no).Tag
            If AppCommon.GetSrcMessageExists( _
                _tag.MessageDataId, True) = True Then
                Dim _form As New FormMailEdit(_tag.MessageDataId, _
                            _tag.MessageNodeId, AppMessageType.Re)
                _form.Show()
            Else
                Dim _msg As String = "The source message is not found.    "
                MessageBox.Show(_msg, "Confirmation", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Next _no
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailFw_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailFw.Click

        ' Same pattern as reply, with AppMessageType.Fw: one forward editor opens for each
        ' selected message whose source exists.
        If Me.listViewMessage.Items.Count = 0 Then Exit Sub
        If Me.listViewMessage.SelectedItems.Count = 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        For _no = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim _tag As MessageListViewItemTag = _
                Me.listViewMessage.SelectedItems(_no).Tag
            If AppCommon.GetSrcMessageExists( _
                _tag.MessageDataId, True) = True Then
                Dim _form As New FormMailEdit(_tag.MessageDataId, _
                            _tag.MessageNodeId, AppMessageType.Fw)
                _form.Show()
            Else
                Dim _msg As String = "The source message is not found.    "
                MessageBox.Show(_msg, "Confirmation", _
                    MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Next _no
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailEdit_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailEdit.Click

        If Me.listViewMessage.Items.Count = 0 Then Exit Sub
        If Me.listViewMessage.SelectedItems.Count = 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        For _no = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim _rowDelete As DataRow
            Dim _tag As MessageListViewItemTag = _
                Me.listViewMessage.SelectedItems(_no).Tag
            ' Rows.Find needs a primary key on the table; the message id from the item tag is
            ' looked up in it.
            _rowDelete = AppCommon.DvMd1.Table.Rows.Find(_tag.MessageDataId)
            ' The column value is turned into text and parsed, so it must read True or False; rows
            ' that are not editable are skipped without notice.
            If Boolean.Parse(_rowDelete("md1_permitedit").ToString) = True Then
                If AppCommon.GetSrcMessageExists( _
                    _tag.MessageDataId, True) = True Then
                    ' The folder id comes from the row's md1_nodeid rather than from the list tag,
                    ' and the editor opens in Normal mode on the existing message.
                    Dim _nodeId As Guid = _
                        _rowDelete("md1_nodeid")
                    Dim _form As New FormMailEdit(_tag.MessageDataId, _
                            _nodeId, AppMessageType.Normal)
                    _form.Show()
                    ' After the editor opens, the row's md1_permitsend is set False and written at
                    ' once through DbExDataMd1.Update.
                    _rowDelete("md1_permitsend") = False
                    AppCommon.DbExDataMd1.Update()
                Else
                    Dim _msg As String = "The source message is not found.    "
                    MessageBox.Show(_msg, "Confirmation", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Next _no
        Cursor.Current = Cursors.Default

    End Sub

    ''' <summary>
    ''' Send and receive as one action. Dial-up, when configured, happens once here, and
    ''' _permitDialup False then stops the send and receive handlers from dialing again. A failed
    ''' dial ends the action before any flag changes.
    ''' </summary>
    Private Sub menuMailSR_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailSR.Click

        If AppCommon.ConnectDialup = True Then
            If Me.dialupConnect() = False Then Exit Sub
        End If

        Me._permitDialup = False

        ' Send-receive mode keeps the handlers from setting their own waiting flags, and
        ' _isReceiveWaiting True makes the send handler chain into receive when it finishes. After
        ' that chain returns, the mode and any leftover break request are cleared.
        Me._isSendReceiveMode = True
        Me._isReceiveWaiting = True
        Me.menuMailSend_Click(Nothing, Nothing)
        Me._isSendReceiveMode = False
        Me._breakRequested = False

        Me._permitDialup = True

    End Sub

    Private Sub menuMailSend_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailSend.Click

        ' Outside send-receive mode, a click marks a send as wanted even if it cannot start now.
        ' For example, if clicked during a receive, it sets _isSendWaiting and leaves at the
        ' _isReceiving check; when the receive ends, it sees the flag and calls this handler
        ' again.
        If Me._isSendReceiveMode = False Then
            Me._isSendWaiting = True
        End If

        ' Only one transfer runs at a time. A repeated Send during a send returns here, and its
        ' waiting flag is cleared when the running send ends, so no second send starts.
        If Me._isSending = True Then Exit Sub

        If Me._isReceiving = True Then Exit Sub

        If AppCommon.ConnectDialup = True Then
            ' _permitDialup is False only inside send-receive mode, where dialing has already
            ' happened.
            If Me._permitDialup = True Then
                If Me.dialupConnect() = False Then
                    Me._isSendWaiting = False
                    Exit Sub
                End If
            End If
        End If

        ' _isSending is set before the worker starts, so the loop below and re-entrant clicks see
        ' a transfer in progress. BeginInvoke runs sendMessage_Thread on a thread-pool thread and
        ' calls sendMessage_Callback when it completes.
        Me._isSending = True
        Dim _callback As New d_sendMessage(AddressOf Me.sendMessage_Thread)
        Dim _result As IAsyncResult = _
            _callback.BeginInvoke(AddressOf Me.sendMessage_Callback, Nothing)
        ' The loop polls every 10 ms and pumps the message queue, which lets Break, Escape and
        ' other menu clicks run during the send. It ends only when _isSending turns False, which
        ' this method does not do itself.
        While _isSending = True
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            ' On a break, error messages are suppressed, the SMTP connection is closed forcibly,
            ' and any queued receive is cancelled.
            If Me._breakRequested = True Then
                Me._showErrMsg = False
                Me._smtp.ForciblyClose()
                Me._breakRequested = False
                Me._isReceiveWaiting = False
            End If
        End While
        ' EndInvoke pairs with BeginInvoke and rethrows any exception the worker raised.
        _callback.EndInvoke(_result)
        Me.setupMenu()
        Me.setupControlsForCurrentEdition()
        Me.setupStatusBar()
        ' Error messages are re-enabled and the send request is settled before a queued receive
        ' runs, so that the receive does not chain back into send.
        Me._showErrMsg = True
        Me._isSendWaiting = False

        If Me._isReceiveWaiting = True Then
            Me.menuMailReceive_Click(Nothing, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the send handler for receiving. A break here closes the POP connection and cancels
    ''' a queued send, and a Receive click during a send is queued the same way.
    ''' </summary>
    Private Sub menuMailReceive_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailReceive.Click

        If Me._isSendReceiveMode = False Then
            Me._isReceiveWaiting = True
        End If

        If Me._isSending = True Then Exit Sub

        If Me._isReceiving = True Then Exit Sub

        If AppCommon.ConnectDialup = True Then
            If Me._permitDialup = True Then
                If Me.dialupConnect() = False Then
                    Me._isReceiveWaiting = False
                    Exit Sub
                End If
            End If
        End If

        Me._isReceiving = True
        Dim _callback As New d_receiveMessage(AddressOf Me.receiveMessage_Thread)
        Dim _result As IAsyncResult = _
            _callback.BeginInvoke(AddressOf Me.receiveMessage_Callback, Nothing)
        While Me._isReceiving = True
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()
            If Me._breakRequested = True Then
                Me._showErrMsg = False
                Me._pop.ForciblyClose()
                Me._breakRequested = False
                Me._isSendWaiting = False
            End If
        End While
        _callback.EndInvoke(_result)
        Me.setupMenu()
        Me.setupControlsForCurrentEdition()
        Me.setupStatusBar()

        ' Notification happens only for an automatic receive with at least one new message.
        ' _isAutoReceiving is not set here but is reset below. The shared dialog Instance and the
        ' beep are enabled separately.
        If Me._newReceivedCount > 0 Then
            If Me._isAutoReceiving = True Then
                If AppCommon.AutoReceiveDialog = True Then
                    FormDlgReceived.Instance.Show()
                End If
                If AppCommon.AutoReceiveSound = True Then
                    Beep()
                End If
            End If
        End If

        ' Counters and flags are reset after every receive, whether it finished or was broken off;
        ' then any send queued during the receive is started.
        Me._isAutoReceiving = False
        Me._newReceivedCount = 0
        Me._showErrMsg = True
        Me._isReceiveWaiting = False

        If Me._isSendWaiting = True Then
            Me.menuMailSend_Click(Nothing, Nothing)
        End If

    End Sub

    Private Sub menuMailBreak_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailBreak.Click

        ' A break acts only on a transfer that runs; one given while idle is dropped.
        Me._breakRequested = Me._isSending Or Me._isReceiving

    End Sub

    ''' <summary>
    ''' Marks the selected messages as opened; the Unopened item below passes False to the same
    ''' helper.
    ''' </summary>
    Private Sub menuMailOpened_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailOpened.Click

        Cursor.Current = Cursors.WaitCursor
        Me.changeOpendSelectedMessage(True)
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailUnopened_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailUnopened.Click

        Cursor.Current = Cursors.WaitCursor
        Me.changeOpendSelectedMessage(False)
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailOpenAttachment_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailOpenAttachment.Click

        ' Attachment commands act on parts of the message currently shown (_currentMessageDataId),
        ' not on the message list selection; with no part selected, the user is told and nothing
        ' happens.
        If Me.listViewPartMessage.SelectedItems.Count = 0 Then
            Dim _msg3 As String = "There is not a selected file.    "
            MessageBox.Show(_msg3, "Confirmation", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        For _no = 0 To Me.listViewPartMessage.SelectedItems.Count - 1
            Dim _tag As AppPartMessageListViewItemTag = _
                Me.listViewPartMessage.SelectedItems(_no).Tag
            ' Each selected part is opened in turn, with the same True argument that accompanies
            ' message ids throughout this file.
            AppCommon.OpenAttachment(Me._currentMessageDataId, True, _tag)
        Next
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailSaveAttachment_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailSaveAttachment.Click

        If Me.listViewPartMessage.SelectedItems.Count = 0 Then
            Dim _msg As String = "There is not a selected file.    "
            MessageBox.Show(_msg, "Confirmation", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)

            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        For _no = 0 To Me.listViewPartMessage.SelectedItems.Count - 1
            Dim _tag As AppPartMessageListViewItemTag = _
                Me.listViewPartMessage.SelectedItems(_no).Tag
            AppCommon.SaveAttachment( _
                Me._currentMessageDataId, True, _tag)
        Next _no
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailDeleteAttachment_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailDeleteAttachment.Click

        Me.deleteSelectedAttachment()

    End Sub

    Private Sub menuMailDevelopAttachedMessage_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailDevelopAttachedMessage.Click

        Me.developSelectedAttachment()

    End Sub

    Private Sub menuMailDelete_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailDelete.Click

        ' The index of the first selected item is kept so the rebuilt list is told where to select
        ' after deletion and reload; for example, with rows 4 and 5 deleted, index 4 is passed to
        ' setupMessageListViewSelectedIndex.
        If Me.listViewMessage.SelectedIndices.Count = 0 Then Exit Sub

        Cursor.Current = Cursors.WaitCursor
        Dim _keepIndex As Integer
        _keepIndex = Me.listViewMessage.SelectedItems(0).Index
        Me.deleteSelectedMessage(True, True)
        AppCommon.DbExDataMd1.Clear()
        AppCommon.DbExDataMd1.Refill()
        AppCommon.DbExDataMd2.Clear()
        AppCommon.DbExDataMd2.Refill()

        Me.setupMessageListView(False)
        Me.setupMessageListViewSelectedIndex(_keepIndex)
        Me.displayCurrentMessage()
        Me.setupMenu()
        Me.setupControlsForCurrentEdition()
        Me.setupStatusBar()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailSource_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailSource.Click

        Cursor.Current = Cursors.WaitCursor
        ' Works only on the item that is both selected and focused, and shows the source file's
        ' raw text in richDisplayText.
        Dim _item As ListViewItem = Me.getSelectedFocusedListViewItem(Me.listViewMessage)
        If _item Is Nothing Then Exit Sub
        Dim _tag As MessageListViewItemTag = _item.Tag
        If AppCommon.GetSrcMessageExists( _
            _tag.MessageDataId, True) = True Then
            Dim _enc As System.Text.Encoding = AppCommon.GetSrcMessageEncoding( _
                _tag.MessageDataId, True)
            ' A Nothing encoding means the source's charset was not found, so AppCommon.CharsetEnc
            ' is used, as it also is when reloading from source.
            If _enc Is Nothing Then
                _enc = AppCommon.CharsetEnc
            End If
            Dim _path As String = _
                AppCommon.GetSrcMessagePath(_tag.MessageDataId, True)
            Me.richDisplayText.Text = AwFileProcessing.ReadText(_path, _enc)
        Else
            Dim _msg As String = "The source message is not found.    "
            MessageBox.Show(_msg, "Confirmation", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuMailReloadFromSource_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuMailReloadFromSource.Click

        Cursor.Current = Cursors.WaitCursor
        Dim _no As Integer
        ' Rebuilds the cache and database data of every selected message from its source file,
        ' with the same encoding fallback. Messages whose source is missing are skipped without
        ' notice, and _currentNodeId is passed along with each message.
        For _no = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim _tag As MessageListViewItemTag = _
                Me.listViewMessage.SelectedItems(_no).Tag
            Dim _messageId As Guid = _tag.MessageDataId
            If AppCommon.GetSrcMessageExists( _
                _messageId, True) = True Then
                Dim _enc As System.Text.Encoding = AppCommon.GetSrcMessageEncoding( _
                    _messageId, True)
                If _enc Is Nothing Then
                    _enc = AppCommon.CharsetEnc
                End If
                AppCommon.CreateCacheMessage(_messageId, True, _enc)
                AppCommon.SetupMdbDataFromSrcMessage( _
                    _messageId, True, _enc, Me._currentNodeId)
            End If
        Next _no
        ' The list is rebuilt with True here, as on activation, rather than with False as after
        ' deletions.
        Me.setupMessageListView(True)
        Me.displayCurrentMessage()
        Me.setupMenu()
        Me.setupControlsForCurrentEdition()
        Me.setupStatusBar()
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuToolSetup_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuToolSetup.Click

        ' The settings dialog is modal and its result is not checked, so the values copied below
        ' are whatever AppCommon holds once it closes.
        Dim _form As New FormDlgSetup
        _form.ShowDialog(Me)
        Me._pop.Server = AppCommon.PopServer
        Me._pop.UserId = AppCommon.PopUserId
        Me._pop.Password = AppCommon.PopPassword
        Me._pop.Apop = AppCommon.Apop
        Me._smtp.Server = AppCommon.SmtpServer
        Me._smtp.Auth = AppCommon.SmtpAuth
        Me._smtp.AuthCramMd5 = AppCommon.SmtpAuthCramMd5
        Me._smtp.AuthLogin = AppCommon.SmtpAuthLogin
        Me._smtp.AuthPlain = AppCommon.SmtpAuthPlain
        ' SMTP uses its own credentials only when SmtpUser is True; otherwise the POP user id and
        ' password are reused for SMTP.
        If AppCommon.SmtpUser = True Then
            Me._smtp.UserId = AppCommon.SmtpUserId
            Me._smtp.Password = AppCommon.SmtpPassword
        Else
            Me._smtp.UserId = AppCommon.PopUserId
            Me._smtp.Password = AppCommon.PopPassword
        End If

        ' The timer is stopped first so a new interval, or a disabled auto-receive, takes effect.
        ' AutoReceiveInterval is in minutes, so 5 gives 5 * 60 * 1000 = 300000 ms.
        Me.timerAutoReceive.Stop()
        If AppCommon.AutoReceive = True Then
            Me.timerAutoReceive.Interval = AppCommon.AutoReceiveInterval * 60 * 1000
            Me.timerAutoReceive.Start()
        End If

    End Sub

    Private Sub menuToolAddressBook_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuToolAddressBook.Click

        Cursor.Current = Cursors.WaitCursor
        ' AppCommon.AddressBookForm holds the address book window. If it is Nothing a new one is
        ' created and shown; otherwise the existing one is restored to normal state and activated.
        Dim _form As FormAddressBook = AppCommon.AddressBookForm
        If _form Is Nothing Then
            _form = New FormAddressBook
            _form.Show()
        Else
            AwFormUtility.ActivateWithStateNormal(_form)
        End If
        Cursor.Current = Cursors.Default

    End Sub

    Private Sub menuToolBeginDialup_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuToolBeginDialup.Click

        ' The Boolean result of dialupConnect is not used here, unlike in the send and receive
        ' handlers.
        Me.dialupConnect()

    End Sub

    Private Sub menuToolEndDialup_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuToolEndDialup.Click

        ' Asks only while a connection is up; Button1 makes Yes the default, unlike the trash
        ' prompt.
        If Me._dialup.Connected = True Then
            Dim _msg As String = "Do you end dial-up connection?    "
            Dim _result As DialogResult = _
                MessageBox.Show(_msg, "Confirmation", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            If _result = DialogResult.No Then Exit Sub

            Cursor.Current = Cursors.WaitCursor
            Me._dialup.HangUp()
            Cursor.Current = Cursors.Default
        End If

    End Sub

    Private Sub menuHelpReadme_Click( _
        ByVal sender As Object, _
        ByVal e As System.EventArgs _
        ) Handles menuHelpReadme.Click

        Try
            ' Process.Start opens Readme_En.txt from the program folder with its associated
            ' application; any exception, such as a missing file, shows the notice instead.
            Process.Start(Application.StartupPath & "\Readme_En.txt")
        Catch
            Dim _msg As String = "Readme file is not found.    "
            MessageBox.Show(_msg, "Confirmation", _
                MessageBoxButtons.OK, MessageBoxIcon.Information)
        End Try

    End Sub

#End Region

End Class
End Namespace
