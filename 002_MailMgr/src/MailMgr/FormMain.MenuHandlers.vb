' Runs the main mail window's lifecycle and its File, Folder and Message menus. On load it creates
' the working folders and data file, rejects a data file that fails its format check, restores
' layout and mail settings from the ini store, and points the shared AppCommon views at the two
' message tables before building the folder tree and message list. On close it writes the same
' settings back, stops any transfer and prunes the working folders. Send and receive each run on a
' background delegate while the UI thread polls shared flags, and those flags also chain one
' transfer into the other and carry Break requests.
Imports Telsano.Data
Imports Telsano.Mail
Imports Telsano.Net.Mime
Imports Telsano.Setting
Imports Telsano.Utility
Imports System.ComponentModel
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text

Namespace MailMgr
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Form Loading/Closing "

    ''' <summary>
    ''' Steps run in a fixed order: AppCommon.MainForm is set first, then the data file is created
    ''' if absent and checked before any table is filled. Settings are loaded before the POP and
    ''' SMTP clients are configured, and the tree and list are built before the menus. Every exit
    ''' path ends the splash before showing a dialog.
    ''' </summary>
    Private Sub FormMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim fs As AwFormSetting
        Dim ini As AwIni
        Dim splash_ As AwSplash

        Dim dtmp As String
        Dim strTmp As String
        Dim dd As Boolean
        Dim strSql, strMessage As String
        Dim ret As DialogResult
        Dim cPwd As Byte()
        Dim nPwd As Byte()

        'Display splash
        splash_ = New AwSplash
        ' The splash is shown first so it stays up while folders, the data file and both tables
        ' are prepared.
        splash_.BeginSplash(New FormSplash)

        'Setting self
        AppCommon.MainForm = Me

        'Setting other objects
        ini = New AwIni

        ' Both table wrappers are built on AppCommon.DataFileName before the file is known to
        ' exist; they are only filled further down, after the file has been created and checked.
        AppCommon.DbExDataMd1 = New Telsano.Data.AwDbExData(AppCommon.DataFileName, "md1tbl")
        AppCommon.DbExDataMd2 = New Telsano.Data.AwDbExData(AppCommon.DataFileName, "md2tbl")

        'Create folders if not exists
        If Not System.IO.Directory.Exists(AppCommon.AppSrcMessagePath) Then
            ' The three working folders must exist because FormClosing and
            ' menuFileDeleteTemp_Click call Directory.GetFiles on them, and that call throws
            ' DirectoryNotFoundException for a missing folder.
            Dim di As DirectoryInfo = System.IO.Directory.CreateDirectory(AppCommon.AppSrcMessagePath)
        End If

        If Not System.IO.Directory.Exists(AppCommon.AppCachePath) Then
            Dim di As DirectoryInfo = System.IO.Directory.CreateDirectory(AppCommon.AppCachePath)
        End If

        If Not System.IO.Directory.Exists(AppCommon.AppWorkSpacePath) Then
            Dim di As DirectoryInfo = System.IO.Directory.CreateDirectory(AppCommon.AppWorkSpacePath)
        End If

        'Create data file if not exists
        If Not File.Exists(AppCommon.DataFileName) Then createNewDataFile(AppCommon.DataFileName)

        'Check data file
        If Not getDataFileEnabled(AppCommon.DataFileName) Then
            ' The splash is ended and the form activated so the error dialog is not hidden behind
            ' it. Application.Exit is followed by Exit Sub so none of the remaining load steps
            ' touch the unusable file.
            splash_.EndSplash()
            Me.Activate()
            strMessage = "Cannot start software because the format of the data file is not right." & "    " & vbCr
            strMessage += "Please delete or rename the data file." & "    "
            MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Application.Exit()
            Exit Sub
        End If

        'Restore form setting
        fs = New AwFormSetting
        ' Window position and size come from AwFormSetting, which FormClosing writes back through
        ' SaveLocation and SaveSize.
        fs.RestoreLocation(Me)
        fs.RestoreSize(Me)

        'Restore control setting
        Try
            ' Each splitter reads its key from the ini section named after the form, with the
            ' current distance as the third argument. A stored value that is not a number makes
            ' Int32.Parse throw, and the Catch keeps the designer layout. A failure on the first
            ' line also skips the second.
            Me.splitContainer1.SplitterDistance = Int32.Parse(ini.GetValue(Me.Name, "TreeViewNodeWidth", Me.splitContainer1.SplitterDistance.ToString))
            Me.splitContainer2.SplitterDistance = Int32.Parse(ini.GetValue(Me.Name, "ListViewMessageHeight", Me.splitContainer2.SplitterDistance.ToString))
        Catch
            'pass
        End Try

        'Load application setting
        dtmp = ""
        ' The stored password is Base64 text of encrypted bytes. It is decoded, decrypted with
        ' AppCommon.CryptogramKey and read as UTF-16. If any of these steps throws, dtmp stays
        ' empty, and that empty password later triggers the setup prompt.
        strTmp = ini.GetValue(Application.ProductName, "PopPassword", "")
        Try
            cPwd = Convert.FromBase64String(strTmp)
            nPwd = AwCryptogram.Decrypt(cPwd, AppCommon.CryptogramKey)
            dtmp = Encoding.Unicode.GetString(nPwd)
        Catch
            'Pass
        End Try

        ' All settings share one Try, so the first failed parse skips everything after it. For
        ' example, a LeaveMessage value of "yes" makes Boolean.Parse throw, and LanguageIndex
        ' through the attachment encoding keep their earlier values. Each Setup call runs after
        ' the indexes it follows have been assigned.
        Try
            AppCommon.FromName = ini.GetValue(Application.ProductName, "FromName", "")
            AppCommon.FromAddress = ini.GetValue(Application.ProductName, "FromAddress", "")
            AppCommon.PopServer = ini.GetValue(Application.ProductName, "PopServer", "")
            AppCommon.SmtpServer = ini.GetValue(Application.ProductName, "SmtpServer", "")
            AppCommon.PopUserId = ini.GetValue(Application.ProductName, "PopUserId", "")
            AppCommon.PopPassword = dtmp
            AppCommon.LeaveMessage = Boolean.Parse(ini.GetValue(Application.ProductName, "LeaveMessage", "False"))
            AppCommon.LanguageIndex = Int32.Parse(ini.GetValue(Application.ProductName, "LanguageIndex", "0"))
            AppCommon.Charset = ini.GetValue(Application.ProductName, "Charset", "us-ascii")
            AppCommon.ContentTransferEncodingIndex = Int32.Parse(ini.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"))
            AppCommon.SetupCurrentEncoding()
            AppCommon.FieldEncodingIndex = Int32.Parse(ini.GetValue(Application.ProductName, "FieldEncodingIndex", "0"))
            AppCommon.ParameterEncodingIndex = Int32.Parse(ini.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"))
            AppCommon.AttachmentEncodingIndex = Int32.Parse(ini.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"))
            AppCommon.SetupFieldEncoding()
            AppCommon.SetupParameterEncoding()
            AppCommon.SetupAttachmentEncoding()
        Catch
            'pass
        End Try
        ' The POP and SMTP clients receive their connection settings here, once, from the values
        ' just loaded into AppCommon.
        _pop.Server = AppCommon.PopServer
        _pop.UserId = AppCommon.PopUserId
        _pop.Password = AppCommon.PopPassword

        _smtp.Server = AppCommon.SmtpServer

        'Load objects from data file 
        strSql = "SELECT * FROM md1tbl"
        ' The defaults are set after Fill on the filled table so rows added later start with them.
        ' The three date defaults are DateTime.Now.ToString evaluated once, so every row added in
        ' this session gets the load time. New rows default to the Receive folder through
        ' md1_nodeid.
        AppCommon.DbExDataMd1.Fill(strSql)
        strSql = "SELECT * FROM md2tbl"
        AppCommon.DbExDataMd2.Fill(strSql)
        AppCommon.DbExDataMd1.View.Table.Columns("md1_messageid").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_subject").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_from").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_to").DefaultValue = ""
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date1").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date2").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_date3").DefaultValue = DateTime.Now.ToString
        AppCommon.DbExDataMd1.View.Table.Columns("md1_size").DefaultValue = 0
        AppCommon.DbExDataMd1.View.Table.Columns("md1_attachment").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_opened").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_permitedit").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_permitsend").DefaultValue = False
        AppCommon.DbExDataMd1.View.Table.Columns("md1_nodeid").DefaultValue = AppSystemNodeId.Receive
        AppCommon.DbExDataMd2.View.Table.Columns("md2_text").DefaultValue = ""

        ' AppCommon.DvMd1 is the same view object as DbExDataMd1.View, so this sort applies to
        ' every user of either name. Rows are ordered by md1_date3, then md1_date2, then
        ' md1_date1, each descending.
        AppCommon.DvMd1 = AppCommon.DbExDataMd1.View
        AppCommon.DvMd1.Sort = "md1_date3 DESC, md1_date2 DESC, md1_date1 DESC"
        AppCommon.DvMd2 = AppCommon.DbExDataMd2.View

        'Setting TreeView
        Me.setupTreeView()

        'Select node in treeView.
        dtmp = ini.GetValue(Me.Name, "TreeViewSelectedNode", "")
        ' With no saved node, or with a saved value that New Guid cannot parse (FormatException,
        ' caught below), the first root node is selected.
        If dtmp = "" Then
            Me.treeView1.SelectedNode = Me.treeView1.Nodes.Item(0)
        Else
            Try
                Dim nodeId As [Guid] = New Guid(dtmp)
                Dim tn As TreeNode = Me.getNode(Me.treeView1.Nodes, nodeId)
                Me.treeView1.SelectedNode = tn
            Catch
                Me.treeView1.SelectedNode = Me.treeView1.Nodes.Item(0)
            End Try
        End If

        'Setting ListView
        Me.listViewMessage.Columns.Add(" ", 20, System.Windows.Forms.HorizontalAlignment.Left)
        ' These eight columns take indexes 0 to 7, matching the keys ListColWidth_0 to
        ' ListColWidth_7 read below and written in FormClosing. Adding or removing a column means
        ' changing all three places.
        Me.listViewMessage.Columns.Add("Subject", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("Sender", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("To", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("Sent Date", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("Delivered Date", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("Received Date", 100, System.Windows.Forms.HorizontalAlignment.Left)
        Me.listViewMessage.Columns.Add("Size", 100, System.Windows.Forms.HorizontalAlignment.Right)
        Try
            ' A single Try covers all eight widths, so one unparsable value leaves that column and
            ' every later column at its default width.
            Me.listViewMessage.Columns(0).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_0", "20"))
            Me.listViewMessage.Columns(1).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_1", "100"))
            Me.listViewMessage.Columns(2).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_2", "100"))
            Me.listViewMessage.Columns(3).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_3", "100"))
            Me.listViewMessage.Columns(4).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_4", "100"))
            Me.listViewMessage.Columns(5).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_5", "100"))
            Me.listViewMessage.Columns(6).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_6", "100"))
            Me.listViewMessage.Columns(7).Width = Int32.Parse(ini.GetValue(Me.Name, "ListColWidth_7", "100"))
        Catch
            'pass
        End Try

        'Setting sub objects
        Me.treeView1.ContextMenuStrip = Me._cmenuTreeView
        ' The message context menu is shared by the message list and the message text box, so its
        ' actions work on whichever one the user right-clicks.
        Me.listViewMessage.ContextMenuStrip = Me._cmenuMessage
        Me.richDisplayText.ContextMenuStrip = Me._cmenuMessage
        Me.listViewPartMessage.ContextMenuStrip = Me._cmenuAttachmentListView

        'Setup my stuff
        setupMenu()
        ' This runs after the tree selection and list columns exist, the same refresh pair that
        ' FormMain_Activated and the folder handlers call.
        setupControlsForCurrentEdition()

        'Invite a user to setup option
        dd = False
        ' If any one of the five connection fields is empty, the user is offered setup. For
        ' example, a password that failed to decrypt above leaves PopPassword empty and sets dd.
        ' Answering Yes calls the Tool menu setup handler directly with no sender.
        If AppCommon.FromAddress = "" Then dd = True
        If AppCommon.PopServer = "" Then dd = True
        If AppCommon.SmtpServer = "" Then dd = True
        If AppCommon.PopUserId = "" Then dd = True
        If AppCommon.PopPassword = "" Then dd = True
        If dd Then
            splash_.EndSplash()
            Me.Activate()
            strMessage = "Required information for the sending and receiving of mail was not found. Do you set it?" + "    "
            ret = MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1)
            If ret = DialogResult.Yes Then menuToolSetup_Click(Nothing, Nothing)
        End If

        'Hide splash 
        splash_.EndSplash()
        ' The final EndSplash and Activate run on every successful load, including after the setup
        ' dialog has already ended the splash.
        Me.Activate()
    End Sub

    ''' <summary>
    ''' Layout and tree state are saved before the transfer is stopped and the folders are cleaned.
    ''' Column widths are read back by their indexes 0 to 7, which FormMain_Load created.
    ''' </summary>
    Private Sub FormMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim ini As AwIni = New AwIni

        'Remember the form setting.
        Dim fs As AwFormSetting = New AwFormSetting
        fs.SaveLocation(Me)
        fs.SaveSize(Me)

        'Remember the control setting.
        ini.WriteValue(Me.Name, "TreeViewNodeWidth", Me.splitContainer1.SplitterDistance.ToString)
        ini.WriteValue(Me.Name, "ListViewMessageHeight", Me.splitContainer2.SplitterDistance.ToString)

        'Remember the objects to the data file.
        saveTreeView()
        ' The selected node is stored as Guid text, which FormMain_Load parses back with New Guid.
        ini.WriteValue(Me.Name, "TreeViewSelectedNode", Me._currentNodeId.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_0", Me.listViewMessage.Columns(0).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_1", Me.listViewMessage.Columns(1).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_2", Me.listViewMessage.Columns(2).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_3", Me.listViewMessage.Columns(3).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_4", Me.listViewMessage.Columns(4).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_5", Me.listViewMessage.Columns(5).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_6", Me.listViewMessage.Columns(6).Width.ToString)
        ini.WriteValue(Me.Name, "ListColWidth_7", Me.listViewMessage.Columns(7).Width.ToString)

        'Break the thread of send/receive mail.
        menuMailBreak_Click(Nothing, Nothing)

        'Delete temporary files in the Sources directory.
        Dim fi As String()
        Dim i As Int32
        ' Only files matching *.tmp are removed from the sources folder; other message source
        ' files there are kept.
        fi = Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp")
        For i = 0 To fi.Length - 1
            File.Delete(fi(i))
        Next

        'Delete too old files in the Cache directory.
        fi = Directory.GetFiles(AppCommon.AppCachePath)
        For i = 0 To fi.Length - 1
            ' A cache file is deleted once its last write plus CacheKeepDays is earlier than now.
            ' For example, with CacheKeepDays at 7, a file last written 10 days ago gives a date 3
            ' days ago, which is before now, so it is deleted. A file written 2 days ago is kept.
            Dim d As DateTime = File.GetLastWriteTime(fi(i))
            If d.AddDays(AppCommon.CacheKeepDays) < DateTime.Now Then
                Try
                    ' An IOException, such as a file still open elsewhere, is swallowed so one
                    ' locked file does not stop the rest of the loop.
                    File.Delete(fi(i))
                Catch ex As IOException
                    'pass
                End Try
            End If
        Next

        'Delete all files in the WorkSpace directory.
        fi = Directory.GetFiles(AppCommon.AppWorkSpacePath)
        For i = 0 To fi.Length - 1
            Try
                File.Delete(fi(i))
            Catch ex As IOException
                'pass
            End Try
        Next

        'Release memory.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        'Finalize dialup
        menuToolEndDialup_Click(Nothing, Nothing)
    End Sub

    Private Sub FormMain_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
        ' Refreshes run only while AppCommon.NeedControlsUpdate is set: the list is rebuilt with
        ' True, then the message, menus, edition controls and status bar. The flag is then
        ' cleared, so later activations skip the work until it is set again.
        If AppCommon.NeedControlsUpdate Then
            setupMessageListView(True)
            displayCurrentMessage()
            setupMenu()
            setupControlsForCurrentEdition()
            setupStatusBar()
            AppCommon.NeedControlsUpdate = False
        End If
    End Sub

#End Region

#Region " Form KeyDown "

    Private Sub FormMain_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        ' Escape takes the same route as the Break menu item.
        If e.KeyCode = Keys.Escape Then
            menuMailBreak_Click(Nothing, Nothing)
        End If
    End Sub

#End Region

#Region " File Menu "

    Private Sub menuFileImport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileImport.Click

    End Sub

    Private Sub menuFileExport_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileExport.Click

    End Sub

    Private Sub menuFileCompact_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileCompact.Click
        Dim strMessage As String
        Dim dao As AwDao = New Telsano.Data.AwDao
        Cursor.Current = Cursors.WaitCursor
        ' CompactDatabase's Boolean result picks the message shown. The wait cursor is restored
        ' before the dialog appears.
        Dim b As Boolean = dao.CompactDatabase(AppCommon.DataFileName)
        Cursor.Current = Cursors.Default
        If b Then
            strMessage = "Compacted the data file." + "    "
        Else
            strMessage = "An error occurred." + "    "
        End If
        MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    ''' <summary>
    ''' Unlike FormClosing, this deletes every cache file regardless of CacheKeepDays, and no
    ''' File.Delete here is wrapped in a Try.
    ''' </summary>
    Private Sub menuFileDeleteTemp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileDeleteTemp.Click
        Dim strMessage As String
        Dim fi As String()
        Dim i As Int32

        'Delete temporary files in the Source directory.
        fi = Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp")
        For i = 0 To fi.Length - 1
            File.Delete(fi(i))
        Next

        'Delete all files in the Cache directory.
        fi = Directory.GetFiles(AppCommon.AppCachePath)
        For i = 0 To fi.Length - 1
            File.Delete(fi(i))
        Next

        'Delete all files in the WorkSpace directory.
        fi = Directory.GetFiles(AppCommon.AppWorkSpacePath)
        For i = 0 To fi.Length - 1
            File.Delete(fi(i))
        Next

        'Release memory.
        GC.Collect()
        GC.WaitForPendingFinalizers()

        strMessage = "Deleted temporary files." + "    "
        MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
    End Sub

    Private Sub menuFileExit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFileExit.Click
        Close()
    End Sub

#End Region

#Region " Folder Menu "

    Private Sub menuFolderNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderNew.Click
        Cursor.Current = Cursors.WaitCursor
        treeView1.Focus()
        treeView1.BeginUpdate()
        Dim tnc As TreeNodeCollection
        ' The new folder becomes a child of the selected node, or a root node when nothing is
        ' selected. BeginUpdate and EndUpdate batch the redraw, and saveTreeView persists the
        ' change.
        If treeView1.SelectedNode IsNot Nothing Then
            tnc = treeView1.SelectedNode.Nodes
        Else
            tnc = treeView1.Nodes
        End If
        Me.addNode(tnc)
        treeView1.EndUpdate()
        saveTreeView()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuFolderDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderDelete.Click
        Cursor.Current = Cursors.WaitCursor
        If treeView1.SelectedNode IsNot Nothing Then
            ' After deleteNode, both tables are cleared and refilled from the data file. The list
            ' is then rebuilt with its first item selected before the menus and status bar are
            ' refreshed. saveTreeView runs even when no node was selected.
            deleteNode(treeView1.SelectedNode)
            AppCommon.DbExDataMd1.Clear()
            AppCommon.DbExDataMd1.Refill()
            AppCommon.DbExDataMd2.Clear()
            AppCommon.DbExDataMd2.Refill()
            setupMessageListView(False)
            setupMessageListViewSelectedIndex(0)
            displayCurrentMessage()
            setupMenu()
            setupControlsForCurrentEdition()
            setupStatusBar()
        End If
        saveTreeView()
        Cursor.Current = Cursors.Default
    End Sub
    Private Sub menuFolderRename_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderRename.Click
        If treeView1.SelectedNode IsNot Nothing Then
            Dim tn As TreeNode = treeView1.SelectedNode
            Dim tnt As TreeNodeTag = CType(tn.Tag, TreeNodeTag)
            ' A non-empty NodeName marks a system folder, which cannot be renamed. Label editing
            ' is switched off for it and switched on only just before BeginEdit on a user folder.
            If tnt.NodeName <> "" Then
                Me.treeView1.LabelEdit = False
                Dim strMessage As String

                strMessage = "Cannot rename of the system folders." + "    "
                MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            End If
            treeView1.LabelEdit = True
            tn.BeginEdit()
        End If

    End Sub

    Private Sub menuFolderSortAll_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderSortAll.Click
        Cursor.Current = Cursors.WaitCursor
        treeView1.BeginUpdate()
        ' The selected node's id is taken before sorting so the same folder can be found and
        ' selected again afterwards. This reads SelectedNode.Tag, so a node must be selected.
        Dim tnt As TreeNodeTag = CType(treeView1.SelectedNode.Tag, TreeNodeTag)
        Dim nodeId As [Guid] = tnt.NodeId
        ' The whole root collection is sorted with True, whereas menuFolderSortCurrent_Click
        ' passes only the selected node's own collection with False. setupNodeExpanded then runs
        ' over the whole tree.
        Me.sortNode(treeView1.Nodes, True)
        Me.setupNodeExpanded(treeView1.Nodes)
        treeView1.SelectedNode = Me.getNode(treeView1.Nodes, nodeId)
        saveTreeView()
        treeView1.EndUpdate()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuFolderSortCurrent_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderSortCurrent.Click
        Cursor.Current = Cursors.WaitCursor
        treeView1.BeginUpdate()
        Dim tnt As TreeNodeTag = CType(treeView1.SelectedNode.Tag, TreeNodeTag)
        Dim nodeId As [Guid] = tnt.NodeId
        ' getNodeBelongCollection returns the collection that holds the selected node, so only it
        ' and its siblings are reordered. The node is then searched for again only within that
        ' collection.
        Dim tnc As TreeNodeCollection = Me.getNodeBelongCollection(treeView1.SelectedNode)
        Me.sortNode(tnc, False)
        Me.setupNodeExpanded(treeView1.Nodes)
        treeView1.SelectedNode = Me.getNode(tnc, nodeId)
        saveTreeView()
        treeView1.EndUpdate()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuFolderEmptyTrashBox_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuFolderEmptyTrashBox.Click
        Dim ret As DialogResult
        Dim strMessage As String

        strMessage = "Do you empty the Trash Box?" + "    "
        ' Button2 makes No the default, so pressing Enter leaves the Trash Box untouched.
        ret = MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2)
        If ret = DialogResult.No Then
            Exit Sub
        End If

        Cursor.Current = Cursors.WaitCursor

        Dim tnTrash As TreeNode = Me.getNode(treeView1.Nodes, AppSystemNodeId.Trash)
        ' Messages in the Trash node are deleted with the flags True and False. Both tables are
        ' written with Update before the subfolders are removed from the tree.
        deleteMessagesInNode(tnTrash, True, False)

        AppCommon.DbExDataMd1.Update()
        AppCommon.DbExDataMd2.Update()
        ' Removing item 0 repeatedly until the count reaches zero avoids the index shift that a
        ' forward loop would hit as nodes are removed.
        While 0 < tnTrash.Nodes.Count
            tnTrash.Nodes.Item(0).Remove()
        End While
        ' Both tables are reloaded from the file and the view is reset to its first message, the
        ' same refresh sequence menuFolderDelete_Click uses.
        AppCommon.DbExDataMd1.Clear()
        AppCommon.DbExDataMd1.Refill()
        AppCommon.DbExDataMd2.Clear()
        AppCommon.DbExDataMd2.Refill()
        setupMessageListView(False)
        setupMessageListViewSelectedIndex(0)
        displayCurrentMessage()
        setupMenu()
        setupControlsForCurrentEdition()
        setupStatusBar()
        saveTreeView()
        Cursor.Current = Cursors.Default
    End Sub

#End Region

#Region " Message Menu "

    Private Sub menuMailNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailNew.Click
        Cursor.Current = Cursors.WaitCursor
        ' The editor opens modelessly, so the main window stays usable while it is open.
        Dim f As FormMailEdit = New FormMailEdit
        f.Show()
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuMailRe_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailRe.Click
        If listViewMessage.Items.Count = 0 Then Exit Sub
        If listViewMessage.SelectedItems.Count = 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        Dim i As Int32
        ' One reply editor opens for each selected message whose source message exists, checked by
        ' GetSrcMessageExists with True. Each missing source shows its own dialog and does not
        ' stop the loop.
        For i = 0 To listViewMessage.SelectedItems.Count - 1
            Dim lvitmt As MessageListViewItemTag = CType(listViewMessage.SelectedItems(i).Tag, MessageListViewItemTag)
            If AppCommon.GetSrcMessageExists(lvitmt.MessageDataId, True) Then
                Dim f As FormMailEdit = New FormMailEdit(lvitmt.MessageDataId, lvitmt.MessageNodeId, AppMessageType.Re)
                f.Show()
            Else
                Dim strMessage As String
                strMessage = "The source message is not found." + "    "
                MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Next i
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuMailFw_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailFw.Click
        If listViewMessage.Items.Count = 0 Then Exit Sub
        If listViewMessage.SelectedItems.Count = 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        Dim i As Int32
        ' Same per-item flow as Reply, but the editor opens in forward mode.
        For i = 0 To listViewMessage.SelectedItems.Count - 1
            Dim lvitmt As MessageListViewItemTag = CType(listViewMessage.SelectedItems.Item(i).Tag, MessageListViewItemTag)
            If AppCommon.GetSrcMessageExists(lvitmt.MessageDataId, True) Then
                Dim f As FormMailEdit = New FormMailEdit(lvitmt.MessageDataId, lvitmt.MessageNodeId, AppMessageType.Fw)
                f.Show()
            Else
                Dim strMessage As String
                strMessage = "The source message is not found." + "    "
                MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Next i
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuMailEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailEdit.Click
        If listViewMessage.Items.Count = 0 Then Exit Sub
        If listViewMessage.SelectedItems.Count = 0 Then Exit Sub
        Cursor.Current = Cursors.WaitCursor
        Dim i As Int32
        Dim dr1 As DataRow
        For i = 0 To listViewMessage.SelectedItems.Count - 1
            Dim lvitmt As MessageListViewItemTag = CType(listViewMessage.SelectedItems.Item(i).Tag, MessageListViewItemTag)
            ' Rows.Find looks the row up by its primary key, the MessageDataId in the item tag.
            ' Messages whose md1_permitedit is false are skipped without any dialog.
            dr1 = AppCommon.DvMd1.Table.Rows.Find(lvitmt.MessageDataId)
            If Boolean.Parse(dr1.Item("md1_permitedit").ToString) Then
                If AppCommon.GetSrcMessageExists(lvitmt.MessageDataId, True) Then
                    Dim oNodeId As Object = dr1.Item("md1_nodeid")
                    Dim nodeId As Guid
                    ' The editor opens on the folder id stored in the row rather than the one in
                    ' the list item tag.
                    If oNodeId Is Nothing Then nodeId = Nothing Else nodeId = CType(oNodeId, Guid)
                    Dim f As FormMailEdit = New FormMailEdit(lvitmt.MessageDataId, nodeId, AppMessageType.Normal)
                    f.Show()
                    ' md1_permitsend is cleared and written to the data file as soon as the editor
                    ' opens, not when it is closed.
                    dr1.Item("md1_permitsend") = False
                    AppCommon.DbExDataMd1.Update()
                Else
                    Dim strMessage As String
                    strMessage = "The source message is not found." + "    "
                    MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            End If
        Next i
        Cursor.Current = Cursors.Default
    End Sub

    ''' <summary>
    ''' In send/receive mode, menuMailSend_Click does not set _isSendWaiting, and _isReceiveWaiting
    ''' is preset. So Send runs, then chains into Receive. Receive also skips setting its flag and
    ''' clears _isReceiveWaiting when it ends, and with _isSendWaiting still false the chain stops.
    ''' Both flags are reset once the chain returns.
    ''' </summary>
    Private Sub menuMailSR_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSR.Click
        _isSendReceiveMode = True
        _isReceiveWaiting = True
        menuMailSend_Click(Nothing, Nothing)
        _isSendReceiveMode = False
        _breakRequested = False
    End Sub

    Private Sub menuMailSend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailSend.Click
        ' A Send requested while Receive is running only leaves _isSendWaiting set.
        ' menuMailReceive_Click checks that flag when it finishes and then calls Send.
        If Not _isSendReceiveMode Then _isSendWaiting = True
        If _isSending Then Exit Sub
        If _isReceiving Then Exit Sub
        _isSending = True
        Dim dns1 As d_sendMessage = New d_sendMessage(AddressOf Me.sendMessage_Thread)
        ' The work runs through the delegate's BeginInvoke. The UI thread sleeps 10 ms and calls
        ' DoEvents on each pass, so menu clicks such as Break are still handled. The loop exits
        ' only after _isSending is cleared outside this method.
        Dim iar1 As IAsyncResult = dns1.BeginInvoke(New AsyncCallback(AddressOf Me.sendMessage_Callback), Nothing)
        Do While _isSending
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()

            ' On a break, error messages are suppressed and the SMTP connection is forcibly
            ' closed. _isReceiveWaiting is cleared so a broken send does not chain into Receive.
            If _breakRequested Then
                _showErrMsg = False
                _smtp.ForciblyClose()
                _breakRequested = False
                _isReceiveWaiting = False
            End If
        Loop
        ' EndInvoke completes the asynchronous call and rethrows any exception thrown by the
        ' worker.
        dns1.EndInvoke(iar1)

        setupMenu()
        setupControlsForCurrentEdition()
        setupStatusBar()

        ' Error messages are re-enabled before a chained Receive starts, and _isSendWaiting is
        ' cleared so the two handlers do not call each other in a loop.
        _showErrMsg = True
        _isSendWaiting = False
        If _isReceiveWaiting Then
            menuMailReceive_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub menuMailReceive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailReceive.Click
        ' This mirrors menuMailSend_Click with the roles swapped. A request made during a send
        ' only sets _isReceiveWaiting, and a break closes the POP connection and drops a pending
        ' send.
        If Not _isSendReceiveMode Then _isReceiveWaiting = True
        If _isSending Then Exit Sub
        If _isReceiving Then Exit Sub
        _isReceiving = True
        Dim dnr1 As d_receiveMessage = New d_receiveMessage(AddressOf Me.receiveMessage_Thread)
        Dim iar1 As IAsyncResult = dnr1.BeginInvoke(New AsyncCallback(AddressOf Me.receiveMessage_Callback), Nothing)
        Do While _isReceiving
            System.Threading.Thread.Sleep(10)
            Application.DoEvents()

            If _breakRequested Then
                _showErrMsg = False
                _pop.ForciblyClose()
                _breakRequested = False
                _isSendWaiting = False
            End If
        Loop
        dnr1.EndInvoke(iar1)

        setupMenu()
        setupControlsForCurrentEdition()
        setupStatusBar()

        ' _newReceivedCount is reset only after the menus and status bar have been refreshed.
        _newReceivedCount = 0
        _showErrMsg = True
        _isReceiveWaiting = False
        If _isSendWaiting Then
            menuMailSend_Click(Nothing, Nothing)
        End If
    End Sub

    Private Sub menuMailBreak_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailBreak.Click
        ' The flag is set only while a transfer is running, so an Escape pressed while idle cannot
        ' leave a pending break that would abort the next transfer.
        If _isSending OrElse _isReceiving Then _breakRequested = True
    End Sub

    Private Sub menuMailOpened_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailOpened.Click
        Cursor.Current = Cursors.WaitCursor
        ' The opened state of the selected messages is set with True here and False in the
        ' Unopened handler.
        Me.changeOpendSelectedMessage(True)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuMailUnopened_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailUnopened.Click
        Cursor.Current = Cursors.WaitCursor
        Me.changeOpendSelectedMessage(False)
        Cursor.Current = Cursors.Default
    End Sub

    Private Sub menuMailOpenAttachment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles menuMailOpenAttachment.Click
        ' If no attachment is selected, a dialog is shown and nothing opens.
        If Me.listViewPartMessage.SelectedItems.Count = 0 Then
            Dim strMessage As String

            strMessage = "There is not a selected file." + "    "
            MessageBox.Show(strMessage, "Confirmation", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        Cursor.Current = Cursors.WaitCursor
        Dim i As Int32
        For i = 0 To Me.listViewPartMessage.SelectedItems.Count - 1
            Dim lvitmt As AppPartMessageListViewItemTag = CType(Me.listViewPartMessage.SelectedItems.Item(i).Tag, AppPartMessageListViewItemTag)
            ' Each selected attachment is opened from the message currently shown, identified by
            ' _currentMessageDataId, with the item's tag describing which part to open.
            AppCommon.OpenAttachment(Me._currentMessageDataId, True, lvitmt)
        Next
        Cursor.Current = Cursors.Default
    End Sub

#End Region

End Class
End Namespace
