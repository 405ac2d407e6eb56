Imports System.Windows.Forms
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>Receiving and sending from the main window against the servers of tests/servers.</summary>
    Public Class ReceiveSendTests

        Friend Shared Function Message(ByVal subject As String, ByVal body As String) As String
            Return "From: Hanako <hanako@mailmgr.test>" & vbLf & _
                "To: Taro <taro@mailmgr.test>" & vbLf & _
                "Subject: " & subject & vbLf & _
                "Date: Mon, 14 Dec 2026 10:00:00 +0900" & vbLf & _
                "Message-ID: <" & Guid.NewGuid().ToString() & "@mailmgr.test>" & vbLf & _
                "MIME-Version: 1.0" & vbLf & _
                "Content-Type: text/plain; charset=us-ascii" & vbLf & vbLf & _
                body & vbLf
        End Function

        ''' <summary>Shows a folder of the tree as a click on it does.</summary>
        Friend Shared Function ShowFolder(ByVal app As AppSession, ByVal nodeId As Guid) As ListView
            Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
            tree.SelectedNode = CType(app.Run("getNode", tree.Nodes, nodeId), TreeNode)
            AppSession.Pump(100)
            Return app.Field(Of ListView)("listViewMessage")
        End Function

        ''' <summary>Selects a message of the list as a click on it does.</summary>
        Friend Shared Sub SelectMessage(ByVal list As ListView, ByVal index As Integer)
            list.SelectedItems.Clear()
            list.Items(index).Focused = True
            list.Items(index).Selected = True
            AppSession.Pump(200)
        End Sub

        <Fact>
        Public Sub ReceivedMessagesAreShownAndLeaveTheServer()
            MailServers.Clear()
            MailServers.Deliver(Message("Greetings", "See you tomorrow."))
            Using app As New AppSession()
                Dim list As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                Assert.Empty(app.Messages)
                Assert.Equal(1, list.Items.Count)
                Assert.Equal("Greetings", list.Items(0).SubItems(1).Text)
                Assert.Contains("Hanako", list.Items(0).SubItems(2).Text)
                SelectMessage(list, 0)
                Assert.Contains("See you tomorrow.", app.Field(Of RichTextBox)("richDisplayText").Text)
            End Using
            Assert.Equal(0, MailServers.Count())
        End Sub

        ''' <summary>Writes a new message in the editor and saves it to Send.</summary>
        Friend Shared Sub WriteToSend(ByVal app As AppSession, ByVal subject As String, ByVal body As String)
            app.Run("menuMailNew_Click")
            Dim editor As FormMailEdit = AppSession.OpenForm(Of FormMailEdit)()
            Member(Of TextBox)(editor, "textTo").Text = MailServers.Address
            Member(Of TextBox)(editor, "textSubject").Text = subject
            Member(Of RichTextBox)(editor, "richDisplayText").Text = body
            CallPrivate(editor, "menuMailSaveSend_Click", Nothing, EventArgs.Empty)
            AppSession.Pump(200)
        End Sub

        ''' <summary>Waits until the mailbox holds the given number of messages.</summary>
        Friend Shared Function WaitForMailbox(ByVal count As Integer) As Integer
            Dim n As Integer
            For i As Integer = 1 To 50
                n = MailServers.Count()
                If n = count Then Exit For
                Threading.Thread.Sleep(100)
            Next
            Return n
        End Function

        <Fact>
        Public Sub SentMessageMovesToSentAndArrives()
            MailServers.Clear()
            Using app As New AppSession()
                WriteToSend(app, "Report", "The numbers are in.")
                Assert.Equal(1, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                app.Run("menuMailSend_Click")
                Assert.Empty(app.Messages)
                Assert.Equal(0, ShowFolder(app, AppSystemNodeId.Send).Items.Count)
                Dim sent As ListView = ShowFolder(app, AppSystemNodeId.Sent)
                Assert.Equal(1, sent.Items.Count)
                Assert.Equal("Report", sent.Items(0).SubItems(1).Text)
                Assert.Equal(1, WaitForMailbox(1))
                ' The next receive brings it back.
                Dim inbox As ListView = ShowFolder(app, AppSystemNodeId.Receive)
                app.Run("menuMailReceive_Click")
                Assert.Equal(1, inbox.Items.Count)
                SelectMessage(inbox, 0)
                Assert.Contains("The numbers are in.", app.Field(Of RichTextBox)("richDisplayText").Text)
            End Using
        End Sub

    End Class

End Namespace
