' Manages the local mail data file and moves messages between the mail servers, the data file and
' the folder tree of the main form. createNewDataFile builds a new data file and
' getDataFileEnabled checks the stamp row it writes. The send and receive workers run off the UI
' thread: they read and write message rows and source files through AppCommon, then report when
' done through their callbacks. Move, copy and delete re-parent md1tbl rows by their md1_nodeid;
' each has an update flag so batch callers can save once at the end. setupTreeView rebuilds the
' folder tree from XML stored in trvtbl, or builds a default tree when that XML cannot be read.
Imports System
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms


Imports Telsano.Utility
Imports Telsano.IO
Imports Telsano.Net
Imports Telsano.Data
Imports Telsano.Mail
Imports System.Web


Namespace MailMgr
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region "Declaration"

#End Region


#Region "Private Method"

    ''' <summary>
    ''' Creates a new data file with all tables, the stamp row, the empty tree row and the indexes.
    ''' Every step's Boolean result is collected, and the function returns True only if no step
    ''' reported False.
    ''' </summary>
    Private Function createNewDataFile(ByVal fileName As String) As Boolean
        ' Counts the True and False results of each step, so a failed step does not stop the steps
        ' after it.
        Dim stepResults As New AwBoolCount

        Dim dao1 As New AwDao

        Dim dbd1 As New AwDbData(fileName)
        Dim bl1 As Boolean
        bl1 = dao1.CreateDatabase(fileName)
        bl1 = dbd1.Open
        stepResults.AddValue(bl1)

        Dim sql1 As String
        ' Holds one stamp row with the product name and data version; getDataFileEnabled compares
        ' against it to accept the file.
        sql1 = "Create Table stmtbl (stm_name LongText,stm_dataver LongText)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)


        ' Holds a single row whose text is the folder tree as XML; setupTreeView reads it with
        ' ExecuteScalar.
        sql1 = "Create Table trvtbl (trv_xml LongText)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        ' One row per message header: md1_nodeid is the NodeId of the folder node that holds the
        ' message, and md1_date1 is overwritten with the send time when a message is sent.
        sql1 = "Create Table md1tbl "
        sql1 += "(md1_id Guid,"
        sql1 += "md1_from LongText,"
        sql1 += "md1_sender LongText,"
        sql1 += "md1_replyto LongText,"
        sql1 += "md1_to LongText,"
        sql1 += "md1_cc LongText,"
        sql1 += "md1_bcc LongText,"
        sql1 += "md1_subject LongText,"
        sql1 += "md1_messageid LongText,"
        sql1 += "md1_inreplyto LongText,"
        sql1 += "md1_references LongText,"
        sql1 += "md1_date1 DateTime,"
        sql1 += "md1_date2 DateTime,"
        sql1 += "md1_date3 DateTime,"
        sql1 += "md1_size Long,"
        sql1 += "md1_attachment Bit,"
        sql1 += "md1_opened Bit,"
        sql1 += "md1_permitedit Bit,"
        sql1 += "md1_permitsend Bit,"
        sql1 += "md1_nodeid Guid,"
        sql1 += "PRIMARY KEY (md1_id))"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        ' Message part data, keyed by the same Guid as the matching md1tbl row; copyMessage and
        ' deleteMessage handle both rows together.
        sql1 = "Create Table md2tbl "
        sql1 += "(md2_id Guid,"
        sql1 += "md2_text LongText,"
        sql1 += "md2_type LongText,"
        sql1 += "md2_filename LongText,"
        sql1 += "md2_encoding LongText,"
        sql1 += "md2_cacheid LongText,"
        sql1 += "PRIMARY KEY (md2_id))"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)


        ' Stores a hash of each server unique id already downloaded, so receiveMessage_Thread can
        ' skip messages it has seen.
        sql1 = "Create Table uidtbl (uid_id LongText)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)


        sql1 = "Create Table adrtbl "
        sql1 += "(adr_id Guid,"
        sql1 += "adr_name LongText,"
        sql1 += "adr_email LongText,"
        sql1 += "PRIMARY KEY (adr_id))"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        sql1 = "Create Table sgntbl "
        sql1 += "(sgn_id Guid,"
        sql1 += "sgn_name LongText,"
        sql1 += "sgn_body LongText,"
        sql1 += "PRIMARY KEY (sgn_id))"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)


        ' Stamp values are taken from the running application, so a file made by another product
        ' or data version fails getDataFileEnabled.
        sql1 = "Insert Into stmtbl "
        sql1 += "Values ('" & Application.ProductName & "','" & AppValue.DataVersion & "')"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        ' Starts the tree with an empty string, so the first setupTreeView call takes its fallback
        ' path if that text cannot be read as XML.
        sql1 = "Insert Into trvtbl Values ('')"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)


        sql1 = "CREATE INDEX lst_index ON md1tbl "
        sql1 += "(md1_messageid, md1_nodeid)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        sql1 = "CREATE INDEX lst_index ON uidtbl "
        sql1 += "(uid_id)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        sql1 = "CREATE INDEX adr_index ON adrtbl "
        sql1 += "(adr_name, adr_email)"
        bl1 = dbd1.Execute(sql1, False)
        stepResults.AddValue(bl1)

        bl1 = dbd1.Close
        stepResults.AddValue(bl1)

        If stepResults.FalseCount = 0 Then Return True
        Return False

    End Function

    ''' <summary>
    ''' Returns True only when the first stmtbl row matches both the product name and
    ''' AppValue.DataVersion. A missing table, an empty table or any exception while reading gives
    ''' False.
    ''' </summary>
    Private Function getDataFileEnabled(ByVal fileName As String) As Boolean
        Dim ret As Boolean = False
        Dim dbd1 As New AwDbData(fileName)
        Dim dt1 As New DataTable

        Try
            Dim sql1 As String
            sql1 = "SELECT * FROM stmtbl"

            dbd1.Open()
            dbd1.Fill(dt1, sql1, False)
            dbd1.Close()

            If 0 < dt1.Rows.Count Then
                Dim dr1 As DataRow
                dr1 = dt1.Rows(0)
                If dr1("stm_name").ToString = Application.ProductName AndAlso dr1("stm_dataver").ToString = AppValue.DataVersion Then
                    ret = True
                End If
            End If

        Catch
        End Try

        Return ret
    End Function

    ''' <summary>
    ''' Sends every message in the Send folder whose md1_permitsend is true, over one SMTP
    ''' connection, one message at a time. It runs on a worker thread: it marks each sent row as
    ''' Sent and saves it through its own adapter. The Finally block then refreshes the shared md1
    ''' data on the UI thread and closes the connections.
    ''' </summary>
    Private Sub sendMessage_Thread()

        ' Variables
        Dim dbex1 As AwDbExData
        Dim statusMsg As String
        Dim messageCount As Integer
        Dim messageIndex As Integer

        Try
            ' A separate adapter on md1tbl, used so this thread does not edit the shared
            ' AppCommon.DbExDataMd1 table while it sends.
            dbex1 = New AwDbExData(AppCommon.DataFileName, "md1tbl")

            Dim sql1 As String
            sql1 = "SELECT * FROM md1tbl"
            sql1 += " WHERE md1_nodeid = {" & AppSystemNodeId.Send.ToString & "}"
            sql1 += " AND md1_permitsend = TRUE"

            dbex1.Fill(sql1)
            Dim dv1 As DataView = dbex1.View
            messageIndex = 0

            ' SetStatusBarText
            statusMsg = "Sending (Esc=Interrupt)"
            setStatusBarText(statusMsg)

            ' The filter on md1_nodeid makes a sent row leave the view as soon as its node changes
            ' to Sent, so dv1(0) is always the next unsent message.
            dv1.RowFilter = "md1_nodeid = '" & AppSystemNodeId.Send.ToString & "'"
            messageCount = dv1.Count

            ' Execute Pop Before Smtp
            If AppCommon.PopBeforSmtp Then
                Dim ret As Boolean
                ret = executePopBeforSmtp()
                If ret = False Then
                    If _showErrMsg Then
                        Dim msg1 As String
                        msg1 = "Cannot connect to the POP server.    "
                        MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If
            End If

            If _smtp.Connect = False Then
                If _showErrMsg Then
                    Dim msg1 As String
                    msg1 = "Cannot connect to the SMTP server.    "
                    MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Sub
            End If

            ' Stops when every message has moved to Sent. The first failed send leaves the loop,
            ' and the rest stay in Send.
            While (0 < dv1.Count)

                Dim messageDataId As Guid = CType(dv1(0)("md1_id"), Guid)
                Dim messageFilePath As String = AppCommon.GetSrcMessagePath(messageDataId, True)
                Dim messageEncoding As Encoding = AppCommon.GetSrcMessageEncoding(messageDataId, True)
                ' Falls back to the configured charset when no encoding can be found for the
                ' source message.
                If messageEncoding Is Nothing Then messageEncoding = AppCommon.CharsetEnc

                ' For a DateTime, format "r" prints the local value unchanged and adds a literal
                ' "GMT". Putting the "zzz" offset without its colon in place of GMT, e.g. "+09:00"
                ' becomes "+0900", labels the local time correctly for the Date header.
                Dim dateText As String = DateTime.Now.ToString("r")
                Dim zoneText As String = (DateTime.Now.ToString("zzz")).Replace(":", "")
                dateText = dateText.Replace("GMT", zoneText)

                AppCommon.ReplaceSrcMessageHeaderFieldValue(messageDataId, True, messageEncoding, "Date", dateText)

                Dim atPos As Integer
                atPos = AppCommon.FromAddress.IndexOf("@")
                If atPos < 0 Then
                    ' Without an "@", the address itself gets one in front, so "example.com"
                    ' becomes "@example.com" and the whole address is the host. This change to
                    ' AppCommon.FromAddress persists.
                    atPos = 0
                    AppCommon.FromAddress = "@" & AppCommon.FromAddress
                End If
                Dim host As String = AppCommon.FromAddress.Substring(atPos).Trim
                Dim messageIdText As String = "<" & Guid.NewGuid.ToString & host & ">"
                AppCommon.ReplaceSrcMessageHeaderFieldValue(messageDataId, True, messageEncoding, "Message-Id", messageIdText)

                ' The new Message-Id is also stored in the row, so the list and the md1_messageid
                ' index see the id that was actually sent.
                dv1(0).BeginEdit()
                dv1(0)("md1_messageid") = messageIdText
                dv1(0).EndEdit()

                messageIndex += 1
                Dim messageSize As Long = AwFileProcessing.GetSize(messageFilePath)
                ' SetStatusBarText
                statusMsg = "Sending (Esc=Interrupt)  " & messageIndex.ToString & " / " & messageCount.ToString & "  Size = " & messageSize.ToString("#,###")
                setStatusBarText(statusMsg)
                Dim ret As Boolean

                ' Send
                ret = _smtp.SendMessage(AwFileProcessing.ReadText(messageFilePath, messageEncoding), messageEncoding)
                If ret = True Then
                    ' Marks the message sent and moves it to Sent; Update writes it at once, so a
                    ' later failure does not lose the messages already sent.
                    dv1(0).BeginEdit()
                    dv1(0)("md1_date1") = DateTime.Now.ToString
                    dv1(0)("md1_nodeid") = AppSystemNodeId.Sent
                    dv1(0).EndEdit()
                    dbex1.Update()
                Else
                    dv1(0).CancelEdit()
                    If _showErrMsg Then
                        Dim msg1 As String
                        msg1 = "An error occurred.    "
                        MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit Sub
                End If


            End While

        Catch
        Finally
            ' Runs on the UI thread because AppCommon.DbExDataMd1 backs the form's views; Refill
            ' reloads the rows this thread changed through dbex1.
            Me.Invoke(New MethodInvoker(Sub()
                                            AppCommon.DbExDataMd1.Update()
                                            AppCommon.DbExDataMd1.Refill()
                                        End Sub))
            ' Only rebuilds the list when the user is looking at a folder this send could have
            ' changed.
            If _currentNodeId.Equals(AppSystemNodeId.Send) OrElse _currentNodeId.Equals(AppSystemNodeId.Sent) Then
                setupMessageListView(False)
                setupMessageListViewSelectedIndex(0)
                displayCurrentMessage()
            End If
            dbex1 = Nothing
            _smtp.Close()
            If AppCommon.PopBeforSmtp Then _pop.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try


    End Sub

    ''' <summary>
    ''' Completion callback for the send worker; clearing _isSending lets another send start.
    ''' </summary>
    Private Sub sendMessage_Callback(ByVal ar As System.IAsyncResult)
        _isSending = False
    End Sub

    ''' <summary>
    ''' Downloads every message on the POP server that is not already recorded in uidtbl, stores it
    ''' as a source file plus data rows in the Receive folder, and deletes it on the server unless
    ''' messages are to be left there. Messages are handled in server order, and a failed download
    ''' ends the run.
    ''' </summary>
    Private Sub receiveMessage_Thread()

        ' Variables
        Dim sql1 As String
        Dim dbd1 As New AwDbData(AppCommon.DataFileName)
        Dim statusMsg As String
        Dim messageCount As Integer
        Dim messageIndex As Integer

        Try

            ' SetStatusBarText
            statusMsg = "Receiving (Esc=Interrupt)"
            setStatusBarText(statusMsg)

            If _pop.Connect = False Then
                If _showErrMsg Then
                    Dim msg1 As String
                    msg1 = "Cannot connect to the POP server    "
                    MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                Exit Sub
            End If

            Dim messageList() As String
            Dim messageUIdList() As String

            messageList = _pop.GetMessageList
            messageUIdList = _pop.GetMessageUniqueIdList

            messageCount = 0
            If messageList IsNot Nothing Then
                messageCount = messageList.Length
            End If

            ' Without a unique-id list, stored hashes cannot be matched to anything, so they are
            ' cleared; hashId then stays empty and every message is downloaded.
            If messageUIdList Is Nothing Then
                sql1 = "DELETE * FROM uidtbl"
                dbd1.Execute(sql1, True)
            End If

            For messageIndex = 0 To messageCount - 1

                Dim messageNo As Integer
                ' SetStatusBarText
                Dim messageNo0 As Integer = messageIndex + 1

                ' GetMessageSize
                messageNo = 0
                Dim messageUId As String = ""
                Dim hashId As String = ""

                Try
                    ' Takes the second space-separated token of the list entry, e.g. "3 2048"
                    ' gives 2048; that value is shown as the size in the status bar. A bad entry
                    ' leaves 0.
                    messageNo = Integer.Parse(messageList(messageIndex).Split(CChar(" "))(1))
                Catch
                End Try

                Try
                    ' Each unique-id entry has the form "number uid". Only a hash of the uid is
                    ' kept, and a bad entry leaves hashId empty, which turns off the duplicate
                    ' check below.
                    messageUId = messageUIdList(messageIndex).Split(CChar(" "))(1)
                    hashId = AwHash.GetHashString(messageUId, System.Text.Encoding.ASCII)
                Catch
                End Try

                ' SetStatusBarText
                statusMsg = "Receiving (Esc=Interrupt)  " & messageNo0.ToString & " / " & messageCount.ToString & "  Size = " & messageNo.ToString("#,###")
                setStatusBarText(statusMsg)

                sql1 = "SELECT uid_id FROM uidtbl"
                sql1 += " WHERE uid_id = '" & hashId & "'"
                Dim result As Object
                result = dbd1.ExecuteScalar(sql1, True)
                ' Already downloaded on an earlier run: it is not fetched again, only removed from
                ' the server when LeaveMessage is off.
                If result IsNot Nothing AndAlso hashId <> "" Then
                    If AppCommon.LeaveMessage = False Then
                        _pop.DeleteMessage(messageNo0)
                    End If
                    Continue For
                End If

                ' GetMessage
                Dim data1() As Byte
                data1 = _pop.ReceiveMessageBytes(messageNo0)

                If data1 Is Nothing Then
                    If _showErrMsg Then
                        Dim msg1 As String
                        msg1 = "An error occurred.    "
                        MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                    End If
                    Exit For
                End If

                ' Set message
                Dim messageId As Guid
                ' Each received message gets a new Guid, which names both its source file and its
                ' md1/md2 rows.
                messageId = Guid.NewGuid
                AwFileProcessing.WriteBytes(AppCommon.GetSrcMessagePath(messageId, True), data1)

                ' CreteCacheMessage
                Dim messageEncoding As Encoding = AppCommon.GetSrcMessageEncoding(messageId, True)
                If messageEncoding Is Nothing Then
                    messageEncoding = AppCommon.CharsetEnc
                End If
                AppCommon.CreateCacheMessage(messageId, True, messageEncoding)
                AppCommon.SetupMdbDataFromSrcMessage(messageId, True, messageEncoding, AppSystemNodeId.Receive)
                ' New messages are added to the visible list only when the Receive folder is the
                ' current one; otherwise they appear when that folder is next shown.
                If _currentNodeId.Equals(AppSystemNodeId.Receive) Then
                    Dim drMd1 As DataRow
                    drMd1 = AppCommon.DbExDataMd1.GetDataRow(New Object() {messageId})
                    Dim lvi As ListViewItem = getMessageListViewItem(drMd1)
                    insertMessageListViewItem(lvi)
                End If

                ' Set uidtbl
                sql1 = "Insert Into uidtbl Values ('" & hashId & "')"
                dbd1.Execute(sql1, True)

                ' Deletion comes only after the message is stored. A failed download exits the loop
                ' and leaves the message on the server.
                If AppCommon.LeaveMessage = False Then
                    _pop.DeleteMessage(messageNo0)
                End If

                ' Counts only messages stored in this run; skipped duplicates are not counted.
                _newReceivedCount += 1

            Next

        Catch
            If _showErrMsg Then
                MessageBox.Show("An error occurred.    ", "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Finally
            ' Runs on every exit path, including the early Exit Sub and Exit For, so the POP
            ' connection is always closed.
            _pop.Close()
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Try


    End Sub

    ''' <summary>
    ''' Completion callback for the receive worker; clearing _isReceiving lets another receive
    ''' start.
    ''' </summary>
    Private Sub receiveMessage_Callback(ByVal ar As System.IAsyncResult)
        _isReceiving = False
    End Sub

    ''' <summary>
    ''' Performs the POP login that Pop-before-SMTP needs, then closes the connection. The 500 ms
    ''' pause gives the server time to record the login before the SMTP connect.
    ''' </summary>
    Private Function executePopBeforSmtp() As Boolean
        Dim ret As Boolean
        ret = _pop.Connect()
        If ret = False Then Return False
        _pop.Close()
        Thread.Sleep(500)
        Return True
    End Function


    ''' <summary>
    ''' Moves a message to the folder of dstNode by changing its md1_nodeid. A move into Send is
    ''' refused when the row has no recipient or no subject; then CancelEdit restores the old node.
    ''' </summary>
    Private Sub moveMessage(ByVal id As Guid, ByVal dstNode As TreeNode, ByVal update As Boolean)
        Dim dr As DataRow
        Dim tnt As TreeNodeTag
        dr = AppCommon.DvMd1.Table.Rows.Find(id)
        tnt = CType(dstNode.Tag, TreeNodeTag)

        dr.BeginEdit()
        dr("md1_nodeid") = tnt.NodeId

        If tnt.NodeId.Equals(AppSystemNodeId.Send) Then
            If dr("md1_to").ToString.Trim = "" Then
                Dim msg1 As String
                msg1 = "Cannot move because a destination does not exist.    "
                MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dr.CancelEdit()
                Exit Sub
            End If
            If dr("md1_subject").ToString = "" Then
                Dim msg1 As String
                msg1 = "Cannot move because a subject does not exist.    "
                MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                dr.CancelEdit()
                Exit Sub
            End If
            ' Only editable messages are marked sendable, and the send worker only picks rows with
            ' md1_permitsend true.
            If CBool(dr("md1_permitedit")) Then
                dr("md1_permitsend") = True
            End If
        End If

        dr.EndEdit()

        ' Batch callers pass False and save once after the loop.
        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If

    End Sub

    ''' <summary>
    ''' Copies a message into the folder of dstNode under a new Guid. The md1 and md2 rows are
    ''' duplicated column by column, the source file is copied, and the new rows are added after the
    ''' file exists. Copies into Send follow the same recipient and subject checks as moveMessage.
    ''' </summary>
    Private Sub copyMessage(ByVal id As Guid, ByVal dstNode As TreeNode, ByVal update As Boolean)
        Dim drMd1_src As DataRow = AppCommon.DvMd1.Table.Rows.Find(id)
        Dim drMd2_src As DataRow = AppCommon.DvMd2.Table.Rows.Find(id)
        Dim tnt As TreeNodeTag = CType(dstNode.Tag, TreeNodeTag)
        Dim drMd1 As DataRow = AppCommon.DvMd1.Table.NewRow
        Dim drMd2 As DataRow = AppCommon.DvMd2.Table.NewRow
        Dim id2 As Guid = Guid.NewGuid

        Dim i1 As Integer
        drMd1.BeginEdit()
        ' Copies by column index, so the source and new rows must share one table schema; the key
        ' and node are overwritten just after.
        For i1 = 0 To drMd1.Table.Columns.Count - 1
            drMd1(i1) = drMd1_src(i1)
        Next
        drMd1("md1_id") = id2
        drMd1("md1_nodeid") = tnt.NodeId

        If tnt.NodeId.Equals(AppSystemNodeId.Send) Then
            If drMd1_src("md1_to").ToString.Trim = "" Then
                Dim msg1 As String
                msg1 = "Cannot copy because a destination does not exist.    "
                MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                drMd1_src.CancelEdit()
                Exit Sub
            End If
            If drMd1_src("md1_subject").ToString = "" Then
                Dim msg1 As String
                msg1 = "Cannot copy because a subject does not exist.    "
                MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                drMd1_src.CancelEdit()
                Exit Sub
            End If
            If CBool(drMd1("md1_permitedit")) Then
                drMd1("md1_permitsend") = True
            End If
        End If

        drMd1.EndEdit()

        drMd2.BeginEdit()
        For i1 = 0 To drMd2.Table.Columns.Count - 1
            drMd2(i1) = drMd2_src(i1)
        Next
        ' The md2 copy takes the same new Guid as the md1 copy, keeping the pair joined by key.
        drMd2("md2_id") = id2
        drMd2.EndEdit()

        Telsano.IO.AwFileProcessing.Copy(AppCommon.GetSrcMessagePath(id, True), AppCommon.GetSrcMessagePath(id2, True))

        AppCommon.DvMd1.Table.Rows.Add(drMd1)
        AppCommon.DvMd2.Table.Rows.Add(drMd2)

        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If

    End Sub


    ''' <summary>
    ''' Copies the messages of srcNode into dstNode and, when underLayer is True, first those of
    ''' each child into the child at the same index. The destination subtree must therefore have a
    ''' matching child for each source child, in the same order.
    ''' </summary>
    Private Sub copyMessagesInNode(ByVal srcNode As TreeNode, ByVal dstNode As TreeNode, ByVal underLayer As Boolean, ByVal update As Boolean)
        If srcNode Is Nothing Then Exit Sub
        If dstNode Is Nothing Then Exit Sub
        If underLayer AndAlso 0 < srcNode.Nodes.Count Then
            Dim i1 As Integer

            For i1 = 0 To srcNode.Nodes.Count - 1
                copyMessagesInNode(srcNode.Nodes(i1), dstNode.Nodes(i1), True, update)
            Next
        End If

        Dim srcTnt As TreeNodeTag = CType(srcNode.Tag, TreeNodeTag)
        Dim dstTnt As TreeNodeTag = CType(dstNode.Tag, TreeNodeTag)
        Dim dbd1 As New AwDbData(AppCommon.DataFileName)
        Dim dt1 As New DataTable
        Dim sql1 As String
        ' Reads the message ids from the data file through a new connection rather than from
        ' AppCommon.DvMd1.
        sql1 = "SELECT * FROM md1tbl WHERE md1_nodeid = {" & srcTnt.NodeId.ToString & "}"
        dbd1.Open()
        dbd1.Fill(dt1, sql1, False)
        dbd1.Close()

        Dim i2 As Integer
        For i2 = 0 To dt1.Rows.Count - 1
            Dim id As Guid = CType(dt1.Rows(i2)("md1_id"), Guid)
            copyMessage(id, dstNode, update)
        Next

    End Sub


    ''' <summary>
    ''' Deletes a message for good when it already sits in Trash, or when
    ''' getNodeRelationEnabled(tn1, tn2) is true; otherwise it only moves the message to Trash.
    ''' Returns False only when the user answers No to the confirmation.
    ''' </summary>
    Private Function deleteMessage(ByVal id As Guid, ByVal confirmationMessage As Boolean, ByVal update As Boolean) As Boolean
        Dim tn1 As TreeNode = getNode(treeView1.Nodes, AppSystemNodeId.Trash)
        Dim drMd1 As DataRow = AppCommon.DvMd1.Table.Rows.Find(id)
        Dim drMd2 As DataRow = AppCommon.DvMd2.Table.Rows.Find(id)
        Dim tn2 As TreeNode = getNode(treeView1.Nodes, CType(drMd1("md1_nodeid"), Guid))

        If tn2 Is tn1 OrElse getNodeRelationEnabled(tn1, tn2) Then
            'completely

            If confirmationMessage Then
                Dim dlgr1 As DialogResult
                Dim msg1 As String
                msg1 = "Mail messages are completely deleted. Are you all right?    "
                ' The default button is No, so pressing Enter keeps the message.
                dlgr1 = MessageBox.Show(msg1, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
                If dlgr1 = DialogResult.No Then Return False
            End If

            drMd1.Delete()
            drMd2.Delete()

            If update Then
                AppCommon.DbExDataMd1.Update()
                AppCommon.DbExDataMd2.Update()
            End If

            ' The source file is removed after the rows, so the rows never point to a missing file
            ' while they still exist.
            Telsano.IO.AwFileProcessing.Delete(AppCommon.GetSrcMessagePath(id, True))

        Else

            ' Moving to Trash changes only md1tbl, so only the md1 adapter is saved.
            drMd1("md1_nodeid") = AppSystemNodeId.Trash

            If update Then
                AppCommon.DbExDataMd1.Update()
            End If

        End If
        Return True

    End Function

    ''' <summary>
    ''' Deletes or trashes every message in tn, and in all of its descendants when underLayer is
    ''' True, without asking. Each deleteMessage call gets update False, and the save, when
    ''' requested, happens once at the end.
    ''' </summary>
    Private Sub deleteMessagesInNode(ByVal tn As TreeNode, ByVal underLayer As Boolean, ByVal update As Boolean)
        If tn Is Nothing Then Exit Sub

        If underLayer AndAlso 0 < tn.Nodes.Count Then
            Dim i1 As Integer
            For i1 = 0 To tn.Nodes.Count - 1
                deleteMessagesInNode(tn.Nodes(i1), True, update)
            Next
        End If

        Dim tnt As TreeNodeTag = CType(tn.Tag, TreeNodeTag)
        Dim dbd1 As New AwDbData(AppCommon.DataFileName)
        Dim dt1 As New DataTable
        Dim sql1 As String
        sql1 = "SELECT * FROM md1tbl WHERE md1_nodeid = {" & tnt.NodeId.ToString & "}"
        dbd1.Open()
        dbd1.Fill(dt1, sql1, False)
        dbd1.Close()

        Dim i2 As Integer
        For i2 = 0 To dt1.Rows.Count - 1
            Dim id As Guid = CType(dt1.Rows(i2)("md1_id"), Guid)
            deleteMessage(id, False, False)

        Next

        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected messages. Only the first call may ask for confirmation, so one answer
    ''' covers the whole selection.
    ''' </summary>
    Private Sub deleteSelectedMessage(ByVal confirmMessage As Boolean, ByVal update As Boolean)

        If listViewMessage.SelectedIndices.Count = 0 Then Exit Sub
        Dim i1 As Integer
        For i1 = 0 To listViewMessage.SelectedItems.Count - 1
            Dim mlti As MessageListViewItemTag = CType(listViewMessage.SelectedItems(i1).Tag, MessageListViewItemTag)
            Dim confirmMessage1 As Boolean = False
            If i1 = 0 AndAlso confirmMessage Then confirmMessage1 = True
            Dim drt As Boolean = deleteMessage(mlti.MessageDataId, confirmMessage1, False)
            ' Only the first call can return False, so a No answer stops before any message is
            ' deleted and skips the save.
            If drt = False Then Exit Sub
        Next

        If update Then
            AppCommon.DbExDataMd1.Update()
            AppCommon.DbExDataMd2.Update()
        End If

    End Sub

    ''' <summary>
    ''' Sets the opened flag of the selected messages in the data table and in the item tags, shows
    ''' unopened items in bold, then saves md1tbl once.
    ''' </summary>
    Private Sub changeOpendSelectedMessage(ByVal opened As Boolean)
        If listViewMessage.Items.Count = 0 Then
            Exit Sub
        End If

        If listViewMessage.SelectedItems.Count = 0 Then
            Exit Sub
        End If

        Dim i As Integer
        For i = 0 To listViewMessage.SelectedItems.Count - 1
            Dim lvi As ListViewItem = listViewMessage.SelectedItems(i)
            Dim mlwi As MessageListViewItemTag = CType(lvi.Tag, MessageListViewItemTag)
            Dim messageDataId As Guid = mlwi.MessageDataId
            Dim messageDataRow As DataRow
            messageDataRow = AppCommon.DvMd1.Table.Rows.Find(messageDataId)
            messageDataRow("md1_opened") = opened
            mlwi.MessageOpend = opened

            If mlwi.MessageOpend Then
                lvi.Font = New System.Drawing.Font(lvi.Font.Name, lvi.Font.Size, FontStyle.Regular)
            Else
                lvi.Font = New System.Drawing.Font(lvi.Font.Name, lvi.Font.Size, FontStyle.Bold)
            End If

        Next

        AppCommon.DbExDataMd1.Update()

    End Sub

    ''' <summary>
    ''' Rebuilds the folder tree from the XML in trvtbl. If reading it throws, a default tree is
    ''' built with new Guids: a root holding Receive, Send, Sent, Draft and Trash Box.
    ''' setupTreeView_Sub2 then runs on the tree from either path.
    ''' </summary>
    Private Sub setupTreeView()
        Dim tnv1 As TreeView = Me.treeView1
        tnv1.Nodes.Clear()

        Dim dbd1 As AwDbData
        Dim result As Object
        Dim sql1 As String

        dbd1 = New AwDbData(AppCommon.DataFileName)
        sql1 = "SELECT trv_xml FROM trvtbl"
        dbd1.Open()
        result = dbd1.ExecuteScalar(sql1, False)
        dbd1.Close()

        Dim rstr As String
        rstr = ""
        If result IsNot Nothing Then
            rstr = result.ToString.Trim
        End If

        Try
            Dim strRdr As New StringReader(rstr)
            Dim txtRdr As New XmlTextReader(strRdr)
            setupTreeView_Sub1(tnv1.Nodes, txtRdr)
        Catch
            Dim i1 As Integer
            Dim tns1(5) As TreeNode
            Dim tnt1(5) As TreeNodeTag

            For i1 = 0 To tns1.Length - 1
                tns1(i1) = New TreeNode
                tnt1(i1) = New TreeNodeTag
                tnt1(i1).NodeId = Guid.NewGuid
                tnt1(i1).NodeExpanded = False
            Next

            tnt1(0).NodeText = "Mail Box"
            tnt1(0).NodeName = "Root"
            tns1(0).Tag = tnt1(0)
            tns1(0).Text = "Mail Box"
            tnv1.Nodes.Add(tns1(0))

            tnt1(1).NodeText = "Receive"
            tnt1(1).NodeName = "Receive"
            tns1(1).Tag = tnt1(1)
            tns1(1).Text = "Receive"
            tns1(0).Nodes.Add(tns1(1))

            tnt1(2).NodeText = "Send"
            tnt1(2).NodeName = "Send"
            tns1(2).Tag = tnt1(2)
            tns1(2).Text = "Send"
            tns1(0).Nodes.Add(tns1(2))

            tnt1(3).NodeText = "Sent"
            tnt1(3).NodeName = "Sent"
            tns1(3).Tag = tnt1(3)
            tns1(3).Text = "Sent"
            tns1(0).Nodes.Add(tns1(3))

            tnt1(4).NodeText = "Draft"
            tnt1(4).NodeName = "Draft"
            tns1(4).Tag = tnt1(4)
            tns1(4).Text = "Draft"
            tns1(0).Nodes.Add(tns1(4))


            tnt1(5).NodeText = "Trash Box"
            tnt1(5).NodeName = "Trash"
            tns1(5).Tag = tnt1(5)
            tns1(5).Text = "Trash Box"
            tns1(0).Nodes.Add(tns1(5))

        End Try

        setupTreeView_Sub2(treeView1.Nodes)

    End Sub

    ''' <summary>
    ''' Turns each XML element into a TreeNode and its attributes into a TreeNodeTag, adding it to
    ''' tnc. A non-empty element calls this method again on its own child collection, and that call
    ''' returns at the matching end element. For example, &lt;Node ...&gt;&lt;Node
    ''' .../&gt;&lt;/Node&gt; yields one node with one child.
    ''' </summary>
    Private Sub setupTreeView_Sub1(ByVal tnc As TreeNodeCollection, ByVal xtr As XmlTextReader)
        While xtr.Read

            If xtr.NodeType = XmlNodeType.Element Then
                Dim tn As New TreeNode
                Dim tnt As New TreeNodeTag

                If xtr.HasAttributes Then
                    tnt.NodeId = New Guid(xtr.GetAttribute("NodeId"))
                    tnt.NodeName = xtr.GetAttribute("NodeName")
                    tnt.NodeText = xtr.GetAttribute("NodeText")
                    tnt.NodeExpanded = Boolean.Parse(xtr.GetAttribute("NodeExpanded"))
                End If

                tn.Text = tnt.NodeText
                tn.Tag = tnt
                tnc.Add(tn)

                If xtr.IsEmptyElement = False Then
                    setupTreeView_Sub1(tn.Nodes, xtr)
                End If

                ' Expanding after the children are added gives the node something to show; nodes
                ' saved as collapsed stay collapsed.
                If tnt.NodeExpanded Then
                    tn.Expand()
                End If

            ElseIf xtr.NodeType = XmlNodeType.EndElement Then
                Exit While
            End If

        End While
    End Sub

#End Region

End Class
End Namespace
