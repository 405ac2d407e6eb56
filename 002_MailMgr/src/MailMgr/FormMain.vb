Option Strict On
Option Explicit On

Namespace MailMgr
Partial Public Class FormMain
    Inherits System.Windows.Forms.Form

#Region " Form Initialize "
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMain))
        Me.menuStrip1 = New System.Windows.Forms.MenuStrip
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileImport = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileExport = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuFileCompact = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileDeleteTemp = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileLine2 = New System.Windows.Forms.ToolStripSeparator
        Me.menuFileExit = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolder = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderNew = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderRename = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuFolderSortAll = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderSortCurrent = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFolderLine2 = New System.Windows.Forms.ToolStripSeparator
        Me.menuFolderEmptyTrashBox = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMail = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailNew = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailRe = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailFw = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine2 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailSR = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSend = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailReceive = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailBreak = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine3 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailOpened = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailUnopened = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine4 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailOpenAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSaveAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailDeleteAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine5 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailDevelopAttachedMessage = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine6 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine7 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailSource = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailReloadFromSource = New System.Windows.Forms.ToolStripMenuItem
        Me.menuTool = New System.Windows.Forms.ToolStripMenuItem
        Me.menuToolSetup = New System.Windows.Forms.ToolStripMenuItem
        Me.menuToolLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuToolAddressBook = New System.Windows.Forms.ToolStripMenuItem
        Me.menuToolLine2 = New System.Windows.Forms.ToolStripSeparator
        Me.menuToolBeginDialup = New System.Windows.Forms.ToolStripMenuItem
        Me.menuToolEndDialup = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelp = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelpReadme = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelpUpdateCheck = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelpWebsite = New System.Windows.Forms.ToolStripMenuItem
        Me.menuHelpAbout = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStrip1 = New System.Windows.Forms.ToolStrip
        Me.toolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton6 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton7 = New System.Windows.Forms.ToolStripButton
        Me.statusStrip1 = New System.Windows.Forms.StatusStrip
        Me.toolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.splitContainer1 = New System.Windows.Forms.SplitContainer
        Me.treeView1 = New System.Windows.Forms.TreeView
        Me.imageTreeView = New System.Windows.Forms.ImageList(Me.components)
        Me.splitContainer2 = New System.Windows.Forms.SplitContainer
        Me.listViewMessage = New System.Windows.Forms.ListView
        Me.imageListViewMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.listViewPartMessage = New System.Windows.Forms.ListView
        Me.imageListPartMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.richDisplayText = New System.Windows.Forms.RichTextBox
        Me.labelHeader2 = New System.Windows.Forms.Label
        Me.labelHeader1 = New System.Windows.Forms.Label
        Me.menuStrip1.SuspendLayout()
        Me.toolStrip1.SuspendLayout()
        Me.statusStrip1.SuspendLayout()
        Me.splitContainer1.Panel1.SuspendLayout()
        Me.splitContainer1.Panel2.SuspendLayout()
        Me.splitContainer1.SuspendLayout()
        Me.splitContainer2.Panel1.SuspendLayout()
        Me.splitContainer2.Panel2.SuspendLayout()
        Me.splitContainer2.SuspendLayout()
        Me.SuspendLayout()
        '
        'menuStrip1
        '
        Me.menuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuFolder, Me.menuMail, Me.menuTool, Me.menuHelp})
        Me.menuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.menuStrip1.Name = "menuStrip1"
        Me.menuStrip1.Size = New System.Drawing.Size(792, 24)
        Me.menuStrip1.TabIndex = 0
        Me.menuStrip1.Text = "menuStrip1"
        '
        'menuFile
        '
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileImport, Me.menuFileExport, Me.menuFileLine1, Me.menuFileCompact, Me.menuFileDeleteTemp, Me.menuFileLine2, Me.menuFileExit})
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Size = New System.Drawing.Size(211, 20)
        Me.menuFile.Text = "&File"
        '
        'menuFileImport
        '
        Me.menuFileImport.Name = "menuFileImport"
        Me.menuFileImport.Size = New System.Drawing.Size(442, 22)
        Me.menuFileImport.Text = "&Import"
        '
        'menuFileExport
        '
        Me.menuFileExport.Name = "menuFileExport"
        Me.menuFileExport.Size = New System.Drawing.Size(442, 22)
        Me.menuFileExport.Text = "&Export"
        '
        'menuFileLine1
        '
        Me.menuFileLine1.Name = "menuFileLine1"
        Me.menuFileLine1.Size = New System.Drawing.Size(439, 6)
        '
        'menuFileCompact
        '
        Me.menuFileCompact.Name = "menuFileCompact"
        Me.menuFileCompact.Size = New System.Drawing.Size(442, 22)
        Me.menuFileCompact.Text = "&Compact Data File"
        '
        'menuFileDeleteTemp
        '
        Me.menuFileDeleteTemp.Name = "menuFileDeleteTemp"
        Me.menuFileDeleteTemp.Size = New System.Drawing.Size(442, 22)
        Me.menuFileDeleteTemp.Text = "&Delete Temporary Files"
        '
        'menuFileLine2
        '
        Me.menuFileLine2.Name = "menuFileLine2"
        Me.menuFileLine2.Size = New System.Drawing.Size(439, 6)
        '
        'menuFileExit
        '
        Me.menuFileExit.Name = "menuFileExit"
        Me.menuFileExit.Size = New System.Drawing.Size(442, 22)
        Me.menuFileExit.Text = "E&xit"
        '
        'menuFolder
        '
        Me.menuFolder.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFolderNew, Me.menuFolderDelete, Me.menuFolderRename, Me.menuFolderLine1, Me.menuFolderSortAll, Me.menuFolderSortCurrent, Me.menuFolderLine2, Me.menuFolderEmptyTrashBox})
        Me.menuFolder.Name = "menuFolder"
        Me.menuFolder.Size = New System.Drawing.Size(226, 20)
        Me.menuFolder.Text = "F&older"
        '
        'menuFolderNew
        '
        Me.menuFolderNew.Name = "menuFolderNew"
        Me.menuFolderNew.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderNew.Text = "&New"
        '
        'menuFolderDelete
        '
        Me.menuFolderDelete.Name = "menuFolderDelete"
        Me.menuFolderDelete.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderDelete.Text = "&Delete"
        '
        'menuFolderRename
        '
        Me.menuFolderRename.Name = "menuFolderRename"
        Me.menuFolderRename.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderRename.Text = "&Rename"
        '
        'menuFolderLine1
        '
        Me.menuFolderLine1.Name = "menuFolderLine1"
        Me.menuFolderLine1.Size = New System.Drawing.Size(413, 6)
        '
        'menuFolderSortAll
        '
        Me.menuFolderSortAll.Name = "menuFolderSortAll"
        Me.menuFolderSortAll.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderSortAll.Text = "Sort &All Folders"
        '
        'menuFolderSortCurrent
        '
        Me.menuFolderSortCurrent.Name = "menuFolderSortCurrent"
        Me.menuFolderSortCurrent.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderSortCurrent.Text = "Sort &Current Folder"
        '
        'menuFolderLine2
        '
        Me.menuFolderLine2.Name = "menuFolderLine2"
        Me.menuFolderLine2.Size = New System.Drawing.Size(413, 6)
        '
        'menuFolderEmptyTrashBox
        '
        Me.menuFolderEmptyTrashBox.Name = "menuFolderEmptyTrashBox"
        Me.menuFolderEmptyTrashBox.Size = New System.Drawing.Size(416, 22)
        Me.menuFolderEmptyTrashBox.Text = "&Empty Trash Box"
        '
        'menuMail
        '
        Me.menuMail.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuMailNew, Me.menuMailRe, Me.menuMailFw, Me.menuMailLine1, Me.menuMailEdit, Me.menuMailLine2, Me.menuMailSR, Me.menuMailSend, Me.menuMailReceive, Me.menuMailBreak, Me.menuMailLine3, Me.menuMailOpened, Me.menuMailUnopened, Me.menuMailLine4, Me.menuMailOpenAttachment, Me.menuMailSaveAttachment, Me.menuMailDeleteAttachment, Me.menuMailLine5, Me.menuMailDevelopAttachedMessage, Me.menuMailLine6, Me.menuMailDelete, Me.menuMailLine7, Me.menuMailSource, Me.menuMailReloadFromSource})
        Me.menuMail.Name = "menuMail"
        Me.menuMail.Size = New System.Drawing.Size(209, 20)
        Me.menuMail.Text = "&Mail"
        '
        'menuMailNew
        '
        Me.menuMailNew.Name = "menuMailNew"
        Me.menuMailNew.Size = New System.Drawing.Size(493, 22)
        Me.menuMailNew.Text = "&New"
        '
        'menuMailRe
        '
        Me.menuMailRe.Name = "menuMailRe"
        Me.menuMailRe.Size = New System.Drawing.Size(493, 22)
        Me.menuMailRe.Text = "&Reply"
        '
        'menuMailFw
        '
        Me.menuMailFw.Name = "menuMailFw"
        Me.menuMailFw.Size = New System.Drawing.Size(493, 22)
        Me.menuMailFw.Text = "&Forward"
        '
        'menuMailLine1
        '
        Me.menuMailLine1.Name = "menuMailLine1"
        Me.menuMailLine1.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailEdit
        '
        Me.menuMailEdit.Name = "menuMailEdit"
        Me.menuMailEdit.Size = New System.Drawing.Size(493, 22)
        Me.menuMailEdit.Text = "Re&edit"
        '
        'menuMailLine2
        '
        Me.menuMailLine2.Name = "menuMailLine2"
        Me.menuMailLine2.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailSR
        '
        Me.menuMailSR.Name = "menuMailSR"
        Me.menuMailSR.Size = New System.Drawing.Size(493, 22)
        Me.menuMailSR.Text = "Send &and Receive"
        '
        'menuMailSend
        '
        Me.menuMailSend.Name = "menuMailSend"
        Me.menuMailSend.Size = New System.Drawing.Size(493, 22)
        Me.menuMailSend.Text = "&Send"
        '
        'menuMailReceive
        '
        Me.menuMailReceive.Name = "menuMailReceive"
        Me.menuMailReceive.Size = New System.Drawing.Size(493, 22)
        Me.menuMailReceive.Text = "Re&ceive"
        '
        'menuMailBreak
        '
        Me.menuMailBreak.Name = "menuMailBreak"
        Me.menuMailBreak.Size = New System.Drawing.Size(493, 22)
        Me.menuMailBreak.Text = "&Break Send and Receive"
        '
        'menuMailLine3
        '
        Me.menuMailLine3.Name = "menuMailLine3"
        Me.menuMailLine3.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailOpened
        '
        Me.menuMailOpened.Name = "menuMailOpened"
        Me.menuMailOpened.Size = New System.Drawing.Size(493, 22)
        Me.menuMailOpened.Text = "Set to &Opened State"
        '
        'menuMailUnopened
        '
        Me.menuMailUnopened.Name = "menuMailUnopened"
        Me.menuMailUnopened.Size = New System.Drawing.Size(493, 22)
        Me.menuMailUnopened.Text = "Set to &Unopened State"
        '
        'menuMailLine4
        '
        Me.menuMailLine4.Name = "menuMailLine4"
        Me.menuMailLine4.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailOpenAttachment
        '
        Me.menuMailOpenAttachment.Name = "menuMailOpenAttachment"
        Me.menuMailOpenAttachment.Size = New System.Drawing.Size(493, 22)
        Me.menuMailOpenAttachment.Text = "O&pen Attachments"
        '
        'menuMailSaveAttachment
        '
        Me.menuMailSaveAttachment.Name = "menuMailSaveAttachment"
        Me.menuMailSaveAttachment.Size = New System.Drawing.Size(493, 22)
        Me.menuMailSaveAttachment.Text = "Sa&ve Attachments"
        '
        'menuMailDeleteAttachment
        '
        Me.menuMailDeleteAttachment.Name = "menuMailDeleteAttachment"
        Me.menuMailDeleteAttachment.Size = New System.Drawing.Size(493, 22)
        Me.menuMailDeleteAttachment.Text = "Dele&te Attachments"
        '
        'menuMailLine5
        '
        Me.menuMailLine5.Name = "menuMailLine5"
        Me.menuMailLine5.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailDevelopAttachedMessage
        '
        Me.menuMailDevelopAttachedMessage.Name = "menuMailDevelopAttachedMessage"
        Me.menuMailDevelopAttachedMessage.Size = New System.Drawing.Size(493, 22)
        Me.menuMailDevelopAttachedMessage.Text = "Deve&lop Attached Message"
        '
        'menuMailLine6
        '
        Me.menuMailLine6.Name = "menuMailLine6"
        Me.menuMailLine6.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailDelete
        '
        Me.menuMailDelete.Name = "menuMailDelete"
        Me.menuMailDelete.Size = New System.Drawing.Size(493, 22)
        Me.menuMailDelete.Text = "&Delete Mail"
        '
        'menuMailLine7
        '
        Me.menuMailLine7.Name = "menuMailLine7"
        Me.menuMailLine7.Size = New System.Drawing.Size(490, 6)
        '
        'menuMailSource
        '
        Me.menuMailSource.Name = "menuMailSource"
        Me.menuMailSource.Size = New System.Drawing.Size(493, 22)
        Me.menuMailSource.Text = "D&isplay Source Message"
        '
        'menuMailReloadFromSource
        '
        Me.menuMailReloadFromSource.Name = "menuMailReloadFromSource"
        Me.menuMailReloadFromSource.Size = New System.Drawing.Size(493, 22)
        Me.menuMailReloadFromSource.Text = "Reload Fro&m Source Message"
        '
        'menuTool
        '
        Me.menuTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuToolSetup, Me.menuToolLine1, Me.menuToolAddressBook, Me.menuToolLine2, Me.menuToolBeginDialup, Me.menuToolEndDialup})
        Me.menuTool.Name = "menuTool"
        Me.menuTool.Size = New System.Drawing.Size(215, 20)
        Me.menuTool.Text = "&Tools"
        '
        'menuToolSetup
        '
        Me.menuToolSetup.Name = "menuToolSetup"
        Me.menuToolSetup.Size = New System.Drawing.Size(464, 22)
        Me.menuToolSetup.Text = "&Setup"
        '
        'menuToolLine1
        '
        Me.menuToolLine1.Name = "menuToolLine1"
        Me.menuToolLine1.Size = New System.Drawing.Size(461, 6)
        '
        'menuToolAddressBook
        '
        Me.menuToolAddressBook.Name = "menuToolAddressBook"
        Me.menuToolAddressBook.Size = New System.Drawing.Size(464, 22)
        Me.menuToolAddressBook.Text = "&Address Book"
        '
        'menuToolLine2
        '
        Me.menuToolLine2.Name = "menuToolLine2"
        Me.menuToolLine2.Size = New System.Drawing.Size(461, 6)
        '
        'menuToolBeginDialup
        '
        Me.menuToolBeginDialup.Name = "menuToolBeginDialup"
        Me.menuToolBeginDialup.Size = New System.Drawing.Size(464, 22)
        Me.menuToolBeginDialup.Text = "&Begin Dial-up Connection"
        '
        'menuToolEndDialup
        '
        Me.menuToolEndDialup.Name = "menuToolEndDialup"
        Me.menuToolEndDialup.Size = New System.Drawing.Size(464, 22)
        Me.menuToolEndDialup.Text = "&End Dial-up Connection"
        '
        'menuHelp
        '
        Me.menuHelp.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuHelpReadme, Me.menuHelpUpdateCheck, Me.menuHelpWebsite, Me.menuHelpAbout})
        Me.menuHelp.Name = "menuHelp"
        Me.menuHelp.Size = New System.Drawing.Size(211, 20)
        Me.menuHelp.Text = "&Help"
        '
        'menuHelpReadme
        '
        Me.menuHelpReadme.Name = "menuHelpReadme"
        Me.menuHelpReadme.Size = New System.Drawing.Size(432, 22)
        Me.menuHelpReadme.Text = "&Readme"
        '
        'menuHelpUpdateCheck
        '
        Me.menuHelpUpdateCheck.Name = "menuHelpUpdateCheck"
        Me.menuHelpUpdateCheck.Size = New System.Drawing.Size(432, 22)
        Me.menuHelpUpdateCheck.Text = "&Check Latest Release"
        '
        'menuHelpWebsite
        '
        Me.menuHelpWebsite.Name = "menuHelpWebsite"
        Me.menuHelpWebsite.Size = New System.Drawing.Size(432, 22)
        Me.menuHelpWebsite.Text = "Exa&mple Works"
        '
        'menuHelpAbout
        '
        Me.menuHelpAbout.Name = "menuHelpAbout"
        Me.menuHelpAbout.Size = New System.Drawing.Size(432, 22)
        Me.menuHelpAbout.Text = "&About"
        '
        'toolStrip1
        '
        Me.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripButton1, Me.toolStripButton2, Me.toolStripButton3, Me.toolStripSeparator1, Me.toolStripButton4, Me.toolStripButton5, Me.toolStripButton6, Me.toolStripButton7})
        Me.toolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.toolStrip1.Name = "toolStrip1"
        Me.toolStrip1.Size = New System.Drawing.Size(792, 25)
        Me.toolStrip1.TabIndex = 1
        Me.toolStrip1.Text = "toolStrip1"
        '
        'toolStripButton1
        '
        Me.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton1.Image = CType(resources.GetObject("toolStripButton1.Image"), System.Drawing.Image)
        Me.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton1.Name = "toolStripButton1"
        Me.toolStripButton1.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton1.Text = "New"
        '
        'toolStripButton2
        '
        Me.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton2.Image = CType(resources.GetObject("toolStripButton2.Image"), System.Drawing.Image)
        Me.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton2.Name = "toolStripButton2"
        Me.toolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton2.Text = "Reply"
        '
        'toolStripButton3
        '
        Me.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton3.Image = CType(resources.GetObject("toolStripButton3.Image"), System.Drawing.Image)
        Me.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton3.Name = "toolStripButton3"
        Me.toolStripButton3.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton3.Text = "Forward"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripButton4
        '
        Me.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton4.Image = CType(resources.GetObject("toolStripButton4.Image"), System.Drawing.Image)
        Me.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton4.Name = "toolStripButton4"
        Me.toolStripButton4.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton4.Text = "Send and Receive"
        '
        'toolStripButton5
        '
        Me.toolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton5.Image = CType(resources.GetObject("toolStripButton5.Image"), System.Drawing.Image)
        Me.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton5.Name = "toolStripButton5"
        Me.toolStripButton5.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton5.Text = "Receive"
        '
        'toolStripButton6
        '
        Me.toolStripButton6.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton6.Image = CType(resources.GetObject("toolStripButton6.Image"), System.Drawing.Image)
        Me.toolStripButton6.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton6.Name = "toolStripButton6"
        Me.toolStripButton6.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton6.Text = "Send"
        '
        'toolStripButton7
        '
        Me.toolStripButton7.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton7.Image = CType(resources.GetObject("toolStripButton7.Image"), System.Drawing.Image)
        Me.toolStripButton7.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton7.Name = "toolStripButton7"
        Me.toolStripButton7.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton7.Text = "Address Book"
        '
        'statusStrip1
        '
        Me.statusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripStatusLabel1})
        Me.statusStrip1.Location = New System.Drawing.Point(0, 544)
        Me.statusStrip1.Name = "statusStrip1"
        Me.statusStrip1.Size = New System.Drawing.Size(792, 22)
        Me.statusStrip1.TabIndex = 3
        Me.statusStrip1.Text = "statusStrip1"
        '
        'toolStripStatusLabel1
        '
        Me.toolStripStatusLabel1.Name = "toolStripStatusLabel1"
        Me.toolStripStatusLabel1.Size = New System.Drawing.Size(38, 17)
        Me.toolStripStatusLabel1.Text = "Status"
        '
        'splitContainer1
        '
        Me.splitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitContainer1.Location = New System.Drawing.Point(1, 50)
        Me.splitContainer1.Name = "splitContainer1"
        '
        'splitContainer1.Panel1
        '
        Me.splitContainer1.Panel1.Controls.Add(Me.treeView1)
        '
        'splitContainer1.Panel2
        '
        Me.splitContainer1.Panel2.Controls.Add(Me.splitContainer2)
        Me.splitContainer1.Size = New System.Drawing.Size(790, 492)
        Me.splitContainer1.SplitterDistance = 179
        Me.splitContainer1.SplitterWidth = 2
        Me.splitContainer1.TabIndex = 2
        '
        'treeView1
        '
        Me.treeView1.AllowDrop = True
        Me.treeView1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.treeView1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.treeView1.HideSelection = False
        Me.treeView1.ImageIndex = 6
        Me.treeView1.ImageList = Me.imageTreeView
        Me.treeView1.Location = New System.Drawing.Point(0, 0)
        Me.treeView1.Name = "treeView1"
        Me.treeView1.SelectedImageIndex = 7
        Me.treeView1.Size = New System.Drawing.Size(175, 488)
        Me.treeView1.TabIndex = 0
        '
        'imageTreeView
        '
        Me.imageTreeView.ImageStream = CType(resources.GetObject("imageTreeView.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageTreeView.TransparentColor = System.Drawing.Color.Transparent
        Me.imageTreeView.Images.SetKeyName(0, "")
        Me.imageTreeView.Images.SetKeyName(1, "")
        Me.imageTreeView.Images.SetKeyName(2, "")
        Me.imageTreeView.Images.SetKeyName(3, "")
        Me.imageTreeView.Images.SetKeyName(4, "")
        Me.imageTreeView.Images.SetKeyName(5, "")
        Me.imageTreeView.Images.SetKeyName(6, "")
        Me.imageTreeView.Images.SetKeyName(7, "")
        '
        'splitContainer2
        '
        Me.splitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.splitContainer2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.splitContainer2.Location = New System.Drawing.Point(0, 0)
        Me.splitContainer2.Name = "splitContainer2"
        Me.splitContainer2.Orientation = System.Windows.Forms.Orientation.Horizontal
        '
        'splitContainer2.Panel1
        '
        Me.splitContainer2.Panel1.Controls.Add(Me.listViewMessage)
        '
        'splitContainer2.Panel2
        '
        Me.splitContainer2.Panel2.Controls.Add(Me.listViewPartMessage)
        Me.splitContainer2.Panel2.Controls.Add(Me.richDisplayText)
        Me.splitContainer2.Panel2.Controls.Add(Me.labelHeader2)
        Me.splitContainer2.Panel2.Controls.Add(Me.labelHeader1)
        Me.splitContainer2.Size = New System.Drawing.Size(609, 492)
        Me.splitContainer2.SplitterDistance = 120
        Me.splitContainer2.SplitterWidth = 2
        Me.splitContainer2.TabIndex = 0
        '
        'listViewMessage
        '
        Me.listViewMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.listViewMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.listViewMessage.FullRowSelect = True
        Me.listViewMessage.HideSelection = False
        Me.listViewMessage.Location = New System.Drawing.Point(0, 0)
        Me.listViewMessage.Name = "listViewMessage"
        Me.listViewMessage.Size = New System.Drawing.Size(605, 116)
        Me.listViewMessage.SmallImageList = Me.imageListViewMessage
        Me.listViewMessage.TabIndex = 0
        Me.listViewMessage.UseCompatibleStateImageBehavior = False
        Me.listViewMessage.View = System.Windows.Forms.View.Details
        '
        'imageListViewMessage
        '
        Me.imageListViewMessage.ImageStream = CType(resources.GetObject("imageListViewMessage.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListViewMessage.TransparentColor = System.Drawing.Color.Transparent
        Me.imageListViewMessage.Images.SetKeyName(0, "")
        '
        'listViewPartMessage
        '
        Me.listViewPartMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control
        Me.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.listViewPartMessage.HideSelection = False
        Me.listViewPartMessage.Location = New System.Drawing.Point(3, 331)
        Me.listViewPartMessage.Name = "listViewPartMessage"
        Me.listViewPartMessage.Size = New System.Drawing.Size(601, 34)
        Me.listViewPartMessage.SmallImageList = Me.imageListPartMessage
        Me.listViewPartMessage.TabIndex = 3
        Me.listViewPartMessage.UseCompatibleStateImageBehavior = False
        Me.listViewPartMessage.View = System.Windows.Forms.View.List
        '
        'imageListPartMessage
        '
        Me.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListPartMessage.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent
        '
        'richDisplayText
        '
        Me.richDisplayText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richDisplayText.BackColor = System.Drawing.SystemColors.Window
        Me.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richDisplayText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.richDisplayText.Location = New System.Drawing.Point(0, 38)
        Me.richDisplayText.Name = "richDisplayText"
        Me.richDisplayText.ReadOnly = True
        Me.richDisplayText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.richDisplayText.Size = New System.Drawing.Size(605, 289)
        Me.richDisplayText.TabIndex = 2
        Me.richDisplayText.Text = ""
        '
        'labelHeader2
        '
        Me.labelHeader2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelHeader2.Location = New System.Drawing.Point(3, 20)
        Me.labelHeader2.Name = "labelHeader2"
        Me.labelHeader2.Size = New System.Drawing.Size(598, 12)
        Me.labelHeader2.TabIndex = 1
        Me.labelHeader2.Text = "Subject:          Date:"
        Me.labelHeader2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labelHeader2.UseMnemonic = False
        '
        'labelHeader1
        '
        Me.labelHeader1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelHeader1.Location = New System.Drawing.Point(3, 3)
        Me.labelHeader1.Name = "labelHeader1"
        Me.labelHeader1.Size = New System.Drawing.Size(598, 12)
        Me.labelHeader1.TabIndex = 0
        Me.labelHeader1.Text = "Sender:          To:"
        Me.labelHeader1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labelHeader1.UseMnemonic = False
        '
        'FormMain
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(792, 566)
        Me.Controls.Add(Me.splitContainer1)
        Me.Controls.Add(Me.statusStrip1)
        Me.Controls.Add(Me.toolStrip1)
        Me.Controls.Add(Me.menuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.menuStrip1
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mail Manager"
        Me.menuStrip1.ResumeLayout(False)
        Me.menuStrip1.PerformLayout()
        Me.toolStrip1.ResumeLayout(False)
        Me.toolStrip1.PerformLayout()
        Me.statusStrip1.ResumeLayout(False)
        Me.statusStrip1.PerformLayout()
        Me.splitContainer1.Panel1.ResumeLayout(False)
        Me.splitContainer1.Panel2.ResumeLayout(False)
        Me.splitContainer1.ResumeLayout(False)
        Me.splitContainer2.Panel1.ResumeLayout(False)
        Me.splitContainer2.Panel2.ResumeLayout(False)
        Me.splitContainer2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region

End Class
End Namespace
