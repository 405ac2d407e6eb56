Imports System.Windows.Forms
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>The main window's jobs on messages, attachments, folders and files, through its own handlers.</summary>
    Public Class MainWindowTests

        ''' <summary>Imports .eml files into the folder shown, as File > Import by folder does.</summary>
        Friend Shared Function ImportMessages(ByVal app As AppSession, ByVal ParamArray messages() As String) As String
            ' Each message goes to its own file m0.eml, m1.eml and so on. Bare LF becomes CRLF
            ' because the messages are built with vbLf; text that already had CRLF would end up
            ' with CR CR LF.
            Dim dir As String = NewFolder()
            For i As Integer = 0 To messages.Length - 1
                File.WriteAllText(Path.Combine(dir, "m" & i & ".eml"), messages(i).Replace(vbLf, vbCrLf))
            Next
            ' The import handler is expected to take its folder from MAILMGR_BROWSE_FOLDER.
            ' Clearing the variable in Finally keeps a later dialog in this process from being
            ' handed the same folder, even if the import throws.
            Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", dir)
            Try
                app.Run("menuFileImport_Click")
            Finally
                Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", Nothing)
            End Try
            Return dir
        End Function

        ''' <summary>The message id a list item stands for.</summary>
        Friend Shared Function MessageId(ByVal item As ListViewItem) As Guid
            ' The list item's Tag holds an object whose MessageDataId is read through Member, so
            ' its type need not be visible to the tests.
            Return Member(Of Guid)(item.Tag, "MessageDataId")
        End Function

        ''' <summary>Holds Ctrl down or lets it go, as Mono's X11 keyboard records it.</summary>
        Friend Shared Sub HoldCtrl(ByVal down As Boolean)
            ' Gets the internal X11 driver type from the Windows Forms assembly and its static,
            ' non-public Keyboard object by reflection. Then it writes the key state table entry
            ' for Ctrl: &H80 marks it down and 0 marks it up.
            Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
            Dim keyboard As Object = x11.GetField("Keyboard", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic).GetValue(Nothing)
            Member(Of Byte())(keyboard, "key_state_table")(&H11) = If(down, CByte(&H80), CByte(0))
        End Sub

        ''' <summary>Drags a list item or folder over a folder of the tree and drops it there, with Ctrl held to copy; Mono's drag passes KeyState 0.</summary>
        Friend Shared Sub DropOn(ByVal app As AppSession, ByVal dragged As Object, ByVal nodeId As Guid, ByVal copy As Boolean)
            ' Expanding the whole tree and pumping messages lays out node bounds. The drop point
            ' is two pixels inside the target node's top-left corner, turned into screen
            ' coordinates, which is what DragEventArgs carries.
            Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
            tree.ExpandAll()
            AppSession.Pump(100)
            Dim node As TreeNode = CType(app.Run("getNode", tree.Nodes, nodeId), TreeNode)
            Dim pt As Drawing.Point = tree.PointToScreen(New Drawing.Point(node.Bounds.X + 2, node.Bounds.Y + 2))
            ' KeyState is 0 and both Copy and Move are allowed, so copy or move can only be told
            ' apart through the key table set by HoldCtrl. The same args object goes to DragOver
            ' and then DragDrop, so whatever DragOver leaves in it reaches the drop.
            Dim drag As New DragEventArgs(New DataObject(dragged), 0, pt.X, pt.Y, DragDropEffects.Copy Or DragDropEffects.Move, DragDropEffects.None)
            HoldCtrl(copy)
            Try
                app.Run("treeView1_DragOver", tree, drag)
            Finally
                ' Ctrl is released in Finally so a failing DragOver cannot leave it held for later
                ' tests. The drop itself therefore runs with Ctrl already up.
                HoldCtrl(False)
            End Try
            app.Run("treeView1_DragDrop", tree, drag)
        End Sub

        <Fact>
        Public Sub MessagesAreImportedShownMarkedAndDeletedThroughTrash()
            Using app As New AppSession()
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ' Import is a Professional item: behind the gate, then its own code.
                Assert.False(app.Field(Of MenuItem)("menuFileImport").Enabled)
                ImportMessages(app, ReceiveSendTests.Message("First", "One."), ReceiveSendTests.Message("Second", "Two."))
                ' Messages(0) is skipped. The next two must be the import question and the
                ' completion notice, trailing spaces included.
                Assert.Equal(New String() {"Imports messages. Are you all right?    ", "Completed the import.    "}, app.Messages.Skip(1).ToArray())
                Assert.Equal(2, list.Items.Count)

                ReceiveSendTests.SelectMessage(list, 0)
                Dim text As RichTextBox = app.Field(Of RichTextBox)("richDisplayText")
                ' The order in which the two imports land is not fixed, so the test reads which
                ' subject came first and expects the matching body text.
                Dim subject As String = list.Items(0).SubItems(1).Text
                Assert.Contains(If(subject = "First", "One.", "Two."), text.Text)
                Assert.Contains("Subject: " & subject, app.Field(Of Label)("labelHeader2").Text)
                ' The header strip is drawn: a Mono label whose line does not fit draws nothing.
                Dim header As Label = app.Field(Of Label)("labelHeader1")
                ' Renders the label into a bitmap and requires some column to hold a pixel with
                ' brightness under 0.3, meaning dark text was actually drawn.
                Using shot As New Drawing.Bitmap(header.Width, header.Height)
                    header.DrawToBitmap(shot, New Drawing.Rectangle(0, 0, header.Width, header.Height))
                    Assert.Contains(Enumerable.Range(0, header.Width), Function(x) Enumerable.Range(0, header.Height).Any(Function(y) shot.GetPixel(x, y).GetBrightness() < 0.3))
                End Using
                ' Down shows the next message, as a click on it does.
                EditorTests.Activate(app.Form)
                ' The form is activated and the list focused before HandleNavKeys gets Down, and
                ' the pump lets the selection events run. Item 1 must then be selected, its
                ' subject must be in the header, and the text must use WindowText.
                list.Focus()
                CallPrivate(list, "HandleNavKeys", Keys.Down)
                AppSession.Pump(200)
                Assert.True(list.Items(1).Selected)
                Assert.Contains("Subject: " & list.Items(1).SubItems(1).Text, app.Field(Of Label)("labelHeader2").Text)
                Assert.Equal(Drawing.SystemColors.WindowText, text.ForeColor)
                ReceiveSendTests.SelectMessage(list, 0)

                ' Marking as opened clears the bold font and sets md1_opened on the DvMd1 row
                ' found by the item's message id. Marking as unopened brings the bold back.
                app.Run("menuMailOpened_Click")
                Assert.False(list.Items(0).Font.Bold)
                Assert.True(CBool(AppCommon.DvMd1.Table.Rows.Find(MessageId(list.Items(0)))("md1_opened")))
                app.Run("menuMailUnopened_Click")
                Assert.True(list.Items(0).Font.Bold)

                ' The source view puts the raw headers into the same text box. Reloading from
                ' source must leave the count at 2, neither adding nor dropping messages.
                app.Run("menuMailSource_Click")
                Assert.Contains("Subject: " & subject, text.Text)
                app.Run("menuMailReloadFromSource_Click")
                Assert.Equal(2, list.Items.Count)

                ' Ctrl+A selects all; Del moves to the Trash Box, from where Delete removes for good after a question.
                app.Run("listViewMessage_KeyDown", list, New KeyEventArgs(Keys.A Or Keys.Control))
                Assert.Equal(2, list.SelectedItems.Count)
                ReceiveSendTests.SelectMessage(list, 0)
                app.Run("listViewMessage_KeyDown", list, New KeyEventArgs(Keys.Delete))
                Assert.Equal(1, list.Items.Count)
                Dim trash As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Trash)
                Assert.Equal(1, trash.Items.Count)
                Dim id As Guid = MessageId(trash.Items(0))
                ReceiveSendTests.SelectMessage(trash, 0)
                ' The first Delete is answered No from the Answers queue and must keep the item.
                ' The second runs with nothing queued and must go ahead, leaving Trash empty and
                ' asking the permanent-delete question.
                app.Answers.Enqueue(DialogResult.No)
                app.Run("menuMailDelete_Click")
                Assert.Equal(1, trash.Items.Count)
                app.Run("menuMailDelete_Click")
                Assert.Equal(0, trash.Items.Count)
                Assert.Equal("Mail messages are completely deleted. Are you all right?    ", app.Messages.Last())
                ' GetSrcMessagePath gives a path with backslashes, turned into slashes for the
                ' Unix file system. After a permanent delete the stored source file must be gone.
                Assert.False(File.Exists(AppCommon.GetSrcMessagePath(id, True).Replace("\", "/")))

                ' The other way in is the file dialog.
                Dim picked As String = Path.Combine(NewFolder(), "picked.eml")
                File.WriteAllText(picked, ReceiveSendTests.Message("Third", "Three.").Replace(vbLf, vbCrLf))
                list = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ' One No is queued for a question asked during import, and OnDialog fills the file
                ' dialog with the picked path. The Receive list must go from 1 to 2 items, so the
                ' third message arrives through this route.
                app.Answers.Enqueue(DialogResult.No)
                app.OnDialog = Sub(f) AnswerFileDialog(f, picked)
                app.Run("menuFileImport_Click")
                Assert.Equal(2, list.Items.Count)
            End Using
        End Sub

        <Fact>
        Public Sub MessagesAreMovedAndCopiedByDraggingOntoAFolder()
            Using app As New AppSession()
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ImportMessages(app, ReceiveSendTests.Message("Dragged", "Moves."))
                ReceiveSendTests.SelectMessage(list, 0)
                ' With Ctrl held the drop copies, and Receive keeps its item. Without Ctrl it
                ' moves: Receive empties, Draft holds 2, and the two ids differ, so the copy got
                ' its own id.
                DropOn(app, list.Items(0), AppSystemNodeId.Draft, True)
                Assert.Equal(1, ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive).Items.Count)
                ReceiveSendTests.SelectMessage(list, 0)
                DropOn(app, list.Items(0), AppSystemNodeId.Draft, False)
                Assert.Equal(0, ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive).Items.Count)
                Dim draft As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Draft)
                Assert.Equal(2, draft.Items.Count)
                Assert.NotEqual(MessageId(draft.Items(0)), MessageId(draft.Items(1)))
            End Using
        End Sub

        <Fact>
        Public Sub ListIsSortedByTheClickedColumn()
            Using app As New AppSession()
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ImportMessages(app, ReceiveSendTests.Message("Bravo", "b"), ReceiveSendTests.Message("Alpha", "a"), ReceiveSendTests.Message("Charlie", "c"))
                ' Column clicks are a Professional item: the header does not take them.
                Assert.Equal(ColumnHeaderStyle.Nonclickable, list.HeaderStyle)
                ' The direction of the first click is not fixed by the test, so it reads the top
                ' subject after one click and expects the second click to reverse it. For example,
                ' if Alpha came first, the order must become Charlie, Bravo, Alpha.
                app.Run("listViewMessage_ColumnClick", list, New ColumnClickEventArgs(1))
                Dim first As String = list.Items(0).SubItems(1).Text
                app.Run("listViewMessage_ColumnClick", list, New ColumnClickEventArgs(1))
                Dim order As String() = list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text).ToArray()
                Assert.Equal(If(first = "Alpha", New String() {"Charlie", "Bravo", "Alpha"}, New String() {"Alpha", "Bravo", "Charlie"}), order)
            End Using
        End Sub

        ''' <summary>A message with a text file and a forwarded message attached.</summary>
        Friend Shared Function MessageWithAttachments() As String
            ' Three parts sit under boundary b1: the plain body, notes.txt as base64 text, and a
            ' message/rfc822 part named inner.eml. Lines end in vbLf, which ImportMessages turns
            ' into CRLF.
            Return "From: Hanako <hanako@mailmgr.test>" & vbLf & _
                "To: Taro <taro@mailmgr.test>" & vbLf & _
                "Subject: Files" & vbLf & _
                "Date: Mon, 14 Dec 2026 10:00:00 +0900" & vbLf & _
                "MIME-Version: 1.0" & vbLf & _
                "Content-Type: multipart/mixed; boundary=""b1""" & vbLf & vbLf & _
                "--b1" & vbLf & "Content-Type: text/plain; charset=us-ascii" & vbLf & vbLf & "Two files attached." & vbLf & _
                "--b1" & vbLf & "Content-Type: text/plain; name=""notes.txt""" & vbLf & _
                "Content-Transfer-Encoding: base64" & vbLf & _
                "Content-Disposition: attachment; filename=""notes.txt""" & vbLf & vbLf & _
                Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes("Meeting at ten.")) & vbLf & _
                "--b1" & vbLf & "Content-Type: message/rfc822; name=""inner.eml""" & vbLf & _
                "Content-Disposition: attachment; filename=""inner.eml""" & vbLf & vbLf & _
                ReceiveSendTests.Message("Inner", "Forwarded text.") & _
                "--b1--" & vbLf
        End Function

        <Fact>
        Public Sub AttachmentsAreOpenedSavedDevelopedAndDeleted()
            Using app As New AppSession()
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ImportMessages(app, MessageWithAttachments())
                ReceiveSendTests.SelectMessage(list, 0)
                Dim parts As ListView = app.Field(Of ListView)("listViewPartMessage")
                ' The parts list shows each attachment's file name without its extension, in
                ' message order. The plain first part goes to the display text, not the list.
                Assert.Equal(New String() {"notes", "inner"}, parts.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                Assert.Contains("Two files attached.", app.Field(Of RichTextBox)("richDisplayText").Text)

                parts.Items(0).Selected = True
                app.Run("menuMailOpenAttachment_Click")
                ' Opened() gives the paths the app asked to open, here exactly one. The attachment
                ' must be written under WorkSpace by its file name and hold the decoded base64
                ' text.
                Dim openedPath As String = Opened().Single().Replace("\", "/")
                Assert.EndsWith("WorkSpace/notes.txt", openedPath)
                Assert.Equal("Meeting at ten.", File.ReadAllText(openedPath))

                Dim saved As String = NewFolder() & "/kept.txt"
                app.OnDialog = Sub(f) AnswerFileDialog(f, saved)
                app.Run("menuMailSaveAttachment_Click")
                Assert.Equal("Meeting at ten.", File.ReadAllText(saved))

                ' Developing the attached message is a Professional item.
                Assert.False(app.Field(Of MenuItem)("menuMailDevelopAttachedMessage").Enabled)
                ' Item 0 is deselected first so only the forwarded message is developed.
                ' Developing must add a message with subject Inner to the shown list.
                parts.Items(0).Selected = False
                parts.Items(1).Selected = True
                app.Run("menuMailDevelopAttachedMessage_Click")
                Assert.Contains("Inner", list.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems(1).Text))

                ' Developing added a row, so the outer message is found again by its subject
                ' rather than by position.
                ReceiveSendTests.SelectMessage(list, list.Items.Cast(Of ListViewItem)().First(Function(i) i.SubItems(1).Text = "Files").Index)
                parts.Items(0).Selected = True
                app.Run("menuMailDeleteAttachment_Click")
                Assert.Equal("Is deleted completely. Are you all right?    ", app.Messages.Last())
                Assert.Equal(New String() {"inner"}, parts.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
                Dim id As Guid = app.Field(Of Guid)("_currentMessageDataId")
                ' Deleting the attachment must rewrite the stored source, not only the parts list,
                ' so notes.txt no longer appears in the file.
                Assert.DoesNotContain("notes.txt", File.ReadAllText(AppCommon.GetSrcMessagePath(id, True).Replace("\", "/")))
            End Using
        End Sub

        ''' <summary>Makes a new folder under the folder shown and names it by label edit.</summary>
        Friend Shared Function NewFolderNamed(ByVal app As AppSession, ByVal name As String) As TreeNode
            ' Needs a selected node. The new folder is taken to be the last child of that node
            ' after menuFolderNew_Click, and the wanted name is delivered straight to the
            ' AfterLabelEdit handler.
            Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
            Dim parent As TreeNode = tree.SelectedNode
            app.Run("menuFolderNew_Click")
            Dim node As TreeNode = parent.Nodes(parent.Nodes.Count - 1)
            app.Run("treeView1_AfterLabelEdit", tree, New NodeLabelEditEventArgs(node, name))
            Return node
        End Function

        Private Shared Function nodeId(ByVal node As TreeNode) As Guid
            ' Reads NodeId from the tree node's Tag through Member, as MessageId does for list
            ' items.
            Return Member(Of Guid)(node.Tag, "NodeId")
        End Function

        <Fact>
        Public Sub FoldersAreMadeRenamedSortedAndDeletedThroughTrash()
            Using app As New AppSession()
                Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
                ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                Dim receive As TreeNode = tree.SelectedNode
                ' Two folders made with default names must get different names.
                app.Run("menuFolderNew_Click")
                app.Run("menuFolderNew_Click")
                Assert.Equal(2, receive.Nodes.Count)
                Assert.NotEqual(receive.Nodes(0).Text, receive.Nodes(1).Text)

                ' A sibling's name is refused; a system folder is not renamed.
                app.Run("treeView1_AfterLabelEdit", tree, New NodeLabelEditEventArgs(receive.Nodes(1), "Work"))
                ' Nodes(1) is now named Work, so renaming Nodes(0) to Work must set CancelEdit.
                ' Archive is then accepted. The system folder Receive is refused with a message.
                tree.SelectedNode = receive.Nodes(0)
                app.Run("menuFolderRename_Click")
                Dim edit As New NodeLabelEditEventArgs(receive.Nodes(0), "Work")
                app.Run("treeView1_AfterLabelEdit", tree, edit)
                Assert.True(edit.CancelEdit)
                app.Run("treeView1_AfterLabelEdit", tree, New NodeLabelEditEventArgs(receive.Nodes(0), "Archive"))
                tree.SelectedNode = receive
                app.Run("menuFolderRename_Click")
                Assert.Equal("Cannot rename of the system folders.    ", app.Messages.Last())

                tree.SelectedNode = receive.Nodes(0)
                ' Sorting the current level must put Archive before Work. Sorting all levels must
                ' keep Archive selected.
                app.Run("menuFolderSortCurrent_Click")
                Assert.Equal(New String() {"Archive", "Work"}, receive.Nodes.Cast(Of TreeNode)().Select(Function(n) n.Text).ToArray())
                app.Run("menuFolderSortAll_Click")
                Assert.Equal("Archive", tree.SelectedNode.Text)

                ' A folder with a message goes to the Trash Box, then is deleted for good with it.
                Dim work As TreeNode = receive.Nodes(1)
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, nodeId(work))
                ImportMessages(app, ReceiveSendTests.Message("Filed", "In Work."))
                ' The first delete of a user folder moves it, with its message, into the Trash
                ' Box, and the message row stays in DvMd1. Deleting the folder from Trash removes
                ' both the folder and the row.
                Dim id As Guid = MessageId(list.Items(0))
                tree.SelectedNode = work
                app.Run("menuFolderDelete_Click")
                Dim trash As TreeNode = CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Trash), TreeNode)
                Assert.Equal("Work", trash.Nodes(0).Text)
                Assert.Equal(1, receive.Nodes.Count)
                Assert.NotNull(AppCommon.DvMd1.Table.Rows.Find(id))
                tree.SelectedNode = trash.Nodes(0)
                app.Run("menuFolderDelete_Click")
                Assert.Equal("Is deleted completely. Are you all right?    ", app.Messages.Last())
                Assert.Equal(0, trash.Nodes.Count)
                Assert.Null(AppCommon.DvMd1.Table.Rows.Find(id))

                ' Sent is a system folder, so its delete is refused with a message.
                tree.SelectedNode = CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Sent), TreeNode)
                app.Run("menuFolderDelete_Click")
                Assert.Equal("Cannot delete the System Folder.    ", app.Messages.Last())
            End Using
        End Sub

        <Fact>
        Public Sub FoldersAreMovedAndCopiedByDraggingAndTrashIsEmptied()
            Using app As New AppSession()
                Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
                ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                Dim project As TreeNode = NewFolderNamed(app, "Project")
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, nodeId(project))
                ImportMessages(app, ReceiveSendTests.Message("Plan", "Step one."))

                ' Ctrl copies the folder with new ids and its own copy of the message.
                DropOn(app, project, AppSystemNodeId.Draft, True)
                Dim draft As TreeNode = CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Draft), TreeNode)
                Dim copy As TreeNode = draft.Nodes(0)
                ' The copy must have a new node id, and both copy and original must show one
                ' message each.
                Assert.NotEqual(nodeId(project), nodeId(copy))
                Assert.Equal(1, ReceiveSendTests.ShowFolder(app, nodeId(copy)).Items.Count)
                Assert.Equal(1, ReceiveSendTests.ShowFolder(app, nodeId(project)).Items.Count)

                ' A folder cannot be dropped into its own subfolder.
                DropOn(app, draft, nodeId(copy), False)
                ' Dropping Draft onto its own child copy must change nothing: looking up Draft
                ' returns the very same node object.
                Assert.Same(draft, CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Draft), TreeNode))

                DropOn(app, project, AppSystemNodeId.Trash, False)
                Dim trash As TreeNode = CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Trash), TreeNode)
                Assert.Equal("Project", trash.Nodes(0).Text)
                ' After the move, Project sits under Trash, and a lookup for its id under
                ' tree.Nodes(0).Nodes(0) finds nothing.
                Assert.Null(CType(app.Run("getNode", tree.Nodes(0).Nodes(0).Nodes, nodeId(project)), TreeNode))

                app.Run("menuFolderEmptyTrashBox_Click")
                Assert.Equal("Do you empty the Trash Box?    ", app.Messages.Last())
                Assert.Equal(0, trash.Nodes.Count)
                ' Emptying Trash asks its question and clears every node under it. Of the two
                ' messages, the original inside Project and its copy under Draft, only one row
                ' must remain in DvMd1.
                Assert.Equal(1, AppCommon.DvMd1.Table.Rows.Count)
            End Using
        End Sub

        <Fact>
        Public Sub ExportWritesTheSelectedMessagesUnderCleanNames()
            Using app As New AppSession()
                Dim list As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ImportMessages(app, ReceiveSendTests.Message("Q3: plan/budget?", "Numbers."), ReceiveSendTests.Message("Q3: plan/budget?", "More numbers."))
                ' Export is a Professional item.
                Assert.False(app.Field(Of MenuItem)("menuFileExport").Enabled)
                ' With nothing selected, export refuses with a message and writes no file.
                app.Run("menuFileExport_Click")
                Assert.Equal("There is not a target message of the export.    ", app.Messages.Last())
                list.Items(0).Selected = True
                list.Items(1).Selected = True
                Dim target As String = NewFolder()
                ' The target folder reaches the export handler through the same environment
                ' variable as import, cleared in Finally.
                Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", target)
                Try
                    app.Run("menuFileExport_Click")
                Finally
                    Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", Nothing)
                End Try
                Assert.Equal("Completed the export.    ", app.Messages.Last())
                ' Both messages share a subject, so both names must come out the same once ":",
                ' "/" and "?" become "_". The second must get "(1)" before the extension, so "Q3:
                ' plan/budget?" gives "Q3_ plan_budget_.eml" and "Q3_ plan_budget_(1).eml". The
                ' file content keeps the subject unchanged.
                Assert.Equal(New String() {"Q3_ plan_budget_(1).eml", "Q3_ plan_budget_.eml"}, Directory.GetFiles(target).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToArray())
                Assert.Contains("Subject: Q3: plan/budget?", File.ReadAllText(Path.Combine(target, "Q3_ plan_budget_.eml")))
            End Using
        End Sub

        <Fact>
        Public Sub DataFileIsCompactedAndTemporaryFilesDeleted()
            Using app As New AppSession()
                ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
                ImportMessages(app, MessageWithAttachments())
                Dim cache As String = AppCommon.AppCachePath.Replace("\", "/")
                ' Importing a message with attachments must leave files in the cache folder before
                ' the cleanup runs.
                Assert.NotEmpty(Directory.GetFiles(cache))
                app.Run("menuFileCompact_Click")
                Assert.Equal("Compacted the data file.    ", app.Messages.Last())
                ' Compacting must keep the one imported message. Deleting temporary files must
                ' empty the cache, and Exit must dispose the form.
                Assert.Equal(1, AppCommon.DvMd1.Count)
                app.Run("menuFileDeleteTemp_Click")
                Assert.Equal("Deleted temporary files.    ", app.Messages.Last())
                Assert.Empty(Directory.GetFiles(cache))
                app.Run("menuFileExit_Click")
                Assert.True(app.Form.IsDisposed)
            End Using
        End Sub

        <Fact>
        Public Sub LinksOpenTheEditorOrTheBrowser()
            Using app As New AppSession()
                Dim text As RichTextBox = app.Field(Of RichTextBox)("richDisplayText")
                app.Run("richDisplayText_LinkClicked", text, New LinkClickedEventArgs("mailto:hanako@mailmgr.test"))
                Dim editor As FormMailEdit = AppSession.OpenForm(Of FormMailEdit)()
                Assert.Equal("hanako@mailmgr.test", Member(Of TextBox)(editor, "textTo").Text)
                editor.Dispose()
                app.Run("richDisplayText_LinkClicked", text, New LinkClickedEventArgs("www.mailmgr.test/news"))
                app.Run("richDisplayText_LinkClicked", text, New LinkClickedEventArgs("ftp://mailmgr.test/"))
                Assert.Equal(New String() {"http://www.mailmgr.test/news"}, Opened())
            End Using
        End Sub

        <Fact>
        Public Sub HelpShowsTheReadmeWebsiteAndAbout()
            ' The readme is copied to Application.StartupPath, overwriting any earlier copy, where
            ' the test expects menuHelpReadme_Click to find it.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Readme_En.txt"), Application.StartupPath & "/Readme_En.txt", True)
            Using app As New AppSession()
                app.Run("menuHelpReadme_Click")
                app.Run("menuHelpWebsite_Click")
                ' Readme must open the local file and Website must open an http URL, with no
                ' message box shown by either.
                Dim shown As String() = Opened()
                Assert.Equal(2, shown.Length)
                Assert.Contains("MailMgr is a mail client", File.ReadAllText(shown(0).Replace("\", "/")))
                Assert.StartsWith("http://", shown(1))
                Assert.Empty(app.Messages)

                Dim about As Form = Nothing
                ' OnDialog keeps the About form and closes it so the modal call returns. Its
                ' labels are read afterwards, before the session is disposed.
                app.OnDialog = Sub(f)
                                   about = f
                                   f.Close()
                               End Sub
                app.Run("menuHelpAbout_Click")
                Assert.Equal("MailMgr", Member(Of Label)(about, "labelProduct").Text)
                Assert.Equal("1.0 ( 1.0.0.0 )", Member(Of Label)(about, "labelVersion").Text)
                Assert.StartsWith("Copyright", Member(Of Label)(about, "labelCopyright").Text)
                Assert.NotNull(Member(Of PictureBox)(about, "pictureAppIcon").Image)
            End Using
        End Sub

        ''' <summary>Answers HTTP requests made through the proxy that AppSession names (http_proxy), one answer at a time.</summary>
        Private Shared Sub startProxy(ByVal answers As Queue(Of String))
            ' Listens on loopback at AppSession.ProxyPort on a background thread, so the listener
            ' cannot keep the test process alive. Each pass accepts one connection and dequeues
            ' one answer, and the listener stops once the queue is empty.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, AppSession.ProxyPort)
            listener.Start()
            Dim t As New Threading.Thread(Sub()
                                              While answers.Count > 0
                                                  Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                                                      Dim reader As New StreamReader(client.GetStream())
                                                      ' Skips request lines up to the blank line that ends
                                                      ' the HTTP headers. In VB a Nothing string compares
                                                      ' equal to "", so a closed stream also ends the
                                                      ' loop.
                                                      While reader.ReadLine() <> ""
                                                      End While
                                                      Dim body As String = answers.Dequeue()
                                                      ' A Nothing answer closes the connection with no
                                                      ' reply. Content-Length counts characters, which
                                                      ' match bytes only because the bodies are ASCII.
                                                      If body IsNot Nothing Then
                                                          Dim w As New StreamWriter(client.GetStream())
                                                          w.Write("HTTP/1.0 200 OK" & vbCrLf & "Content-Length: " & body.Length & vbCrLf & vbCrLf & body)
                                                          w.Flush()
                                                      End If
                                                  End Using
                                              End While
                                              listener.Stop()
                                          End Sub)
            t.IsBackground = True
            t.Start()
        End Sub

        <Fact>
        Public Sub UpdateCheckTellsNewerSameOrNoAnswer()
            Dim answers As New Queue(Of String)
            answers.Enqueue("[Data]" & vbCrLf & "Date=2026/12/01" & vbCrLf & "Version=9.1.0.0" & vbCrLf & "URL=http://www.mailmgr.test/get" & vbCrLf)
            answers.Enqueue("[Data]" & vbCrLf & "Version=1.0.0.0" & vbCrLf)
            answers.Enqueue(Nothing)
            startProxy(answers)
            Using app As New AppSession()
                ' The update check is a Professional item.
                Assert.False(app.Field(Of MenuItem)("menuHelpUpdateCheck").Enabled)
                app.Answers.Enqueue(DialogResult.No)
                app.Run("menuHelpUpdateCheck_Click")
                app.Run("menuHelpUpdateCheck_Click")
                app.Run("menuHelpUpdateCheck_Click")
                Assert.Equal(3, app.Messages.Count)
                Assert.Contains("Latest Version: 9.1.0.0", app.Messages(0))
                Assert.StartsWith("This software is the latest.", app.Messages(1))
                Assert.StartsWith("Can not confirm the latest release.", app.Messages(2))
            End Using
        End Sub

        <Fact>
        Public Sub DialupBeginsAndEndsFromTheToolsMenuAndOnClose()
            UsePhonebook()
            Using app As New AppSession(AppSession.Account("ConnectEntryName", "Office"))
                Dim dialup As Telsano.Dialup.AwDialupLE = app.Field(Of Telsano.Dialup.AwDialupLE)("_dialup")
                ' Begin must connect. The first End is answered No and keeps the line; the second,
                ' with nothing queued, disconnects.
                app.Run("menuToolBeginDialup_Click")
                Assert.True(dialup.Connected)
                app.Answers.Enqueue(DialogResult.No)
                app.Run("menuToolEndDialup_Click")
                Assert.True(dialup.Connected)
                app.Run("menuToolEndDialup_Click")
                Assert.False(dialup.Connected)
                app.Run("menuToolBeginDialup_Click")
                ' Closing the form while dialled up must ask to end the connection and then
                ' disconnect, with the pump letting the close run.
                app.Form.Close()
                AppSession.Pump(100)
                Assert.Equal("Do you end dial-up connection?    ", app.Messages.Last())
                Assert.False(dialup.Connected)
            End Using
        End Sub

    End Class

End Namespace
