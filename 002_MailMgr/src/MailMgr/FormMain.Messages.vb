' Manages the mail data file and the messages stored in it: it builds a new database schema,
' checks a file's product and version stamp, runs the SMTP send loop and the POP receive loop,
' moves, copies and deletes messages between folders, and loads and saves the folder tree as XML.
' Each message has an md1tbl row and an md2tbl row under the same Guid, reached through
' AppCommon's shared views and adapters, and a raw message file at AppCommon.GetSrcMessagePath.
' Most edit routines take an update flag, so callers can make many changes and commit them with
' one DbExDataMd1/DbExDataMd2.Update. setupTreeView must run before sending, receiving or moving,
' because setupTreeView_Sub2 fills the AppSystemNodeId Guids that those routines filter and
' compare on. Sending and receiving are meant for a background thread: sendMessage_Thread hands
' its final refresh to the form through Me.Invoke, and the IAsyncResult callbacks clear _isSending
' and _isReceiving when a run ends.
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.IO
Imports System.Threading
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Diagnostics
Imports System.Xml

Imports Telsano.Utility
Imports Telsano.IO
Imports Telsano.Data
Imports Telsano.Mail

Namespace MailMgr
Partial Public Class FormMain
    Inherits Form

#Region "Fields"
#End Region

#Region "Data File Methods"
    ''' <summary>
    ''' Create the new data file
    ''' </summary>
    Private Function createNewDataFile(ByVal fileName As String) As Boolean
        ' Collects the Boolean result of each step. Every step runs even after an earlier one
        ' fails, and the tally at the end decides the return value.
        Dim statementList As New AwBoolCount
        Dim dao As New AwDao
        Dim db As New AwDbData(fileName)
        Dim ret As Boolean

        ' Create the new database
        ret = dao.CreateDatabase(fileName)

        ' Open the database
        ret = db.Open()
        ' From here on, each step's result is added, so a failure to open is counted and later
        ' failures pile up behind it.
        statementList.AddValue(ret)

        ' Create the statement table
        Dim str1 As String = _
       "Create Table stmtbl (stm_name LongText,stm_dataver LongText)"
        ' stmtbl holds the single stamp row that getDataFileEnabled compares with ProductName and
        ' DataVersion.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the tree view table
        str1 = _
       "Create Table trvtbl (trv_xml LongText)"
        ' trvtbl holds the folder tree XML. saveTreeView rewrites it with an UPDATE that has no
        ' WHERE clause, so it depends on the one row inserted further down.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the md1 table
        str1 = _
       "Create Table md1tbl (md1_id Guid,md1_from LongText," + _
       "md1_sender LongText,md1_replyto LongText,md1_to LongText," + _
       "md1_cc LongText,md1_bcc LongText,md1_subject LongText," + _
       "md1_messageid LongText,md1_inreplyto LongText,md1_references LongText," + _
       "md1_date1 DateTime,md1_date2 DateTime,md1_date3 DateTime,md1_size Long," + _
       "md1_attachment Bit,md1_opened Bit,md1_permitedit Bit,md1_permitsend Bit," + _
       "md1_nodeid Guid," + _
       "PRIMARY KEY (md1_id))"
        ' md1tbl is keyed by md1_id. md1_nodeid is the Guid of the folder the message sits in, and
        ' send, move, copy and delete all rewrite it. md1_permitsend is the flag the send loop
        ' selects on, and md1_opened decides whether the list shows the message in bold.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the md2 table
        str1 = _
       "Create Table md2tbl (md2_id Guid,md2_text LongText," + _
       "md2_type LongText,md2_filename LongText,md2_encoding LongText," + _
       "md2_cacheid LongText," + _
       "PRIMARY KEY (md2_id))"
        ' md2tbl uses the same Guid as md1tbl for a message: copyMessage gives both new rows one
        ' newId, and deleteMessage looks up both rows by the same id.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the uid table
        str1 = _
       "Create Table uidtbl (uid_id LongText)"
        ' uidtbl keeps a hash of each POP unique ID that has already been downloaded, so
        ' receiveMessage_Thread can skip those messages on later runs.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the adr table
        str1 = _
       "Create Table adrtbl (adr_id Guid,adr_name LongText," + _
       "adr_email LongText,PRIMARY KEY (adr_id))"
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the sgn table
        str1 = _
       "Create Table sgntbl (sgn_id Guid,sgn_name LongText," + _
       "sgn_body LongText,PRIMARY KEY (sgn_id))"
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Insert the user data into the stmtbl
        str1 = _
       "Insert Into stmtbl " + _
       "Values ('" + Application.ProductName + "','" + _
       AppValue.DataVersion + "')"
        ' This stamp row is what getDataFileEnabled checks later; a file without a matching row is
        ' rejected there.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Insert the default data into the trvtbl
        str1 = _
       "Insert Into trvtbl Values ('')"
        ' Seeds the one trvtbl row that saveTreeView's UPDATE needs; the empty text is what
        ' setupTreeView reads on the first load.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Create the index
        str1 = _
       "CREATE INDEX lst_index ON md1tbl "
        str1 += _
       "(md1_messageid, md1_nodeid)"
        ' Speeds lookups by message id and folder id, the columns the queries and folder moves
        ' use.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        str1 = _
       "CREATE INDEX lst_index ON uidtbl "

        str1 += _
       "(uid_id)"
        ' Backs the uid_id lookup that receiveMessage_Thread runs once for each message on the
        ' server.
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        str1 = _
       "CREATE INDEX adr_index ON adrtbl "
        str1 += _
       "(adr_name, adr_email)"
        ret = db.Execute(str1, False)
        statementList.AddValue(ret)

        ' Close the connection
        ret = db.Close()
        statementList.AddValue(ret)

        ' Returns True only when no recorded step returned False. On a failure, the partly built
        ' file is left as it is.
        If statementList.FalseCount = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Opens the file, reads stmtbl and accepts the file only when the first row's name and version
    ''' both match exactly. Any exception, for example a missing file or a missing table, is
    ''' swallowed and gives False.
    ''' </summary>
    Private Function getDataFileEnabled(ByVal fileName As String) As Boolean
        Dim ret As Boolean = False
        Dim db As New AwDbData(fileName)
        Dim dt As New DataTable

        Try
            Dim cmdText As String = "SELECT * FROM stmtbl"
            db.Open()
            db.Fill(dt, cmdText, False)
            db.Close()

            ' An empty stmtbl gives False, and only the first row is compared.
            If 0 < dt.Rows.Count Then
                Dim dr As DataRow = dt.Rows(0)
                If dr("stm_name").ToString = Application.ProductName AndAlso _
                   dr("stm_dataver").ToString = AppValue.DataVersion Then
                    ret = True
                End If
            End If
        Catch
        End Try
        Return ret
    End Function
