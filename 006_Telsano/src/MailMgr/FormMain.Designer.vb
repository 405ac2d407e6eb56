#Region " Namespaces "
Imports System.Web
Imports System.IO
Imports System.Threading
Imports System.Security.Cryptography
Imports System.ComponentModel
#End Region

Namespace MailMgr
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMain))
        Me.mainMenu = New System.Windows.Forms.MainMenu
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFileImport = New System.Windows.Forms.MenuItem
        Me.menuFileExport = New System.Windows.Forms.MenuItem
        Me.menuFileLine1 = New System.Windows.Forms.MenuItem
        Me.menuFileCompact = New System.Windows.Forms.MenuItem
        Me.menuFileDeleteTemp = New System.Windows.Forms.MenuItem
        Me.menuFileLine2 = New System.Windows.Forms.MenuItem
        Me.menuFileExit = New System.Windows.Forms.MenuItem
        Me.menuFolder = New System.Windows.Forms.MenuItem
        Me.menuFolderNew = New System.Windows.Forms.MenuItem
        Me.menuFolderDelete = New System.Windows.Forms.MenuItem
        Me.menuFolderRename = New System.Windows.Forms.MenuItem
        Me.menuFolderLine1 = New System.Windows.Forms.MenuItem
        Me.menuFolderSortAll = New System.Windows.Forms.MenuItem
        Me.menuFolderSortCurrent = New System.Windows.Forms.MenuItem
        Me.menuFolderLine2 = New System.Windows.Forms.MenuItem
        Me.menuFolderEmptyTrashBox = New System.Windows.Forms.MenuItem
        Me.menuMail = New System.Windows.Forms.MenuItem
        Me.menuMailNew = New System.Windows.Forms.MenuItem
        Me.menuMailRe = New System.Windows.Forms.MenuItem
        Me.menuMailFw = New System.Windows.Forms.MenuItem
        Me.menuMailLine1 = New System.Windows.Forms.MenuItem
        Me.menuMailEdit = New System.Windows.Forms.MenuItem
        Me.menuMailLine2 = New System.Windows.Forms.MenuItem
        Me.menuMailSR = New System.Windows.Forms.MenuItem
        Me.menuMailSend = New System.Windows.Forms.MenuItem
        Me.menuMailReceive = New System.Windows.Forms.MenuItem
        Me.menuMailBreak = New System.Windows.Forms.MenuItem
        Me.menuMailLine3 = New System.Windows.Forms.MenuItem
        Me.menuMailOpened = New System.Windows.Forms.MenuItem
        Me.menuMailUnopened = New System.Windows.Forms.MenuItem
        Me.menuMailLine4 = New System.Windows.Forms.MenuItem
        Me.menuMailOpenAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailSaveAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailDeleteAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailLine5 = New System.Windows.Forms.MenuItem
        Me.menuMailDevelopAttachedMessage = New System.Windows.Forms.MenuItem
        Me.menuMailLine6 = New System.Windows.Forms.MenuItem
        Me.menuMailDelete = New System.Windows.Forms.MenuItem
        Me.menuMailLine7 = New System.Windows.Forms.MenuItem
        Me.menuMailSource = New System.Windows.Forms.MenuItem
        Me.menuMailReloadFromSource = New System.Windows.Forms.MenuItem
        Me.menuTool = New System.Windows.Forms.MenuItem
        Me.menuToolSetup = New System.Windows.Forms.MenuItem
        Me.menuToolLine1 = New System.Windows.Forms.MenuItem
        Me.menuToolAddressBook = New System.Windows.Forms.MenuItem
        Me.menuToolLine2 = New System.Windows.Forms.MenuItem
        Me.menuToolBeginDialup = New System.Windows.Forms.MenuItem
        Me.menuToolEndDialup = New System.Windows.Forms.MenuItem
        Me.menuHelp = New System.Windows.Forms.MenuItem
        Me.menuHelpReadme = New System.Windows.Forms.MenuItem
        Me.menuHelpUpdateCheck = New System.Windows.Forms.MenuItem
        Me.menuHelpWebsite = New System.Windows.Forms.MenuItem
        Me.menuHelpAbout = New System.Windows.Forms.MenuItem
        Me.toolBar1 = New System.Windows.Forms.ToolBar
        Me.toolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton8 = New System.Windows.Forms.ToolBarButton
        Me.imageToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.toolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.imageListPartMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.imageListViewMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.imageTreeView = New System.Windows.Forms.ImageList(Me.components)
        Me.panel1 = New System.Windows.Forms.Panel
        Me.panel2 = New System.Windows.Forms.Panel
        Me.listViewPartMessage = New System.Windows.Forms.ListView
        Me.richDisplayText = New System.Windows.Forms.RichTextBox
        Me.labelHeader2 = New System.Windows.Forms.Label
        Me.labelHeader1 = New System.Windows.Forms.Label
        Me.splitter2 = New System.Windows.Forms.Splitter
        Me.listViewMessage = New System.Windows.Forms.ListView
        Me.splitter1 = New System.Windows.Forms.Splitter
        Me.treeView1 = New System.Windows.Forms.TreeView
        Me.statusBar1 = New System.Windows.Forms.StatusBar
        Me.timerAutoReceive = New System.Windows.Forms.Timer(Me.components)
        Me.panel1.SuspendLayout()
        Me.panel2.SuspendLayout()
        Me.SuspendLayout()
        '
        'mainMenu
        '
        Me.mainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuFolder, Me.menuMail, Me.menuTool, Me.menuHelp})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileImport, Me.menuFileExport, Me.menuFileLine1, Me.menuFileCompact, Me.menuFileDeleteTemp, Me.menuFileLine2, Me.menuFileExit})
        Me.menuFile.Text = "&File"
        '
        'menuFileImport
        '
        Me.menuFileImport.Index = 0
        Me.menuFileImport.Text = "&Import"
        '
        'menuFileExport
        '
        Me.menuFileExport.Index = 1
        Me.menuFileExport.Text = "&Export"
        '
        'menuFileLine1
        '
        Me.menuFileLine1.Index = 2
        Me.menuFileLine1.Text = "-"
        '
        'menuFileCompact
        '
        Me.menuFileCompact.Index = 3
        Me.menuFileCompact.Text = "&Compact Data File"
        '
        'menuFileDeleteTemp
        '
        Me.menuFileDeleteTemp.Index = 4
        Me.menuFileDeleteTemp.Text = "&Delete Temporary Files"
        '
        'menuFileLine2
        '
        Me.menuFileLine2.Index = 5
        Me.menuFileLine2.Text = "-"
        '
        'menuFileExit
        '
        Me.menuFileExit.Index = 6
        Me.menuFileExit.Text = "E&xit"
        '
        'menuFolder
        '
        Me.menuFolder.Index = 1
        Me.menuFolder.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFolderNew, Me.menuFolderDelete, Me.menuFolderRename, Me.menuFolderLine1, Me.menuFolderSortAll, Me.menuFolderSortCurrent, Me.menuFolderLine2, Me.menuFolderEmptyTrashBox})
        Me.menuFolder.Text = "F&older"
        '
        'menuFolderNew
        '
        Me.menuFolderNew.Index = 0
        Me.menuFolderNew.Text = "&New"
        '
        'menuFolderDelete
        '
        Me.menuFolderDelete.Index = 1
        Me.menuFolderDelete.Text = "&Delete"
        '
        'menuFolderRename
        '
        Me.menuFolderRename.Index = 2
        Me.menuFolderRename.Text = "&Rename"
        '
        'menuFolderLine1
        '
        Me.menuFolderLine1.Index = 3
        Me.menuFolderLine1.Text = "-"
        '
        'menuFolderSortAll
        '
        Me.menuFolderSortAll.Index = 4
        Me.menuFolderSortAll.Text = "Sort &All Folders"
        '
        'menuFolderSortCurrent
        '
        Me.menuFolderSortCurrent.Index = 5
        Me.menuFolderSortCurrent.Text = "Sort &Current Folder"
        '
        'menuFolderLine2
        '
        Me.menuFolderLine2.Index = 6
        Me.menuFolderLine2.Text = "-"
        '
        'menuFolderEmptyTrashBox
        '
        Me.menuFolderEmptyTrashBox.Index = 7
        Me.menuFolderEmptyTrashBox.Text = "&Empty Trash Box"
        '
        'menuMail
        '
        Me.menuMail.Index = 2
        Me.menuMail.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuMailNew, Me.menuMailRe, Me.menuMailFw, Me.menuMailLine1, Me.menuMailEdit, Me.menuMailLine2, Me.menuMailSR, Me.menuMailSend, Me.menuMailReceive, Me.menuMailBreak, Me.menuMailLine3, Me.menuMailOpened, Me.menuMailUnopened, Me.menuMailLine4, Me.menuMailOpenAttachment, Me.menuMailSaveAttachment, Me.menuMailDeleteAttachment, Me.menuMailLine5, Me.menuMailDevelopAttachedMessage, Me.menuMailLine6, Me.menuMailDelete, Me.menuMailLine7, Me.menuMailSource, Me.menuMailReloadFromSource})
        Me.menuMail.Text = "&Mail"
        '
        'menuMailNew
        '
        Me.menuMailNew.Index = 0
        Me.menuMailNew.Text = "&New"
        '
        'menuMailRe
        '
        Me.menuMailRe.Enabled = False
        Me.menuMailRe.Index = 1
        Me.menuMailRe.Text = "&Reply"
        '
        'menuMailFw
        '
        Me.menuMailFw.Enabled = False
        Me.menuMailFw.Index = 2
        Me.menuMailFw.Text = "&Forward"
        '
        'menuMailLine1
        '
        Me.menuMailLine1.Index = 3
        Me.menuMailLine1.Text = "-"
        '
        'menuMailEdit
        '
        Me.menuMailEdit.Enabled = False
        Me.menuMailEdit.Index = 4
        Me.menuMailEdit.Text = "Re&edit"
        '
        'menuMailLine2
        '
        Me.menuMailLine2.Index = 5
        Me.menuMailLine2.Text = "-"
        '
        'menuMailSR
        '
        Me.menuMailSR.Index = 6
        Me.menuMailSR.Text = "Send &and Receive"
        '
        'menuMailSend
        '
        Me.menuMailSend.Index = 7
        Me.menuMailSend.Text = "&Send"
        '
        'menuMailReceive
        '
        Me.menuMailReceive.Index = 8
        Me.menuMailReceive.Text = "Re&ceive"
        '
        'menuMailBreak
        '
        Me.menuMailBreak.Index = 9
        Me.menuMailBreak.Text = "&Break Send and Receive"
        '
        'menuMailLine3
        '
        Me.menuMailLine3.Index = 10
        Me.menuMailLine3.Text = "-"
        '
        'menuMailOpened
        '
        Me.menuMailOpened.Enabled = False
        Me.menuMailOpened.Index = 11
        Me.menuMailOpened.Text = "Set to &Opened State"
        '
        'menuMailUnopened
        '
        Me.menuMailUnopened.Enabled = False
        Me.menuMailUnopened.Index = 12
        Me.menuMailUnopened.Text = "Set to &Unopened State"
        '
        'menuMailLine4
        '
        Me.menuMailLine4.Index = 13
        Me.menuMailLine4.Text = "-"
        '
        'menuMailOpenAttachment
        '
        Me.menuMailOpenAttachment.Enabled = False
        Me.menuMailOpenAttachment.Index = 14
        Me.menuMailOpenAttachment.Text = "O&pen Attachments"
        '
        'menuMailSaveAttachment
        '
        Me.menuMailSaveAttachment.Enabled = False
        Me.menuMailSaveAttachment.Index = 15
        Me.menuMailSaveAttachment.Text = "Sa&ve Attachments"
        '
        'menuMailDeleteAttachment
        '
        Me.menuMailDeleteAttachment.Enabled = False
        Me.menuMailDeleteAttachment.Index = 16
        Me.menuMailDeleteAttachment.Text = "Dele&te Attachments"
        '
        'menuMailLine5
        '
        Me.menuMailLine5.Index = 17
        Me.menuMailLine5.Text = "-"
        '
        'menuMailDevelopAttachedMessage
        '
        Me.menuMailDevelopAttachedMessage.Enabled = False
        Me.menuMailDevelopAttachedMessage.Index = 18
        Me.menuMailDevelopAttachedMessage.Text = "Deve&lop Attached Message"
        '
        'menuMailLine6
        '
        Me.menuMailLine6.Index = 19
        Me.menuMailLine6.Text = "-"
        '
        'menuMailDelete
        '
        Me.menuMailDelete.Enabled = False
        Me.menuMailDelete.Index = 20
        Me.menuMailDelete.Text = "&Delete Mail"
        '
        'menuMailLine7
        '
        Me.menuMailLine7.Index = 21
        Me.menuMailLine7.Text = "-"
        '
        'menuMailSource
        '
        Me.menuMailSource.Enabled = False
        Me.menuMailSource.Index = 22
        Me.menuMailSource.Text = "D&isplay Source Message"
        '
        'menuMailReloadFromSource
        '
        Me.menuMailReloadFromSource.Enabled = False
        Me.menuMailReloadFromSource.Index = 23
        Me.menuMailReloadFromSource.Text = "Reload Fro&m Source Message"
        '
        'menuTool
        '
        Me.menuTool.Index = 3
        Me.menuTool.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuToolSetup, Me.menuToolLine1, Me.menuToolAddressBook, Me.menuToolLine2, Me.menuToolBeginDialup, Me.menuToolEndDialup})
        Me.menuTool.Text = "&Tools"
        '
        'menuToolSetup
        '
        Me.menuToolSetup.Index = 0
        Me.menuToolSetup.Text = "&Setup"
        '
        'menuToolLine1
        '
        Me.menuToolLine1.Index = 1
        Me.menuToolLine1.Text = "-"
        '
        'menuToolAddressBook
        '
        Me.menuToolAddressBook.Index = 2
        Me.menuToolAddressBook.Text = "&Address Book"
        '
        'menuToolLine2
        '
        Me.menuToolLine2.Index = 3
        Me.menuToolLine2.Text = "-"
        '
        'menuToolBeginDialup
        '
        Me.menuToolBeginDialup.Index = 4
        Me.menuToolBeginDialup.Text = "&Begin Dial-up Connection"
        '
        'menuToolEndDialup
        '
        Me.menuToolEndDialup.Index = 5
        Me.menuToolEndDialup.Text = "&End Dial-up Connection"
        '
        'menuHelp
        '
        Me.menuHelp.Index = 4
        Me.menuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuHelpReadme, Me.menuHelpUpdateCheck, Me.menuHelpWebsite, Me.menuHelpAbout})
        Me.menuHelp.Text = "&Help"
        '
        'menuHelpReadme
        '
        Me.menuHelpReadme.Index = 0
        Me.menuHelpReadme.Text = "&Readme"
        '
        'menuHelpUpdateCheck
        '
        Me.menuHelpUpdateCheck.Index = 1
        Me.menuHelpUpdateCheck.Text = "&Check Latest Release"
        '
        'menuHelpWebsite
        '
        Me.menuHelpWebsite.Index = 2
        Me.menuHelpWebsite.Text = "A&sterworld"
        '
        'menuHelpAbout
        '
        Me.menuHelpAbout.Index = 3
        Me.menuHelpAbout.Text = "&About"
        '
        'toolBar1
        '
        Me.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.toolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolBarButton1, Me.toolBarButton2, Me.toolBarButton3, Me.toolBarButton4, Me.toolBarButton5, Me.toolBarButton6, Me.toolBarButton7, Me.toolBarButton8})
        Me.toolBar1.DropDownArrows = True
        Me.toolBar1.ImageList = Me.imageToolBar
        Me.toolBar1.Name = "toolBar1"
        Me.toolBar1.ShowToolTips = True
        Me.toolBar1.Size = New System.Drawing.Size(892, 25)
        Me.toolBar1.TabIndex = 0
        '
        'toolBarButton1
        '
        Me.toolBarButton1.ImageIndex = 0
        Me.toolBarButton1.ToolTipText = "New"
        '
        'toolBarButton2
        '
        Me.toolBarButton2.ImageIndex = 1
        Me.toolBarButton2.ToolTipText = "Reply"
        '
        'toolBarButton3
        '
        Me.toolBarButton3.ImageIndex = 2
        Me.toolBarButton3.ToolTipText = "Forward"
        '
        'toolBarButton4
        '
        Me.toolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'toolBarButton5
        '
        Me.toolBarButton5.ImageIndex = 3
        Me.toolBarButton5.ToolTipText = "Send and Receive"
        '
        'toolBarButton6
        '
        Me.toolBarButton6.ImageIndex = 4
        Me.toolBarButton6.ToolTipText = "Receive"
        '
        'toolBarButton7
        '
        Me.toolBarButton7.ImageIndex = 5
        Me.toolBarButton7.ToolTipText = "Send"
        '
        'toolBarButton8
        '
        Me.toolBarButton8.ImageIndex = 6
        Me.toolBarButton8.ToolTipText = "Address Book"
        '
        'imageToolBar
        '
        Me.imageToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageToolBar.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageToolBar.ImageStream = CType(resources.GetObject("imageToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageToolBar.TransparentColor = System.Drawing.Color.Transparent
        '
        'imageListPartMessage
        '
        Me.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListPartMessage.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent
        '
        'imageListViewMessage
        '
        Me.imageListViewMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListViewMessage.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListViewMessage.ImageStream = CType(resources.GetObject("imageListViewMessage.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListViewMessage.TransparentColor = System.Drawing.Color.Transparent
        '
        'imageTreeView
        '
        Me.imageTreeView.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageTreeView.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageTreeView.ImageStream = CType(resources.GetObject("imageTreeView.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageTreeView.TransparentColor = System.Drawing.Color.Transparent
        '
        'panel1
        '
        Me.panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.panel2, Me.splitter2, Me.listViewMessage, Me.splitter1, Me.treeView1})
        Me.panel1.Location = New System.Drawing.Point(0, 24)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(891, 589)
        Me.panel1.TabIndex = 1
        '
        'panel2
        '
        Me.panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panel2.Controls.AddRange(New System.Windows.Forms.Control() {Me.listViewPartMessage, Me.richDisplayText, Me.labelHeader2, Me.labelHeader1})
        Me.panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel2.Location = New System.Drawing.Point(185, 103)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(706, 486)
        Me.panel2.TabIndex = 4
        '
        'listViewPartMessage
        '
        Me.listViewPartMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control
        Me.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.listViewPartMessage.HideSelection = False
        Me.listViewPartMessage.Location = New System.Drawing.Point(0, 448)
        Me.listViewPartMessage.Name = "listViewPartMessage"
        Me.listViewPartMessage.Size = New System.Drawing.Size(702, 34)
        Me.listViewPartMessage.SmallImageList = Me.imageListPartMessage
        Me.listViewPartMessage.TabIndex = 3
        Me.listViewPartMessage.View = System.Windows.Forms.View.List
        '
        'richDisplayText
        '
        Me.richDisplayText.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.richDisplayText.BackColor = System.Drawing.SystemColors.Window
        Me.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richDisplayText.ForeColor = System.Drawing.SystemColors.WindowText
        Me.richDisplayText.Location = New System.Drawing.Point(0, 38)
        Me.richDisplayText.Name = "richDisplayText"
        Me.richDisplayText.ReadOnly = True
        Me.richDisplayText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.richDisplayText.Size = New System.Drawing.Size(702, 407)
        Me.richDisplayText.TabIndex = 2
        Me.richDisplayText.Text = ""
        '
        'labelHeader2
        '
        Me.labelHeader2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.labelHeader2.Location = New System.Drawing.Point(3, 20)
        Me.labelHeader2.Name = "labelHeader2"
        Me.labelHeader2.Size = New System.Drawing.Size(877, 16)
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
        Me.labelHeader1.Size = New System.Drawing.Size(877, 16)
        Me.labelHeader1.TabIndex = 0
        Me.labelHeader1.Text = "Sender:          To:"
        Me.labelHeader1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.labelHeader1.UseMnemonic = False
        '
        'splitter2
        '
        Me.splitter2.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter2.Location = New System.Drawing.Point(185, 100)
        Me.splitter2.Name = "splitter2"
        Me.splitter2.Size = New System.Drawing.Size(706, 3)
        Me.splitter2.TabIndex = 3
        Me.splitter2.TabStop = False
        '
        'listViewMessage
        '
        Me.listViewMessage.Dock = System.Windows.Forms.DockStyle.Top
        Me.listViewMessage.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.listViewMessage.FullRowSelect = True
        Me.listViewMessage.HideSelection = False
        Me.listViewMessage.Location = New System.Drawing.Point(185, 0)
        Me.listViewMessage.Name = "listViewMessage"
        Me.listViewMessage.Size = New System.Drawing.Size(706, 100)
        Me.listViewMessage.SmallImageList = Me.imageListViewMessage
        Me.listViewMessage.TabIndex = 2
        Me.listViewMessage.View = System.Windows.Forms.View.Details
        '
        'splitter1
        '
        Me.splitter1.Location = New System.Drawing.Point(182, 0)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(3, 589)
        Me.splitter1.TabIndex = 1
        Me.splitter1.TabStop = False
        '
        'treeView1
        '
        Me.treeView1.AllowDrop = True
        Me.treeView1.Dock = System.Windows.Forms.DockStyle.Left
        Me.treeView1.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.treeView1.HideSelection = False
        Me.treeView1.ImageIndex = 6
        Me.treeView1.ImageList = Me.imageTreeView
        Me.treeView1.Name = "treeView1"
        Me.treeView1.SelectedImageIndex = 7
        Me.treeView1.Size = New System.Drawing.Size(182, 589)
        Me.treeView1.TabIndex = 0
        '
        'statusBar1
        '
        Me.statusBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.statusBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.statusBar1.Location = New System.Drawing.Point(0, 614)
        Me.statusBar1.Name = "statusBar1"
        Me.statusBar1.Size = New System.Drawing.Size(892, 19)
        Me.statusBar1.SizingGrip = False
        Me.statusBar1.TabIndex = 2
        '
        'FormMain
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(892, 633)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panel1, Me.statusBar1, Me.toolBar1})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.mainMenu
        Me.Name = "FormMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mail Manager"
        Me.panel1.ResumeLayout(False)
        Me.panel2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

#End Region

#Region " Member Variables (1) - Mail Process "
	Private _pop As New Telsano.Mail.AwPop()
	Private _smtp As New Telsano.Mail.AwSmtp()
	Private _dialup As New Telsano.Dialup.AwDialupLE()

	''' <summary>
	''' All send and receive state flags start cleared, so no transfer counts as in progress when
	''' the form opens.
	''' </summary>
	Private _isSending As Boolean = False
	Private _isReceiving As Boolean = False
	Private _isSendWaiting As Boolean = False
	Private _isReceiveWaiting As Boolean = False
	Private _isAutoReceiving As Boolean = False
	Private _isSendReceiveMode As Boolean = False
	Private _breakRequested As Boolean = False
	Private _newReceivedCount As Integer = 0
#End Region

#Region " Member Variables (2) - MailMgr "
	Private _cmenuTreeView As New ContextMenu()
	Private _cmenuMessage As New ContextMenu()
	Private _cmenuAttachmentListView As New ContextMenu()
	Private _currentNodeId As Guid = Guid.Empty
	Private _currentMessageDataId As Guid = Guid.Empty
	Private _permitDialup As Boolean = True
	Private _showErrMsg As Boolean = True
#End Region

#Region " FormMain() - Constructor (Nothing to do)"
	''' <summary>
	''' Field initializers above run before this body, so the mail, dial-up and context-menu objects
	''' already exist when InitializeComponent builds the controls.
	''' </summary>
	Public Sub New()
		InitializeComponent()
	End Sub
#End Region

End Class
End Namespace
