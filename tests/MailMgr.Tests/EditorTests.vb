Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports Telsano.Data
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>The mail editor opened from the main window, through its own handlers.</summary>
    Public Class EditorTests
        Implements IDisposable

        ''' <summary>Settings with every encoding away from its default.</summary>
        Friend Shared Function EncodedAccount() As Dictionary(Of String, String)
            ' Each pair overrides one setting of the default account; the save test checks the
            ' headers and encodings that result from them.
            Return AppSession.Account("LanguageIndex", "1", "Charset", "utf-8", "ContentTransferEncodingIndex", "2", _
                "FieldEncodingIndex", "2", "ParameterEncodingIndex", "1", "AttachmentEncodingIndex", "2")
        End Function

        ''' <summary>
        ''' Mail &gt; New on the main window opens the editor; OpenForm returns the first open one,
        ''' which is why windows left by earlier tests are disposed.
        ''' </summary>
        Friend Shared Function NewEditor(ByVal app As AppSession) As FormMailEdit
            app.Run("menuMailNew_Click")
            Return AppSession.OpenForm(Of FormMailEdit)()
        End Function

        ''' <summary>
        ''' Calls a private handler by name on any window and pumps messages for 100 ms afterwards.
        ''' </summary>
        Friend Shared Function Run(ByVal editor As Form, ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return AppSession.RunOn(editor, name, args)
        End Function

        ''' <summary>The message file the program wrote, as text.</summary>
        Friend Shared Function Eml(ByVal id As Guid) As String
            ' GetSrcMessagePath builds a backslash path; the slashes are turned round so File can
            ' open it under Mono here.
            Return File.ReadAllText(AppCommon.GetSrcMessagePath(id, True).Replace("\", "/"))
        End Function

        ''' <summary>A row of a table as the data file holds it now.</summary>
        Friend Shared Function Row(ByVal table As String, ByVal id As Guid) As DataRow
            Dim data As New AwDbExData(AppCommon.DataFileName, table)
            ' The whole table is read fresh from the file, so the row shows what was saved rather
            ' than a copy held by the program.
            data.Fill("SELECT * FROM " & table)
            Return data.GetDataRow(New Object() {id})
        End Function

        ''' <summary>A file in a new folder.</summary>
        Friend Shared Function NewFile(ByVal name As String, ByVal text As String) As String
            ' Its own folder keeps the file name free, since that name becomes the attachment's
            ' name.
            Dim p As String = NewFolder() & "/" & name
            File.WriteAllText(p, text)
            Return p
        End Function

        ''' <summary>
        ''' Declared with a single IntPtr passed by reference and a count, so one window handle is
        ''' written as the whole property value.
        ''' </summary>
        <DllImport("libX11")>
        Private Shared Function XChangeProperty(ByVal display As IntPtr, ByVal window As IntPtr, ByVal [property] As IntPtr, ByVal type As IntPtr, _
            ByVal format As Integer, ByVal mode As Integer, ByRef data As IntPtr, ByVal count As Integer) As Integer
        End Function

        ''' <summary>
        ''' Sends the queued change to the X server at once instead of waiting for the next request.
        ''' </summary>
        <DllImport("libX11")>
        Private Shared Function XFlush(ByVal display As IntPtr) As Integer
        End Function

        ''' <summary>
        ''' Brings a window to the front as a window manager does, by naming it the root window's
        ''' _NET_ACTIVE_WINDOW: Mono then raises Activated. Xvfb has no window manager, so Form.Activate
        ''' alone activates nothing.
        ''' </summary>
        Friend Shared Sub Activate(ByVal window As Form)
            ' The X11 backend type and its display, root window and atom fields are not public, so
            ' they are read by reflection.
            Dim x11 As Type = GetType(Form).Assembly.GetType("System.Windows.Forms.XplatUIX11")
            Dim flags As BindingFlags = BindingFlags.Static Or BindingFlags.NonPublic
            Dim display As IntPtr = CType(x11.GetField("DisplayHandle", flags).GetValue(Nothing), IntPtr)
            ' Format 32 with count 1 writes one 32-bit item, the window's handle, as the root
            ' window's _NET_ACTIVE_WINDOW.
            XChangeProperty(display, CType(x11.GetField("RootWindow", flags).GetValue(Nothing), IntPtr), _
                CType(x11.GetField("_NET_ACTIVE_WINDOW", flags).GetValue(Nothing), IntPtr), New IntPtr(33), 32, 0, window.Handle, 1)
            XFlush(display)
            ' Pumping gives Mono time to see the property change and raise Activated before the
            ' caller goes on.
            AppSession.Pump(200)
        End Sub

        Friend Shared Function Drop(ByVal ParamArray paths() As String) As DragEventArgs
            ' The data holds the paths in the FileDrop format; only Copy is allowed and the effect
            ' starts as None, so the DragEnter handler must set it for the test to see Copy.
            Return New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        End Function

        ''' <summary>Windows a failed test left open would be found by the next test: they go.</summary>
        Friend Shared Sub DisposeLeftWindows()
            ' The forms are copied with ToList first, since disposing a form removes it from
            ' OpenForms while the loop runs.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(w) TypeOf w Is FormMailEdit OrElse TypeOf w Is FormAddressBook).ToList()
                f.Dispose()
            Next
            ' AppCommon is shared by all sessions, so a reference to a disposed book would
            ' otherwise stay there for the next test.
            AppCommon.AddressBookForm = Nothing
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            DisposeLeftWindows()
        End Sub

        <Fact>
        Public Sub SaveToSendWritesTheMessageWithTheSettingsEncodings()
            Using app As New AppSession(EncodedAccount())
                Dim editor As FormMailEdit = NewEditor(app)
                ' SrcId is taken now, because the editor is disposed after saving.
                Dim id As Guid = editor.SrcId
                ' Non-ASCII text in To, subject, body and file name makes each encoding setting
                ' show in the file.
                Member(Of TextBox)(editor, "textTo").Text = "Hänako <hanako@mailmgr.test>"
                Member(Of TextBox)(editor, "textSubject").Text = "Grüße"
                Member(Of RichTextBox)(editor, "richDisplayText").Text = "Schöne Grüße."
                ' A file dropped on the attachment list.
                Dim list As ListView = Member(Of ListView)(editor, "listViewPartMessage")
                Dim dropped As DragEventArgs = Drop(NewFile("Büro.txt", "Zimmer 5"))
                ' DragEnter and DragDrop get the same arguments, as a real drop would; the list
                ' item shows the name without its extension.
                Run(editor, "listViewPartMessage_DragEnter", list, dropped)
                Assert.Equal(DragDropEffects.Copy, dropped.Effect)
                Run(editor, "listViewPartMessage_DragDrop", list, dropped)
                Assert.Equal("Büro", list.Items(0).Text)
                ' Saving to Send closes the editor, and with To and subject set no message box
                ' appears.
                Run(editor, "menuMailSaveSend_Click")
                Assert.True(editor.IsDisposed)
                Assert.Empty(app.Messages)

                Dim message As String = Eml(id)
                ' Header words are Q-encoded UTF-8 while the address stays plain; the body is
                ' base64 and the attachment name is B-encoded inside its quoted parameter.
                Assert.Contains("Subject: =?utf-8?Q?Gr=C3=BC=C3=9Fe?=", message)
                Assert.Contains("To: =?utf-8?Q?H=C3=A4nako?= <hanako@mailmgr.test>", message)
                Assert.Contains("Content-Type: text/plain; charset=""utf-8""" & vbCrLf & "Content-Transfer-Encoding: base64", message)
                Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Schöne Grüße.")), message)
                Assert.Contains("name=""=?utf-8?B?" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Büro.txt")) & "?=""", message)
                ' Quoted-printable leaves plain ASCII content such as this unchanged.
                Assert.Contains("Content-Transfer-Encoding: quoted-printable" & vbCrLf & vbCrLf & "Zimmer 5", message)
                ' A copy of the message is also kept in the Cache folder, named by its id.
                Assert.True(File.Exists(app.Folder & "/Cache/" & id.ToString() & ".eml"))

                Dim md1 As DataRow = Row("md1tbl", id)
                Assert.Equal("Grüße", md1("md1_subject"))
                ' The row sits in the Send folder, cleared for sending and flagged as having an
                ' attachment.
                Assert.Equal(AppSystemNodeId.Send, md1("md1_nodeid"))
                Assert.Equal(True, md1("md1_permitsend"))
                Assert.Equal(True, md1("md1_attachment"))
                ' md2tbl keeps the attachment's full file name and the body text.
                Dim md2 As DataRow = Row("md2tbl", id)
                Assert.Equal("Büro.txt", md2("md2_filename"))
                Assert.Contains("Schöne Grüße.", CStr(md2("md2_text")))

                ' The main window's Send folder now lists the message, with the subject in subitem
                ' 1.
                Dim sendList As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Send)
                Assert.Equal(1, sendList.Items.Count)
                Assert.Equal("Grüße", sendList.Items(0).SubItems(1).Text)
            End Using
        End Sub

        <Fact>
        Public Sub SaveToSendNeedsToAndSubject()
            Using app As New AppSession()
                Dim editor As FormMailEdit = NewEditor(app)
                Member(Of TextBox)(editor, "textSubject").Text = "No one"
                ' Blanks only count as no destination; each failed save shows its message and
                ' leaves the editor open.
                Member(Of TextBox)(editor, "textTo").Text = "  "
                Run(editor, "menuMailSaveSend_Click")
                Member(Of TextBox)(editor, "textTo").Text = MailServers.Address
                Member(Of TextBox)(editor, "textSubject").Text = ""
                Run(editor, "menuMailSaveSend_Click")
                Assert.Equal(New String() {"Please set a destination.    ", "Please set a subject.    "}, app.Messages.ToArray())
                Assert.False(editor.IsDisposed)
                ' Neither failed save wrote a message file.
                Assert.False(File.Exists(AppCommon.GetSrcMessagePath(editor.SrcId, True).Replace("\", "/")))
                ' Closing a changed editor asks whether to save; No discards it.
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub ClosingAsksAndDoesWhatTheAnswerSays()
            Using app As New AppSession()
                Dim editor As FormMailEdit = NewEditor(app)
                Member(Of TextBox)(editor, "textSubject").Text = "Maybe"
                ' Cancel on the save question keeps the editor open.
                app.Answers.Enqueue(DialogResult.Cancel)
                Run(editor, "menuFileClose_Click")
                Assert.False(editor.IsDisposed)
                ' After Cancel the message already counts as a draft, so the question is the short one.
                app.Answers.Enqueue(DialogResult.No)
                Run(editor, "menuFileClose_Click")
                Assert.True(editor.IsDisposed)
                Assert.Equal(New String() {"Do you save this message to the draft?    ", "Do you save this message?    "}, app.Messages.ToArray())
                ' No on the second question closes without writing a file.
                Assert.False(File.Exists(AppCommon.GetSrcMessagePath(editor.SrcId, True).Replace("\", "/")))

                editor = NewEditor(app)
                Member(Of TextBox)(editor, "textSubject").Text = "Kept"
                ' Yes saves to Draft, where the main window lists it.
                app.Answers.Enqueue(DialogResult.Yes)
                Run(editor, "menuFileClose_Click")
                Assert.True(editor.IsDisposed)
                Assert.Equal(AppSystemNodeId.Draft, Row("md1tbl", editor.SrcId)("md1_nodeid"))
                Assert.Equal("Kept", ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Draft).Items(0).SubItems(1).Text)

                ' An untouched editor closes without a question.
                NewEditor(app).Close()
                ' The untouched editor added no question to the three.
                Assert.Equal(3, app.Messages.Count)
            End Using
        End Sub

        <Fact>
        Public Sub DraftIsEditedByDoubleClickAndSavedToSend()
            Using app As New AppSession()
                Dim editor As FormMailEdit = NewEditor(app)
                Dim id As Guid = editor.SrcId
                Member(Of TextBox)(editor, "textCc").Text = "jiro@mailmgr.test"
                Member(Of TextBox)(editor, "textSubject").Text = "Plan"
                Member(Of RichTextBox)(editor, "richDisplayText").Text = "First draft."
                ' Saving a draft asks nothing and leaves the message editable but not sendable.
                Run(editor, "menuMailSaveDraft_Click")
                Assert.Empty(app.Messages)
                Dim md1 As DataRow = Row("md1tbl", id)
                Assert.Equal(AppSystemNodeId.Draft, md1("md1_nodeid"))
                Assert.Equal(True, md1("md1_permitedit"))
                Assert.Equal(False, md1("md1_permitsend"))

                Dim drafts As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Draft)
                ' A double-click on the selected draft reopens the same message, with the same
                ' SrcId, not a copy.
                ReceiveSendTests.SelectMessage(drafts, 0)
                app.Run("listViewMessage_DoubleClick")
                editor = AppSession.OpenForm(Of FormMailEdit)()
                Assert.Equal(id, editor.SrcId)
                Assert.Equal("jiro@mailmgr.test", editor.Cc)
                Assert.Equal("Plan", Member(Of TextBox)(editor, "textSubject").Text)
                ' Trailing line breaks are trimmed before comparing the body.
                Assert.Equal("First draft.", Member(Of RichTextBox)(editor, "richDisplayText").Text.TrimEnd())
                editor.To = MailServers.Address
                Run(editor, "menuMailSaveSend_Click")
                Assert.Empty(app.Messages)
                ' The main window is brought to the front through X11 before its folders are read.
                Activate(app.Form)

                ' The message moved from Draft to Send: Draft is empty and Send holds one.
                Assert.Equal(0, ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Draft).Items.Count)
                Assert.Equal(1, ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                Assert.Equal(True, Row("md1tbl", id)("md1_permitsend"))
                Assert.Contains("To: " & MailServers.Address, Eml(id))
            End Using
        End Sub

        ''' <summary>Receives one message and selects it in the Receive folder.</summary>
        Friend Shared Function ReceiveOne(ByVal app As AppSession, ByVal message As String) As Guid
            ' Clears the test server's mailbox before delivering, so the one message is the only
            ' one there to receive.
            MailServers.Clear()
            MailServers.Deliver(message)
            ' The Receive folder is shown before receiving, so its list is the one the new message
            ' appears in.
            Dim inbox As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Receive)
            app.Run("menuMailReceive_Click")
            ReceiveSendTests.SelectMessage(inbox, 0)
            ' MessageDataId is read from the list item's Tag; it is the id under which the
            ' message's rows are looked up.
            Return Member(Of Guid)(inbox.Items(0).Tag, "MessageDataId")
        End Function

        <Fact>
        Public Sub ReplyQuotesTheMessageAndRefersToIt()
            ' Headers are put in front of Subject: a Received line, a Reply-To and a References
            ' list of two ids.
            Dim original As String = ReceiveSendTests.Message("Lunch", "Shall we?" & vbLf & "At noon.") _
                .Replace("Subject:", "Received: from mx.mailmgr.test by mailmgr.test; Mon, 14 Dec 2026 10:00:05 +0900" & vbLf & _
                         "Reply-To: Lunch Club <club@mailmgr.test>" & vbLf & _
                         "References: <m1@mailmgr.test> <m2@mailmgr.test>" & vbLf & "Subject:")
            ' A known Message-ID lets the reply's In-Reply-To and References be compared exactly.
            original = Text.RegularExpressions.Regex.Replace(original, "Message-ID: <.*>", "Message-ID: <m3@mailmgr.test>")
            Using app As New AppSession()
                ReceiveOne(app, original)
                ' A received message does not permit editing: Mail > Edit opens nothing.
                app.Run("menuMailEdit_Click")
                Assert.Null(AppSession.OpenForm(Of FormMailEdit)())
                app.Run("menuMailRe_Click")
                Dim editor As FormMailEdit = AppSession.OpenForm(Of FormMailEdit)()
                ' The reply goes to the Reply-To address, not to From.
                Assert.Equal("Lunch Club <club@mailmgr.test>", editor.To)
                Assert.Equal("Re: Lunch", Member(Of TextBox)(editor, "textSubject").Text)
                Dim body As String = Member(Of RichTextBox)(editor, "richDisplayText").Text
                Assert.Contains("From:    Hanako <hanako@mailmgr.test>", body)
                ' Carriage returns are removed so only the quoted lines with their > prefix are
                ' matched.
                Assert.Contains(">Shall we?" & vbLf & ">At noon." & vbLf, body.Replace(vbCr, ""))
                Run(editor, "menuMailSaveSend_Click")
                Assert.Empty(app.Messages)

                Dim message As String = Eml(editor.SrcId)
                Assert.Contains("In-Reply-To: <m3@mailmgr.test>", message)
                ' In the message file the quoted lines end in CRLF and are followed by a line
                ' starting with ---.
                Assert.Contains(vbCrLf & ">Shall we?" & vbCrLf & ">At noon." & vbCrLf & "---", message)
                ' Only the last of the old references is kept, then the replied message.
                Assert.Contains("References: <m2@mailmgr.test> <m3@mailmgr.test>", message)
                ' The replied id is also kept in md1tbl's md1_inreplyto.
                Assert.Equal("<m3@mailmgr.test>", Row("md1tbl", editor.SrcId)("md1_inreplyto"))
            End Using
        End Sub

        <Fact>
        Public Sub ForwardCarriesTheOriginalsAttachments()
            ' A multipart/mixed message of two parts: a text part and plan.txt, base64 in the
            ' original.
            Dim original As String = ReceiveSendTests.Message("Plan", "") _
                .Replace("Content-Type: text/plain; charset=us-ascii", "Content-Type: multipart/mixed; boundary=""b1""") & _
                "--b1" & vbLf & "Content-Type: text/plain; charset=us-ascii" & vbLf & vbLf & "See the plan." & vbLf & _
                "--b1" & vbLf & "Content-Type: text/plain; name=""plan.txt""" & vbLf & _
                "Content-Disposition: attachment; filename=""plan.txt""" & vbLf & "Content-Transfer-Encoding: base64" & vbLf & vbLf & _
                Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("Room 5")) & vbLf & "--b1--" & vbLf
            ' New attachments go as quoted-printable; the forwarded one keeps its own base64.
            Using app As New AppSession(AppSession.Account("AttachmentEncodingIndex", "2"))
                Dim originalId As Guid = ReceiveOne(app, original)
                app.Run("menuMailFw_Click")
                Dim editor As FormMailEdit = AppSession.OpenForm(Of FormMailEdit)()
                ' The forward is a new message with its own id and no recipient yet.
                Assert.NotEqual(originalId, editor.SrcId)
                Assert.Equal("", editor.To)
                Assert.Equal("Fw: Plan", Member(Of TextBox)(editor, "textSubject").Text)
                Assert.Contains("See the plan.", Member(Of RichTextBox)(editor, "richDisplayText").Text)
                ' The original's attachment is listed, shown without its extension.
                Assert.Equal("plan", Member(Of ListView)(editor, "listViewPartMessage").Items(0).Text)
                Run(editor, "menuMailSaveDraft_Click")

                Dim message As String = Eml(editor.SrcId)
                ' A forward carries no In-Reply-To.
                Assert.DoesNotContain("In-Reply-To", message)
                Assert.Contains("filename=""plan.txt""" & vbCrLf & "Content-Transfer-Encoding: base64" & vbCrLf & vbCrLf & _
                                Convert.ToBase64String(Text.Encoding.ASCII.GetBytes("Room 5")), message)
                Assert.Equal("plan.txt", Row("md2tbl", editor.SrcId)("md2_filename"))
                ' Forwarding leaves the original in the Receive folder.
                Assert.Equal(AppSystemNodeId.Receive, Row("md1tbl", originalId)("md1_nodeid"))
            End Using
        End Sub

        ''' <summary>Answers the next open or save file dialog with the given files.</summary>
        Friend Shared Sub AnswerNextFileDialog(ByVal app As AppSession, ByVal ParamArray fileNames() As String)
            ' Clears OnDialog first so it answers just one dialog; AnswerFileDialog then answers
            ' that dialog with the file names.
            app.OnDialog = Sub(f As Form)
                               app.OnDialog = Nothing
                               AnswerFileDialog(f, fileNames)
                           End Sub
        End Sub

        <Fact>
        Public Sub AttachmentsAreAddedOpenedSavedAndRemoved()
            Using app As New AppSession()
                Dim editor As FormMailEdit = NewEditor(app)
                Dim list As ListView = Member(Of ListView)(editor, "listViewPartMessage")
                ' Both files sit in one folder so one open dialog can pick them together.
                Dim folder As String = Path.GetDirectoryName(NewFile("a.txt", "alpha"))
                File.WriteAllText(folder & "/b.txt", "beta")
                AnswerNextFileDialog(app, folder & "/a.txt", folder & "/b.txt")
                Run(editor, "menuMailAttachFiles_Click")
                ' Items appear in the order chosen, each shown without its extension.
                Assert.Equal(New String() {"a", "b"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())

                list.Items(1).Selected = True
                ' Opening copies the selected attachment into WorkSpace under its file name and
                ' hands that path to the desktop opener, as Opened() records.
                Run(editor, "menuMailOpenAttachment_Click")
                Assert.Equal("beta", File.ReadAllText(app.Folder & "/WorkSpace/b.txt"))
                Assert.Equal(New String() {app.Folder & "/WorkSpace/b.txt"}, Opened())

                Dim saved As String = NewFolder() & "/kept.txt"
                AnswerNextFileDialog(app, saved)
                ' The second item is still selected, so its content is saved to the chosen path.
                Run(editor, "menuMailSaveAttachment_Click")
                Assert.Equal("beta", File.ReadAllText(saved))

                ' Deleting the selected item leaves the first.
                Run(editor, "menuMailDeleteAttachment_Click")
                Assert.Equal("a", list.Items(0).Text)
                list.Items(0).Selected = True
                ' The Delete key on KeyUp removes the selected item, as the menu does.
                Run(editor, "listViewPartMessage_KeyUp", list, New KeyEventArgs(Keys.Delete))
                Assert.Equal(0, list.Items.Count)
                ' None of these steps showed a message box.
                Assert.Empty(app.Messages)
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub UndoAndRedoTheBody()
            ' AdjustLen 20 is the line length the Adjust commands wrap to.
            Using app As New AppSession(AppSession.Account("AdjustLen", "20"))
                Dim editor As FormMailEdit = NewEditor(app)
                ' The editor must be the active window for SendKeys to type into it.
                Activate(editor)
                Dim body As RichTextBox = Member(Of RichTextBox)(editor, "richDisplayText")
                body.Text = "Hello"
                body.Focus()
                ' Position 5 is the end of "Hello", so the typed text is appended.
                body.SelectionStart = 5
                ' Typed keys make an undoable edit; the Text set above is what Undo goes back to.
                SendKeys.SendWait(" world, how are you")
                Run(editor, "menuEditUndo_Click")
                ' Taken before Redo so both results can be checked afterwards.
                Dim afterUndo As String = body.Text
                Run(editor, "menuEditRedo_Click")
                Assert.Equal("Hello", afterUndo)
                Assert.Equal("Hello world, how are you", body.Text)
                Assert.True(body.Enabled)
                ' Undo after an Adjust gives back the text before it, Redo the adjusted text.
                Run(editor, "menuEditAdjustAllLeave_Click")
                Dim adjusted As String = body.Text
                Run(editor, "menuEditUndo_Click")
                Assert.Equal("Hello world, how are you", body.Text)
                Run(editor, "menuEditRedo_Click")
                Assert.Equal(adjusted, body.Text)
                Assert.NotEqual("Hello world, how are you", adjusted)
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub AdjustTextInFourWaysStartsBehindTheGate()
            Using app As New AppSession(AppSession.Account("AdjustLen", "20"))
                Dim editor As FormMailEdit = NewEditor(app)
                Activate(editor)
                ' Both Adjust menus are disabled, yet calling their handlers directly still works.
                Assert.False(Member(Of MenuItem)(editor, "menuEditAdjustAll").Enabled)
                Assert.False(Member(Of MenuItem)(editor, "menuEditAdjustSelected").Enabled)
                Dim body As RichTextBox = Member(Of RichTextBox)(editor, "richDisplayText")
                Dim results As New List(Of String)
                For Each handler As String In New String() {"menuEditAdjustAllLeave_Click", "menuEditAdjustAllDelete_Click", "menuEditAdjustSelectedLfLeave_Click", "menuEditAdjustSelectedLfDelete_Click"}
                    ' Each round restores the text, so every handler starts from the same four
                    ' lines.
                    body.Text = "Head" & vbLf & "one two three four five six" & vbLf & "seven eight" & vbLf & "Tail"
                    ' Position 5 is just past "Head" and its line break; 39 is 27 for the second
                    ' line, 1 for its break and 11 for the third, so the selection covers the
                    ' middle lines exactly.
                    body.Select(5, 39)
                    Run(editor, handler)
                    ' In the first result "one two three four " is 19 characters and adding "five"
                    ' would pass 20, so the line breaks there; deleting breaks first gives
                    ' "Headone two three " at 18, with "four" next too long.
                    results.Add(body.Text.Replace(vbLf, "/"))
                Next
                ' At most 20 characters a line; deleting line breaks joins the lines as they are.
                Assert.Equal(New String() {"Head/one two three four /five six/seven eight/Tail", _
                                           "Headone two three /four five sixseven /eightTail", _
                                           "Head/one two three four /five six/seven eight/Tail", _
                                           "Head/one two three four /five sixseven eight/Tail"}, results.ToArray())
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub SignaturesStartBehindTheGate()
            ' SgnIndex 1 picks the second signature row for the Signature command.
            Using app As New AppSession(AppSession.Account("SgnIndex", "1"))
                ' Two signatures as the setup keeps them in sgntbl.
                For Each pair As String() In New String()() {New String() {"Home", "-- Taro"}, New String() {"Work", "-- Taro, Sales"}}
                    ' The rows go into the table AppCommon shares and are written before the
                    ' editor opens, so its submenu lists them.
                    Dim sgn As DataRow = AppCommon.DvSgn.Table.NewRow()
                    sgn("sgn_id") = Guid.NewGuid()
                    sgn("sgn_name") = pair(0)
                    sgn("sgn_body") = pair(1)
                    AppCommon.DvSgn.Table.Rows.Add(sgn)
                Next
                AppCommon.DbExDataSgn.Update()
                Dim editor As FormMailEdit = NewEditor(app)
                Assert.False(Member(Of MenuItem)(editor, "menuMailSgn").Enabled)
                Dim selected As MenuItem = Member(Of MenuItem)(editor, "menuMailSelectedSgn")
                Assert.False(selected.Enabled)
                ' One submenu item per row in the order added, with access keys &0 and &1.
                Assert.Equal(New String() {"Home(&0)", "Work(&1)"}, selected.MenuItems.Cast(Of MenuItem)().Select(Function(m) m.Text).ToArray())

                ' The Signature command inserts the second row's text, and the submenu's first
                ' item then adds the first row's, with no line break between them.
                Run(editor, "menuMailSgn_Click")
                Run(editor, "menuMailSgnSub_Click", selected.MenuItems(0), EventArgs.Empty)
                Assert.Equal("-- Taro, Sales-- Taro", Member(Of RichTextBox)(editor, "richDisplayText").Text)
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub AddressFieldsAreTidiedOnLeaving()
            Using app As New AppSession()
                Dim editor As FormMailEdit = NewEditor(app)
                For Each field As String In New String() {"To", "Cc", "Bcc"}
                    Dim box As TextBox = Member(Of TextBox)(editor, "text" & field)
                    ' Semicolons, commas, extra blanks and a trailing colon all come out as one
                    ' list separated by ", ".
                    box.Text = " a@mailmgr.test;  b@mailmgr.test ,c@mailmgr.test:"
                    ' Leaving the field is what tidies it; the same input is checked in each of
                    ' the three fields.
                    Run(editor, "text" & field & "_Leave")
                    Assert.Equal("a@mailmgr.test, b@mailmgr.test, c@mailmgr.test", box.Text)
                Next
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        ''' <summary>Puts addresses into adrtbl as the address book keeps them.</summary>
        Friend Shared Sub AddAddresses(ByVal ParamArray nameAndEmail() As String)
            Dim adr As New AwDbExData(AppCommon.DataFileName, "adrtbl")
            ' The table is read first so NewRow has its columns; each pair gets a new Guid key,
            ' and an odd count of strings fails on the missing address.
            adr.Fill("SELECT * FROM adrtbl")
            For i As Integer = 0 To nameAndEmail.Length - 1 Step 2
                Dim r As DataRow = adr.Table.NewRow()
                r("adr_id") = Guid.NewGuid()
                r("adr_name") = nameAndEmail(i)
                r("adr_email") = nameAndEmail(i + 1)
                adr.Table.Rows.Add(r)
            Next
            ' One Update writes all the new rows to the file.
            adr.Update()
        End Sub

        <Fact>
        Public Sub AddressBookFillsTheFieldsOfTheEditorThatOpenedIt()
            Using app As New AppSession()
                AddAddresses("Hanako", "hanako@mailmgr.test", "Jiro", "jiro@mailmgr.test")
                Dim editor As FormMailEdit = NewEditor(app)
                ' A recipient set beforehand shows that the book starts from the editor's current
                ' To.
                editor.To = "taro@mailmgr.test"
                Dim book As FormAddressBook = Nothing
                ' Each button opens the book on its own list; a double-click adds there, Input to Mail hands it back.
                For Each pick As String() In New String()() {New String() {"buttonCc_Click", "radioCc", "0"}, New String() {"buttonBcc_Click", "radioBcc", "1"}, _
                                                              New String() {"buttonTo_Click", "radioTo", "1"}, New String() {"menuToolAddressBook_Click", "radioTo", "0"}}
                    Run(editor, pick(0))
                    book = AppSession.OpenForm(Of FormAddressBook)()
                    ' Each way of opening checks its own radio button.
                    Assert.True(Member(Of RadioButton)(book, pick(1)).Checked)
                    Assert.Equal(editor.To, book.To)
                    Member(Of ListView)(book, "listViewAddress").Items(CInt(pick(2))).Selected = True
                    ' A double-click adds the selected entry to the checked list.
                    Run(book, "listViewAddress_DoubleClick")
                    ' Input to Mail hands the book's fields back to the editor that opened it.
                    Run(book, "menuAddressInput_Click")
                    ' Cleared so the next round selects only its own entry.
                    Member(Of ListView)(book, "listViewAddress").SelectedItems.Clear()
                Next
                ' To keeps the preset address and adds the two entries in the order of the rounds.
                Assert.Equal("taro@mailmgr.test, ""Jiro"" <jiro@mailmgr.test>, ""Hanako"" <hanako@mailmgr.test>", editor.To)
                Assert.Equal("""Hanako"" <hanako@mailmgr.test>", editor.Cc)
                Assert.Equal("""Jiro"" <jiro@mailmgr.test>", editor.Bcc)
                book.Close()
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

    End Class

End Namespace
