' Manages the mail folder tree, the message list and the message preview on the main form, using
' in-memory data views and the message source files. Every tree node carries a TreeNodeTag (id,
' system name, text, expanded flag). setupTreeView_Sub2 records the ids of the system folders in
' AppSystemNodeId, and deleteNode later uses the Trash id from there. saveTreeView writes the
' whole tree as nested XML into the database. The message list is rebuilt from DvMd1, filtered by
' the selected node's id, and displayCurrentMessage fills the headers, body and attachment list
' from the focused item's DvMd1 and DvMd2 rows. The list and display methods re-enter themselves
' through Invoke when called off the UI thread.
Option Strict On
Option Explicit On 

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Xml
Imports System.IO
Imports System.Text

Imports Microsoft.VisualBasic
Imports Telsano.Data
Imports Telsano.IO
Imports Telsano.Utility

Namespace MailMgr

    Partial Public Class FormMain
        Inherits System.Windows.Forms.Form

#Region "Member Declarations"

        ''' <summary>
        ''' Line break that getMessageListViewItem replaces with a space, so multi-line subject,
        ''' sender and recipient values fit on one list row.
        ''' </summary>
        Private Const CRLF As String = ControlChars.CrLf

#End Region

#Region "Tree View Subroutine"

        ''' <summary>
        ''' Walks the tree depth-first, finishing each node's children before the node itself. For
        ''' every node whose tag name is one of the six system names, it sets the normal and
        ''' selected icon and stores the node id in AppSystemNodeId. Nodes with any other name, such
        ''' as user folders with an empty name, keep their icon. If two nodes share a system name,
        ''' the one visited last wins. Every node's Tag must hold a TreeNodeTag.
        ''' </summary>
        Private Sub setupTreeView_Sub2(ByVal tnc As TreeNodeCollection)
            If tnc Is Nothing Then Exit Sub
            Dim i As Integer, nodeTag As TreeNodeTag, nodeName As String
            For i = 0 To tnc.Count - 1
                If 0 < tnc(i).Nodes.Count Then
                    setupTreeView_Sub2(tnc(i).Nodes)
                End If
                nodeTag = CType(tnc(i).Tag, TreeNodeTag)
                nodeName = nodeTag.NodeName
                ' Icon indexes follow the same 0 to 5 rank that sortNode gives these names: Root,
                ' Receive, Send, Sent, Draft, Trash.
                Select Case nodeName
                    Case "Root"
                        tnc(i).ImageIndex = 0
                        tnc(i).SelectedImageIndex = 0
                        AppSystemNodeId.Root = nodeTag.NodeId
                    Case "Receive"
                        tnc(i).ImageIndex = 1
                        tnc(i).SelectedImageIndex = 1
                        AppSystemNodeId.Receive = nodeTag.NodeId
                    Case "Send"
                        tnc(i).ImageIndex = 2
                        tnc(i).SelectedImageIndex = 2
                        AppSystemNodeId.Send = nodeTag.NodeId
                    Case "Sent"
                        tnc(i).ImageIndex = 3
                        tnc(i).SelectedImageIndex = 3
                        AppSystemNodeId.Sent = nodeTag.NodeId
                    Case "Draft"
                        tnc(i).ImageIndex = 4
                        tnc(i).SelectedImageIndex = 4
                        AppSystemNodeId.Draft = nodeTag.NodeId
                    Case "Trash"
                        tnc(i).ImageIndex = 5
                        tnc(i).SelectedImageIndex = 5
                        AppSystemNodeId.Trash = nodeTag.NodeId
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Serialises the whole tree into an in-memory XML string and stores it in trv_xml. The
        ''' UPDATE has no WHERE clause, so every row of trvtbl receives the same XML.
        ''' </summary>
        Private Sub saveTreeView()

            Dim data As AwDbData, sql As String

            With treeView1
                Dim xsw As New StringWriter()
                Dim xtw As New XmlTextWriter(xsw)
                xtw.Formatting = Formatting.Indented
                xtw.WriteStartDocument()
                saveTreeView_Sub(.Nodes, xtw)
                ' Closing the writer completes the document and flushes it into the StringWriter,
                ' which must happen before ToString reads it.
                xtw.Close()

                Dim xml As String = xsw.ToString()

                data = New AwDbData(DataFileName)

                ' Doubling single quotes lets the XML sit inside the SQL string literal; for
                ' example, the folder text Bob's becomes 'Bob''s' in the statement.
                sql = "UPDATE trvtbl SET trv_xml = '" & xml.Replace("'", "''") & "'"

                ' The connection is opened only around the single statement and closed right after
                ' it.
                data.Open()
                data.Execute(sql, False)
                data.Close()

            End With

        End Sub

        ''' <summary>
        ''' Writes one Node element per tree node, nesting each child's element inside its parent's,
        ''' so the XML nesting mirrors the tree. The attributes come from the tag, not from the live
        ''' TreeNode. A node with no Tag still gets an element, but without attributes. NodeExpanded
        ''' is written as True or False.
        ''' </summary>
        Private Sub saveTreeView_Sub(ByVal tnc As TreeNodeCollection, ByVal xtw As XmlTextWriter)
            If tnc Is Nothing Then Exit Sub
            Dim i As Integer, nodeTag As TreeNodeTag
            For i = 0 To tnc.Count - 1
                xtw.WriteStartElement("Node")
                If tnc(i).Tag IsNot Nothing Then
                    nodeTag = CType(tnc(i).Tag, TreeNodeTag)
                    xtw.WriteAttributeString("NodeId", nodeTag.NodeId.ToString())
                    xtw.WriteAttributeString("NodeName", nodeTag.NodeName)
                    xtw.WriteAttributeString("NodeText", nodeTag.NodeText)
                    xtw.WriteAttributeString("NodeExpanded", nodeTag.NodeExpanded.ToString())
                End If
                If 0 < tnc(i).Nodes.Count Then
                    saveTreeView_Sub(tnc(i).Nodes, xtw)
                End If
                xtw.WriteEndElement()
            Next
        End Sub

        ''' <summary>
        ''' Adds a collapsed user folder to tnc. It gets a new Guid and an empty NodeName, which is
        ''' what deleteNode and sortNode treat as a non-system folder. Its text is "Folder", or
        ''' "Folder-2", "Folder-3" and so on if that text is already taken among its siblings.
        ''' </summary>
        Private Sub addNode(ByVal tnc As TreeNodeCollection)

            Dim nodeTag As New TreeNodeTag()
            nodeTag.NodeId = System.Guid.NewGuid()
            nodeTag.NodeName = ""
            nodeTag.NodeText = getNodeUniqueText(tnc, "Folder")
            nodeTag.NodeExpanded = False

            Dim newTreeNode As New TreeNode()
            newTreeNode.Tag = nodeTag
            newTreeNode.Text = nodeTag.NodeText
            tnc.Add(newTreeNode)

            ' After Add the count is at least one. The parent is expanded so the new folder is
            ' visible; in the top-level collection tnc(0) has no parent and nothing is expanded.
            If 0 < tnc.Count Then
                If tnc(0).Parent IsNot Nothing Then
                    tnc(0).Parent.Expand()
                End If
            End If

        End Sub

        ''' <summary>
        ''' Refuses any node with a non-empty NodeName, including Trash itself. A folder that is
        ''' strictly inside Trash is, after confirmation, deleted for good together with its
        ''' messages. Any other folder is moved under Trash.
        ''' </summary>
        Private Sub deleteNode(ByVal tn As TreeNode)

            Dim nodeTag As TreeNodeTag

            nodeTag = CType(tn.Tag, TreeNodeTag)
            If nodeTag.NodeName <> "" Then

                Dim msgstr As String

                msgstr = "Cannot delete the System Folder.    "
                MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            Dim trashNode As TreeNode

            ' If Trash was never recorded, getNode returns Nothing. getNodeRelationEnabled then
            ' returns False, and the Else branch does nothing because trashNode is Nothing.
            trashNode = getNode(treeView1.Nodes, AppSystemNodeId.Trash)

            If getNodeRelationEnabled(trashNode, tn) = True Then

                Dim dr As DialogResult, msgstr As String

                msgstr = "Is deleted completely. Are you all right?    "
                dr = MessageBox.Show(msgstr, _
                    "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                If DialogResult.No = dr Then Exit Sub

                ' Messages are deleted and both message tables saved before the node is removed
                ' from the tree.
                deleteMessagesInNode(tn, True, False)
                DbExDataMd1.Update()
                DbExDataMd2.Update()
                tn.Remove()
            Else

                If trashNode IsNot Nothing Then

                    Dim newNode As TreeNode

                    ' The clone takes the subtree with it. Only the text is changed, to be unique
                    ' inside Trash (a second "Work" becomes "Work-2"). NodeId is kept, so messages
                    ' filtered by md1_nodeid stay with the moved folder.
                    newNode = CType((tn.Clone()), TreeNode)
                    nodeTag = CType(newNode.Tag, TreeNodeTag)
                    nodeTag.NodeText = getNodeUniqueText(trashNode.Nodes, tn.Text)
                    newNode.Text = nodeTag.NodeText
                    newNode.Tag = nodeTag
                    trashNode.Nodes.Add(newNode)
                    tn.Remove()

                End If
            End If

        End Sub

        ''' <summary>
        ''' Depth-first search that checks a node's children before the node itself and stops at the
        ''' first match. Returns Nothing when no tag holds nodeId or when tnc is Nothing.
        ''' </summary>
        Private Function getNode(ByVal tnc As TreeNodeCollection, ByVal nodeId As Guid) As TreeNode
            If tnc Is Nothing Then Return Nothing
            Dim i As Integer, tn As TreeNode = Nothing, nodeTag As TreeNodeTag
            For i = 0 To tnc.Count - 1
                If 0 < tnc(i).Nodes.Count Then
                    tn = getNode(tnc(i).Nodes, nodeId)
                End If
                ' tn carries over from the recursive call, so a match found deeper ends the loop
                ' at once.
                If tn IsNot Nothing Then Exit For
                nodeTag = CType(tnc(i).Tag, TreeNodeTag)
                If nodeTag.NodeId.Equals(nodeId) Then
                    tn = tnc(i)
                    Exit For
                End If
            Next
            Return tn
        End Function

        ''' <summary>
        ''' Returns the collection that holds tn, which is the TreeView's own Nodes for a top-level
        ''' node. A top-level node must therefore be attached to a TreeView.
        ''' </summary>
        Private Function getNodeBelongCollection(ByVal tn As TreeNode) As TreeNodeCollection
            Dim tnc As TreeNodeCollection
            If tn.Parent Is Nothing Then
                tnc = tn.TreeView.Nodes
            Else
                tnc = tn.Parent.Nodes
            End If
            Return tnc
        End Function

        ''' <summary>
        ''' Expands every node whose tag has NodeExpanded set, children first. It never collapses a
        ''' node, so it only adds to the current expansion.
        ''' </summary>
        Private Sub setupNodeExpanded(ByVal tnc As TreeNodeCollection)
            If tnc Is Nothing Then Exit Sub
            Dim i As Integer, nodeTag As TreeNodeTag
            For i = 0 To tnc.Count - 1
                If 0 < tnc(i).Nodes.Count Then
                    setupNodeExpanded(tnc(i).Nodes)
                End If
                nodeTag = CType(tnc(i).Tag, TreeNodeTag)
                If nodeTag.NodeExpanded = True Then
                    tnc(i).Expand()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Reorders tnc by a text key per node, and first its subtrees when underLayer is True. A
        ''' system folder's key is a tab plus its rank digit plus its text, for example Tab &amp;
        ''' "5Trash". A user folder's key is its text alone, for example "Archive".
        ''' </summary>
        Private Sub sortNode(ByVal tnc As TreeNodeCollection, ByVal underLayer As Boolean)
            If tnc Is Nothing Then Exit Sub

            Dim i As Integer, orderStr() As String, tnoa() As TreeNode
            ' For an empty collection these become zero-length arrays, so the sort and re-add do
            ' nothing.
            ReDim orderStr(tnc.Count - 1)
            ReDim tnoa(tnc.Count - 1)

            Dim nodeTag As TreeNodeTag, str As String
            For i = 0 To tnc.Count - 1
                If underLayer = True Then
                    If 0 < tnc(i).Nodes.Count Then
                        sortNode(tnc(i).Nodes, True)
                    End If
                End If

                nodeTag = CType(tnc(i).Tag, TreeNodeTag)
                str = ""
                Select Case nodeTag.NodeName
                    Case "Root" : str = ControlChars.Tab & "0"
                    Case "Receive" : str = ControlChars.Tab & "1"
                    Case "Send" : str = ControlChars.Tab & "2"
                    Case "Sent" : str = ControlChars.Tab & "3"
                    Case "Draft" : str = ControlChars.Tab & "4"
                    Case "Trash" : str = ControlChars.Tab & "5"
                End Select
                orderStr(i) = str & nodeTag.NodeText
                tnoa(i) = tnc(i)
            Next

            ' Sorting the key array reorders the node array in step, using the default string
            ' comparison.
            Array.Sort(orderStr, tnoa)
            ' The nodes survive the Clear because tnoa still references them. Re-adding them in
            ' sorted order brings their subtrees along.
            tnc.Clear()

            For i = 0 To tnoa.Length - 1
                tnc.Add(tnoa(i))
            Next

        End Sub

        ''' <summary>
        ''' Replaces the node's tag with a new TreeNodeTag that has a fresh Guid but the same name,
        ''' text and expanded flag. With underLayer, all descendants are renewed first. The old tag
        ''' object is left unchanged, so anything still holding it keeps the old id.
        ''' </summary>
        Private Sub renewNodeId(ByVal tn As TreeNode, ByVal underLayer As Boolean)
            If tn Is Nothing Then Exit Sub
            If underLayer = True Then
                If 0 < tn.Nodes.Count Then
                    Dim j As Integer
                    For j = 0 To tn.Nodes.Count - 1
                        renewNodeId(tn.Nodes(j), True)
                    Next
                End If
            End If
            Dim oldTag As TreeNodeTag, newTag As TreeNodeTag
            oldTag = CType(tn.Tag, TreeNodeTag)
            newTag = New TreeNodeTag
            newTag.NodeId = Guid.NewGuid()
            newTag.NodeName = oldTag.NodeName
            newTag.NodeText = oldTag.NodeText
            newTag.NodeExpanded = oldTag.NodeExpanded
            tn.Tag = newTag
        End Sub

        ''' <summary>
        ''' Counts the direct children whose Text equals nodeText exactly. With the default binary
        ''' comparison this is case-sensitive, so "folder" does not match "Folder". Returns 0 if
        ''' either argument is Nothing.
        ''' </summary>
        Private Function getNodeCount(ByVal tnc As TreeNodeCollection, ByVal nodeText As String) As Integer
            If tnc Is Nothing OrElse nodeText Is Nothing Then Return 0
            Dim nodeCount As Integer = 0, i As Integer
            For i = 0 To tnc.Count - 1
                If tnc(i).Text = nodeText Then
                    nodeCount += 1
                End If
            Next
            Return nodeCount
        End Function

        ''' <summary>
        ''' Tries baseText, then baseText-2, baseText-3 and so on, until no sibling has that text.
        ''' For example, with siblings "Folder" and "Folder-2" the checks find 1, 1 and then 0
        ''' matches, and the result is "Folder-3". The suffix is always added to baseText, never to
        ''' the previous candidate.
        ''' </summary>
        Private Function getNodeUniqueText(ByVal tnc As TreeNodeCollection, ByVal baseText As String) As String
            If tnc Is Nothing Then Return ""
            Dim candText As String = baseText, nodeCount As Integer, i As Integer
            i = 2
            Do
                nodeCount = getNodeCount(tnc, candText)
                If 0 < nodeCount Then
                    candText = baseText & "-" & i.ToString()
                    i += 1
                End If
            Loop While 0 < nodeCount
            Return candText
        End Function

        ''' <summary>
        ''' Returns True only when parentNode is a strict ancestor of childNode. The same node gives
        ''' False. It walks up the Parent chain, which ends either at parentNode or at the top-level
        ''' node.
        ''' </summary>
        Private Function getNodeRelationEnabled(ByVal parentNode As TreeNode, ByVal childNode As TreeNode) As Boolean
            Dim retFlag As Boolean = False, node As TreeNode = childNode
            If parentNode Is childNode Then
                retFlag = False
            Else
                Do Until node.Parent Is Nothing
                    node = node.Parent
                    If node Is parentNode Then
                        Exit Do
                    End If
                Loop
                If node Is parentNode Then
                    retFlag = True
                End If
            End If
            Return retFlag
        End Function

#End Region

#Region "Message ListView Subrtine"

        ''' <summary>
        ''' Rebuilds the message list for the selected folder. With restoreSelectedItems it first
        ''' records the MessageDataId of each selected item and of the focused item, then reselects
        ''' by id after the rebuild. An id that no longer passes the filter is simply not restored.
        ''' </summary>
        Private Sub setupMessageListView(ByVal restoreSelectedItems As Boolean)

            If Me.InvokeRequired Then
                Dim d As New d_setupMessageListView(AddressOf setupMessageListView)
                Me.Invoke(d, New Object() {restoreSelectedItems})
            Else

                Dim lv As ListView

                lv = listViewMessage
                lv.BeginUpdate()

                ' The id array is sized to the current selection whether or not restoring is asked
                ' for; Guid.Empty marks "no focused item".
                Dim selectedItemsTagId(lv.SelectedItems.Count - 1) As Guid, focusedItemTagId As Guid, i As Integer, mlvt As MessageListViewItemTag

                focusedItemTagId = Guid.Empty

                If restoreSelectedItems = True Then
                    For i = 0 To lv.SelectedItems.Count - 1
                        mlvt = New MessageListViewItemTag()
                        mlvt = CType(lv.SelectedItems(i).Tag, MessageListViewItemTag)
                        selectedItemsTagId(i) = mlvt.MessageDataId
                        If lv.SelectedItems(i).Focused = True Then
                            focusedItemTagId = mlvt.MessageDataId
                        End If
                    Next
                End If

                Dim nodeTag As TreeNodeTag
                ' A tree node must be selected, because its id drives the filter.
                nodeTag = CType(treeView1.SelectedNode.Tag, TreeNodeTag)

                ' Filtering the shared DvMd1 view also changes what other code reading DvMd1 by
                ' index sees. Items are added in the view's order.
                DvMd1.RowFilter = "md1_nodeid = '" & nodeTag.NodeId.ToString() & "'"

                ' Clearing drops the selection, which is why the ids were captured beforehand.
                lv.Items.Clear()

                Dim lvi As ListViewItem
                For i = 0 To DvMd1.Count - 1
                    lvi = getMessageListViewItem(DvMd1(i).Row)
                    lv.Items.Add(lvi)
                Next

                Dim j As Integer
                If restoreSelectedItems = True Then
                    For i = 0 To lv.Items.Count - 1
                        mlvt = New MessageListViewItemTag()
                        mlvt = CType(lv.Items(i).Tag, MessageListViewItemTag)
                        ' Each item is compared with every saved id, so the cost grows with items
                        ' times selected items.
                        For j = 0 To selectedItemsTagId.Length - 1
                            If selectedItemsTagId(j).Equals(mlvt.MessageDataId) Then
                                lv.Items(i).Selected = True
                                Exit For
                            End If
                        Next
                        If focusedItemTagId.Equals(mlvt.MessageDataId) Then
                            lv.Items(i).Focused = True
                        End If
                    Next
                End If

                lv.EndUpdate()

            End If

        End Sub

        ''' <summary>
        ''' Selects and focuses the item at selectedIndex. An index past the end selects the last
        ''' item (with 5 items, 7 gives item 4), and a negative index selects nothing. Any existing
        ''' selection is not cleared. The list then scrolls to the first selected index.
        ''' </summary>
        Private Sub setupMessageListViewSelectedIndex(ByVal selectedIndex As Integer)
            If Me.InvokeRequired Then
                Dim d As New d_setupMessageListViewSelectedIndex(AddressOf setupMessageListViewSelectedIndex)
                Me.Invoke(d, New Object() {selectedIndex})
            Else

                Dim lv As ListView

                lv = listViewMessage
                If 0 < lv.Items.Count Then
                    lv.BeginUpdate()
                    If 0 <= selectedIndex Then
                        If selectedIndex < lv.Items.Count Then
                            lv.Items(selectedIndex).Selected = True
                            lv.Items(selectedIndex).Focused = True
                        Else
                            lv.Items(lv.Items.Count - 1).Selected = True
                            lv.Items(lv.Items.Count - 1).Focused = True
                        End If
                    End If
                    If 0 < lv.SelectedIndices.Count Then lv.EnsureVisible(lv.SelectedIndices(0))
                    lv.EndUpdate()
                End If

            End If
        End Sub

        Private Sub insertMessageListViewItem(ByVal lvi As ListViewItem)
            If Me.InvokeRequired Then
                Dim d As New d_insertMessageListViewItem(AddressOf insertMessageListViewItem)
                Me.Invoke(d, New Object() {lvi})
            Else

                ' Always inserts at the top, whatever order DvMd1 has.
                listViewMessage.Items.Insert(0, lvi)

            End If
        End Sub

        ''' <summary>
        ''' Builds a row with an empty column 0 and subject, sender, recipient, three dates and size
        ''' in columns 1 to 7. The tag carries the ids and the edit and opened flags. Each flag
        ''' column must hold text that Boolean.Parse accepts, and md1_size must parse as an Int32.
        ''' </summary>
        Private Function getMessageListViewItem(ByVal dr As DataRow) As ListViewItem

            Dim strArr(7) As String
            strArr(1) = dr("md1_subject").ToString().Replace(CRLF, " ")
            If strArr(1) = "" Then
                strArr(1) = "-- No Subject --"
            End If
            strArr(2) = dr("md1_from").ToString().Replace(CRLF, " ")
            strArr(3) = dr("md1_to").ToString().Replace(CRLF, " ")

            Dim dt1 As DateTime
            dt1 = Convert.ToDateTime(dr("md1_date1"))
            ' A date that formats like MaxDate with "G" is shown blank. Because the formatted
            ' strings are compared, differences below one second are ignored.
            If dt1.ToString("G") = MaxDate.ToString("G") Then
                strArr(4) = ""
            Else
                strArr(4) = dt1.ToString("G")
            End If

            Dim dt2 As DateTime
            dt2 = Convert.ToDateTime(dr("md1_date2"))
            If dt2.ToString("G") = MaxDate.ToString("G") Then
                strArr(5) = ""
            Else
                strArr(5) = dt2.ToString("G")
            End If

            Dim dt3 As DateTime
            dt3 = Convert.ToDateTime(dr("md1_date3"))
            If dt3.ToString("G") = MaxDate.ToString("G") Then
                strArr(6) = ""
            Else
                strArr(6) = dt3.ToString("G")
            End If

            ' "#,###" groups thousands, so 1234567 becomes "1,234,567" with the culture's
            ' separator. A size of 0 formats as an empty string.
            strArr(7) = Int32.Parse(dr("md1_size").ToString()).ToString("#,###")

            Dim lvi As New ListViewItem(strArr)
            Dim tag As New MessageListViewItemTag
            tag.MessageDataId = CType(dr("md1_id"), Guid)
            tag.MessageNodeId = CType(dr("md1_nodeid"), Guid)
            tag.MessageEditable = Boolean.Parse(dr("md1_permitedit").ToString())
            tag.MessageOpend = Boolean.Parse(dr("md1_opened").ToString())
            lvi.Tag = tag
            ' Image 0 of the list's image list marks messages with attachments.
            If Boolean.Parse(dr("md1_attachment").ToString()) = True Then
                lvi.ImageIndex = 0
            End If
            If tag.MessageOpend = True Then
                lvi.Font = lvi.Font
            Else
                ' Unopened messages are shown in bold using the list's font family and size.
                lvi.Font = New Font(listViewMessage.Font.Name, listViewMessage.Font.Size, FontStyle.Bold)
            End If

            Return lvi

        End Function

        ''' <summary>
        ''' Returns the selected item that also has focus. Returns Nothing for an empty list or when
        ''' the focused item is not selected.
        ''' </summary>
        Private Function getSelectedFocusedListViewItem(ByVal lv As ListView) As ListViewItem
            Dim i As Integer, retLvi As ListViewItem = Nothing
            If lv.Items.Count = 0 Then Return retLvi
            For i = 0 To lv.SelectedItems.Count - 1
                If lv.SelectedItems(i).Focused = True Then
                    retLvi = lv.SelectedItems(i)
                    Exit For
                End If
            Next
            Return retLvi
        End Function