#End Region

    ''' <summary>
    ''' Send mail messages.
    ''' </summary>
    Private Sub sendMessage_Thread()
        ' Sends every message in the Send folder whose md1_permitsend is True, one at a time, and
        ' stops at the first failure. It works through its own md1tbl adapter db; the shared
        ' AppCommon.DbExDataMd1 is refreshed from the file afterwards.
        Dim db As AwDbExData
        Try
            db = New AwDbExData(AppCommon.DataFileName, "md1tbl")
            Dim cmdText As String = _
           "SELECT * FROM md1tbl"
            cmdText += _
           " WHERE md1_nodeid = {" + AppSystemNodeId.Send.ToString + "}"
            cmdText += _
           " AND md1_permitsend = TRUE"
            db.Fill(cmdText)
            Dim dv As DataView = db.View
            Dim count As Integer = 0
            Dim msg As String

            ' Display a progress
            msg = "Sending (Esc=Interrupt)"
            ' num below is counted once before the loop, so the progress shows count against the
            ' starting total.
            setStatusBarText(msg)

            ' The view filter repeats the Send condition. Once a sent row's md1_nodeid becomes
            ' Sent, the row drops out of the view, dv(0) moves on to the next message and dv.Count
            ' reaches 0 when all are sent.
            dv.RowFilter = "md1_nodeid = '" + AppSystemNodeId.Send.ToString + "'"
            Dim num As Integer = dv.Count

            ' An early Return still runs the Finally block, which refreshes the shared data and
            ' closes the SMTP connection.
            If Not _smtp.Connect Then
                If _showErrMsg Then
                    msg = "Cannot connect to the SMTP server.    "
                    MessageBox.Show(msg, "Confirmation",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return
            End If
            ' The loop always works on dv(0). It only moves forward because a successful send
            ' takes the row out of the view; a failure leaves by Exit While, so the same message
            ' is not retried forever.
            While 0 < dv.Count
                Dim id As Guid = CType(dv(0)("md1_id"), Guid)

                Dim msgEncoding As Encoding
                Dim srcMessagePath As String = _
                AppCommon.GetSrcMessagePath(id, True)
                Dim size As Long
                Dim date1 As String
                Dim zone As String
                Dim messageId As String
                Dim domain As String

                ' Falls back to AppCommon.CharsetEnc when no encoding can be found for the stored
                ' message.
                msgEncoding = AppCommon.GetSrcMessageEncoding(id, True)
                If msgEncoding Is Nothing Then
                    msgEncoding = AppCommon.CharsetEnc
                End If

                ' The "r" pattern writes the local time with the literal suffix GMT. That suffix
                ' is replaced by the local offset without its colon, so an offset of +09:00 turns
                ' "10:00:00 GMT" into "10:00:00 +0900".
                date1 = DateTime.Now.ToString("r")
                zone = DateTime.Now.ToString("zzz").Replace(":", "")
                date1 = date1.Replace("GMT", zone)
                AppCommon.ReplaceSrcMessageHeaderFieldValue(id, True, msgEncoding, _
                "Date", date1)

                ' The Message-Id domain is the From address from the "@" onward. With no "@", the
                ' shared FromAddress itself is changed to start with "@", so "host" becomes
                ' "@host" and the id ends in "@host>".
                Dim index As Integer = AppCommon.FromAddress.IndexOf("@")
                If index < 0 Then
                    index = 0
                    AppCommon.FromAddress = "@" + AppCommon.FromAddress
                End If
                domain = AppCommon.FromAddress.Substring(index).Trim
                messageId = "<" + System.Guid.NewGuid.ToString + domain + ">"
                AppCommon.ReplaceSrcMessageHeaderFieldValue(id, True, msgEncoding, _
                "Message-Id", messageId)
                ' The same Message-Id goes into md1_messageid, so the stored row matches the
                ' header just written into the file.
                dv(0).BeginEdit()
                dv(0)("md1_messageid") = messageId
                dv(0).EndEdit()

                count += 1
                ' The size is read after the header rewrites and is used only for the progress
                ' text.
                size = AwFileProcessing.GetSize(srcMessagePath)

                ' Display a progress
                msg = "Sending (Esc=Interrupt)" + "  " + _
                       count.ToString + " / " + num.ToString + _
                       "  Size = " + size.ToString("#,###")
                setStatusBarText(msg)

                ' The whole file is read again with the message's encoding, so the new Date and
                ' Message-Id headers are part of what is sent.
                Dim ret As Boolean = _smtp.SendMessage(AwFileProcessing.ReadText(srcMessagePath, msgEncoding), msgEncoding)
                If ret Then
                    dv(0).BeginEdit()
                    ' On success the send time is stamped and the row moves to Sent. db.Update
                    ' commits after each message, so messages sent before a later failure stay
                    ' recorded as sent.
                    dv(0)("md1_date1") = DateTime.Now.ToString
                    dv(0)("md1_nodeid") = AppSystemNodeId.Sent
                    dv(0).EndEdit()
                    db.Update()
                Else
                    dv(0).CancelEdit()
                    If _showErrMsg Then
                        msg = "An error occurred.    "
                        MessageBox.Show(msg, "Confirmation",
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit While
                End If
            End While
        Catch
        Finally
            ' Finally runs on every path. The shared md1 adapter is committed and refilled through
            ' Invoke on the form's thread, so the shared view picks up the rows that db changed in
            ' the file.
            Me.Invoke(New MethodInvoker(Sub()
                                            AppCommon.DbExDataMd1.Update()
                                            AppCommon.DbExDataMd1.Refill()
                                        End Sub))

            ' Update the list view
            If _currentNodeId = AppSystemNodeId.Send OrElse _
               _currentNodeId = AppSystemNodeId.Sent Then
                ' The list is rebuilt only while the user is viewing Send or Sent, because only
                ' those two folders changed.
                setupMessageListView(False)
                setupMessageListViewSelectedIndex(0)
                displayCurrentMessage()
            End If

            db = Nothing

            ' Close the mail server
            _smtp.Close()

            ' Garbage collection
            GC.Collect()
            ' Waits for finalizers so that objects released above are finalized before the thread
            ' ends.
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Callback to the send message thread.
    ''' </summary>
    Private Sub sendMessage_Callback(ByVal ar As IAsyncResult)
        ' Clears the busy flag when the send run completes; sendMessage_Thread catches its own
        ' exceptions, so this runs however the run ended.
        _isSending = False
    End Sub

    ''' <summary>
    ''' Receive mail messages
    ''' </summary>
    Private Sub receiveMessage_Thread()
        ' Downloads each server message not yet listed in uidtbl. Each one is saved under a new
        ' Guid as a raw file, then gets its cache and its md1/md2 rows in the Receive folder, and
        ' may be deleted from the server afterwards.
        Dim db As New AwDbData(AppCommon.DataFileName)
        Try
            ' Display a progress
            Dim msg As String = "Receiving (Esc=Interrupt)"
            setStatusBarText(msg)

            If _pop.Connect = False Then
                If _showErrMsg Then
                    msg = "Cannot connect to the POP server.    "
                    MessageBox.Show(msg, "Confirmation",
                                    MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Return
            End If

            ' Both lists are read by position: entry i describes message number i+1. The second
            ' space-separated field is the size in the first list and the unique ID in the second,
            ' matching POP3 LIST and UIDL lines.
            Dim strArry() As String = _pop.GetMessageList
            Dim strArry2() As String = _pop.GetMessageUniqueIdList
            Dim num As Integer = 0
            If strArry IsNot Nothing Then
                num = strArry.Length
            End If

            ' If the location that uid has been previously saved does not exist,
            ' the record in uid is deleted.
            If strArry2 Is Nothing Then
                ' With no unique-ID list, the saved hashes are cleared. hexId then stays empty for
                ' every message below, so every message is downloaded.
                msg = "DELETE * FROM uidtbl"
                db.Execute(msg, True)
            End If

            Dim i As Integer
            For i = 0 To num - 1
                Dim cnt As Integer = i + 1
                Dim size As Integer = 0
                Dim id As String = ""
                Dim hexId As String = ""
                Try
                    ' A malformed or missing line leaves size at 0, which only affects the
                    ' progress text.
                    size = Integer.Parse(strArry(i).Split(New Char() {" "c})(1))
                Catch
                End Try
                Try
                    id = strArry2(i).Split(New Char() {" "c})(1)
                    ' The ID is stored as a hash string. If it cannot be read, the exception is
                    ' swallowed and hexId stays empty, which forces a download below.
                    hexId = AwHash.GetHashString(id, Encoding.ASCII)
                Catch
                End Try

                ' Display a progress
                msg = "Receiving (Esc=Interrupt)" + "  " + _
                       cnt.ToString + " / " + num.ToString + _
                       "  Size = " + size.ToString("#,###")
                setStatusBarText(msg)

                ' Check the unique ID of the mail message if it has not previously been saved.
                msg = "SELECT uid_id FROM uidtbl"
                msg += " WHERE uid_id = '" + hexId + "'"
                ' A Nothing result means this hash has not been saved before.
                Dim hexIdRetrieved As Object = db.ExecuteScalar(msg, True)

                ' If the mail message is ended, retreival is ended.
                If hexIdRetrieved Is Nothing OrElse hexId = "" Then
                    ' cnt is 1-based, matching POP message numbering.
                    Dim bArry() As Byte = _pop.ReceiveMessageBytes(cnt)
                    If bArry Is Nothing Then
                        If _showErrMsg Then
                            msg = "An error occurred.    "
                            MessageBox.Show(msg, "Confirmation",
                                            MessageBoxButtons.OK, MessageBoxIcon.Information)
                        End If
                        ' Stops receiving; messages saved before this one keep their files, rows
                        ' and uid entries.
                        Exit For
                    End If

                    Dim newId As Guid = Guid.NewGuid
                    ' The raw bytes are written first, because encoding detection, cache creation
                    ' and row setup all read this file by newId.
                    AwFileProcessing.WriteBytes(AppCommon.GetSrcMessagePath(newId, True), bArry)

                    ' setup md1() and md2() from the source message
                    Dim msgEncoding As Encoding = AppCommon.GetSrcMessageEncoding(newId, True)
                    If msgEncoding Is Nothing Then
                        msgEncoding = AppCommon.CharsetEnc
                    End If
                    AppCommon.CreateCacheMessage(newId, True, msgEncoding)
                    AppCommon.SetupMdbDataFromSrcMessage(newId, True, msgEncoding, AppSystemNodeId.Receive)

                    ' Add a list of mail messages into the list view
                    If _currentNodeId = AppSystemNodeId.Receive Then
                        Dim dr As DataRow = AppCommon.DbExDataMd1.GetDataRow(New Object() {newId})
                        Dim lvi As ListViewItem = getMessageListViewItem(dr)
                        insertMessageListViewItem(lvi)
                    End If

                    ' Save unique ID
                    msg = "Insert Into uidtbl Values ('" + hexId + "')"
                    db.Execute(msg, True)

                    If Not AppCommon.LeaveMessage Then
                        ' POP3 only marks the message as deleted and keeps message numbers fixed
                        ' until the session ends, so later cnt values still point at the right
                        ' messages.
                        _pop.DeleteMessage(cnt)
                    End If
                    ' Counts only messages that were actually downloaded, not skipped ones.
                    _newReceivedCount += 1
                Else
                    If Not AppCommon.LeaveMessage Then
                        _pop.DeleteMessage(cnt)
                    End If
                End If
            Next
        Catch
            ' Any exception ends the loop, but each message finished before it stays saved.
            If _showErrMsg Then
                MessageBox.Show("An error occurred.    ", "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Finally
            ' Closes the POP session on every path, including the early Return after a failed
            ' connect.
            _pop.Close()

            ' Garbage collection
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try
    End Sub

    ''' <summary>
    ''' Callback to the receive message proc.
    ''' </summary>
    Private Sub receiveMessage_Callback(ByVal ar As IAsyncResult)
        ' Clears the busy flag once the receive run completes.
        _isReceiving = False
    End Sub

    ''' <summary>
    ''' Connect and disconnect to the POP server to finish the password authentication.
    ''' </summary>
    Private Function executePopBeforSmtp() As Boolean
        ' Logs in to POP and disconnects at once, the POP-before-SMTP pattern. It returns False
        ' only when the POP connect fails.
        If _pop.Connect = False Then
            Return False
        End If
        _pop.Close()
        ' Waits half a second before returning, so the SMTP connection that follows does not start
        ' straight after the POP session closes.
        Thread.Sleep(500)
        Return True
    End Function

    ''' <summary>
    ''' Move a specified mail message
    ''' </summary>
    Private Sub moveMessage(ByVal id As Guid, ByVal dstNode As TreeNode, ByVal update As Boolean)
        ' Only md1_nodeid changes, so the md2 row and the raw file stay as they are. Rows.Find
        ' uses the table's primary key; an id that is not in the table gives Nothing and the next
        ' line throws.
        Dim md1Row As DataRow = AppCommon.DvMd1.Table.Rows.Find(id)
        Dim dstTag As TreeNodeTag = CType(dstNode.Tag, TreeNodeTag)

        ' Moving the mail message
        md1Row.BeginEdit()
        md1Row("md1_nodeid") = dstTag.NodeId
        ' Moving into Send needs a non-blank To and a non-empty Subject. The Subject is not
        ' trimmed, so a subject of spaces passes. On either failure, CancelEdit restores the
        ' original node id.
        If dstTag.NodeId = AppSystemNodeId.Send Then
            If md1Row("md1_to").ToString.Trim = "" Then
                Dim msg As String = "Cannot move because a destination does not exist.    "
                MessageBox.Show(msg, "Confirmation",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                md1Row.CancelEdit()
                Return
            End If
            If md1Row("md1_subject").ToString = "" Then
                Dim msg As String = "Cannot move because a subject does not exist.    "
                MessageBox.Show(msg, "Confirmation",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                md1Row.CancelEdit()
                Return
            End If
            ' Only an editable message becomes sendable; otherwise md1_permitsend keeps its value,
            ' and the send loop's filter decides by that.
            If CType(md1Row("md1_permitedit"), Boolean) Then
                md1Row("md1_permitsend") = True
            End If
        End If
        md1Row.EndEdit()

        ' Passing False lets callers move several messages and commit them once.
        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If
    End Sub

    ''' <summary>
    ''' Copy a specified mail message
    ''' </summary>
    Private Sub copyMessage(ByVal id As Guid, ByVal dstNode As TreeNode, ByVal update As Boolean)
        ' Copies both rows column by column, by index, into new rows of the same tables. Both new
        ' rows get the same new key, and the raw file is duplicated under that key. md2_cacheid is
        ' copied as it is, so the copy keeps the source's cache id.
        Dim md1SrcRow As DataRow = AppCommon.DvMd1.Table.Rows.Find(id)
        Dim md2SrcRow As DataRow = AppCommon.DvMd2.Table.Rows.Find(id)
        Dim dstTag As TreeNodeTag = CType(dstNode.Tag, TreeNodeTag)

        ' Copy the source file whose extension is msg to a destination
        Dim md1DstRow As DataRow = AppCommon.DvMd1.Table.NewRow
        Dim md2DstRow As DataRow = AppCommon.DvMd2.Table.NewRow
        Dim newId As Guid = Guid.NewGuid
        Dim i As Integer

        md1DstRow.BeginEdit()
        For i = 0 To md1DstRow.Table.Columns.Count - 1
            md1DstRow(i) = md1SrcRow(i)
        Next
        md1DstRow("md1_id") = newId
        md1DstRow("md1_nodeid") = dstTag.NodeId
        ' The checks use the source row's To and Subject. Returning here leaves the new rows
        ' detached, so nothing is copied.
        If dstTag.NodeId = AppSystemNodeId.Send Then
            If md1SrcRow("md1_to").ToString.Trim = "" Then
                Dim msg As String = "Cannot copy because a destination does not exist.    "
                MessageBox.Show(msg, "Confirmation",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                md1SrcRow.CancelEdit()
                Return
            End If
            If md1SrcRow("md1_subject").ToString = "" Then
                Dim msg As String = "Cannot copy because a subject does not exist.    "
                MessageBox.Show(msg, "Confirmation",
                                MessageBoxButtons.OK, MessageBoxIcon.Information)
                md1SrcRow.CancelEdit()
                Return
            End If
            If CType(md1DstRow("md1_permitedit"), Boolean) Then
                md1DstRow("md1_permitsend") = True
            End If
        End If
        md1DstRow.EndEdit()

        md2DstRow.BeginEdit()
        For i = 0 To md2DstRow.Table.Columns.Count - 1
            md2DstRow(i) = md2SrcRow(i)
        Next
        md2DstRow("md2_id") = newId
        md2DstRow.EndEdit()

        ' The file is copied before the rows are added, so any new row in the tables already has
        ' its file.
        AwFileProcessing.Copy(AppCommon.GetSrcMessagePath(id, True), AppCommon.GetSrcMessagePath(newId, True))
        AppCommon.DvMd1.Table.Rows.Add(md1DstRow)
        AppCommon.DvMd2.Table.Rows.Add(md2DstRow)

        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If
    End Sub

    ''' <summary>
    ''' Copy mail messages in a specified node
    ''' </summary>
    Private Sub copyMessagesInNode(ByVal srcNode As TreeNode, ByVal dstNode As TreeNode, ByVal underLayer As Boolean, ByVal update As Boolean)
        ' Copies child folders first, then this folder's messages into dstNode.
        If srcNode Is Nothing Then Return
        If dstNode Is Nothing Then Return

        ' Process nodes under layer
        If underLayer AndAlso 0 < srcNode.Nodes.Count Then
            Dim i As Integer
            For i = 0 To srcNode.Nodes.Count - 1
                ' Children are paired by position, so dstNode must have at least as many children
                ' as srcNode, in the same order, or this indexer throws.
                copyMessagesInNode(srcNode.Nodes(i), dstNode.Nodes(i), True, update)
            Next
        End If

        ' Copy mail messages
        Dim srcTag As TreeNodeTag = CType(srcNode.Tag, TreeNodeTag)
        Dim dstTag As TreeNodeTag = CType(dstNode.Tag, TreeNodeTag)
        Dim db As New AwDbData(AppCommon.DataFileName)
        Dim dt As New DataTable
        ' Reads the folder's messages from the file, not from the shared view, so rows added or
        ' moved in memory but not yet committed are not seen.
        Dim cmdText As String = _
       "SELECT * FROM md1tbl WHERE md1_nodeid = {" + srcTag.NodeId.ToString + "}"
        db.Open()
        db.Fill(dt, cmdText, False)
        db.Close()
        Dim i2 As Integer
        For i2 = 0 To dt.Rows.Count - 1
            copyMessage(CType(dt.Rows(i2)("md1_id"), Guid), dstNode, update)
        Next
    End Sub

    ''' <summary>
    ''' Delete a specified mail message
    ''' </summary>
    Private Function deleteMessage(ByVal id As Guid, ByVal confirmationMessage As Boolean, ByVal update As Boolean) As Boolean
        ' Deletes in two stages. A message outside Trash is only moved into Trash. A message in
        ' Trash, or one for which getNodeRelationEnabled(Trash, source) is True, is removed for
        ' good, rows and file together. Returns False only when the user answers No.
        Dim dstNode As TreeNode = getNode(Me.treeView1.Nodes, AppSystemNodeId.Trash)
        Dim md1Dr As DataRow = AppCommon.DvMd1.Table.Rows.Find(id)
        Dim md2Dr As DataRow = AppCommon.DvMd2.Table.Rows.Find(id)
        Dim srcNode As TreeNode = getNode(Me.treeView1.Nodes, CType(md1Dr("md1_nodeid"), Guid))

        ' Move a mail message to the trash box
        If srcNode Is dstNode OrElse getNodeRelationEnabled(dstNode, srcNode) Then
            If confirmationMessage Then
                Dim msg As String = "Mail messages are completely deleted. Are you all right?    "
                ' The default button is No, so pressing Enter keeps the messages.
                Dim result As DialogResult = _
                MessageBox.Show(msg, "Confirmation",
                                MessageBoxButtons.YesNo, MessageBoxIcon.Information,
                                MessageBoxDefaultButton.Button2)
                If result = DialogResult.No Then
                    Return False
                End If
            End If
            md1Dr.Delete()
            md2Dr.Delete()
            If update Then
                AppCommon.DbExDataMd1.Update()
                AppCommon.DbExDataMd2.Update()
            End If
            ' The file is deleted even when update is False, so it is gone before the row deletion
            ' is committed.
            AwFileProcessing.Delete(AppCommon.GetSrcMessagePath(id, True))
        Else
            ' Only md1 changes on a move to Trash; the md2 row and the raw file are kept.
            md1Dr("md1_nodeid") = AppSystemNodeId.Trash
            If update Then
                AppCommon.DbExDataMd1.Update()
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Delete mail messages in a specified node
    ''' </summary>
    Private Sub deleteMessagesInNode(ByVal tn As TreeNode, ByVal underLayer As Boolean, ByVal update As Boolean)
        ' Handles child folders first, then each message in this folder through deleteMessage with
        ' no prompt and no commit, and commits once at the end. For an ordinary folder this moves
        ' its messages to Trash; for Trash contents it removes them.
        If tn Is Nothing Then Return

        ' Process nodes under layer
        If underLayer AndAlso 0 < tn.Nodes.Count Then
            Dim i As Integer
            For i = 0 To tn.Nodes.Count - 1
                deleteMessagesInNode(tn.Nodes(i), True, update)
            Next
        End If

        ' Delete mail messages
        Dim tag As TreeNodeTag = CType(tn.Tag, TreeNodeTag)
        Dim db As New AwDbData(AppCommon.DataFileName)
        Dim dt As New DataTable
        ' The ids come from the file but are looked up again in the shared tables by
        ' deleteMessage, so they must already be loaded there.
        Dim cmdText As String = _
       "SELECT * FROM md1tbl WHERE md1_nodeid = {" + tag.NodeId.ToString + "}"
        db.Open()
        db.Fill(dt, cmdText, False)
        db.Close()
        Dim id As Guid
        Dim i2 As Integer
        For i2 = 0 To dt.Rows.Count - 1
            id = CType(dt.Rows(i2)("md1_id"), Guid)
            deleteMessage(id, False, False)
        Next
        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If
    End Sub

    ''' <summary>
    ''' Delete the selected mail message from the list view 
    ''' and the data view.
    ''' </summary>
    Private Sub deleteSelectedMessage(ByVal confirmMessage As Boolean, ByVal update As Boolean)
        ' Only the first selected message asks for confirmation. Answering No there returns before
        ' anything is changed; later calls pass no prompt and never return False.
        If listViewMessage.SelectedIndices.Count = 0 Then Return

        ' Delete the selected mail messages
        Dim i As Integer
        For i = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim lvit As MessageListViewItemTag = _
           CType(Me.listViewMessage.SelectedItems(i).Tag, MessageListViewItemTag)
            Dim confirm As Boolean = False
            If i = 0 Then
                If confirmMessage Then
                    confirm = True
                End If
            End If
            Dim ret As Boolean = _
           deleteMessage(lvit.MessageDataId, confirm, False)
            If Not ret Then
                Return
            End If
        Next
        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If
    End Sub

    ''' <summary>
    ''' Change the opend state of the selected mail message.
    ''' </summary>
    Private Sub changeOpendSelectedMessage(ByVal opened As Boolean)
        ' Sets md1_opened, the item's tag and its font for each selected message: opened items are
        ' regular and unopened ones bold. All rows are committed with one Update.
        If listViewMessage.Items.Count = 0 Then Return
        If listViewMessage.SelectedItems.Count = 0 Then Return

        Dim dr As DataRow
        Dim i As Integer
        For i = 0 To Me.listViewMessage.SelectedItems.Count - 1
            Dim id As Guid
            Dim lvi As ListViewItem = Me.listViewMessage.SelectedItems(i)
            Dim lvit As MessageListViewItemTag = _
           CType(lvi.Tag, MessageListViewItemTag)
            id = lvit.MessageDataId
            dr = AppCommon.DvMd1.Table.Rows.Find(id)
            dr("md1_opened") = opened
            lvit.MessageOpend = opened
            If lvit.MessageOpend Then
                lvi.Font = New System.Drawing.Font(lvi.Font.Name, lvi.Font.Size, FontStyle.Regular)
            Else
                lvi.Font = New System.Drawing.Font(lvi.Font.Name, lvi.Font.Size, FontStyle.Bold)
            End If
        Next
        AppCommon.DbExDataMd1.Update()
    End Sub

    ''' <summary>
    ''' Set up messages to a tree view
    ''' </summary>
    Private Sub setupTreeView()
        ' Rebuilds the tree from the XML in trvtbl. If setupTreeView_Sub1 throws for any reason,
        ' the Catch builds the six default folders instead.
        With Me.treeView1
            .Nodes.Clear()

            ' Read the XML format text of the tree from the data file
            Dim db As New AwDbData(AppCommon.DataFileName)
            Dim cmdText As String = "SELECT trv_xml FROM trvtbl"
            db.Open()
            Dim trvObj As Object = db.ExecuteScalar(cmdText, False)
            db.Close()
            Dim xmlOfTrvData As String = ""
            ' No row gives empty text, which then goes to the parser.
            If trvObj IsNot Nothing Then
                xmlOfTrvData = trvObj.ToString.Trim
            End If

            ' Load the data if the node does not exist, and the root is created newly
            Try
                Dim xmlsr As New System.IO.StringReader(xmlOfTrvData)
                Dim xmlr As New XmlTextReader(xmlsr)
                ' With no resolver, the reader does not fetch external resources such as DTDs
                ' named in the text.
                xmlr.XmlResolver = Nothing
                setupTreeView_Sub1(.Nodes, xmlr)
            Catch
                ' Six slots, 0 to 5, one for the root and one for each system folder. Each folder
                ' gets a fresh Guid every time this path runs, so messages stay tied to these
                ' folders only once saveTreeView has stored the tree.
                Dim parentNode(5) As TreeNode
                Dim parentNodeTag(5) As TreeNodeTag
                Dim i As Integer
                For i = 0 To 5
                    parentNode(i) = New TreeNode
                    parentNodeTag(i) = New TreeNodeTag
                    parentNodeTag(i).NodeId = Guid.NewGuid
                    parentNodeTag(i).NodeExpanded = False
                Next

                ' Create the root node
                parentNodeTag(0).NodeText = "Mail Box"
                parentNodeTag(0).NodeName = "Root"
                parentNode(0).Tag = parentNodeTag(0)
                parentNode(0).Text = "Mail Box"
                .Nodes.Add(parentNode(0))

                ' Create the receiveboard node
                parentNodeTag(1).NodeText = "Receive"
                parentNodeTag(1).NodeName = "Receive"
                parentNode(1).Tag = parentNodeTag(1)
                parentNode(1).Text = "Receive"
                parentNode(0).Nodes.Add(parentNode(1))

                ' Create the sendboard node
                parentNodeTag(2).NodeText = "Send"
                parentNodeTag(2).NodeName = "Send"
                parentNode(2).Tag = parentNodeTag(2)
                parentNode(2).Text = "Send"
                parentNode(0).Nodes.Add(parentNode(2))

                ' Create the sentboard node
                parentNodeTag(3).NodeText = "Sent"
                parentNodeTag(3).NodeName = "Sent"
                parentNode(3).Tag = parentNodeTag(3)
                parentNode(3).Text = "Sent"
                parentNode(0).Nodes.Add(parentNode(3))

                ' Create the draftboard node
                parentNodeTag(4).NodeText = "Draft"
                parentNodeTag(4).NodeName = "Draft"
                parentNode(4).Tag = parentNodeTag(4)
                parentNode(4).Text = "Draft"
                parentNode(0).Nodes.Add(parentNode(4))

                ' Create the trash node
                parentNodeTag(5).NodeText = "Trash Box"
                parentNodeTag(5).NodeName = "Trash"
                parentNode(5).Tag = parentNodeTag(5)
                parentNode(5).Text = "Trash Box"
                parentNode(0).Nodes.Add(parentNode(5))
            End Try
            ' Runs on both paths, so AppSystemNodeId always reflects the tree now loaded.
            setupTreeView_Sub2(Me.treeView1.Nodes)
        End With
    End Sub
    ''' <summary>
    ''' Walks the whole tree depth-first, children before their parent. It sets icon indexes 0 to 5
    ''' by NodeName and records each system folder's Guid in AppSystemNodeId. If a NodeName repeats,
    ''' the last node visited wins; other names keep their icons and are not recorded.
    ''' </summary>
    Private Sub setupTreeView_Sub2(ByVal tnc As TreeNodeCollection)
        If tnc Is Nothing Then Return

        Dim i As Integer
        For i = 0 To tnc.Count - 1
            If 0 < tnc(i).Nodes.Count Then
                setupTreeView_Sub2(tnc(i).Nodes)
            End If
            Dim tag As TreeNodeTag = CType(tnc(i).Tag, TreeNodeTag)
            Select Case tag.NodeName
                Case "Root"
                    tnc(i).ImageIndex = 0
                    tnc(i).SelectedImageIndex = 0
                    AppSystemNodeId.Root = tag.NodeId
                Case "Receive"
                    tnc(i).ImageIndex = 1
                    tnc(i).SelectedImageIndex = 1
                    AppSystemNodeId.Receive = tag.NodeId
                Case "Send"
                    tnc(i).ImageIndex = 2
                    tnc(i).SelectedImageIndex = 2
                    AppSystemNodeId.Send = tag.NodeId
                Case "Sent"
                    tnc(i).ImageIndex = 3
                    tnc(i).SelectedImageIndex = 3
                    AppSystemNodeId.Sent = tag.NodeId
                Case "Draft"
                    tnc(i).ImageIndex = 4
                    tnc(i).SelectedImageIndex = 4
                    AppSystemNodeId.Draft = tag.NodeId
                Case "Trash"
                    tnc(i).ImageIndex = 5
                    tnc(i).SelectedImageIndex = 5
                    AppSystemNodeId.Trash = tag.NodeId
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Save messages in a tree view
    ''' </summary>
    Private Sub saveTreeView()
        ' Writes the tree through saveTreeView_Sub as indented XML and stores it in the file.
        ' Single quotes are doubled so the text fits the SQL literal, for example it's becomes
        ' it''s.
        With Me.treeView1
            Dim xmlOfTrvData As String

            ' Set a tree to the XML format text
            Dim sw As New StringWriter
            Dim xmlw As New XmlTextWriter(sw)
            xmlw.Formatting = Formatting.Indented
            xmlw.WriteStartDocument()
            saveTreeView_Sub(.Nodes, xmlw)
            xmlw.Close()
            xmlOfTrvData = sw.ToString

            ' Save the XML format text into the data file
            Dim db As New AwDbData(AppCommon.DataFileName)
            ' With no WHERE clause, every trvtbl row is overwritten; createNewDataFile seeds
            ' exactly one.
            Dim cmdText As String = _
           "UPDATE trvtbl SET trv_xml = '" + xmlOfTrvData.Replace("'", "''") + "'"
            db.Open()
            db.Execute(cmdText, False)
            db.Close()
        End With
    End Sub
End Class
End Namespace
