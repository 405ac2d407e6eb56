' Keeps the folder tree, the message list, the message preview and the menus in step with the
' message tables held in AppCommon. Each folder node carries a TreeNodeTag whose NodeId is the key
' that message rows store in md1_nodeid, and a non-empty NodeName marks a system folder. Selecting
' a folder filters AppCommon.DvMd1 by that id to refill listViewMessage. The focused list item
' then drives the preview pane, its attachment list and which menu commands are enabled. Methods
' that touch controls and may run off the UI thread re-enter themselves through Me.Invoke with a
' matching delegate.
Imports System.Text
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

Imports System.Data.SqlClient

Imports System.Xml

Imports Telsano.Utility

Namespace MailMgr
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "TreeView procedure"

    '★saveTreeView_Sub
    Private Sub saveTreeView_Sub(ByVal tnc As TreeNodeCollection, ByVal xtw As XmlTextWriter)
        ' Writes one nested Node element per tree node, so the XML mirrors the tree: a node's
        ' children are written before its end tag closes. A node without a tag still gets an
        ' element, with no attributes, and its children are still written.
        If tnc Is Nothing Then Return
        For i As Integer = 0 To tnc.Count - 1
            xtw.WriteStartElement("Node")
            If tnc(i).Tag IsNot Nothing Then
                Dim tnt As TreeNodeTag = tnc(i).Tag
                xtw.WriteAttributeString("NodeId", tnt.NodeId.ToString())
                xtw.WriteAttributeString("NodeName", tnt.NodeName)
                xtw.WriteAttributeString("NodeText", tnt.NodeText)
                xtw.WriteAttributeString("NodeExpanded", tnt.NodeExpanded.ToString())
            End If
            ' The recursion stops at leaf nodes, so the depth of the output equals the depth of
            ' the tree.
            If 0 < tnc(i).Nodes.Count Then
                saveTreeView_Sub(tnc(i).Nodes, xtw)
            End If
            xtw.WriteEndElement()
        Next
    End Sub

    '★addNode
    Private Sub addNode(ByVal tnc As TreeNodeCollection)
        ' A new user folder gets a fresh Guid and an empty NodeName. The empty NodeName is what
        ' deleteNode and setupMenu use to tell user folders from system folders.
        Dim tnt As New TreeNodeTag()
        tnt.NodeId = Guid.NewGuid()
        tnt.NodeName = ""
        ' The name is made unique among the new node's siblings only: "Folder" first, then
        ' "Folder-2", "Folder-3" and so on.
        tnt.NodeText = getNodeUniqueText(tnc, "Folder")
        tnt.NodeExpanded = False
        Dim tn As New TreeNode()
        tn.Tag = tnt
        tn.Text = tnt.NodeText
        tnc.Add(tn)
        ' The parent is found through the collection's first item. For the top-level collection
        ' that parent is Nothing, so nothing is expanded.
        If 0 < tnc.Count Then
            If tnc.Item(0).Parent IsNot Nothing Then
                tnc.Item(0).Parent.Expand()
            End If
        End If
    End Sub

    '★deleteNode
    Private Sub deleteNode(ByVal tn As TreeNode)
        Dim tnt As TreeNodeTag = tn.Tag

        ' System folders are recognised by a non-empty NodeName and are never removed here.
        If tnt.NodeName <> "" Then
            Dim msg As String = "Cannot delete the System Folder.    "
            MessageBox.Show(msg, "Confirmation", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information)
            Exit Sub
        End If

        ' If no node carries the Trash id, dstNode is Nothing. The relation test below then
        ' returns False and the else branch does nothing, so the folder stays where it is.
        Dim dstNode As TreeNode = getNode(treeView1.Nodes, AppSystemNodeId.Trash)

        ' True only when the folder already lies somewhere below Trash, even several levels down.
        ' The Trash node itself cannot reach this point because its NodeName is not empty.
        If getNodeRelationEnabled(dstNode, tn) Then
            Dim msg As String = "Is deleted completely. Are you all right?    "
            Dim dr As DialogResult = MessageBox.Show(msg, "Confirmation", _
                MessageBoxButtons.YesNo, _
                MessageBoxIcon.Information, _
                MessageBoxDefaultButton.Button2)
            ' The dialog defaults to No, so pressing Enter keeps the folder.
            If dr = Windows.Forms.DialogResult.No Then Exit Sub

            ' The folder's messages are removed first, and both message tables are written back
            ' through Update before the node disappears. This keeps rows from pointing at a folder
            ' id that no longer exists.
            deleteMessagesInNode(tn, True, False)
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
            tn.Remove()

        Else
            If dstNode IsNot Nothing Then
                ' A folder outside Trash is moved, not deleted. The clone takes the original's
                ' place under Trash and the original is removed. Its NodeId is not changed here,
                ' so message rows keyed by that id still match the moved folder.
                Dim newNode As TreeNode = tn.Clone()
                Dim tnt2 As TreeNodeTag = newNode.Tag
                ' Renames the folder on a clash with a folder already in Trash. For example, a
                ' second "Work" becomes "Work-2".
                tnt2.NodeText = getNodeUniqueText(dstNode.Nodes, tn.Text)
                newNode.Text = tnt2.NodeText
                newNode.Tag = tnt2
                dstNode.Nodes.Add(newNode)
                tn.Remove()

            End If
        End If

    End Sub

    '★getNode
    Private Function getNode(ByVal tnc As TreeNodeCollection, ByVal nodeId As Guid) As TreeNode
        ' Searches depth-first and looks at a node's descendants before the node itself. It
        ' returns the first node whose tag id matches, or Nothing when none does.
        If tnc Is Nothing Then Return Nothing

        Dim nodeFound As TreeNode = Nothing

        For i As Integer = 0 To tnc.Count - 1
            If 0 < tnc.Item(i).Nodes.Count Then
                nodeFound = getNode(tnc.Item(i).Nodes, nodeId)
            End If
            ' Once a descendant has matched, the loop stops without comparing the current node's
            ' own id.
            If nodeFound IsNot Nothing Then Exit For
            Dim tnt As TreeNodeTag = tnc.Item(i).Tag
            If tnt.NodeId = nodeId Then
                nodeFound = tnc.Item(i)
                Exit For
            End If
        Next

        Return nodeFound

    End Function

    '★getNodeBelongCollection
    Private Function getNodeBelongCollection(ByVal tn As TreeNode) As TreeNodeCollection
        Dim tnc As TreeNodeCollection

        ' Top-level nodes have no Parent, so their siblings are the TreeView's own collection. The
        ' node must already be attached to a tree.
        If tn.Parent Is Nothing Then
            tnc = tn.TreeView.Nodes
        Else
            tnc = tn.Parent.Nodes
        End If

        Return tnc

    End Function

    '★setupNodeExpanded
    Private Sub setupNodeExpanded(ByVal tnc As TreeNodeCollection)
        ' Restores the saved expansion state by expanding each node whose tag says NodeExpanded.
        ' Children are handled before their parent.
        If tnc Is Nothing Then Return
        For i As Integer = 0 To tnc.Count - 1
            If 0 < tnc.Item(i).Nodes.Count Then
                setupNodeExpanded(tnc.Item(i).Nodes)
            End If
            Dim tnt As TreeNodeTag = tnc.Item(i).Tag
            If tnt.NodeExpanded Then
                tnc.Item(i).Expand()
            End If
        Next
    End Sub

    '★sortNode
    Private Sub sortNode(ByVal tnc As TreeNodeCollection, ByVal underLayer As Boolean)
        If tnc Is Nothing Then Return
        ' For an empty collection both arrays have length zero and the method simply clears
        ' nothing and adds nothing.
        Dim keys(tnc.Count - 1) As String
        Dim nodes(tnc.Count - 1) As TreeNode
        For i As Integer = 0 To tnc.Count - 1
            ' With underLayer set, each subtree is sorted before its parent's level is sorted.
            ' Children move with their parent node, so their order is kept through the Clear and
            ' re-add below.
            If underLayer AndAlso 0 < tnc.Item(i).Nodes.Count Then
                sortNode(tnc.Item(i).Nodes, True)
            End If
            Dim nodeTag As TreeNodeTag = tnc.Item(i).Tag
            Dim nodeSortPrefix As String = ""
            ' System folders get a key that starts with a tab and a fixed digit, Root 0 through
            ' Trash 5. This keeps them in that order among themselves. User folders, with an empty
            ' NodeName, are keyed by their text alone.
            Select Case nodeTag.NodeName
                Case "Root"
                    nodeSortPrefix = vbTab + "0"
                Case "Receive"
                    nodeSortPrefix = vbTab + "1"
                Case "Send"
                    nodeSortPrefix = vbTab + "2"
                Case "Sent"
                    nodeSortPrefix = vbTab + "3"
                Case "Draft"
                    nodeSortPrefix = vbTab + "4"
                Case "Trash"
                    nodeSortPrefix = vbTab + "5"
            End Select
            keys(i) = nodeSortPrefix + nodeTag.NodeText
            nodes(i) = tnc.Item(i)
        Next
        ' Sorts the node array in step with the keys. Rebuilding the collection from the sorted
        ' array applies the new order.
        Array.Sort(keys, nodes)
        tnc.Clear()
        For i As Integer = 0 To nodes.Length - 1
            tnc.Add(nodes(i))
        Next
    End Sub

    '★renewNodeId
    Private Sub renewNodeId(ByVal tn As TreeNode, ByVal underLayer As Boolean)
        ' Gives the node a new Guid, and with underLayer every descendant as well, while copying
        ' name, text and expanded flag. getNode returns only the first match, so two nodes sharing
        ' an id would leave one of them unreachable.
        If tn Is Nothing Then Return
        If underLayer AndAlso 0 < tn.Nodes.Count Then
            For i As Integer = 0 To tn.Nodes.Count - 1
                renewNodeId(tn.Nodes(i), True)
            Next
        End If
        Dim tntSrc As TreeNodeTag = tn.Tag
        Dim tntDst As New TreeNodeTag()
        tntDst.NodeId = Guid.NewGuid()
        tntDst.NodeName = tntSrc.NodeName
        tntDst.NodeText = tntSrc.NodeText
        tntDst.NodeExpanded = tntSrc.NodeExpanded
        ' A new tag object is stored rather than changing the old one, so any other holder of the
        ' old tag keeps its previous id.
        tn.Tag = tntDst
    End Sub

    '★getNodeCount
    Private Function getNodeCount(ByVal tnc As TreeNodeCollection, ByVal nodeText As String) As Integer
        ' Counts exact text matches among the direct children only. Deeper levels are not
        ' searched.
        If tnc Is Nothing OrElse nodeText Is Nothing Then Return 0
        Dim count As Integer = 0
        For i As Integer = 0 To tnc.Count - 1
            If tnc(i).Text = nodeText Then
                count += 1
            End If
        Next
        Return count
    End Function

    '★getNodeUniqueText
    Private Function getNodeUniqueText(ByVal tnc As TreeNodeCollection, ByVal baseText As String) As String
        ' Tries baseText, then baseText-2, baseText-3, and so on until no sibling has that text.
        ' With siblings "Folder" and "Folder-2", it returns "Folder-3".
        If tnc Is Nothing Then Return ""
        Dim co As Integer
        Dim nodeText As String = baseText
        Dim i As Integer = 2
        Do
            co = getNodeCount(tnc, nodeText)
            If 0 < co Then
                nodeText = baseText + "-" + i.ToString()
                i += 1
            End If
        Loop While 0 < co
        Return nodeText
    End Function

    '★getNodeRelationEnabled
    Private Function getNodeRelationEnabled( _
        ByVal parentNode As TreeNode, _
        ByVal childNode As TreeNode _
        ) As Boolean
        ' Returns True only when childNode lies strictly below parentNode. It walks up the Parent
        ' chain from the child until it meets parentNode or reaches a top-level node.
        Dim enabled As Boolean = False
        Dim nodeParent As TreeNode = childNode
        ' A node is not counted as its own descendant.
        If parentNode Is childNode Then
            enabled = False
        Else
            While Not (nodeParent Is parentNode)
                If nodeParent.Parent Is Nothing Then Exit While
                nodeParent = nodeParent.Parent
            End While
            ' If parentNode is Nothing, the walk stops at the top-level node, which is not
            ' Nothing, so the result is False.
            If nodeParent Is parentNode Then enabled = True
        End If
        Return enabled
    End Function

