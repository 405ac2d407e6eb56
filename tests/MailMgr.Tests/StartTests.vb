Imports System.Windows.Forms
Imports Telsano.Setting
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>Starting and closing the main window.</summary>
    Public Class StartTests

        ''' <summary>
        ''' Two sessions share one folder: the first creates the data file and changes the layout,
        ''' closing it writes the layout to the INI, and the second reopens the folder and must
        ''' restore it.
        ''' </summary>
        <Fact>
        Public Sub FirstStartMakesTheDataFileAndClosingSavesTheLayout()
            Dim folder As String
            Using app As New AppSession()
                folder = app.Folder
                ' The paths carry backslashes, which are replaced with "/" before the file system
                ' checks.
                Assert.True(File.Exists(AppCommon.DataFileName.Replace("\", "/")))
                Assert.True(Directory.Exists(AppCommon.AppCachePath.Replace("\", "/")))
                Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
                Assert.Equal(1, tree.Nodes.Count)
                ' The tree has one root with five system nodes below it.
                Assert.Equal(5, tree.Nodes(0).Nodes.Count)
                Assert.NotEqual(Guid.Empty, AppSystemNodeId.Receive)
                Assert.Empty(app.Messages)
                ' Column 7's width is written on close (checked below) and restored on the next
                ' start.
                app.Field(Of ListView)("listViewMessage").Columns(7).Width = 77
                app.Form.Location = New Drawing.Point(33, 44)
                tree.Nodes(0).Expand()
                ' getNode finds the tree node that holds the Send id.
                tree.SelectedNode = CType(app.Run("getNode", tree.Nodes, AppSystemNodeId.Send), TreeNode)
                ' Pump lets pending window work run before the session closes.
                AppSession.Pump(100)
            End Using
            Dim ini As New AwIni(AppSession.IniFile)
            Assert.NotEqual("", ini.GetValue("FormMain", "ListColWidth_7", ""))
            ' The next start opens the same data file and restores the tree, its selection and the columns.
            Dim sendId As Guid = AppSystemNodeId.Send
            ' Passing the first folder reopens the same data file.
            Using app As New AppSession(AppSession.Account(), folder)
                ' The Send id must be the one from the first session, read back from the existing
                ' data file.
                Assert.Equal(sendId, AppSystemNodeId.Send)
                Dim tree As TreeView = app.Field(Of TreeView)("treeView1")
                Assert.Equal(sendId, Member(Of Guid)(tree.SelectedNode.Tag, "NodeId"))
                Assert.Equal(New Drawing.Point(33, 44), app.Form.Location)
                Assert.True(tree.Nodes(0).IsExpanded)
                Assert.Equal(Integer.Parse(ini.GetValue("FormMain", "ListColWidth_7", "")), app.Field(Of ListView)("listViewMessage").Columns(7).Width)
            End Using
        End Sub

        <Fact>
        Public Sub StartWithoutAnAccountOffersTheSetup()
            ' An empty account means the first message must be the setup prompt.
            Using app As New AppSession(New Dictionary(Of String, String))
                Assert.Contains("Required information", app.Messages(0))
            End Using
        End Sub

    End Class

End Namespace
