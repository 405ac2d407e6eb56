' Handles the main window's user events: help and toolbar commands, folder tree drag-and-drop,
' selection and renaming, message and attachment list actions, links in the message body, and the
' auto-receive timer. Most handlers forward to menu handlers or to the shared refresh routines
' setupMessageListView, setupMessageListViewSelectedIndex, displayCurrentMessage, setupMenu,
' setupControlsForCurrentEdition and setupStatusBar. After a folder change or a message move,
' these run in that fixed order. Each folder's state lives in a TreeNodeTag on the node's Tag, and
' saveTreeView writes it out after every structural, name or expansion change. DragOver, DragLeave
' and DragDrop share the hover state in _currentDragOverNode and _currentNodeEnterTicks.
Imports System.IO
Imports System.Net
Imports System.Configuration

Imports Telsano
Imports Telsano.IO
Imports Telsano.Setting
Imports Telsano.Mail
Imports Telsano.Security
Imports Telsano.Windows.Forms
Imports Telsano.Windows.Forms.Theming
Imports Telsano.Data
Imports Telsano.ComponentExtension
Imports Telsano.Drawing

Namespace MailMgr
	Partial Class FormMain
		Inherits System.Windows.Forms.Form

#Region "Code"

#End Region

#Region "Treeview Drag and Drop"
		''' <summary>
		''' Per-folder state kept in TreeNode.Tag. Handlers read it back with CType, change it and
		''' assign it back to Tag before saveTreeView runs.
		''' </summary>
		Private Class TreeNodeTag
			Public NodeId As System.Guid
			''' <summary>
			''' A non-empty NodeName blocks dragging and renaming. Only nodes with an empty name can
			''' be moved or relabelled.
			''' </summary>
			Public NodeName As String = ""
			Public NodeText As String = ""
			''' <summary>
			''' Kept in step with the tree by AfterExpand and AfterCollapse, so the saved tree can
			''' restore which folders were open.
			''' </summary>
			Public NodeExpanded As Boolean = False

			Public Sub New()
			End Sub
		End Class

		''' <summary>
		''' Per-message state kept in ListViewItem.Tag. The drop handler reads MessageDataId from it
		''' to move or copy the stored message.
		''' </summary>
		Private Class MessageListViewItemTag
			Public MessageDataId As System.Guid
			Public MessageOpend As Boolean = False
			Public MessageEditable As Boolean = False
			Public MessageNodeId As System.Guid

			Public Sub New()
			End Sub
		End Class

		''' <summary>
		''' Attribute names that match the TreeNodeTag fields one for one.
		''' </summary>
		Private Class NodeAttributeName
			Public Const NodeId As String = "NodeId"
			Public Const NodeName As String = "NodeName"
			Public Const NodeText As String = "NodeText"
			Public Const NodeExpanded As String = "NodeExpanded"

			Public Sub New()
			End Sub
		End Class

		''' <summary>
		''' NodeName values paired by member name with the display captions in NodeText.
		''' </summary>
		Private Class NodeName
			Public Const Root As String = "Root"
			Public Const Receive As String = "Receive"
			Public Const Send As String = "Send"
			Public Const Sent As String = "Sent"
			Public Const Draft As String = "Draft"
			Public Const Trash As String = "Trash"

			Public Sub New()
			End Sub
		End Class

		Private Class NodeText
			Public Const Root As String = "Mail Box"
			Public Const Receive As String = "Receive"
			Public Const Send As String = "Send"
			Public Const Sent As String = "Sent"
			Public Const Draft As String = "Draft"
			Public Const Trash As String = "Trash Box"

			Public Sub New()
			End Sub
		End Class

#End Region