#End Region

#Region "MessageListView procedure"

    '★setupMessageListView
    Private Sub setupMessageListView(ByVal restoreSelectedItems As Boolean)
        ' Called from other threads too, so the call is marshalled to the UI thread with the same
        ' argument.
        If Me.InvokeRequired Then
            Dim d As New d_setupMessageListView(AddressOf setupMessageListView)
            Me.Invoke(d, New Object() {restoreSelectedItems})
        Else

            ' BeginUpdate and EndUpdate bracket the rebuild so the list redraws once instead of
            ' once per item.
            listViewMessage.BeginUpdate()

            ' Selection is remembered by MessageDataId, not by index, because Items.Clear below
            ' destroys the old items and their positions can change.
            Dim selectedSiLv(listViewMessage.SelectedItems.Count - 1) As Guid
            Dim focusedMdId As Guid = Guid.Empty
            If restoreSelectedItems Then
                For i As Integer = 0 To listViewMessage.SelectedItems.Count - 1
                    Dim msit As New MessageListViewItemTag
                    msit = listViewMessage.SelectedItems(i).Tag
                    selectedSiLv(i) = msit.MessageDataId
                    If listViewMessage.SelectedItems(i).Focused Then
                        focusedMdId = msit.MessageDataId
                    End If
                Next
            End If

            ' A folder must be selected. Only rows whose md1_nodeid equals its NodeId pass the
            ' filter.
            Dim tnt2 As TreeNodeTag = treeView1.SelectedNode.Tag
            AppCommon.DvMd1.RowFilter = "md1_nodeid = '" + tnt2.NodeId.ToString() + "'"

            listViewMessage.Items.Clear()
            For i As Integer = 0 To AppCommon.DvMd1.Count - 1
                Dim lvi As ListViewItem = getMessageListViewItem(AppCommon.DvMd1(i).Row)
                listViewMessage.Items.Add(lvi)
            Next

            ' Reselects every rebuilt item whose id was selected before, and gives focus back to
            ' the item that had it. Messages that left the folder are simply not reselected.
            If restoreSelectedItems Then
                For i As Integer = 0 To listViewMessage.Items.Count - 1
                    Dim msit As New MessageListViewItemTag
                    msit = listViewMessage.Items(i).Tag
                    For j As Integer = 0 To selectedSiLv.Length - 1
                        If selectedSiLv(j) = msit.MessageDataId Then
                            listViewMessage.Items(i).Selected = True
                            Exit For
                        End If
                    Next
                    If focusedMdId = msit.MessageDataId Then
                        listViewMessage.Items(i).Focused = True
                    End If
                Next
            End If

            listViewMessage.EndUpdate()

        End If

    End Sub

    '★setupMessageListViewSelectedIndex
    Private Sub setupMessageListViewSelectedIndex(ByVal selectedIndex As Integer)
        ' Selects and focuses the item at selectedIndex. An index past the end selects the last
        ' item, and a negative index selects nothing new. Existing selections are not cleared.
        ' With 10 items and index 12, item 9 is selected.
        If Me.InvokeRequired Then
            Dim d As New d_setupMessageListViewSelectedIndex(AddressOf setupMessageListViewSelectedIndex)
            Me.Invoke(d, New Object() {selectedIndex})
        Else
            Dim lvi As ListView = listViewMessage
            If 0 < lvi.Items.Count Then
                lvi.BeginUpdate()
                If 0 <= selectedIndex Then
                    If selectedIndex < lvi.Items.Count Then
                        lvi.Items(selectedIndex).Selected = True
                        lvi.Items(selectedIndex).Focused = True
                    Else
                        lvi.Items(lvi.Items.Count - 1).Selected = True
                        lvi.Items(lvi.Items.Count - 1).Focused = True
                    End If
                End If
                ' Scrolls the first selected item into view. This may be an item that was already
                ' selected rather than the one just set.
                If 0 < lvi.SelectedIndices.Count Then
                    lvi.EnsureVisible(lvi.SelectedIndices(0))
                End If
                lvi.EndUpdate()
            End If
        End If

    End Sub

    '★insertMessageListViewItem
    Private Sub insertMessageListViewItem(ByVal lvi As ListViewItem)
        If Me.InvokeRequired Then
            Dim d As New d_insertMessageListViewItem(AddressOf insertMessageListViewItem)
            Me.Invoke(d, New Object() {lvi})
        Else
            ' New items go to the top of the list, whatever order the current rows follow.
            listViewMessage.Items.Insert(0, lvi)
        End If
    End Sub

    '★getMessageListViewItem
    Private Function getMessageListViewItem(ByVal dr As DataRow) As ListViewItem
        Dim lvi As ListViewItem
        Dim msit As MessageListViewItemTag
        ' Eight cells. Cell 0, the item's own text, stays empty and the subject starts at cell 1.
        ' Line breaks are replaced with spaces so each cell stays on one row.
        Dim lviText(7) As String
        lviText(1) = dr("md1_subject").ToString().Replace(CRLF, " ")
        If lviText(1) = "" Then lviText(1) = "-- No Subject --"
        lviText(2) = dr("md1_from").ToString().Replace(CRLF, " ")
        lviText(3) = dr("md1_to").ToString().Replace(CRLF, " ")

        Dim dt1 As Date = Convert.ToDateTime(dr("md1_date1"))
        ' AppCommon.MaxDate marks a date that is not set, and such a date is shown blank. The
        ' comparison uses the "G" text, so it works to the second. A value that differs from
        ' MaxDate only below a second is also treated as unset.
        If dt1.ToString("G") = AppCommon.MaxDate.ToString("G") Then
            lviText(4) = ""
        Else
            lviText(4) = dt1.ToString("G")
        End If

        Dim dt2 As Date = Convert.ToDateTime(dr("md1_date2"))
        If dt2.ToString("G") = AppCommon.MaxDate.ToString("G") Then
            lviText(5) = ""
        Else
            lviText(5) = dt2.ToString("G")
        End If

        Dim dt3 As Date = Convert.ToDateTime(dr("md1_date3"))
        If dt3.ToString("G") = AppCommon.MaxDate.ToString("G") Then
            lviText(6) = ""
        Else
            lviText(6) = dt3.ToString("G")
        End If

        ' The "#,###" format adds group separators, so 1234567 shows as "1,234,567". A size of 0
        ' gives an empty cell.
        lviText(7) = Int32.Parse(dr("md1_size").ToString()).ToString("#,###")
        lvi = New ListViewItem(lviText)
        msit = New MessageListViewItemTag()
        ' The tag keeps the row's key and folder id. setupMessageListView uses it to restore the
        ' selection, and displayCurrentMessage uses it to find the rows again.
        msit.MessageDataId = CType(dr("md1_id"), Guid)
        msit.MessageNodeId = CType(dr("md1_nodeid"), Guid)
        msit.MessageEditable = Boolean.Parse(dr("md1_permitedit").ToString())
        msit.MessageOpend = Boolean.Parse(dr("md1_opened").ToString())
        lvi.Tag = msit
        ' Image 0 of the list's image list marks messages that have attachments.
        If Boolean.Parse(dr("md1_attachment").ToString()) Then
            lvi.ImageIndex = 0
        End If
        If msit.MessageOpend Then
            lvi.Font = lvi.Font
        Else
            ' Messages not yet opened are shown in bold, built from the list's own font name and
            ' size.
            lvi.Font = New Font( _
                listViewMessage.Font.Name, _
                listViewMessage.Font.Size, _
                FontStyle.Bold)
        End If
        Return lvi
    End Function

    '★getSelectedFocusedListViewItem
    Private Function getSelectedFocusedListViewItem(ByVal lv As ListView) As ListViewItem
        ' Returns the selected item that also has focus. It returns Nothing when the list is empty
        ' or the focused item is not selected.
        Dim li As ListViewItem = Nothing
        If lv.Items.Count = 0 Then Return li
        For i As Integer = 0 To lv.SelectedItems.Count - 1
            If lv.SelectedItems(i).Focused Then
                li = lv.SelectedItems(i)
                Exit For
            End If
        Next
        Return li
    End Function

    '★displayCurrentMessage
    Private Sub displayCurrentMessage()
        If Me.InvokeRequired Then
            Dim d As New d_displayCurrentMessage(AddressOf displayCurrentMessage)
            Me.Invoke(d, New Object() {})
        Else
            Dim dr1 As DataRow
            Dim dr2 As DataRow
            Dim sendTime As String
            Dim senderAddress As String
            Dim receiverAddress As String
            Dim subject As String
            Dim li As ListViewItem = Nothing
            ' Every call starts from a greyed, empty preview with no context menus. Menus and
            ' normal colours come back only when a selected item has focus.
            richDisplayText.ForeColor = SystemColors.GrayText
            listViewPartMessage.ForeColor = SystemColors.GrayText
            richDisplayText.ContextMenuStrip = Nothing
            listViewMessage.ContextMenuStrip = Nothing
            listViewPartMessage.ContextMenuStrip = Nothing
            richDisplayText.Clear()
            listViewPartMessage.Items.Clear()
            ' With no items, or no focused item, only the header captions are shown.
            If listViewMessage.Items.Count = 0 Then
                labelHeader1.Text = "Sender:          To:"
                labelHeader2.Text = "Subject:          Date:"
                Exit Sub
            End If
            For i As Integer = 0 To listViewMessage.Items.Count - 1
                If listViewMessage.Items(i).Focused Then
                    li = listViewMessage.Items(i)
                    Exit For
                End If
            Next

            If li Is Nothing Then
                labelHeader1.Text = "Sender:          To:"
                labelHeader2.Text = "Subject:          Date:"
                Exit Sub
            End If

            ' The focused item may be unselected. In that case its content is still shown, but in
            ' grey text and without context menus.
            For i As Integer = 0 To listViewMessage.SelectedItems.Count - 1
                If listViewMessage.SelectedItems(i).Focused Then
                    li = listViewMessage.SelectedItems(i)
                    richDisplayText.ForeColor = SystemColors.WindowText
                    listViewPartMessage.ForeColor = SystemColors.WindowText
                    listViewMessage.ContextMenuStrip = _cmenuMessage
                    richDisplayText.ContextMenuStrip = _cmenuMessage
                    listViewPartMessage.ContextMenuStrip = _cmenuAttachmentListView
                    Exit For
                End If
            Next

            Dim msit As MessageListViewItemTag = li.Tag

            _currentMessageDataId = msit.MessageDataId
            ' Rows.Find looks rows up by their primary key, so both tables are keyed by the
            ' message id. The md1 row must exist, because its fields fill the header below.
            dr1 = AppCommon.DvMd1.Table.Rows.Find(_currentMessageDataId)
            dr2 = AppCommon.DvMd2.Table.Rows.Find(_currentMessageDataId)

            If dr2 IsNot Nothing Then
                ' The md2 attachment fields hold tab-separated lists. Entry i of each list
                ' describes the same attachment, so the four arrays are read by the same index.
                Dim types() As String = dr2("md2_type").ToString().Split(CType(vbTab, Char))
                Dim fileNames() As String = dr2("md2_filename").ToString().Split(CType(vbTab, Char))
                Dim encs() As String = dr2("md2_encoding").ToString().Split(CType(vbTab, Char))
                Dim cacheIds() As String = dr2("md2_cacheid").ToString().Split(CType(vbTab, Char))
                If fileNames IsNot Nothing Then
                    For i As Integer = 0 To fileNames.Length - 1
                        ' Entries with an empty file name are skipped, such as the single empty
                        ' entry that splitting an empty field gives.
                        If fileNames(i) <> "" Then
                            attachmentListAddItem(types(i), fileNames(i), encs(i), cacheIds(i))
                        End If
                    Next
                End If
                richDisplayText.Text = dr2("md2_text").ToString()
            End If
            senderAddress = dr1("md1_from").ToString()
            receiverAddress = dr1("md1_to").ToString()
            subject = dr1("md1_subject").ToString()
            sendTime = dr1("md1_date1").ToString()
            labelHeader1.Text = "Sender: " + senderAddress + "    To: " + receiverAddress
            labelHeader2.Text = "Subject: " + subject + "    Date: " + sendTime
        End If
    End Sub
    Private Sub attachmentListAddItem( _
        ByVal type As String, _
        ByVal fileName As String, _
        ByVal enc As String, _
        ByVal cacheId As String _
        )

        Dim lvi As New ListViewItem()
        Dim tag As New AppPartMessageListViewItemTag()

        Try
            Dim dummyPath As String
            ' Writes a file named "dummy" with the attachment's extension, passing Nothing as its
            ' content, in the workspace. The icon for that file type is then read from it. An
            ' empty extension gives a file named just "dummy".
            Dim rootTmp As String = Path.GetExtension(fileName)
            dummyPath = AppCommon.AppWorkSpacePath + "\" + "dummy" + rootTmp
            Dim bytes() As Byte = Nothing
            Telsano.IO.AwFileProcessing.WriteBytes(dummyPath, bytes)
            imageListPartMessage.Images.Add(AwIcon.GetIcon(dummyPath))
        Catch

        End Try

        tag.Type = type
        tag.FileName = fileName
        tag.Encoding = enc
        tag.CacheId = cacheId
        lvi.Text = Path.GetFileNameWithoutExtension(tag.FileName)
        lvi.Tag = tag
        ' Points at the last image in the list. If adding the icon failed, this is the previous
        ' attachment's icon, or -1 when the image list is empty.
        lvi.ImageIndex = imageListPartMessage.Images.Count - 1
        listViewPartMessage.Items.Add(lvi)

    End Sub

    '★deleteSelectedAttachment
    Private Sub deleteSelectedAttachment()
        Dim msg As String

        If listViewPartMessage.SelectedItems.Count = 0 Then
            msg = "There is not a selected file.    "
            MessageBox.Show(msg, "Confirmation", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Checks before anything is changed. The source message must exist before its attachments
        ' can be removed from it.
        If Not AppCommon.GetSrcMessageExists(_currentMessageDataId, True) Then
            msg = "The source message is not found.    "
            MessageBox.Show(msg, "Confirmation", _
                MessageBoxButtons.OK, _
                MessageBoxIcon.Information)
            Exit Sub
        End If

        msg = "Is deleted completely. Are you all right?    "
        Dim dr As DialogResult = MessageBox.Show(msg, "Confirmation", _
            MessageBoxButtons.YesNo, _
            MessageBoxIcon.Information, _
            MessageBoxDefaultButton.Button2)
        ' The dialog defaults to No, so pressing Enter keeps the attachments.
        If dr = Windows.Forms.DialogResult.No Then Exit Sub

        Dim srcEncoding As Encoding = AppCommon.GetSrcMessageEncoding(_currentMessageDataId, True)
        ' Falls back to AppCommon.CharsetEnc when the source message's encoding cannot be found.
        If srcEncoding Is Nothing Then srcEncoding = AppCommon.CharsetEnc

        For i As Integer = 0 To listViewPartMessage.SelectedItems.Count - 1
            Cursor.Current = Cursors.WaitCursor
            Dim lvi As ListViewItem = listViewPartMessage.SelectedItems(i)
            Dim lviTag As AppPartMessageListViewItemTag = lvi.Tag
            ' For each selected attachment, the part is removed from the source message and then
            ' its cached copy is deleted. File.Delete does not fail when the cache file is already
            ' gone.
            AppCommon.DeleteSrcMessageAttachment(_currentMessageDataId, True, srcEncoding, lviTag.FileName, lviTag.CacheId)
            Dim cachePath As String = AppCommon.GetSrcMessagePartCachePath(lviTag.CacheId)
            System.IO.File.Delete(cachePath)
            ' Forces a collection and waits for finalizers after each attachment, before moving on
            ' to the next.
            GC.Collect()
            GC.WaitForPendingFinalizers()
            Cursor.Current = Cursors.Default
        Next

        ' Reloads the current message from its changed source, so the preview and the attachment
        ' list are rebuilt.
        menuMailReloadFromSource_Click(Nothing, Nothing)

    End Sub

    '★setupMenu
    Private Sub setupMenu()
        Dim enabledMail As Boolean = False
        Dim enabledReAndFw As Boolean
        Dim enabledEditTemplate As Boolean = False
        Dim enabledDeveloper As Boolean

        enabledReAndFw = False
        enabledDeveloper = False
        ' Only the first selected item decides the message commands. Editable messages allow Edit
        ' but not reply, forward or opened/unopened, and read-only messages allow the reverse.
        If 0 < listViewMessage.Items.Count AndAlso _
            0 < listViewMessage.SelectedItems.Count Then
            Dim msit As New MessageListViewItemTag()
            msit = listViewMessage.SelectedItems(0).Tag
            If msit.MessageEditable Then
                enabledEditTemplate = True
                enabledReAndFw = False
            Else
                enabledEditTemplate = False
                enabledReAndFw = True
            End If
            enabledMail = True
        Else
            enabledMail = False
            enabledEditTemplate = False
            enabledReAndFw = False
        End If

        ' Attachment commands are enabled only while the attachment list itself has focus and
        ' something in it is selected.
        If listViewPartMessage.Focused AndAlso _
            0 < listViewPartMessage.SelectedItems.Count Then
            enabledDeveloper = True
        Else
            enabledDeveloper = False
        End If

        menuMailRe.Enabled = enabledReAndFw
        menuMailFw.Enabled = enabledReAndFw
        menuMailEdit.Enabled = enabledEditTemplate
        menuMailOpened.Enabled = enabledReAndFw
        menuMailUnopened.Enabled = enabledReAndFw
        menuMailOpenAttachment.Enabled = enabledDeveloper
        menuMailSaveAttachment.Enabled = enabledDeveloper
        menuMailDeleteAttachment.Enabled = enabledDeveloper
        menuMailDevelopAttachedMessage.Enabled = enabledDeveloper
        menuMailDelete.Enabled = enabledMail
        menuMailSource.Enabled = enabledMail
        menuMailReloadFromSource.Enabled = enabledMail

        ' The context menus are rebuilt on every call, so they always match the current selection.
        _cmenuTreeView.Items.Clear()
        _cmenuTreeView.Items.Add( _
            menuFolderNew.Text, _
            Nothing, _
            AddressOf menuFolderNew_Click)
        If treeView1.SelectedNode IsNot Nothing Then
            Dim tn As TreeNode = treeView1.SelectedNode
            Dim tnt As TreeNodeTag = tn.Tag
            ' New Folder is always offered. User folders, with an empty NodeName, add Delete and
            ' Rename. Trash adds Empty Trash, and other system folders get nothing more.
            If tnt.NodeName = "" Then
                _cmenuTreeView.Items.Add( _
                    menuFolderDelete.Text, _
                    Nothing, _
                    AddressOf menuFolderDelete_Click)
                _cmenuTreeView.Items.Add( _
                    menuFolderRename.Text, _
                    Nothing, _
                    AddressOf menuFolderRename_Click)
            ElseIf tnt.NodeName = "Trash" Then
                _cmenuTreeView.Items.Add( _
                    menuFolderEmptyTrashBox.Text, _
                    Nothing, _
                    AddressOf menuFolderEmptyTrashBox_Click)
            End If
        End If

        _cmenuMessage.Items.Clear()

        ' The message menu follows the same flags as the main menu, in the order reply/forward,
        ' edit, opened/unopened, then delete and source.
        If enabledReAndFw Then
            _cmenuMessage.Items.Add( _
                menuMailRe.Text, _
                Nothing, _
                AddressOf menuMailRe_Click)
            _cmenuMessage.Items.Add( _
                menuMailFw.Text, _
                Nothing, _
                AddressOf menuMailFw_Click)
        End If
        If enabledEditTemplate Then
            _cmenuMessage.Items.Add( _
                menuMailEdit.Text, _
                Nothing, _
                AddressOf menuMailEdit_Click)
        End If
        If enabledReAndFw Then
            _cmenuMessage.Items.Add( _
                menuMailOpened.Text, _
                Nothing, _
                AddressOf menuMailOpened_Click)
            _cmenuMessage.Items.Add( _
                menuMailUnopened.Text, _
                Nothing, _
                AddressOf menuMailUnopened_Click)
        End If
        If enabledMail Then
            _cmenuMessage.Items.Add( _
                menuMailDelete.Text, _
                Nothing, _
                AddressOf menuMailDelete_Click)
            _cmenuMessage.Items.Add( _
                menuMailSource.Text, _
                Nothing, _
                AddressOf menuMailSource_Click)
        End If

        _cmenuAttachmentListView.Items.Clear()
        If enabledDeveloper Then
            _cmenuAttachmentListView.Items.Add( _
                menuMailOpenAttachment.Text, _
                Nothing, _
                AddressOf menuMailOpenAttachment_Click)
            _cmenuAttachmentListView.Items.Add( _
                menuMailSaveAttachment.Text, _
                Nothing, _
                AddressOf menuMailSaveAttachment_Click)
            _cmenuAttachmentListView.Items.Add( _
                menuMailDeleteAttachment.Text, _
                Nothing, _
                AddressOf menuMailDeleteAttachment_Click)
            ' Only the "Professional Edition" adds a separator and the develop-attached-message
            ' command.
            If AppValue.EditionName = "Professional Edition" Then
                _cmenuAttachmentListView.Items.Add("-")
                _cmenuAttachmentListView.Items.Add( _
                    menuMailDevelopAttachedMessage.Text, _
                    Nothing, _
                    AddressOf menuMailDevelopAttachedMessage_Click)
            End If
        End If
    End Sub

    '★setupControlsForCurrentEdition
    Private Sub setupControlsForCurrentEdition()
        ' Every edition other than "Professional Edition" loses import, export,
        ' develop-attached-message and update check, and clicks on the list headers do nothing.
        ' "Light Edition" also loses the address book, the dialup commands and toolStripButton7.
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
                toolStripButton7.Enabled = False
            End If
        End If
    End Sub

    '★setupStatusBar
    Private Sub setupStatusBar()
        ' Leaves the status text alone while sending or receiving, so progress messages are not
        ' overwritten.
        If _isSending = False AndAlso _
            _isReceiving = False Then
            Dim text1 As String
            Dim text2 As String
            ' Builds the folder path from the selected node up to the top level. A folder must be
            ' selected.
            Dim tn As TreeNode = treeView1.SelectedNode
            text1 = tn.Text
            text2 = tn.Text
            While Not (tn.Parent Is Nothing)
                tn = tn.Parent
                text2 = tn.Text
                text1 = text2 + "/" + text1
            End While
            ' Strips the top-level folder's name and the slash after it. For Root/Inbox/Work,
            ' text2 is "Root" and the result is "Inbox/Work". Selecting the top node itself gives
            ' an empty path.
            text1 = text1.Substring(text2.Length).TrimStart(CType("/", Char))
            ' The count of selected mails is appended only when more than one mail is selected.
            If 1 < listViewMessage.SelectedItems.Count Then
                toolStripStatusLabel1.Text = _
                    text1 + "    Count of selected mails. " + _
                    listViewMessage.SelectedItems.Count.ToString()
            Else
                toolStripStatusLabel1.Text = text1
            End If
        End If
    End Sub

    '★setStatusBarText
    Private Sub setStatusBarText(ByVal text As String)

        ' Marshals to the UI thread so worker threads can report status safely.
        If Me.InvokeRequired Then
            Dim d As New d_setStatusBarText(AddressOf setStatusBarText)
            Me.Invoke(d, New Object() {text})
        Else
            toolStripStatusLabel1.Text = text
        End If

    End Sub

#End Region

End Class
End Namespace
