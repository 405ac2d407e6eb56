Namespace MailMgr
Partial Class FormMailEdit
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormMailEdit))
        Me.menuStrip1 = New System.Windows.Forms.MenuStrip
        Me.menuFile = New System.Windows.Forms.ToolStripMenuItem
        Me.menuFileClose = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEdit = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditUndo = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditRedo = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuEditAdjustAll = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditAdjustAllLeave = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditAdjustAllDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditAdjustSelected = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditAdjustSelectedLfLeave = New System.Windows.Forms.ToolStripMenuItem
        Me.menuEditAdjustSelectedLfDelete = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMail = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSaveSend = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSaveDraft = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine1 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailAttachFile = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailOpenAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSaveAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailDeleteAttachment = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailLine2 = New System.Windows.Forms.ToolStripSeparator
        Me.menuMailSgn = New System.Windows.Forms.ToolStripMenuItem
        Me.menuMailSelectedSgn = New System.Windows.Forms.ToolStripMenuItem
        Me.menuTool = New System.Windows.Forms.ToolStripMenuItem
        Me.menuToolAddressBook = New System.Windows.Forms.ToolStripMenuItem
        Me.toolStrip1 = New System.Windows.Forms.ToolStrip
        Me.toolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton2 = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripButton3 = New System.Windows.Forms.ToolStripButton
        Me.toolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator
        Me.toolStripButton4 = New System.Windows.Forms.ToolStripButton
        Me.toolStripButton5 = New System.Windows.Forms.ToolStripButton
        Me.panel1 = New System.Windows.Forms.Panel
        Me.richDisplayText = New System.Windows.Forms.RichTextBox
        Me.listViewPartMessage = New System.Windows.Forms.ListView
        Me.imageListPartMessage = New System.Windows.Forms.ImageList(Me.components)
        Me.textTo = New System.Windows.Forms.TextBox
        Me.buttonTo = New System.Windows.Forms.Button
        Me.textCc = New System.Windows.Forms.TextBox
        Me.textBcc = New System.Windows.Forms.TextBox
        Me.textSubject = New System.Windows.Forms.TextBox
        Me.labelSubject = New System.Windows.Forms.Label
        Me.buttonCc = New System.Windows.Forms.Button
        Me.buttonBcc = New System.Windows.Forms.Button
        Me.menuStrip1.SuspendLayout()
        Me.toolStrip1.SuspendLayout()
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'menuStrip1
        '
        Me.menuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuEdit, Me.menuMail, Me.menuTool})
        Me.menuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.menuStrip1.Name = "menuStrip1"
        Me.menuStrip1.Size = New System.Drawing.Size(742, 24)
        Me.menuStrip1.TabIndex = 0
        Me.menuStrip1.Text = "menuStrip1"
        '
        'menuFile
        '
        Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileClose})
        Me.menuFile.Name = "menuFile"
        Me.menuFile.Size = New System.Drawing.Size(211, 20)
        Me.menuFile.Text = "&File"
        '
        'menuFileClose
        '
        Me.menuFileClose.Name = "menuFileClose"
        Me.menuFileClose.Size = New System.Drawing.Size(271, 22)
        Me.menuFileClose.Text = "&Close"
        '
        'menuEdit
        '
        Me.menuEdit.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuEditUndo, Me.menuEditRedo, Me.menuEditLine1, Me.menuEditAdjustAll, Me.menuEditAdjustSelected})
        Me.menuEdit.Name = "menuEdit"
        Me.menuEdit.Size = New System.Drawing.Size(202, 20)
        Me.menuEdit.Text = "&Edit"
        '
        'menuEditUndo
        '
        Me.menuEditUndo.Name = "menuEditUndo"
        Me.menuEditUndo.Size = New System.Drawing.Size(440, 22)
        Me.menuEditUndo.Text = "&Undo"
        '
        'menuEditRedo
        '
        Me.menuEditRedo.Name = "menuEditRedo"
        Me.menuEditRedo.Size = New System.Drawing.Size(440, 22)
        Me.menuEditRedo.Text = "&Redo"
        '
        'menuEditLine1
        '
        Me.menuEditLine1.Name = "menuEditLine1"
        Me.menuEditLine1.Size = New System.Drawing.Size(437, 6)
        '
        'menuEditAdjustAll
        '
        Me.menuEditAdjustAll.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuEditAdjustAllLeave, Me.menuEditAdjustAllDelete})
        Me.menuEditAdjustAll.Name = "menuEditAdjustAll"
        Me.menuEditAdjustAll.Size = New System.Drawing.Size(440, 22)
        Me.menuEditAdjustAll.Text = "Adjust &All Text"
        '
        'menuEditAdjustAllLeave
        '
        Me.menuEditAdjustAllLeave.Name = "menuEditAdjustAllLeave"
        Me.menuEditAdjustAllLeave.Size = New System.Drawing.Size(452, 22)
        Me.menuEditAdjustAllLeave.Text = "Adjust - &Keep Line Breaks"
        '
        'menuEditAdjustAllDelete
        '
        Me.menuEditAdjustAllDelete.Name = "menuEditAdjustAllDelete"
        Me.menuEditAdjustAllDelete.Size = New System.Drawing.Size(452, 22)
        Me.menuEditAdjustAllDelete.Text = "Adjust - &Delete Line Breaks"
        '
        'menuEditAdjustSelected
        '
        Me.menuEditAdjustSelected.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuEditAdjustSelectedLfLeave, Me.menuEditAdjustSelectedLfDelete})
        Me.menuEditAdjustSelected.Name = "menuEditAdjustSelected"
        Me.menuEditAdjustSelected.Size = New System.Drawing.Size(440, 22)
        Me.menuEditAdjustSelected.Text = "Adjust &Selected Text"
        '
        'menuEditAdjustSelectedLfLeave
        '
        Me.menuEditAdjustSelectedLfLeave.Name = "menuEditAdjustSelectedLfLeave"
        Me.menuEditAdjustSelectedLfLeave.Size = New System.Drawing.Size(452, 22)
        Me.menuEditAdjustSelectedLfLeave.Text = "Adjust - &Keep Line Breaks"
        '
        'menuEditAdjustSelectedLfDelete
        '
        Me.menuEditAdjustSelectedLfDelete.Name = "menuEditAdjustSelectedLfDelete"
        Me.menuEditAdjustSelectedLfDelete.Size = New System.Drawing.Size(452, 22)
        Me.menuEditAdjustSelectedLfDelete.Text = "Adjust - &Delete Line Breaks"
        '
        'menuMail
        '
        Me.menuMail.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuMailSaveSend, Me.menuMailSaveDraft, Me.menuMailLine1, Me.menuMailAttachFile, Me.menuMailOpenAttachment, Me.menuMailSaveAttachment, Me.menuMailDeleteAttachment, Me.menuMailLine2, Me.menuMailSgn, Me.menuMailSelectedSgn})
        Me.menuMail.Name = "menuMail"
        Me.menuMail.Size = New System.Drawing.Size(209, 20)
        Me.menuMail.Text = "&Mail"
        '
        'menuMailSaveSend
        '
        Me.menuMailSaveSend.Name = "menuMailSaveSend"
        Me.menuMailSaveSend.Size = New System.Drawing.Size(429, 22)
        Me.menuMailSaveSend.Text = "Save to &Send"
        '
        'menuMailSaveDraft
        '
        Me.menuMailSaveDraft.Name = "menuMailSaveDraft"
        Me.menuMailSaveDraft.Size = New System.Drawing.Size(429, 22)
        Me.menuMailSaveDraft.Text = "Save to &Draft"
        '
        'menuMailLine1
        '
        Me.menuMailLine1.Name = "menuMailLine1"
        Me.menuMailLine1.Size = New System.Drawing.Size(426, 6)
        '
        'menuMailAttachFile
        '
        Me.menuMailAttachFile.Name = "menuMailAttachFile"
        Me.menuMailAttachFile.Size = New System.Drawing.Size(429, 22)
        Me.menuMailAttachFile.Text = "&Attach Files"
        '
        'menuMailOpenAttachment
        '
        Me.menuMailOpenAttachment.Name = "menuMailOpenAttachment"
        Me.menuMailOpenAttachment.Size = New System.Drawing.Size(429, 22)
        Me.menuMailOpenAttachment.Text = "&Open Attachments"
        '
        'menuMailSaveAttachment
        '
        Me.menuMailSaveAttachment.Name = "menuMailSaveAttachment"
        Me.menuMailSaveAttachment.Size = New System.Drawing.Size(429, 22)
        Me.menuMailSaveAttachment.Text = "Sa&ve Attachments"
        '
        'menuMailDeleteAttachment
        '
        Me.menuMailDeleteAttachment.Name = "menuMailDeleteAttachment"
        Me.menuMailDeleteAttachment.Size = New System.Drawing.Size(429, 22)
        Me.menuMailDeleteAttachment.Text = "D&elete Attachments"
        '
        'menuMailLine2
        '
        Me.menuMailLine2.Name = "menuMailLine2"
        Me.menuMailLine2.Size = New System.Drawing.Size(426, 6)
        '
        'menuMailSgn
        '
        Me.menuMailSgn.Name = "menuMailSgn"
        Me.menuMailSgn.Size = New System.Drawing.Size(429, 22)
        Me.menuMailSgn.Text = "Add S&ignature"
        '
        'menuMailSelectedSgn
        '
        Me.menuMailSelectedSgn.Name = "menuMailSelectedSgn"
        Me.menuMailSelectedSgn.Size = New System.Drawing.Size(429, 22)
        Me.menuMailSelectedSgn.Text = "Add Se&lected Signature"
        '
        'menuTool
        '
        Me.menuTool.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuToolAddressBook})
        Me.menuTool.Name = "menuTool"
        Me.menuTool.Size = New System.Drawing.Size(215, 20)
        Me.menuTool.Text = "&Tools"
        '
        'menuToolAddressBook
        '
        Me.menuToolAddressBook.Name = "menuToolAddressBook"
        Me.menuToolAddressBook.Size = New System.Drawing.Size(332, 22)
        Me.menuToolAddressBook.Text = "&Address Book"
        '
        'toolStrip1
        '
        Me.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripButton1, Me.toolStripButton2, Me.toolStripSeparator1, Me.toolStripButton3, Me.toolStripSeparator2, Me.toolStripButton4, Me.toolStripButton5})
        Me.toolStrip1.Location = New System.Drawing.Point(0, 24)
        Me.toolStrip1.Name = "toolStrip1"
        Me.toolStrip1.Size = New System.Drawing.Size(742, 25)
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
        Me.toolStripButton1.Text = "Save to Send"
        '
        'toolStripButton2
        '
        Me.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton2.Image = CType(resources.GetObject("toolStripButton2.Image"), System.Drawing.Image)
        Me.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton2.Name = "toolStripButton2"
        Me.toolStripButton2.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton2.Text = "Save to Draft"
        '
        'toolStripSeparator1
        '
        Me.toolStripSeparator1.Name = "toolStripSeparator1"
        Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripButton3
        '
        Me.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton3.Image = CType(resources.GetObject("toolStripButton3.Image"), System.Drawing.Image)
        Me.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton3.Name = "toolStripButton3"
        Me.toolStripButton3.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton3.Text = "Attach File"
        '
        'toolStripSeparator2
        '
        Me.toolStripSeparator2.Name = "toolStripSeparator2"
        Me.toolStripSeparator2.Size = New System.Drawing.Size(6, 25)
        '
        'toolStripButton4
        '
        Me.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton4.Image = CType(resources.GetObject("toolStripButton4.Image"), System.Drawing.Image)
        Me.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton4.Name = "toolStripButton4"
        Me.toolStripButton4.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton4.Text = "Undo"
        '
        'toolStripButton5
        '
        Me.toolStripButton5.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.toolStripButton5.Image = CType(resources.GetObject("toolStripButton5.Image"), System.Drawing.Image)
        Me.toolStripButton5.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.toolStripButton5.Name = "toolStripButton5"
        Me.toolStripButton5.Size = New System.Drawing.Size(23, 22)
        Me.toolStripButton5.Text = "Redo"
        '
        'panel1
        '
        Me.panel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.panel1.Controls.Add(Me.richDisplayText)
        Me.panel1.Controls.Add(Me.listViewPartMessage)
        Me.panel1.Location = New System.Drawing.Point(2, 145)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(738, 369)
        Me.panel1.TabIndex = 10
        '
        'richDisplayText
        '
        Me.richDisplayText.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.richDisplayText.DetectUrls = False
        Me.richDisplayText.Location = New System.Drawing.Point(0, 0)
        Me.richDisplayText.Name = "richDisplayText"
        Me.richDisplayText.Size = New System.Drawing.Size(734, 328)
        Me.richDisplayText.TabIndex = 0
        Me.richDisplayText.Text = ""
        '
        'listViewPartMessage
        '
        Me.listViewPartMessage.AllowDrop = True
        Me.listViewPartMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control
        Me.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.listViewPartMessage.HideSelection = False
        Me.listViewPartMessage.Location = New System.Drawing.Point(0, 331)
        Me.listViewPartMessage.Name = "listViewPartMessage"
        Me.listViewPartMessage.Size = New System.Drawing.Size(734, 34)
        Me.listViewPartMessage.SmallImageList = Me.imageListPartMessage
        Me.listViewPartMessage.TabIndex = 1
        Me.listViewPartMessage.UseCompatibleStateImageBehavior = False
        Me.listViewPartMessage.View = System.Windows.Forms.View.List
        '
        'imageListPartMessage
        '
        Me.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListPartMessage.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent
        '
        'textTo
        '
        Me.textTo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textTo.Location = New System.Drawing.Point(60, 53)
        Me.textTo.Name = "textTo"
        Me.textTo.Size = New System.Drawing.Size(679, 19)
        Me.textTo.TabIndex = 3
        '
        'buttonTo
        '
        Me.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonTo.Location = New System.Drawing.Point(3, 53)
        Me.buttonTo.Name = "buttonTo"
        Me.buttonTo.Size = New System.Drawing.Size(54, 19)
        Me.buttonTo.TabIndex = 2
        Me.buttonTo.Text = "To"
        '
        'textCc
        '
        Me.textCc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textCc.Location = New System.Drawing.Point(60, 76)
        Me.textCc.Name = "textCc"
        Me.textCc.Size = New System.Drawing.Size(679, 19)
        Me.textCc.TabIndex = 5
        '
        'textBcc
        '
        Me.textBcc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textBcc.Location = New System.Drawing.Point(60, 99)
        Me.textBcc.Name = "textBcc"
        Me.textBcc.Size = New System.Drawing.Size(679, 19)
        Me.textBcc.TabIndex = 7
        '
        'textSubject
        '
        Me.textSubject.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textSubject.Location = New System.Drawing.Point(60, 122)
        Me.textSubject.Name = "textSubject"
        Me.textSubject.Size = New System.Drawing.Size(679, 19)
        Me.textSubject.TabIndex = 9
        '
        'labelSubject
        '
        Me.labelSubject.Location = New System.Drawing.Point(3, 121)
        Me.labelSubject.Name = "labelSubject"
        Me.labelSubject.Size = New System.Drawing.Size(54, 19)
        Me.labelSubject.TabIndex = 8
        Me.labelSubject.Text = "Subject"
        Me.labelSubject.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'buttonCc
        '
        Me.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCc.Location = New System.Drawing.Point(3, 76)
        Me.buttonCc.Name = "buttonCc"
        Me.buttonCc.Size = New System.Drawing.Size(54, 19)
        Me.buttonCc.TabIndex = 4
        Me.buttonCc.Text = "Cc"
        '
        'buttonBcc
        '
        Me.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonBcc.Location = New System.Drawing.Point(3, 99)
        Me.buttonBcc.Name = "buttonBcc"
        Me.buttonBcc.Size = New System.Drawing.Size(54, 19)
        Me.buttonBcc.TabIndex = 6
        Me.buttonBcc.Text = "Bcc"
        '
        'FormMailEdit
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(742, 516)
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.textTo)
        Me.Controls.Add(Me.buttonTo)
        Me.Controls.Add(Me.textCc)
        Me.Controls.Add(Me.textBcc)
        Me.Controls.Add(Me.textSubject)
        Me.Controls.Add(Me.labelSubject)
        Me.Controls.Add(Me.buttonCc)
        Me.Controls.Add(Me.buttonBcc)
        Me.Controls.Add(Me.toolStrip1)
        Me.Controls.Add(Me.menuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MainMenuStrip = Me.menuStrip1
        Me.Name = "FormMailEdit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Mail Edit"
        Me.menuStrip1.ResumeLayout(False)
        Me.menuStrip1.PerformLayout()
        Me.toolStrip1.ResumeLayout(False)
        Me.toolStrip1.PerformLayout()
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Private menuStrip1 As System.Windows.Forms.MenuStrip
    Private menuFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuFileClose As System.Windows.Forms.ToolStripMenuItem
    Private menuEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditUndo As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditRedo As System.Windows.Forms.ToolStripMenuItem
    Private menuEditLine1 As System.Windows.Forms.ToolStripSeparator
    Private menuEditAdjustAll As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditAdjustAllLeave As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditAdjustAllDelete As System.Windows.Forms.ToolStripMenuItem
    Private menuEditAdjustSelected As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditAdjustSelectedLfLeave As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuEditAdjustSelectedLfDelete As System.Windows.Forms.ToolStripMenuItem
    Private menuMail As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents toolStrip1 As System.Windows.Forms.ToolStrip
    Private WithEvents menuMailSaveSend As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuMailSaveDraft As System.Windows.Forms.ToolStripMenuItem
    Private menuMailLine1 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents menuMailAttachFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuMailOpenAttachment As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuMailSaveAttachment As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuMailDeleteAttachment As System.Windows.Forms.ToolStripMenuItem
    Private menuMailLine2 As System.Windows.Forms.ToolStripSeparator
    Private WithEvents menuMailSgn As System.Windows.Forms.ToolStripMenuItem
    Private menuMailSelectedSgn As System.Windows.Forms.ToolStripMenuItem
    Private menuTool As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents menuToolAddressBook As System.Windows.Forms.ToolStripMenuItem
    Private toolStripButton1 As System.Windows.Forms.ToolStripButton
    Private toolStripButton2 As System.Windows.Forms.ToolStripButton
    Private toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Private toolStripButton3 As System.Windows.Forms.ToolStripButton
    Private toolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Private toolStripButton4 As System.Windows.Forms.ToolStripButton
    Private toolStripButton5 As System.Windows.Forms.ToolStripButton
    Private panel1 As System.Windows.Forms.Panel
    Private richDisplayText As System.Windows.Forms.RichTextBox
    Private WithEvents listViewPartMessage As System.Windows.Forms.ListView
    Private WithEvents textTo As System.Windows.Forms.TextBox
    Private WithEvents buttonTo As System.Windows.Forms.Button
    Private WithEvents textCc As System.Windows.Forms.TextBox
    Private WithEvents textBcc As System.Windows.Forms.TextBox
    Private textSubject As System.Windows.Forms.TextBox
    Private labelSubject As System.Windows.Forms.Label
    Private WithEvents buttonCc As System.Windows.Forms.Button
    Private WithEvents buttonBcc As System.Windows.Forms.Button
    Private imageListPartMessage As System.Windows.Forms.ImageList

End Class
End Namespace