#Region "Menu Event"
		Private Sub menuHelpUpdateCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpUpdateCheck.Click
			Dim httReq As HttpWebRequest = Nothing
			Dim httRes As HttpWebResponse

			Dim fullFileName As String
			Dim uri As String
			Dim msg As String

			' The file name is the lower-cased UpdateCheckId plus ".txt". The same name is used
			' both for the remote file and for the local copy in the startup folder.
			Dim fileName As String = AppValue.UpdateCheckId.ToString().ToLower() & ".txt"

			fullFileName = Application.StartupPath & "\" & fileName
			uri = "http://www.vendor.example/en/update/" & fileName

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			' Clears any earlier copy so that a failed download can never be parsed as fresh data.
			' The file is deleted again at the end whatever the outcome.
			System.IO.File.Delete(fullFileName)

			Try
				Dim fs As FileStream

				httReq = CType(WebRequest.Create(uri), HttpWebRequest)
				httRes = CType(httReq.GetResponse(), HttpWebResponse)

				Dim stm As System.IO.Stream = httRes.GetResponseStream()
				Dim tmpByte As Integer

				fs = New FileStream(fullFileName, FileMode.Create, FileAccess.Write)
				Try
					' Copies the response one byte at a time until ReadByte returns -1 at end of
					' stream. The Finally block closes the file and the response even when the
					' copy throws.
					Do While True
						tmpByte = stm.ReadByte()
						If tmpByte = -1 Then Exit Do
						fs.WriteByte(Convert.ToByte(tmpByte))
					Loop
				Finally
					fs.Close()

					stm.Close()
					httRes.Close()
				End Try
				fileName = Nothing

				Dim verLast As System.Version

				' The downloaded file is read as key/value data from its "Data" section. Missing
				' keys come back as empty strings.
				Dim release As Telsano.Setting.AwIni = New Telsano.Setting.AwIni(fullFileName)
				Dim verDate As String = release.GetValue("Data", "Date", "")
				Dim verLastString As String = release.GetValue("Data", "Version", "")
				Dim updateURL As String = release.GetValue("Data", "URL", "")
				Dim message As String = release.GetValue("Data", "Message", "")

				Dim verCur As System.Version = New System.Version(Application.ProductVersion)
				' An empty or malformed Version value makes this constructor throw. The outer
				' Catch then reports that the latest release cannot be confirmed.
				verLast = New System.Version(verLastString)

				Dim compare As Integer = verCur.CompareTo(verLast)

				If 0 <= compare Then
					msg = "This software is the latest.      "
					MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
				Else
					msg = "The latest release was found.      " & CRLF & CRLF
					msg &= "Updated Date: " & verDate & CRLF
					msg &= "Latest Version: " & verLast.ToString()
					If message <> "" Then
						msg &= CRLF & CRLF
						msg &= message
					End If
					' The Yes/No prompt appears only when a download URL is present. Otherwise the
					' same details are shown with just an OK button.
					If updateURL <> "" Then
						msg &= CRLF & CRLF
						msg &= "Do you download?      "

						Dim msgRes As DialogResult
						msgRes = MessageBox.Show(msg, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
						If msgRes = DialogResult.Yes Then
							Try
								' Only http or https addresses are opened. Any failure to launch
								' the browser is swallowed.
								If updateURL.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse updateURL.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
									System.Diagnostics.Process.Start(updateURL)
								End If
							Catch ex As System.Exception
							End Try
						End If
					Else
						MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
					End If
				End If
			Catch ex As System.Exception
				msg = "Can not confirm the latest release.      " & CRLF
				MessageBox.Show(msg, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
			End Try

			System.IO.File.Delete(fullFileName)

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Sub

		Private Sub menuHelpWebsite_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpWebsite.Click
			Try
				System.Diagnostics.Process.Start("http://www.vendor.example/en/")
			Catch ex As System.Exception
			End Try
		End Sub

		Private Sub menuHelpAbout_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuHelpAbout.Click
			Dim dlg As FormDlgAbout = New FormDlgAbout()

			dlg.ShowDialog(Me)
			dlg = Nothing
		End Sub

		''' <summary>
		''' Dispatches by button position to the matching menu handler. Index 3 and indexes past 7
		''' do nothing.
		''' </summary>
		Private Sub toolBar1_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles toolBar1.ButtonClick
			Dim fileName As String = AppCommon.DataFileName

			' Repaints the toolbar so the pressed button is drawn before a possibly long command
			' starts.
			toolBar1.Update()

			Select Case toolBar1.Buttons.IndexOf(e.Button)
				Case 0
					menuMailNew_Click(Nothing, Nothing)
				Case 1
					menuMailRe_Click(Nothing, Nothing)
				Case 2
					menuMailFw_Click(Nothing, Nothing)
				Case 4
					menuMailSR_Click(Nothing, Nothing)
				Case 5
					menuMailReceive_Click(Nothing, Nothing)
				Case 6
					menuMailSend_Click(Nothing, Nothing)
				Case 7
					Me.menuToolAddressBook_Click(Nothing, Nothing)
			End Select
		End Sub
#End Region

#Region "Events"
		Private Sub treeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles treeView1.ItemDrag
			Dim node As System.Windows.Forms.TreeNode = CType(e.Item, System.Windows.Forms.TreeNode)
			Dim nodeTag As TreeNodeTag = CType(node.Tag, TreeNodeTag)
			' Nodes with a non-empty NodeName are never dragged.
			If nodeTag.NodeName <> "" Then Return

			treeView1.DoDragDrop(e.Item, System.Windows.Forms.DragDropEffects.Copy Or System.Windows.Forms.DragDropEffects.Move)
		End Sub

		Private Sub treeView1_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles treeView1.DragLeave
			If Not _currentDragOverNode Is Nothing Then
				_currentDragOverNode.BackColor = SystemColors.Window
				_currentDragOverNode.ForeColor = SystemColors.WindowText

				_currentDragOverNode = Nothing
			End If
		End Sub

		''' <summary>
		''' Picks the drop effect, highlights the node under the cursor and restores the colours of
		''' the previously highlighted node.
		''' </summary>
		Private Sub treeView1_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeView1.DragOver
			' KeyState 9 is left button (1) plus Ctrl (8). Only that exact combination copies.
			' Shift or Alt added gives 13 or 41, which moves. Mono passes 0, so Ctrl is read alone.
			If e.KeyState = 9 OrElse (e.KeyState = 0 AndAlso Control.ModifierKeys = Keys.Control) Then
				e.Effect = System.Windows.Forms.DragDropEffects.Copy
			Else
				e.Effect = System.Windows.Forms.DragDropEffects.Move
			End If

			Dim tv As TreeView = CType(sender, TreeView)

			Dim node As System.Windows.Forms.TreeNode = tv.GetNodeAt(tv.PointToClient(New Point(e.X, e.Y)))
			If Not node Is Nothing Then
				If _currentDragOverNode Is node Then
					' Elapsed time since the cursor entered this node. TicksPerSecond is
					' 10,000,000, so a hover entered at tick T expands the node once Now passes T
					' + 10,000,000, which is just over one second.
					Dim span As Long = (System.DateTime.Now.Ticks - _currentNodeEnterTicks)
					If TimeSpan.TicksPerSecond < span Then
						node.Expand()
					End If
				Else
					_currentNodeEnterTicks = System.DateTime.Now.Ticks

					If Not _currentDragOverNode Is Nothing Then
						_currentDragOverNode.BackColor = SystemColors.Window
						_currentDragOverNode.ForeColor = SystemColors.WindowText
					End If

					node.BackColor = SystemColors.Highlight
					node.ForeColor = SystemColors.HighlightText
				End If
			ElseIf Not _currentDragOverNode Is Nothing Then
				_currentDragOverNode.BackColor = SystemColors.Window
				_currentDragOverNode.ForeColor = SystemColors.WindowText
			End If
			' Assigned on every call, including Nothing when the cursor is over empty space.
			' DragLeave and DragDrop rely on this to know which node to un-highlight.
			_currentDragOverNode = node
		End Sub

		Private Sub treeView1_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles treeView1.DragDrop
			Dim tv As TreeView = CType(sender, TreeView)

			Dim nodeDestination As System.Windows.Forms.TreeNode = tv.GetNodeAt(tv.PointToClient(New Point(e.X, e.Y)))
			If nodeDestination Is Nothing Then Return

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			If e.Data.GetDataPresent(GetType(System.Windows.Forms.TreeNode)) Then
				Dim node As System.Windows.Forms.TreeNode = CType(e.Data.GetData(GetType(System.Windows.Forms.TreeNode)), System.Windows.Forms.TreeNode), nodeNew As System.Windows.Forms.TreeNode

				If Not node Is nodeDestination Then
					' The folder is transferred only when getNodeRelationEnabled returns False for
					' this source and destination pair.
					If Not getNodeRelationEnabled(node, nodeDestination) Then
						nodeNew = CType(node.Clone(), System.Windows.Forms.TreeNode)

						If e.Effect = System.Windows.Forms.DragDropEffects.Copy Then
							' A copy gets fresh ids and its own copies of the source folder's
							' messages, which are committed to both tables right away. A move
							' keeps the ids, so the messages stay attached to the moved folder.
							renewNodeId(nodeNew, True)

							copyMessagesInNode(node, nodeNew, True, False)

							AppCommon.DbExDataMd1.Update()
							AppCommon.DbExDataMd2.Update()
						End If

						Dim nodeTag As TreeNodeTag = CType(nodeNew.Tag, TreeNodeTag)
						' Dropping onto the folder's own parent keeps its name. Any other
						' destination gets a name made unique among the destination's children.
						If Not node.Parent Is nodeDestination Then
							nodeTag.NodeText = getNodeUniqueText(nodeDestination.Nodes, nodeTag.NodeText)
						End If
						nodeNew.Tag = nodeTag
						nodeNew.Text = nodeTag.NodeText

						nodeDestination.Nodes.Add(nodeNew)
						nodeDestination.Expand()

						If e.Effect = System.Windows.Forms.DragDropEffects.Move Then
							' The original node is removed only after the clone has been added, so
							' the folder is in the tree at every step.
							node.Remove()
						End If
						tv.SelectedNode = nodeNew
					End If
				End If
			ElseIf e.Data.GetDataPresent(GetType(System.Windows.Forms.ListViewItem)) Then
				Dim db As AwDbData = New AwDbData(AppCommon.DataFileName)

				Dim itemSelected As System.Windows.Forms.ListViewItem = CType(e.Data.GetData(GetType(System.Windows.Forms.ListViewItem)), System.Windows.Forms.ListViewItem)
				' Acts on every selected item in the source list, not just the one that started
				' the drag.
				Dim itemsSelected As System.Windows.Forms.ListView.SelectedListViewItemCollection = itemSelected.ListView.SelectedItems

				Dim itemTag As MessageListViewItemTag
				Dim i As Integer
				For i = 0 To itemsSelected.Count - 1
					itemTag = CType(itemsSelected(i).Tag, MessageListViewItemTag)

					If e.Effect = System.Windows.Forms.DragDropEffects.Move Then
						moveMessage(itemTag.MessageDataId, nodeDestination, False)
					Else
						copyMessage(itemTag.MessageDataId, nodeDestination, False)
					End If
				Next

				AppCommon.DbExDataMd1.Update()
				AppCommon.DbExDataMd2.Update()

				' Reloads the message table after the commit and rebuilds the list, so moved
				' messages leave the current folder's view. The selection is then reset to the
				' first item.
				AppCommon.DbExDataMd1.Clear()
				AppCommon.DbExDataMd1.Refill()
				setupMessageListView(False)
				setupMessageListViewSelectedIndex(0)
				displayCurrentMessage()
				setupMenu()
				setupControlsForCurrentEdition()
				setupStatusBar()
			End If

			If Not _currentDragOverNode Is Nothing Then
				_currentDragOverNode.BackColor = SystemColors.Window
				_currentDragOverNode.ForeColor = SystemColors.WindowText
			End If

			saveTreeView()

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Sub

		''' <summary>
		''' Leaving the new folder with label editing off means a rename needs a second click on the
		''' already selected node, as handled in MouseDown.
		''' </summary>
		Private Sub treeView1_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeView1.AfterSelect
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
			treeView1.Update()

			Dim nodeTag As TreeNodeTag = CType(e.Node.Tag, TreeNodeTag)

			treeView1.LabelEdit = False
			setupMessageListView(False)
			setupMessageListViewSelectedIndex(0)
			displayCurrentMessage()
			setupMenu()
			setupControlsForCurrentEdition()
			setupStatusBar()

			' Recorded only after the list, menus and status bar have been rebuilt.
			_currentNodeId = nodeTag.NodeId

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Sub

		Private Sub treeView1_AfterCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeView1.AfterCollapse
			Dim nodeTag As TreeNodeTag = CType(e.Node.Tag, TreeNodeTag)
			nodeTag.NodeExpanded = False
			e.Node.Tag = nodeTag

			saveTreeView()
		End Sub

		Private Sub treeView1_AfterExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles treeView1.AfterExpand
			Dim nodeTag As TreeNodeTag = CType(e.Node.Tag, TreeNodeTag)
			nodeTag.NodeExpanded = True
			e.Node.Tag = nodeTag

			saveTreeView()
		End Sub

		Private Sub treeView1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles treeView1.KeyDown
			If e.KeyCode = System.Windows.Forms.Keys.Delete Then
				menuFolderDelete_Click(Nothing, Nothing)
			End If
		End Sub

		Private Sub treeView1_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles treeView1.AfterLabelEdit
			' Label is Nothing when the edit is cancelled, so nothing is renamed in that case. The
			' status bar is still refreshed and the tree saved.
			If Not e.Label Is Nothing Then
				Dim belong As TreeNodeCollection = getNodeBelongCollection(e.Node)

				Dim count As Integer = getNodeCount(belong, e.Label)
				' A name already used among the node's siblings rejects the edit and keeps the old
				' text.
				If 0 < count Then
					e.CancelEdit = True
				Else
					e.Node.Text = e.Label

					Dim nodeTag As TreeNodeTag = CType(e.Node.Tag, TreeNodeTag)
					nodeTag.NodeText = e.Label
					e.Node.Tag = nodeTag
				End If
			End If

			setupStatusBar()

			saveTreeView()
		End Sub

		Private Sub treeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles treeView1.MouseDown
			Dim tv As TreeView = CType(sender, TreeView)
			Dim node As TreeNode = tv.GetNodeAt(New Point(e.X, e.Y))
			If node Is Nothing Then Return

			' The first click only selects the node. A click on the node that is already selected
			' turns label editing on, or off when the node has a non-empty NodeName.
			If Not tv.SelectedNode Is node Then
				tv.SelectedNode = node
			Else
				Dim nodeTag As TreeNodeTag = CType(node.Tag, TreeNodeTag)
				If nodeTag.NodeName <> "" Then
					treeView1.LabelEdit = False
				Else
					treeView1.LabelEdit = True
				End If
			End If
		End Sub

		Private Sub listViewMessage_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles listViewMessage.ItemDrag
			listViewMessage.DoDragDrop(e.Item, System.Windows.Forms.DragDropEffects.Copy Or System.Windows.Forms.DragDropEffects.Move)
		End Sub

		Private Sub listViewMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewMessage.KeyDown
			Dim i As Integer

			' Delete removes the selected messages, and Ctrl+A selects every item one by one.
			Select Case e.KeyCode
				Case System.Windows.Forms.Keys.Delete
					menuMailDelete_Click(Nothing, Nothing)
				Case System.Windows.Forms.Keys.A
					If e.Control Then
						For i = 0 To listViewMessage.Items.Count - 1
							listViewMessage.Items(i).Selected = True
						Next
					End If
			End Select
		End Sub

		Private Sub listViewMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewMessage.DoubleClick
			' Runs the mark-as-opened handler first, then the edit handler.
			menuMailOpened_Click(Nothing, Nothing)
			menuMailEdit_Click(Nothing, Nothing)
		End Sub

		Private Sub listViewMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewMessage.SelectedIndexChanged
			' Shown once the event is over: Mono raises it before the keys move the focused item.
			Me.BeginInvoke(New d_displayCurrentMessage(AddressOf displayCurrentMessage))
			setupMenu()
			setupControlsForCurrentEdition()
			setupStatusBar()
		End Sub

		Private Sub listViewMessage_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles listViewMessage.ColumnClick
			' Column 0 is never sorted. Columns 1–3 sort as text, 4–6 as dates, 7 as numbers, and
			' any other column as Object; for example, clicking column 5 sorts by date.
			If 0 < e.Column Then
				Dim columnType As AwListViewColumnType = AwListViewColumnType.[Object]

				Select Case e.Column
					Case 1, 2, 3
						columnType = AwListViewColumnType.[String]
					Case 4, 5, 6
						columnType = AwListViewColumnType.DateTime
					Case 7
						columnType = AwListViewColumnType.Numeric
				End Select

				_listViewMessageSort.Sort(e.Column, columnType)
			End If
		End Sub

		''' <summary>
		''' The menus and edit controls are recomputed whenever the attachment selection changes or
		''' the list loses focus.
		''' </summary>
		Private Sub listViewPartMessage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewPartMessage.SelectedIndexChanged
			setupMenu()
			setupControlsForCurrentEdition()
		End Sub

		Private Sub listViewPartMessage_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewPartMessage.DoubleClick
			menuMailOpenAttachment_Click(Nothing, Nothing)
		End Sub

		Private Sub listViewPartMessage_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles listViewPartMessage.KeyDown
			Dim ky As System.Windows.Forms.Keys = e.KeyCode
			If ky = System.Windows.Forms.Keys.Delete Then
				menuMailDeleteAttachment_Click(Nothing, Nothing)
			End If
		End Sub

		Private Sub listViewPartMessage_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles listViewPartMessage.Leave
			setupMenu()
			setupControlsForCurrentEdition()
		End Sub

		Private Sub richDisplayText_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkClickedEventArgs) Handles richDisplayText.LinkClicked
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

			' "mailto:" is seven characters long, so Substring(7) of "mailto:a@b" gives "a@b".
			' That address opens a new compose window.
			If e.LinkText.StartsWith("mailto:") Then
				Dim wnd As FormMailEdit = New FormMailEdit()

				wnd.[To] = e.LinkText.Substring(7)
				wnd.Show()

				wnd = Nothing
			Else
				Dim linkText As String = e.LinkText
				If linkText.StartsWith("www.", StringComparison.OrdinalIgnoreCase) Then
					linkText = "http://" & linkText
				End If

				Dim linkUri As System.Uri = Nothing
				If System.Uri.TryCreate(linkText, System.UriKind.Absolute, linkUri) AndAlso (linkUri.Scheme = System.Uri.UriSchemeHttp OrElse linkUri.Scheme = System.Uri.UriSchemeHttps) Then
					Try
						System.Diagnostics.Process.Start(linkUri.AbsoluteUri)
					Catch ex As System.Exception
					End Try
				End If
			End If

			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
		End Sub

		Private Sub timerAutoReceive_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerAutoReceive.Tick
			' Both flags are set before the receive handler runs, so that handler sees an
			' automatic receive with error messages turned off.
			_isAutoReceiving = True
			_showErrMsg = False

			menuMailReceive_Click(Nothing, Nothing)
		End Sub
#End Region

#Region "Thread Delegate"
		''' <summary>
		''' Delegate types for calling form methods through Invoke or BeginInvoke, as
		''' SelectedIndexChanged does with d_displayCurrentMessage. Their signatures match those
		''' methods, such as setupMessageListView(Boolean).
		''' </summary>
		Private Delegate Sub d_insertMessageListViewItem(ByVal lvi As System.Windows.Forms.ListViewItem)
		Private Delegate Sub d_setupMessageListView(ByVal selectedItemsRestore As Boolean)
		Private Delegate Sub d_setupMessageListViewSelectedIndex(ByVal selectedIndex As Integer)
		Private Delegate Sub d_displayCurrentMessage()
		Private Delegate Sub d_setStatusBarText(ByVal text As String)
		Private Delegate Sub d_receiveMessage()
		Private Delegate Sub d_sendMessage()
#End Region
	End Class
End Namespace
