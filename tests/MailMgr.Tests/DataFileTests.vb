Imports Telsano.Data

Namespace MailMgr.Tests

    ''' <summary>The data file as FormMain creates, checks, fills and writes it.</summary>
    Public Class DataFileTests

        ''' <summary>
        ''' Each call makes a new folder, so tests never share a data file; createNewDataFile is
        ''' FormMain's private creator, called on an instance from BareFormMain, and it must report
        ''' success.
        ''' </summary>
        Private Function newDataFile() As String
            Dim fileName As String = NewFolder() & "\MailMgrData.mdb"
            Assert.True(CBool(CallPrivate(BareFormMain(), "createNewDataFile", fileName)))
            Return fileName
        End Function

        <Fact>
        Public Sub NewDataFileIsCreatedOnceAndAccepted()
            Dim fileName As String = newDataFile()
            ' The file just made passes the program's own check for a usable data file.
            Assert.True(CBool(CallPrivate(BareFormMain(), "getDataFileEnabled", fileName)))
            ' DAO does not create over an existing file, so a second create reports failure.
            Assert.False(New AwDao().CreateDatabase(fileName))
        End Sub

        <Fact>
        Public Sub MessageRowsKeepTheirTypesThroughUpdateAndFill()
            Dim fileName As String = newDataFile()
            ' Filling an empty table still brings its schema, so NewRow has typed columns for a
            ' Guid, a date, a number and a Boolean.
            Dim md1 As New AwDbExData(fileName, "md1tbl")
            Assert.True(md1.Fill("SELECT * FROM md1tbl"))
            Dim id As Guid = Guid.NewGuid()
            Dim sendNode As Guid = Guid.NewGuid(), sentNode As Guid = Guid.NewGuid()
            Dim sent As New DateTime(2026, 12, 1, 10, 20, 30)
            Dim row As DataRow = md1.Table.NewRow()
            row("md1_id") = id
            row("md1_subject") = "Hello"
            row("md1_date1") = sent
            row("md1_size") = 1234
            row("md1_permitsend") = True
            row("md1_nodeid") = sendNode
            md1.Table.Rows.Add(row)
            Assert.True(md1.Update())

            ' The send job reads its queue with a Jet {guid} literal and a TRUE comparison.
            Dim queue As New AwDbExData(fileName, "md1tbl")
            Assert.True(queue.Fill("SELECT * FROM md1tbl WHERE md1_nodeid = {" & sendNode.ToString & "} AND md1_permitsend = TRUE"))
            ' Exactly one row matches both the {guid} literal and the Boolean test.
            Assert.Equal(1, queue.View.Count)
            Dim back As DataRow = queue.GetDataRow(New Object() {id})
            Assert.Equal(id, back("md1_id"))
            ' Date, Boolean and Guid come back equal to what went in, seconds included.
            Assert.Equal(sent, back("md1_date1"))
            Assert.Equal(True, back("md1_permitsend"))
            Assert.Equal(sendNode, back("md1_nodeid"))

            ' Moving the message to Sent goes through the adapter's UPDATE with its key bound twice.
            back("md1_nodeid") = sentNode
            ' The fresh reader below no longer finds the row under the send node, so the update
            ' reached the file.
            Assert.Equal(AwUpdateRowResult.Succeeded, queue.UpdateRow(New Object() {id}))
            Dim again As New AwDbExData(fileName, "md1tbl")
            again.Fill("SELECT * FROM md1tbl WHERE md1_nodeid = {" & sendNode.ToString & "}")
            Assert.Equal(0, again.View.Count)

            ' True sends the delete at once, as the empty table next shows.
            Assert.Equal(AwDeleteRowResult.Succeeded, queue.DeleteRow(New Object() {id}, True))
            again.Fill("SELECT * FROM md1tbl")
            Assert.Equal(0, again.Table.Rows.Count)
        End Sub

        <Fact>
        Public Sub DeleteWithUpdateSendsOnlyItsRowAndFindsAKeyNamedWithASpace()
            Dim fileName As String = newDataFile()
            Dim dbd As New AwDbData(fileName)
            ' The key column's name holds a space and must be bracketed, and the delete has to
            ' find that key.
            Assert.True(dbd.Execute("CREATE TABLE keytbl ([key no] TEXT PRIMARY KEY, name TEXT)", True))
            Assert.True(dbd.Execute("INSERT INTO keytbl VALUES ('a', 'first')", True))
            Assert.True(dbd.Execute("INSERT INTO keytbl VALUES ('b', 'second')", True))
            Dim data As New AwDbExData(fileName, "keytbl")
            Assert.True(data.Fill("SELECT * FROM keytbl"))
            ' False deletes in memory only; True on the next line sends, and it sends only row b.
            Assert.Equal(AwDeleteRowResult.Succeeded, data.DeleteRow(New Object() {"a"}, False))
            Assert.Equal(AwDeleteRowResult.Succeeded, data.DeleteRow(New Object() {"b"}, True))
            ' Row a is deleted here only and stays in the file until it is sent.
            Assert.Equal("a", CStr(dbd.ExecuteScalar("SELECT [key no] FROM keytbl", True)))
        End Sub

        <Fact>
        Public Sub UidListIsClearedWithJetDelete()
            Dim fileName As String = newDataFile()
            Dim dbd As New AwDbData(fileName)
            Assert.True(dbd.Execute("INSERT INTO uidtbl VALUES ('a1')", True))
            ' Jet accepts the "DELETE *" form.
            Assert.True(dbd.Execute("DELETE * FROM uidtbl", True))
            Assert.Equal(0, CInt(dbd.ExecuteScalar("SELECT COUNT(*) FROM uidtbl", True)))
        End Sub

        <Fact>
        Public Sub CompactKeepsTheData()
            Dim fileName As String = newDataFile()
            Dim dbd As New AwDbData(fileName)
            Assert.True(dbd.Execute("INSERT INTO uidtbl VALUES ('a1')", True))
            ' Compacting rewrites the file in place; the row and the table's single non-system
            ' column both survive it.
            Assert.True(New AwDao().CompactDatabase(fileName))
            Assert.Equal(1, CInt(dbd.ExecuteScalar("SELECT COUNT(*) FROM uidtbl", True)))
            Assert.Equal(New String() {"uid_id"}, New AwDao().GetUnSystemFields(fileName, "uidtbl", True))
        End Sub

    End Class

End Namespace
