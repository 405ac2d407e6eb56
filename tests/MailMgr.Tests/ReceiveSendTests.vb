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

    End Class

End Namespace