#End Region

#Region "Message Display Construtor"

        ''' <summary>
        ''' Resets the preview to gray text with no context menus, then shows the focused list item.
        ''' If that item is also selected, normal colors and the context menus are restored. An
        ''' unselected focused item is therefore shown grayed and without menus. It sets
        ''' _currentMessageDataId, which the attachment commands use.
        ''' </summary>
        Private Sub displayCurrentMessage()

            If Me.InvokeRequired Then

                Dim d As New d_displayCurrentMessage(AddressOf displayCurrentMessage)
                Me.Invoke(d, New Object() {})

            Else

                Dim selectedLvi As ListViewItem = Nothing

                richDisplayText.ForeColor = SystemColors.GrayText
                listViewPartMessage.ForeColor = SystemColors.GrayText

                richDisplayText.ContextMenu = Nothing
                listViewMessage.ContextMenu = Nothing
                listViewPartMessage.ContextMenu = Nothing

                ' Body and attachment list are cleared first so nothing from the previous message
                ' stays visible.
                richDisplayText.Clear()

                listViewPartMessage.Items.Clear()

                If listViewMessage.Items.Count = 0 Then

                    labelHeader1.Text = "Sender:          To:"
                    labelHeader2.Text = "Subject:          Date:"

                    Exit Sub

                End If

                Dim i As Integer
                For i = 0 To listViewMessage.Items.Count - 1
                    If listViewMessage.Items(i).Focused = True Then
                        selectedLvi = listViewMessage.Items(i)
                        Exit For
                    End If
                Next

                If selectedLvi Is Nothing Then

                    labelHeader1.Text = "Sender:          To:"
                    labelHeader2.Text = "Subject:          Date:"

                    Exit Sub

                End If

                For i = 0 To listViewMessage.SelectedItems.Count - 1

                    If listViewMessage.SelectedItems(i).Focused = True Then

                        selectedLvi = listViewMessage.SelectedItems(i)
                        richDisplayText.ForeColor = SystemColors.WindowText
                        listViewPartMessage.ForeColor = SystemColors.WindowText
                        listViewMessage.ContextMenu = _cmenuMessage
                        richDisplayText.ContextMenu = _cmenuMessage
                        listViewPartMessage.ContextMenu = _cmenuAttachmentListView

                        Exit For

                    End If

                Next

                Dim mlvt As MessageListViewItemTag
                mlvt = CType(selectedLvi.Tag, MessageListViewItemTag)
                _currentMessageDataId = mlvt.MessageDataId

                ' Rows.Find looks up by primary key, so both tables must be keyed by the message
                ' id. mdr is used below without a check.
                Dim mdr As DataRow = DvMd1.Table.Rows.Find(_currentMessageDataId)
                Dim ddr As DataRow = DvMd2.Table.Rows.Find(_currentMessageDataId)
                If ddr IsNot Nothing Then

                    ' The four md2 columns are parallel tab-separated lists, where entry i of each
                    ' describes one part. The other lists need at least as many entries as
                    ' filenames. Parts with an empty filename are skipped.
                    Dim types() As String = ddr("md2_type").ToString().Split(ControlChars.Tab)
                    Dim filenames() As String = ddr("md2_filename").ToString().Split(ControlChars.Tab)
                    Dim encodings() As String = ddr("md2_encoding").ToString().Split(ControlChars.Tab)
                    Dim cacheids() As String = ddr("md2_cacheid").ToString().Split(ControlChars.Tab)

                    If filenames IsNot Nothing Then
                        For i = 0 To filenames.Length - 1
                            If filenames(i) <> "" Then
                                attachmentListAddItem(types(i), filenames(i), encodings(i), cacheids(i))
                            End If
                        Next
                    End If

                End If

                If ddr IsNot Nothing Then richDisplayText.Text = ddr("md2_text").ToString()

                Dim senderStr As String = mdr("md1_from").ToString()
                Dim toStr As String = mdr("md1_to").ToString()
                Dim subjectStr As String = mdr("md1_subject").ToString()
                Dim dateStr As String = mdr("md1_date1").ToString()

                labelHeader1.Text = "Sender: " & senderStr & "    To: " & toStr
                labelHeader2.Text = "Subject: " & subjectStr & "    Date: " & dateStr

            End If

        End Sub

        ''' <summary>
        ''' Gets an icon for the attachment by writing a placeholder file named "dummy" plus the
        ''' file's extension in AppWorkSpacePath and asking AwIcon for that file's icon. Any
        ''' exception in this step is ignored. The item then uses the last image in the list, which
        ''' is the previous one, or -1 if the list is empty, when no icon was added.
        ''' </summary>
        Private Sub attachmentListAddItem(ByVal type As String, ByVal fileName As String, ByVal enc As String, ByVal cacheId As String)

            Dim lvi As New ListViewItem()
            Dim tag As New AppPartMessageListViewItemTag()

            Try

                Dim ext As String, tempFilePath As String, bytes() As Byte

                ext = Path.GetExtension(fileName)
                tempFilePath = AppWorkSpacePath & "\" & "dummy" & ext
                bytes = Nothing
                AwFileProcessing.WriteBytes(tempFilePath, bytes)
                imageListPartMessage.Images.Add(AwIcon.GetIcon(tempFilePath))

            Catch ex As Exception

            End Try

            tag.Type = type
            tag.FileName = fileName
            tag.Encoding = enc
            tag.CacheId = cacheId

            ' The item shows the name without its extension; the full name, type, encoding and
            ' cache id stay in the tag for the delete and develop commands.
            lvi.Text = Path.GetFileNameWithoutExtension(tag.FileName)
            lvi.Tag = tag
            lvi.ImageIndex = imageListPartMessage.Images.Count - 1

            listViewPartMessage.Items.Add(lvi)

        End Sub

        ''' <summary>
        ''' Needs a selected attachment and an existing source file for _currentMessageDataId, then
        ''' asks for confirmation. For each selected part it removes the part from the source
        ''' message and deletes its cache file. Finally it reloads the message from source so the
        ''' list and preview match the edited file.
        ''' </summary>
        Private Sub deleteSelectedAttachment()

            If listViewPartMessage.SelectedItems.Count = 0 Then

                Dim msgstr As String

                msgstr = "There is not a selected file.    "
                MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            If GetSrcMessageExists(_currentMessageDataId, True) = False Then

                Dim msgstr As String

                msgstr = "The source message is not found.    "
                MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            Dim dr As DialogResult

            dr = MessageBox.Show("Is deleted completely. Are you all right?    ", _
                "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)

            If DialogResult.No = dr Then Exit Sub

            ' When no encoding can be read from the source message, the application-wide charset
            ' is used.
            Dim enc As System.Text.Encoding = GetSrcMessageEncoding(_currentMessageDataId, True)
            If enc Is Nothing Then
                enc = AppCommon.CharsetEnc
            End If

            Dim i As Integer

            For i = 0 To listViewPartMessage.SelectedItems.Count - 1

                Cursor.Current = Cursors.WaitCursor

                Dim lvit As AppPartMessageListViewItemTag
                lvit = CType(listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag)

                'MIME partの削除をここでする必要がある
                DeleteSrcMessageAttachment(_currentMessageDataId, True, enc, lvit.FileName, lvit.CacheId)
                'cache file の削除もする必要がある
                Dim partCachePath As String
                partCachePath = AppCommon.GetSrcMessagePartCachePath(lvit.CacheId)
                ' File.Delete raises no error when the file does not exist.
                File.Delete(partCachePath)

                GC.Collect()
                GC.WaitForPendingFinalizers()

                Cursor.Current = Cursors.Default

            Next i

            ' Calls the reload menu handler directly, with Nothing as sender and event arguments.
            menuMailReloadFromSource_Click(Nothing, Nothing)

        End Sub

        ''' <summary>
        ''' For each selected attachment of type message/rfc822, copies its cached part into a new
        ''' source-message file with a fresh Guid. It then builds that message's cache and database
        ''' rows in the current folder and refreshes the list, keeping the selection. It stops at
        ''' the first selected part of any other type; parts developed before that point remain.
        ''' </summary>
        Private Sub developSelectedAttachment()
            If listViewPartMessage.SelectedItems.Count = 0 Then

                Dim msgstr As String

                msgstr = "There is not a selected file.    "
                MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            If GetSrcMessageExists(_currentMessageDataId, True) = False Then

                Dim msgstr As String

                msgstr = "The source message is not found.    "
                MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Exit Sub
            End If

            Dim enc As System.Text.Encoding = GetSrcMessageEncoding(_currentMessageDataId, True)
            If enc Is Nothing Then
                enc = AppCommon.CharsetEnc
            End If

            ' The part files are read from the cache, so the cache is built first if it is
            ' missing.
            If GetSrcMessageCacheExists(_currentMessageDataId, True) = False Then
                CreateCacheMessage(_currentMessageDataId, True, enc)
            End If

            Dim i As Integer

            For i = 0 To listViewPartMessage.SelectedItems.Count - 1

                Cursor.Current = Cursors.WaitCursor

                Dim lvit As AppPartMessageListViewItemTag
                lvit = CType(listViewPartMessage.SelectedItems(i).Tag, AppPartMessageListViewItemTag)
                If lvit.Type = "message/rfc822" Then

                    'Source Message を作成する
                    Dim srcMessageId As Guid
                    srcMessageId = Guid.NewGuid()
                    Dim partCachePath As String
                    partCachePath = AppCachePath & "\" & lvit.CacheId
                    Dim messageSrcPath As String
                    messageSrcPath = AppCommon.GetSrcMessagePath(srcMessageId, True)
                    ' Overwrites any file at the target path; both timestamps are then set to the
                    ' current time.
                    File.Copy(partCachePath, messageSrcPath, True)
                    File.SetCreationTime(messageSrcPath, DateTime.Now)
                    File.SetLastWriteTime(messageSrcPath, DateTime.Now)

                    GC.Collect()
                    GC.WaitForPendingFinalizers()

                    ' The encoding is detected again from the new file, because the embedded
                    ' message can use a different charset from its container.
                    enc = GetSrcMessageEncoding(srcMessageId, True)
                    If enc Is Nothing Then
                        enc = AppCommon.CharsetEnc
                    End If

                    'Cache Message を作成する
                    CreateCacheMessage(srcMessageId, True, enc)

                    'DB の作成データを作成する
                    SetupMdbDataFromSrcMessage(srcMessageId, True, enc, _currentNodeId)
                    setupMessageListView(True)

                Else

                    Dim msgstr As String

                    msgstr = "Cannot develop this file because it is not an attached message. (message/rfc822)    "
                    MessageBox.Show(msgstr, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                    Exit Sub

                End If

                Dim msgstr2 As String

                ' A confirmation is shown for each developed part, inside the loop.
                msgstr2 = "Developed an attached message.    "
                MessageBox.Show(msgstr2, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)

                Cursor.Current = Cursors.Default

            Next i

        End Sub

#End Region

    End Class


End Namespace
