Namespace MailMgr
Partial Class FormMailEdit
    Inherits System.Windows.Forms.Form

    Private WithEvents buttonTo As System.Windows.Forms.Button
    Private WithEvents toolBar1 As System.Windows.Forms.ToolBar
    Private WithEvents buttonCc As System.Windows.Forms.Button
    Private WithEvents buttonBcc As System.Windows.Forms.Button
    Private WithEvents listViewPartMessage As System.Windows.Forms.ListView
    Private WithEvents textCc As System.Windows.Forms.TextBox
    Private WithEvents textBcc As System.Windows.Forms.TextBox
    Private WithEvents menuFileClose As System.Windows.Forms.MenuItem
    Private WithEvents textTo As System.Windows.Forms.TextBox
    Private WithEvents menuMailSaveSend As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSaveDraft As System.Windows.Forms.MenuItem
    Private WithEvents menuMailAttachFiles As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSgn As System.Windows.Forms.MenuItem
    Private WithEvents menuMailDeleteAttachment As System.Windows.Forms.MenuItem
    Private WithEvents menuToolAddressBook As System.Windows.Forms.MenuItem
    Private WithEvents menuEditUndo As System.Windows.Forms.MenuItem
    Private WithEvents menuEditAdjustAllLeave As System.Windows.Forms.MenuItem
    Private WithEvents menuEditRedo As System.Windows.Forms.MenuItem
    Private WithEvents menuEditAdjustAllDelete As System.Windows.Forms.MenuItem
    Private WithEvents menuEditAdjustSelectedLfLeave As System.Windows.Forms.MenuItem
    Private WithEvents menuEditAdjustSelectedLfDelete As System.Windows.Forms.MenuItem
    Private WithEvents menuMailOpenAttachment As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSaveAttachment As System.Windows.Forms.MenuItem

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private labelSubject As System.Windows.Forms.Label
    Private toolBarButton1 As System.Windows.Forms.ToolBarButton
    Private toolBarButton2 As System.Windows.Forms.ToolBarButton
    Private toolBarButton3 As System.Windows.Forms.ToolBarButton
    Private toolBarButton4 As System.Windows.Forms.ToolBarButton
    Private textSubject As System.Windows.Forms.TextBox
    Private richDisplayText As System.Windows.Forms.RichTextBox
    Private panel1 As System.Windows.Forms.Panel
    Private imageListToolBar As System.Windows.Forms.ImageList
    Private imageListPartMessage As System.Windows.Forms.ImageList
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Private menuFile As System.Windows.Forms.MenuItem
    Private menuMail As System.Windows.Forms.MenuItem
    Private menuMailLine1 As System.Windows.Forms.MenuItem
    Private menuMailLine2 As System.Windows.Forms.MenuItem
    Private menuTool As System.Windows.Forms.MenuItem
    Private menuMailSelectedSgn As System.Windows.Forms.MenuItem
    Private menuEdit As System.Windows.Forms.MenuItem
    Private menuEditAdjustAll As System.Windows.Forms.MenuItem
    Private menuEditAdjustSelected As System.Windows.Forms.MenuItem
    Private menuEditLine1 As System.Windows.Forms.MenuItem
    Private toolBarButton5 As System.Windows.Forms.ToolBarButton
    Private toolBarButton6 As System.Windows.Forms.ToolBarButton
    Private toolBarButton7 As System.Windows.Forms.ToolBarButton

    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormMailEdit))
        Me.imageListToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.textCc = New System.Windows.Forms.TextBox
        Me.textBcc = New System.Windows.Forms.TextBox
        Me.textSubject = New System.Windows.Forms.TextBox
        Me.labelSubject = New System.Windows.Forms.Label
        Me.richDisplayText = New System.Windows.Forms.RichTextBox
        Me.toolBar1 = New System.Windows.Forms.ToolBar
        Me.toolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton6 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton7 = New System.Windows.Forms.ToolBarButton
        Me.textTo = New System.Windows.Forms.TextBox
        Me.listViewPartMessage = New System.Windows.Forms.ListView
        Me.imageListPartMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.panel1 = New System.Windows.Forms.Panel
        Me.buttonTo = New System.Windows.Forms.Button
        Me.buttonCc = New System.Windows.Forms.Button
        Me.buttonBcc = New System.Windows.Forms.Button
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFileClose = New System.Windows.Forms.MenuItem
        Me.menuEdit = New System.Windows.Forms.MenuItem
        Me.menuEditUndo = New System.Windows.Forms.MenuItem
        Me.menuEditRedo = New System.Windows.Forms.MenuItem
        Me.menuEditLine1 = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustAll = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustAllLeave = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustAllDelete = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustSelected = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustSelectedLfLeave = New System.Windows.Forms.MenuItem
        Me.menuEditAdjustSelectedLfDelete = New System.Windows.Forms.MenuItem
        Me.menuMail = New System.Windows.Forms.MenuItem
        Me.menuMailSaveSend = New System.Windows.Forms.MenuItem
        Me.menuMailSaveDraft = New System.Windows.Forms.MenuItem
        Me.menuMailLine1 = New System.Windows.Forms.MenuItem
        Me.menuMailAttachFiles = New System.Windows.Forms.MenuItem
        Me.menuMailOpenAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailSaveAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailDeleteAttachment = New System.Windows.Forms.MenuItem
        Me.menuMailLine2 = New System.Windows.Forms.MenuItem
        Me.menuMailSgn = New System.Windows.Forms.MenuItem
        Me.menuMailSelectedSgn = New System.Windows.Forms.MenuItem
        Me.menuTool = New System.Windows.Forms.MenuItem
        Me.menuToolAddressBook = New System.Windows.Forms.MenuItem
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'imageListToolBar
        '
        Me.imageListToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListToolBar.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListToolBar.ImageStream = CType(resources.GetObject("imageListToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListToolBar.TransparentColor = System.Drawing.Color.Transparent
        '
        'textCc
        '
        Me.textCc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textCc.Location = New System.Drawing.Point(59, 49)
        Me.textCc.Name = "textCc"
        Me.textCc.Size = New System.Drawing.Size(530, 19)
        Me.textCc.TabIndex = 4
        Me.textCc.Text = ""
        '
        'textBcc
        '
        Me.textBcc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textBcc.Location = New System.Drawing.Point(59, 72)
        Me.textBcc.Name = "textBcc"
        Me.textBcc.Size = New System.Drawing.Size(530, 19)
        Me.textBcc.TabIndex = 6
        Me.textBcc.Text = ""
        '
        'textSubject
        '
        Me.textSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textSubject.Location = New System.Drawing.Point(59, 95)
        Me.textSubject.Name = "textSubject"
        Me.textSubject.Size = New System.Drawing.Size(530, 19)
        Me.textSubject.TabIndex = 8
        Me.textSubject.Text = ""
        '
        'labelSubject
        '
        Me.labelSubject.Location = New System.Drawing.Point(2, 94)
        Me.labelSubject.Name = "labelSubject"
        Me.labelSubject.Size = New System.Drawing.Size(54, 19)
        Me.labelSubject.TabIndex = 7
        Me.labelSubject.Text = "Subject"
        Me.labelSubject.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'richDisplayText
        '
        Me.richDisplayText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richDisplayText.DetectUrls = False
        Me.richDisplayText.Name = "richDisplayText"
        Me.richDisplayText.Size = New System.Drawing.Size(584, 242)
        Me.richDisplayText.TabIndex = 0
        Me.richDisplayText.Text = ""
        '
        'toolBar1
        '
        Me.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.toolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolBarButton1, Me.toolBarButton2, Me.toolBarButton3, Me.toolBarButton4, Me.toolBarButton5, Me.toolBarButton6, Me.toolBarButton7})
        Me.toolBar1.DropDownArrows = True
        Me.toolBar1.ImageList = Me.imageListToolBar
        Me.toolBar1.Name = "toolBar1"
        Me.toolBar1.ShowToolTips = True
        Me.toolBar1.Size = New System.Drawing.Size(592, 25)
        Me.toolBar1.TabIndex = 0
        '
        'toolBarButton1
        '
        Me.toolBarButton1.ImageIndex = 0
        Me.toolBarButton1.ToolTipText = "Save to Send"
        '
        'toolBarButton2
        '
        Me.toolBarButton2.ImageIndex = 1
        Me.toolBarButton2.ToolTipText = "Save to Draft"
        '
        'toolBarButton3
        '
        Me.toolBarButton3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'toolBarButton4
        '
        Me.toolBarButton4.ImageIndex = 2
        Me.toolBarButton4.ToolTipText = "Attach Files"
        '
        'toolBarButton5
        '
        Me.toolBarButton5.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'toolBarButton6
        '
        Me.toolBarButton6.ImageIndex = 3
        Me.toolBarButton6.ToolTipText = "Undo"
        '
        'toolBarButton7
        '
        Me.toolBarButton7.ImageIndex = 4
        Me.toolBarButton7.ToolTipText = "Redo"
        '
        'textTo
        '
        Me.textTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textTo.Location = New System.Drawing.Point(59, 26)
        Me.textTo.Name = "textTo"
        Me.textTo.Size = New System.Drawing.Size(530, 19)
        Me.textTo.TabIndex = 2
        Me.textTo.Text = ""
        '
        'listViewPartMessage
        '
        Me.listViewPartMessage.AllowDrop = True
        Me.listViewPartMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control
        Me.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.listViewPartMessage.Location = New System.Drawing.Point(0, 245)
        Me.listViewPartMessage.Name = "listViewPartMessage"
        Me.listViewPartMessage.Size = New System.Drawing.Size(584, 34)
        Me.listViewPartMessage.SmallImageList = Me.imageListPartMessage
        Me.listViewPartMessage.TabIndex = 1
        Me.listViewPartMessage.View = System.Windows.Forms.View.List
        '
        'imageListPartMessage
        '
        Me.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListPartMessage.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent
        '
        'panel1
        '
        Me.panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.richDisplayText, Me.listViewPartMessage})
        Me.panel1.Location = New System.Drawing.Point(1, 118)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(588, 283)
        Me.panel1.TabIndex = 9
        '
        'buttonTo
        '
        Me.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonTo.Location = New System.Drawing.Point(2, 26)
        Me.buttonTo.Name = "buttonTo"
        Me.buttonTo.Size = New System.Drawing.Size(54, 19)
        Me.buttonTo.TabIndex = 1
        Me.buttonTo.Text = "To"
        '
        'buttonCc
        '
        Me.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCc.Location = New System.Drawing.Point(2, 49)
        Me.buttonCc.Name = "buttonCc"
        Me.buttonCc.Size = New System.Drawing.Size(54, 19)
        Me.buttonCc.TabIndex = 3
        Me.buttonCc.Text = "Cc"
        '
        'buttonBcc
        '
        Me.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonBcc.Location = New System.Drawing.Point(2, 72)
        Me.buttonBcc.Name = "buttonBcc"
        Me.buttonBcc.Size = New System.Drawing.Size(54, 19)
        Me.buttonBcc.TabIndex = 5
        Me.buttonBcc.Text = "Bcc"
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuEdit, Me.menuMail, Me.menuTool})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileClose})
        Me.menuFile.Text = "&File"
        '
        'menuFileClose
        '
        Me.menuFileClose.Index = 0
        Me.menuFileClose.Text = "&Close"
        '
        'menuEdit
        '
        Me.menuEdit.Index = 1
        Me.menuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuEditUndo, Me.menuEditRedo, Me.menuEditLine1, Me.menuEditAdjustAll, Me.menuEditAdjustSelected})
        Me.menuEdit.Text = "&Edit"
        '
        'menuEditUndo
        '
        Me.menuEditUndo.Index = 0
        Me.menuEditUndo.Text = "&Undo"
        '
        'menuEditRedo
        '
        Me.menuEditRedo.Index = 1
        Me.menuEditRedo.Text = "&Redo"
        '
        'menuEditLine1
        '
        Me.menuEditLine1.Index = 2
        Me.menuEditLine1.Text = "-"
        '
        'menuEditAdjustAll
        '
        Me.menuEditAdjustAll.Index = 3
        Me.menuEditAdjustAll.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuEditAdjustAllLeave, Me.menuEditAdjustAllDelete})
        Me.menuEditAdjustAll.Text = "Adjust &All Text"
        '
        'menuEditAdjustAllLeave
        '
        Me.menuEditAdjustAllLeave.Index = 0
        Me.menuEditAdjustAllLeave.Text = "Adjust - &Keep Line Breaks"
        '
        'menuEditAdjustAllDelete
        '
        Me.menuEditAdjustAllDelete.Index = 1
        Me.menuEditAdjustAllDelete.Text = "Adjust - &Delete Line Breaks"
        '
        'menuEditAdjustSelected
        '
        Me.menuEditAdjustSelected.Index = 4
        Me.menuEditAdjustSelected.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuEditAdjustSelectedLfLeave, Me.menuEditAdjustSelectedLfDelete})
        Me.menuEditAdjustSelected.Text = "Adjust &Selected Text"
        '
        'menuEditAdjustSelectedLfLeave
        '
        Me.menuEditAdjustSelectedLfLeave.Index = 0
        Me.menuEditAdjustSelectedLfLeave.Text = "Adjust - &Keep Line Breaks"
        '
        'menuEditAdjustSelectedLfDelete
        '
        Me.menuEditAdjustSelectedLfDelete.Index = 1
        Me.menuEditAdjustSelectedLfDelete.Text = "Adjust - &Delete Line Breaks"
        '
        'menuMail
        '
        Me.menuMail.Index = 2
        Me.menuMail.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuMailSaveSend, Me.menuMailSaveDraft, Me.menuMailLine1, Me.menuMailAttachFiles, Me.menuMailOpenAttachment, Me.menuMailSaveAttachment, Me.menuMailDeleteAttachment, Me.menuMailLine2, Me.menuMailSgn, Me.menuMailSelectedSgn})
        Me.menuMail.Text = "&Mail"
        '
        'menuMailSaveSend
        '
        Me.menuMailSaveSend.Index = 0
        Me.menuMailSaveSend.Text = "Save to &Send"
        '
        'menuMailSaveDraft
        '
        Me.menuMailSaveDraft.Index = 1
        Me.menuMailSaveDraft.Text = "Save to &Draft"
        '
        'menuMailLine1
        '
        Me.menuMailLine1.Index = 2
        Me.menuMailLine1.Text = "-"
        '
        'menuMailAttachFiles
        '
        Me.menuMailAttachFiles.Index = 3
        Me.menuMailAttachFiles.Text = "&Attach Files"
        '
        'menuMailOpenAttachment
        '
        Me.menuMailOpenAttachment.Enabled = False
        Me.menuMailOpenAttachment.Index = 4
        Me.menuMailOpenAttachment.Text = "&Open Attachments"
        '
        'menuMailSaveAttachment
        '
        Me.menuMailSaveAttachment.Enabled = False
        Me.menuMailSaveAttachment.Index = 5
        Me.menuMailSaveAttachment.Text = "Sa&ve Attachments"
        '
        'menuMailDeleteAttachment
        '
        Me.menuMailDeleteAttachment.Enabled = False
        Me.menuMailDeleteAttachment.Index = 6
        Me.menuMailDeleteAttachment.Text = "D&elete Attachments"
        '
        'menuMailLine2
        '
        Me.menuMailLine2.Index = 7
        Me.menuMailLine2.Text = "-"
        '
        'menuMailSgn
        '
        Me.menuMailSgn.Enabled = False
        Me.menuMailSgn.Index = 8
        Me.menuMailSgn.Text = "Add S&ignature"
        '
        'menuMailSelectedSgn
        '
        Me.menuMailSelectedSgn.Enabled = False
        Me.menuMailSelectedSgn.Index = 9
        Me.menuMailSelectedSgn.Text = "Add Se&lected Signature"
        '
        'menuTool
        '
        Me.menuTool.Index = 3
        Me.menuTool.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuToolAddressBook})
        Me.menuTool.Text = "&Tools"
        '
        'menuToolAddressBook
        '
        Me.menuToolAddressBook.Index = 0
        Me.menuToolAddressBook.Text = "&Address Book"
        '
        'FormMailEdit
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(592, 403)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panel1, Me.textTo, Me.buttonTo, Me.textCc, Me.textBcc, Me.textSubject, Me.labelSubject, Me.buttonCc, Me.buttonBcc, Me.toolBar1})
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mainMenu1
        Me.Name = "FormMailEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mail Edit"
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
