Imports System.Windows.Forms
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>Receiving and sending from the main window against the servers of tests/servers.</summary>
    Public Class ReceiveSendTests

        Friend Shared Function Message(ByVal subject As String, ByVal body As String, Optional ByVal repeat As Integer = 1) As String
            Return "From: Hanako <hanako@mailmgr.test>" & vbLf & _
                "To: Taro <taro@mailmgr.test>" & vbLf & _
                "Subject: " & subject & vbLf & _
                "Date: Mon, 14 Dec 2026 10:00:00 +0900" & vbLf & _
                "Message-ID: <" & Guid.NewGuid().ToString() & "@mailmgr.test>" & vbLf & _
                "MIME-Version: 1.0" & vbLf & _
                "Content-Type: text/plain; charset=us-ascii" & vbLf & vbLf & _
                String.Concat(Enumerable.Repeat(body & vbLf, repeat))
        End Function

        ''' <summary>Shows a folder of the tree as a click on it does.</summary>
        Friend Shared Function ShowFolder(ByVal app As AppSession, ByVal nodeId As Guid) As ListView
            ' The tree and the message list are reached by their private field names, so renaming
            ' either control on the main form breaks every test that uses this helper.
            Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
            ' Setting SelectedNode raises the tree's selection events as a click would; the node
            ' is found from the root node collection by its id.
            tree.SelectedNode = CType(app.Run("getNode", tree.Nodes, nodeId), TreeNode)
            AppSession.Pump(100)
            ' The list is read only after the pause, so callers get it once the selection of the
            ' new folder has been handled.
            Return app.Field(Of ListView)("listViewMessage")
        End Function

        ''' <summary>Selects a message of the list as a click on it does.</summary>
        Friend Shared Sub SelectMessage(ByVal list As ListView, ByVal index As Integer)
            ' Clearing first leaves only the item at index selected; an index outside Items throws
            ' ArgumentOutOfRangeException.
            list.SelectedItems.Clear()
            ' Focus is set before selection because a mouse click gives the item both.
            list.Items(index).Focused = True
            list.Items(index).Selected = True
            AppSession.Pump(200)
        End Sub

        ''' <summary>
        ''' In the list, column 1 holds the subject and column 2 the sender, as the asserts below
        ''' read them; with the default account a received message is deleted from the server.
        ''' </summary>
        <Fact>
        Public Sub ReceivedMessagesAreShownAndLeaveTheServer()
            ' Each test empties the test mailbox first so its counts start from zero.
            MailServers.Clear()
            MailServers.Deliver(Message("Greetings", "See you tomorrow."))
            Using app As New AppSession()
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                ' Messages holds the texts the program put up for the user; empty means the
                ' receive reported nothing.
                Assert.Empty(app.Messages)
                Assert.Equal(1, list.Items.Count)
                Assert.Equal("Greetings", list.Items(0).SubItems(1).Text)
                Assert.Contains("Hanako", list.Items(0).SubItems(2).Text)
                SelectMessage(list, 0)
                Assert.Contains("See you tomorrow.", app.Field(Of RichTextBox)("richDisplayText").Text)
            End Using
            ' The server count is read after End Using, once the session is closed.
            Assert.Equal(0, MailServers.Count())
        End Sub

        <Fact>
        Public Sub AMessageThatCannotBeStoredStaysOnTheServer()
            MailServers.Clear()
            MailServers.Deliver(Message("Kept", "Not stored here."))
            Using app As New AppSession()
                ' Pointing the store folder at a path that does not exist makes storing the
                ' received message fail.
                Global.MailMgr.AppCommon.AppSrcMessagePath = app.Folder & "\Missing"
                app.Run("menuMailReceive_Click")
                ' The usual folder is restored right after the receive, before the asserts.
                Global.MailMgr.AppCommon.AppSrcMessagePath = app.Folder & "\SrcMessage"
                ' The expected text keeps the trailing spaces exactly as the program writes it.
                Assert.Equal({"An error occurred.    "}, app.Messages)
            End Using
            ' Because the message could not be stored, it must still be on the server.
            Assert.Equal(1, MailServers.Count())
        End Sub

        ''' <summary>Writes a new message in the editor and saves it to Send.</summary>
        Friend Shared Sub WriteToSend(ByVal app As AppSession, ByVal subject As String, ByVal body As String)
            Dim editor As FormMailEdit = EditorTests.NewEditor(app)
            ' The recipient is the test mailbox, so a successful send can be received back by the
            ' same account.
            Member(Of TextBox)(editor, "textTo").Text = MailServers.Address
            Member(Of TextBox)(editor, "textSubject").Text = subject
            Member(Of RichTextBox)(editor, "richDisplayText").Text = body
            ' The editor's save handler is called directly with a null sender and empty event
            ' arguments, as a menu click would call it.
            CallPrivate(editor, "menuMailSaveSend_Click", Nothing, EventArgs.Empty)
            AppSession.Pump(200)
        End Sub

        ''' <summary>Waits until the mailbox holds the given number of messages.</summary>
        Friend Shared Function WaitForMailbox(ByVal count As Integer) As Integer
            Dim n As Integer
            ' Polls at most 50 times, 100 ms apart, so about five seconds, because the server may
            ' deliver only after the client's send has returned.
            For i As Integer = 1 To 50
                n = MailServers.Count()
                If n = count Then Exit For
                Threading.Thread.Sleep(100)
            Next
            ' The last count read is returned even on timeout, so the caller's Assert.Equal shows
            ' the real number. For example, WaitForMailbox(1) returns 0 if nothing arrives within
            ' the five seconds.
            Return n
        End Function

        <Fact>
        Public Sub SentMessageMovesToSentAndArrives()
            MailServers.Clear()
            Using app As New AppSession()
                WriteToSend(app, "Report", "The numbers are in.")
                ' ShowFolder is called again for each check so the list reflects the current
                ' contents of that folder.
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                app.Run("menuMailSend_Click")
                Assert.Empty(app.Messages)
                ' After a successful send the message leaves Send and appears in Sent.
                Assert.Equal(0, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                Dim sent As ListView = ShowFolder(app, AppSystemNodeId.Sent)
                Assert.Equal(1, sent.Items.Count)
                Assert.Equal("Report", sent.Items(0).SubItems(1).Text)
                ' The test waits for delivery before receiving, otherwise the receive could find
                ' an empty mailbox.
                Assert.Equal(1, WaitForMailbox(1))
                ' The next receive brings it back.
                Dim inbox As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                Assert.Equal(1, inbox.Items.Count)
                SelectMessage(inbox, 0)
                Assert.Contains("The numbers are in.", app.Field(Of RichTextBox)("richDisplayText").Text)
            End Using
        End Sub

        ''' <summary>
        ''' key is the account setting turned on and method the mechanism name expected in the SMTP
        ''' server's log line for the test user.
        ''' </summary>
        <Theory>
        <InlineData("SmtpAuthPlain", "PLAIN")>
        <InlineData("SmtpAuthLogin", "LOGIN")>
        <InlineData("SmtpAuthCramMd5", "CRAM-MD5")>
        Public Sub SendAuthenticatesWithTheChosenMechanism(ByVal key As String, ByVal method As String)
            MailServers.Clear()
            ' The log outlives single tests, so the count is taken before sending and only an
            ' increase of exactly one is accepted.
            Dim before As Integer = MailServers.LogCount("postfix", "sasl_method=" & method & ", sasl_username=" & MailServers.User)
            Using app As New AppSession(AppSession.Account("SmtpAuth", "True", key, "True"))
                WriteToSend(app, "Auth " & method, "Signed in.")
                app.Run("menuMailSend_Click")
                Assert.Empty(app.Messages)
            End Using
            ' Waiting for delivery first means the send has finished on the server before its log
            ' is counted again.
            Assert.Equal(1, WaitForMailbox(1))
            Assert.Equal(before + 1, MailServers.LogCount("postfix", "sasl_method=" & method & ", sasl_username=" & MailServers.User))
        End Sub

        <Fact>
        Public Sub PopBeforeSmtpLogsInBeforeSending()
            MailServers.Clear()
            ' As with SMTP authentication, the count of login lines before the test is kept so
            ' only this test's single POP login is checked.
            Dim before As Integer = MailServers.LogCount("dovecot", "Login: user=<" & MailServers.User & ">")
            Using app As New AppSession(AppSession.Account("PopBeforSmtp", "True"))
                WriteToSend(app, "After POP", "Sent after a POP login.")
                app.Run("menuMailSend_Click")
                Assert.Empty(app.Messages)
            End Using
            Assert.Equal(before + 1, MailServers.LogCount("dovecot", "Login: user=<" & MailServers.User & ">"))
            Assert.Equal(1, WaitForMailbox(1))
        End Sub

        <Fact>
        Public Sub ApopReceives()
            MailServers.Clear()
            MailServers.Deliver(Message("By APOP", "Digest login."))
            ' Counted before the session so exactly one new APOP login must appear.
            Dim before As Integer = MailServers.LogCount("dovecot", "method=APOP")
            Using app As New AppSession(AppSession.Account("Apop", "True"))
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                Assert.Equal(1, list.Items.Count)
            End Using
            Assert.Equal(before + 1, MailServers.LogCount("dovecot", "method=APOP"))
        End Sub

        <Fact>
        Public Sub LeftMailIsReceivedOnce()
            MailServers.Clear()
            MailServers.Deliver(Message("Kept", "Still on the server."))
            Using app As New AppSession(AppSession.Account("LeaveMessage", "True"))
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                ' Two receives are run on purpose; with the message left on the server the second
                ' one must not store it again.
                app.Run("menuMailReceive_Click")
                app.Run("menuMailReceive_Click")
                Assert.Equal(1, list.Items.Count)
            End Using
            ' Leaving the message means it is still on the server after both receives.
            Assert.Equal(1, MailServers.Count())
        End Sub

        <Fact>
        Public Sub WrongPasswordGivesTheProgramsMessage()
            MailServers.Clear()
            MailServers.Deliver(Message("Locked", "Not for you."))
            ' The wrong password is given through Encrypted, in the form the account setting holds
            ' it.
            Using app As New AppSession(AppSession.Account("PopPassword", AppSession.Encrypted("wrong")))
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                Assert.Equal(New String() {"Cannot connect to the POP server    "}, app.Messages.ToArray())
                ' A failed login stores nothing, and the message stays on the server.
                Assert.Equal(0, list.Items.Count)
            End Using
            Assert.Equal(1, MailServers.Count())
        End Sub

        <Fact>
        Public Sub SendAndReceiveRunInOneGo()
            MailServers.Clear()
            MailServers.Deliver(Message("Waiting", "Was already there."))
            Using app As New AppSession()
                WriteToSend(app, "Outgoing", "Goes out first.")
                ' One command both sends the Send folder and receives; the asserts check the sent
                ' copy and that the first received item is the waiting message.
                app.Run("menuMailSR_Click")
                Assert.Empty(app.Messages)
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Sent).Items.Count)
                Assert.Contains("Waiting", ShowFolder(app, AppSystemNodeId.Receive).Items(0).SubItems(1).Text)
            End Using
        End Sub

        <Fact>
        Public Sub BreakStopsAReceiveInProgress()
            MailServers.Clear()
            ' Each message has 30000 body lines of 77 bytes (76 characters plus LF), about 2.3 MB,
            ' so receiving the pair takes long enough for a break to land between them.
            MailServers.Deliver(Message("Large 1", New String("x"c, 76), 30000))
            MailServers.Deliver(Message("Large 2", New String("y"c, 76), 30000))
            Using app As New AppSession()
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                ' Esc while nothing runs is dropped; the next one acts on the receive.
                app.Run("menuMailBreak_Click")
                ' Esc once the first message has arrived, before the second one comes.
                Dim breaker As New Threading.Thread(Sub()
                                                        ' The helper thread polls every 2 ms until the first
                                                        ' stored file shows up in SrcMessage, then calls the
                                                        ' break handler from this background thread.
                                                        While Directory.GetFiles(app.Folder & "/SrcMessage").Length = 0
                                                            Threading.Thread.Sleep(2)
                                                        End While
                                                        CallPrivate(app.Form, "menuMailBreak_Click", Nothing, EventArgs.Empty)
                                                    End Sub)
                breaker.Start()
                app.Run("menuMailReceive_Click")
                Assert.Empty(app.Messages)
                ' Only the first message was stored when the break took effect.
                Assert.Equal(1, list.Items.Count)
                ' The broken session deleted nothing; the next receive skips the one it has.
                Assert.Equal(2, MailServers.Count())
                ' The second receive takes only the message not yet stored, then deletes both from
                ' the server.
                app.Run("menuMailReceive_Click")
                Assert.Equal(2, list.Items.Count)
            End Using
            Assert.Equal(0, MailServers.Count())
        End Sub

        <Fact>
        Public Sub AutoReceiveShowsTheReceivedNotice()
            MailServers.Clear()
            MailServers.Deliver(Message("Timed", "Came by the timer."))
            Using app As New AppSession(AppSession.Account("AutoReceive", "True", "AutoReceiveInterval", "1", "AutoReceiveDialog", "True"))
                ' The settings enable the timer when the session starts; the tick handler is then
                ' run directly instead of waiting out the interval.
                Assert.True(app.Field(Of Timer)("timerAutoReceive").Enabled)
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("timerAutoReceive_Tick")
                Assert.Equal(1, list.Items.Count)
                Assert.True(FormDlgReceived.Instance.Visible)
                ' The notice is closed here so the window does not stay open after the test.
                FormDlgReceived.Instance.Close()
            End Using
        End Sub

        <Fact>
        Public Sub SendDialsTheConfiguredEntryFirst()
            UsePhonebook()
            MailServers.Clear()
            Using app As New AppSession(AppSession.Account("ConnectDialup", "True", "ConnectEntryName", "Nowhere"))
                WriteToSend(app, "Dialed", "Over the modem.")
                app.Run("menuMailSend_Click")
                ' Dialing the entry Nowhere fails, the message is reported, and the mail stays in
                ' Send.
                Assert.Equal(New String() {"Cannot begin dial-up connection.    "}, app.Messages.ToArray())
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                ' With the entry changed to Office the same Send is retried in the same session.
                AppCommon.ConnectEntryName = "Office"
                app.Run("menuMailSend_Click")
                ' The count stays at one, so the successful dial and send added no new message.
                Assert.Equal(1, app.Messages.Count)
                ' The dial-up connection is still open after the send has finished.
                Assert.True(app.Field(Of Telsano.Dialup.AwDialupLE)("_dialup").Connected)
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Sent).Items.Count)
            End Using
        End Sub

        <Fact>
        Public Sub AFailedDialLeavesNoTransferWaiting()
            UsePhonebook()
            MailServers.Clear()
            MailServers.Deliver(Message("Waiting", "On the server."))
            Using app As New AppSession(AppSession.Account("ConnectDialup", "True", "ConnectEntryName", "Nowhere"))
                WriteToSend(app, "Queued", "Not yet.")
                ' This Send fails at dialing, as in SendDialsTheConfiguredEntryFirst.
                app.Run("menuMailSend_Click")
                ' The Receive after a failed Send only receives.
                AppCommon.ConnectEntryName = "Office"
                ' The Receive that follows must not also send the queued message, so Send still
                ' holds one item afterwards.
                app.Run("menuMailReceive_Click")
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Receive).Items.Count)
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                ' The Send after a failed Receive only sends.
                app.Run("menuToolEndDialup_Click")
                AppCommon.ConnectEntryName = "Nowhere"
                app.Run("menuMailReceive_Click")
                ' Delivered after the failed Receive, so the later Send must not fetch it.
                MailServers.Deliver(Message("Later", "Stays on the server."))
                AppCommon.ConnectEntryName = "Office"
                ' The Send after the failed Receive only sends: Sent gets one item and Receive
                ' still holds only the first message.
                app.Run("menuMailSend_Click")
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Sent).Items.Count)
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Receive).Items.Count)
                ' By the end of the session the program has put up three messages in all.
                Assert.Equal(3, app.Messages.Count)
            End Using
        End Sub

        ''' <summary>A server on a free loopback port: it writes the greeting, then answers each line it
        ''' reads (kept in heard) with what answer gives; without answer it hangs up after the greeting.</summary>
        Private Shared Function FakeServer(ByVal greeting As String, ByVal answer As Func(Of String, String), ByVal heard As List(Of String)) As Integer
            ' Port 0 lets the system pick a free port; it is read back from LocalEndpoint once the
            ' listener has started.
            Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
            listener.Start()
            Dim t As New Threading.Thread(
                Sub()
                    ' Only one client is accepted; stopping the listener right away refuses any
                    ' later connection.
                    Using client As Net.Sockets.TcpClient = listener.AcceptTcpClient()
                        listener.Stop()
                        Dim r As New StreamReader(client.GetStream())
                        ' AutoFlush sends each reply before the thread blocks reading the next
                        ' line.
                        Dim w As New StreamWriter(client.GetStream()) With {.AutoFlush = True}
                        Dim reply As String = greeting
                        ' The greeting is written first. Each reply must carry its own line
                        ' endings, and one reply may hold several lines.
                        Do
                            w.Write(reply)
                            ' With no answer function, no line is read and the connection closes
                            ' after the greeting, so heard may then be Nothing; a client that
                            ' closes also ends the loop.
                            Dim line As String = If(answer Is Nothing, Nothing, r.ReadLine())
                            If line Is Nothing Then Exit Do
                            heard.Add(line)
                            reply = answer(line)
                        Loop
                    End Using
                End Sub)
            ' A background thread does not keep the test process alive if the client never
            ' connects.
            t.IsBackground = True
            t.Start()
            Return CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        End Function

        <Fact>
        Public Sub SmtpAuthOnTheLastLineOfTheEhloReplyIsUsed()
            Dim heard As New List(Of String)
            ' The EHLO reply carries AUTH only on its last line, 250 with a space, not on a 250-
            ' continuation line, and AUTH PLAIN must still be sent.
            Dim port As Integer = FakeServer("220 fake" & vbCrLf, _
                Function(line) If(line.StartsWith("EHLO"), "250-fake" & vbCrLf & "250 AUTH PLAIN LOGIN" & vbCrLf, _
                               If(line.StartsWith("AUTH"), "235 ok", "250 ok") & vbCrLf), heard)
            Using app As New AppSession(AppSession.Account("SmtpAuth", "True", "SmtpAuthPlain", "True"))
                Dim smtp As Telsano.Mail.AwSmtp = app.Field(Of Telsano.Mail.AwSmtp)("_smtp")
                ' The client's SMTP object is taken from the form and pointed at the fake server's
                ' port.
                smtp.Port = port
                Assert.True(smtp.Connect())
                smtp.Close()
            End Using
            Assert.Contains(heard, Function(line) line.StartsWith("AUTH PLAIN "))
        End Sub

        <Fact>
        Public Sub ARefusedCramMd5EndsTheConnect()
            ' The server offers only CRAM-MD5 and answers AUTH with 504, so Connect must report
            ' failure.
            Dim port As Integer = FakeServer("220 fake" & vbCrLf, _
                Function(line) If(line.StartsWith("EHLO"), "250 AUTH CRAM-MD5", If(line.StartsWith("AUTH"), "504 not now", "221 bye")) & vbCrLf, New List(Of String))
            Using app As New AppSession(AppSession.Account("SmtpAuth", "True", "SmtpAuthCramMd5", "True"))
                Dim smtp As Telsano.Mail.AwSmtp = app.Field(Of Telsano.Mail.AwSmtp)("_smtp")
                smtp.Port = port
                Assert.False(smtp.Connect())
            End Using
        End Sub

        <Fact>
        Public Sub ARefusedDataSendsNoMessage()
            Dim heard As New List(Of String)
            ' The recipient is refused with 550 and DATA with 554, so the send fails.
            Dim port As Integer = FakeServer("220 fake" & vbCrLf, _
                Function(line) If(line.StartsWith("RCPT"), "550 no such user", If(line = "DATA", "554 no valid recipients", "250 ok")) & vbCrLf, heard)
            Using app As New AppSession()
                Dim smtp As Telsano.Mail.AwSmtp = app.Field(Of Telsano.Mail.AwSmtp)("_smtp")
                smtp.Port = port
                Assert.True(smtp.Connect())
                ' LF line ends are turned into CRLF before the message is given to the SMTP
                ' client.
                Assert.False(smtp.SendMessage(Message("Refused", "For no one.").Replace(vbLf, vbCrLf)))
            End Using
            Dim lines() As String = heard.ToArray()
            ' Every line after DATA must be QUIT, so no message text went out. If DATA were never
            ' sent, IndexOf gives -1, the skip starts at 0, and the EHLO line would fail the
            ' check.
            Assert.All(lines.Skip(Array.IndexOf(lines, "DATA") + 1), Sub(line) Assert.Equal("QUIT", line))
        End Sub

        <Fact>
        Public Sub AServerHangingUpMidLineEndsTheReceive()
            ' The greeting has no line end and the server hangs up after it, so the client meets
            ' the end of the stream in the middle of a line.
            Dim port As Integer = FakeServer("+OK", Nothing, Nothing)
            Using app As New AppSession()
                Dim pop As Telsano.Mail.AwPop = app.Field(Of Telsano.Mail.AwPop)("_pop")
                pop.Port = port
                ' connected starts True so the assert below shows that Connect returned False, not
                ' that it never ran.
                Dim connected As Boolean = True
                Dim t As New Threading.Thread(Sub() connected = pop.Connect())
                t.IsBackground = True
                t.Start()
                ' The 5 second Join shows that Connect returned and did not hang.
                Assert.True(t.Join(5000))
                Assert.False(connected)
            End Using
        End Sub

        <Fact>
        Public Sub AnErrorReplyToRetrEndsTheRead()
            ' RETR 1 gets -ERR; any other RETR gets +OK and then text with no line end, and other
            ' commands get +OK.
            Dim port As Integer = FakeServer("+OK" & vbCrLf, _
                Function(line) If(line.StartsWith("RETR 1"), "-ERR no such message" & vbCrLf, "+OK" & vbCrLf & If(line.StartsWith("RETR"), "unfinished", "")), New List(Of String))
            Using app As New AppSession()
                Dim pop As Telsano.Mail.AwPop = app.Field(Of Telsano.Mail.AwPop)("_pop")
                pop.Port = port
                ' The short timeout makes the unfinished second message fail within about a
                ' second.
                pop.Timeout = 1000
                Assert.True(pop.Connect())
                ' message starts as an empty array, so Assert.Null proves that the read returned
                ' Nothing.
                Dim message() As Byte = {}
                Dim t As New Threading.Thread(Sub() message = pop.ReceiveMessageBytes(1))
                t.IsBackground = True
                t.Start()
                Assert.True(t.Join(5000))
                Assert.Null(message)
                ' A message that never ends times out, and the read answers Nothing as well.
                Assert.Null(pop.ReceiveMessageBytes(2))
            End Using
        End Sub

    End Class

End Namespace
