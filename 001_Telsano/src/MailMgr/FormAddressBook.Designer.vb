Imports System.ComponentModel

Namespace MailMgr
   Partial Class FormAddressBook
      Inherits System.Windows.Forms.Form

      Private components As IContainer = Nothing
      Private menuStrip1 As System.Windows.Forms.MenuStrip
      Private menuFile As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuFileImport As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuFileExport As System.Windows.Forms.ToolStripMenuItem
      Private menuFileLine1 As System.Windows.Forms.ToolStripSeparator
      Private WithEvents menuFileClose As System.Windows.Forms.ToolStripMenuItem
      Private menuAddress As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuAddressAdd As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuAddressDelete As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuAddressEdit As System.Windows.Forms.ToolStripMenuItem
      Private menuAddressLine1 As System.Windows.Forms.ToolStripSeparator
      Private WithEvents menuAddressTo As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuAddressCc As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents menuAddressBcc As System.Windows.Forms.ToolStripMenuItem
      Private menuAddressLine2 As System.Windows.Forms.ToolStripSeparator
      Private WithEvents menuAddressInput As System.Windows.Forms.ToolStripMenuItem
      Private WithEvents toolStrip1 As System.Windows.Forms.ToolStrip
      Private toolStripButton1 As System.Windows.Forms.ToolStripButton
      Private toolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
      Private toolStripButton2 As System.Windows.Forms.ToolStripButton
      Private toolStripButton3 As System.Windows.Forms.ToolStripButton
      Private toolStripButton4 As System.Windows.Forms.ToolStripButton
      Private radioTo As System.Windows.Forms.RadioButton
      Private WithEvents buttonTo As System.Windows.Forms.Button
      Private WithEvents listBoxBcc As System.Windows.Forms.ListBox
      Private WithEvents listBoxCc As System.Windows.Forms.ListBox
      Private WithEvents listBoxTo As System.Windows.Forms.ListBox
      Private WithEvents listViewAddress As System.Windows.Forms.ListView
      Private WithEvents buttonCc As System.Windows.Forms.Button
      Private WithEvents buttonBcc As System.Windows.Forms.Button
      Private radioCc As System.Windows.Forms.RadioButton
      Private radioBcc As System.Windows.Forms.RadioButton
      Private toolStripLabel1 As System.Windows.Forms.ToolStripLabel
      Private toolStripComboBox1 As System.Windows.Forms.ToolStripComboBox

      ' Dispose
      Protected Overrides Sub Dispose(ByVal disposing As Boolean)
         If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
         End If
         MyBase.Dispose(disposing)
      End Sub

#Region "Windows Form Designer generated code"

      ' This method is required for Windows Forms designer support.
      ' Do not change the method contents inside the source code editor. The Forms designer might
      ' not be able to load this method if it was changed manually.
      Private Sub InitializeComponent()
         Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(FormAddressBook))
         Me.menuStrip1 = New System.Windows.Forms.MenuStrip
         Me.menuFile = New System.Windows.Forms.ToolStripMenuItem
         Me.menuFileImport = New System.Windows.Forms.ToolStripMenuItem
         Me.menuFileExport = New System.Windows.Forms.ToolStripMenuItem
         Me.menuFileLine1 = New System.Windows.Forms.ToolStripSeparator
         Me.menuFileClose = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddress = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressAdd = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressDelete = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressEdit = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressLine1 = New System.Windows.Forms.ToolStripSeparator
         Me.menuAddressTo = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressCc = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressBcc = New System.Windows.Forms.ToolStripMenuItem
         Me.menuAddressLine2 = New System.Windows.Forms.ToolStripSeparator
         Me.menuAddressInput = New System.Windows.Forms.ToolStripMenuItem
         Me.toolStrip1 = New System.Windows.Forms.ToolStrip
         Me.toolStripButton1 = New System.Windows.Forms.ToolStripButton
         Me.toolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator
         Me.toolStripButton2 = New System.Windows.Forms.ToolStripButton
         Me.toolStripButton3 = New System.Windows.Forms.ToolStripButton
         Me.toolStripButton4 = New System.Windows.Forms.ToolStripButton
         Me.toolStripComboBox1 = New System.Windows.Forms.ToolStripComboBox
         Me.toolStripLabel1 = New System.Windows.Forms.ToolStripLabel
         Me.radioTo = New System.Windows.Forms.RadioButton
         Me.buttonTo = New System.Windows.Forms.Button
         Me.listBoxBcc = New System.Windows.Forms.ListBox
         Me.listBoxCc = New System.Windows.Forms.ListBox
         Me.listBoxTo = New System.Windows.Forms.ListBox
         Me.listViewAddress = New System.Windows.Forms.ListView
         Me.buttonCc = New System.Windows.Forms.Button
         Me.buttonBcc = New System.Windows.Forms.Button
         Me.radioCc = New System.Windows.Forms.RadioButton
         Me.radioBcc = New System.Windows.Forms.RadioButton
         Me.menuStrip1.SuspendLayout()
         Me.toolStrip1.SuspendLayout()
         Me.SuspendLayout()
         '
         'menuStrip1
         '
         Me.menuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFile, Me.menuAddress})
         Me.menuStrip1.Location = New System.Drawing.Point(0, 0)
         Me.menuStrip1.Name = "menuStrip1"
         Me.menuStrip1.Size = New System.Drawing.Size(720, 24)
         Me.menuStrip1.TabIndex = 0
         Me.menuStrip1.Text = "menuStrip1"
         '
         'menuFile
         '
         Me.menuFile.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuFileImport, Me.menuFileExport, Me.menuFileLine1, Me.menuFileClose})
         Me.menuFile.Name = "menuFile"
         Me.menuFile.Size = New System.Drawing.Size(211, 20)
         Me.menuFile.Text = "&File"
         '
         'menuFileImport
         '
         Me.menuFileImport.Name = "menuFileImport"
         Me.menuFileImport.Size = New System.Drawing.Size(298, 22)
         Me.menuFileImport.Text = "&Import"
         '
         'menuFileExport
         '
         Me.menuFileExport.Name = "menuFileExport"
         Me.menuFileExport.Size = New System.Drawing.Size(298, 22)
         Me.menuFileExport.Text = "&Export"
         '
         'menuFileLine1
         '
         Me.menuFileLine1.Name = "menuFileLine1"
         Me.menuFileLine1.Size = New System.Drawing.Size(295, 6)
         '
         'menuFileClose
         '
         Me.menuFileClose.Name = "menuFileClose"
         Me.menuFileClose.Size = New System.Drawing.Size(298, 22)
         Me.menuFileClose.Text = "&Close"
         '
         'menuAddress
         '
         Me.menuAddress.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.menuAddressAdd, Me.menuAddressDelete, Me.menuAddressEdit, Me.menuAddressLine1, Me.menuAddressTo, Me.menuAddressCc, Me.menuAddressBcc, Me.menuAddressLine2, Me.menuAddressInput})
         Me.menuAddress.Name = "menuAddress"
         Me.menuAddress.Size = New System.Drawing.Size(237, 20)
         Me.menuAddress.Text = "&Address"
         '
         'menuAddressAdd
         '
         Me.menuAddressAdd.Name = "menuAddressAdd"
         Me.menuAddressAdd.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressAdd.Text = "&Add"
         '
         'menuAddressDelete
         '
         Me.menuAddressDelete.Name = "menuAddressDelete"
         Me.menuAddressDelete.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressDelete.Text = "&Delete"
         '
         'menuAddressEdit
         '
         Me.menuAddressEdit.Name = "menuAddressEdit"
         Me.menuAddressEdit.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressEdit.Text = "&Edit"
         '
         'menuAddressLine1
         '
         Me.menuAddressLine1.Name = "menuAddressLine1"
         Me.menuAddressLine1.Size = New System.Drawing.Size(383, 6)
         '
         'menuAddressTo
         '
         Me.menuAddressTo.Name = "menuAddressTo"
         Me.menuAddressTo.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressTo.Text = "Copy to &To Section"
         '
         'menuAddressCc
         '
         Me.menuAddressCc.Name = "menuAddressCc"
         Me.menuAddressCc.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressCc.Text = "Copy to &Cc Section"
         '
         'menuAddressBcc
         '
         Me.menuAddressBcc.Name = "menuAddressBcc"
         Me.menuAddressBcc.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressBcc.Text = "Copy to &Bcc Section"
         '
         'menuAddressLine2
         '
         Me.menuAddressLine2.Name = "menuAddressLine2"
         Me.menuAddressLine2.Size = New System.Drawing.Size(383, 6)
         '
         'menuAddressInput
         '
         Me.menuAddressInput.Name = "menuAddressInput"
         Me.menuAddressInput.Size = New System.Drawing.Size(386, 22)
         Me.menuAddressInput.Text = "&Input to Mail"
         '
         'toolStrip1
         '
         Me.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
         Me.toolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.toolStripButton1, Me.toolStripSeparator1, Me.toolStripButton2, Me.toolStripButton3, Me.toolStripButton4, Me.toolStripComboBox1, Me.toolStripLabel1})
         Me.toolStrip1.Location = New System.Drawing.Point(0, 24)
         Me.toolStrip1.Name = "toolStrip1"
         Me.toolStrip1.Size = New System.Drawing.Size(720, 25)
         Me.toolStrip1.TabIndex = 1
         Me.toolStrip1.Text = "toolStrip1"
         '
         'toolStripButton1
         '
         Me.toolStripButton1.Image = CType(resources.GetObject("toolStripButton1.Image"), System.Drawing.Image)
         Me.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta
         Me.toolStripButton1.Name = "toolStripButton1"
         Me.toolStripButton1.Size = New System.Drawing.Size(252, 22)
         Me.toolStripButton1.Text = "Input to Mail"
         '
         'toolStripSeparator1
         '
         Me.toolStripSeparator1.Name = "toolStripSeparator1"
         Me.toolStripSeparator1.Size = New System.Drawing.Size(6, 25)
         '
         'toolStripButton2
         '
         Me.toolStripButton2.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
         Me.toolStripButton2.Image = CType(resources.GetObject("toolStripButton2.Image"), System.Drawing.Image)
         Me.toolStripButton2.ImageTransparentColor = System.Drawing.Color.Magenta
         Me.toolStripButton2.Name = "toolStripButton2"
         Me.toolStripButton2.Size = New System.Drawing.Size(23, 22)
         Me.toolStripButton2.Text = "Add"
         '
         'toolStripButton3
         '
         Me.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
         Me.toolStripButton3.Image = CType(resources.GetObject("toolStripButton3.Image"), System.Drawing.Image)
         Me.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta
         Me.toolStripButton3.Name = "toolStripButton3"
         Me.toolStripButton3.Size = New System.Drawing.Size(23, 22)
         Me.toolStripButton3.Text = "Delete"
         '
         'toolStripButton4
         '
         Me.toolStripButton4.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
         Me.toolStripButton4.Image = CType(resources.GetObject("toolStripButton4.Image"), System.Drawing.Image)
         Me.toolStripButton4.ImageTransparentColor = System.Drawing.Color.Magenta
         Me.toolStripButton4.Name = "toolStripButton4"
         Me.toolStripButton4.Size = New System.Drawing.Size(23, 22)
         Me.toolStripButton4.Text = "Edit"
         '
         'toolStripComboBox1
         '
         Me.toolStripComboBox1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
         Me.toolStripComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
         Me.toolStripComboBox1.DropDownWidth = 180
         Me.toolStripComboBox1.Items.AddRange(New Object() {"Name <user@host.domain>", "user@host.domain"})
         Me.toolStripComboBox1.Name = "toolStripComboBox1"
         Me.toolStripComboBox1.Size = New System.Drawing.Size(180, 25)
         '
         'toolStripLabel1
         '
         Me.toolStripLabel1.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
         Me.toolStripLabel1.Name = "toolStripLabel1"
         Me.toolStripLabel1.Size = New System.Drawing.Size(175, 22)
         Me.toolStripLabel1.Text = "Format "
         '
         'radioTo
         '
         Me.radioTo.Checked = True
         Me.radioTo.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.radioTo.Location = New System.Drawing.Point(323, 118)
         Me.radioTo.Name = "radioTo"
         Me.radioTo.Size = New System.Drawing.Size(12, 23)
         Me.radioTo.TabIndex = 3
         Me.radioTo.TabStop = True
         '
         'buttonTo
         '
         Me.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.buttonTo.Location = New System.Drawing.Point(340, 118)
         Me.buttonTo.Name = "buttonTo"
         Me.buttonTo.Size = New System.Drawing.Size(55, 23)
         Me.buttonTo.TabIndex = 4
         Me.buttonTo.Text = "To >"
         '
         'listBoxBcc
         '
         Me.listBoxBcc.ItemHeight = 12
         Me.listBoxBcc.Location = New System.Drawing.Point(405, 365)
         Me.listBoxBcc.Name = "listBoxBcc"
         Me.listBoxBcc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
         Me.listBoxBcc.Size = New System.Drawing.Size(310, 148)
         Me.listBoxBcc.TabIndex = 11
         '
         'listBoxCc
         '
         Me.listBoxCc.ItemHeight = 12
         Me.listBoxCc.Location = New System.Drawing.Point(405, 210)
         Me.listBoxCc.Name = "listBoxCc"
         Me.listBoxCc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
         Me.listBoxCc.Size = New System.Drawing.Size(310, 148)
         Me.listBoxCc.TabIndex = 10
         '
         'listBoxTo
         '
         Me.listBoxTo.ItemHeight = 12
         Me.listBoxTo.Location = New System.Drawing.Point(405, 55)
         Me.listBoxTo.Name = "listBoxTo"
         Me.listBoxTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
         Me.listBoxTo.Size = New System.Drawing.Size(310, 148)
         Me.listBoxTo.TabIndex = 9
         '
         'listViewAddress
         '
         Me.listViewAddress.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
         Me.listViewAddress.FullRowSelect = True
         Me.listViewAddress.HideSelection = False
         Me.listViewAddress.Location = New System.Drawing.Point(5, 55)
         Me.listViewAddress.Name = "listViewAddress"
         Me.listViewAddress.Size = New System.Drawing.Size(310, 458)
         Me.listViewAddress.TabIndex = 2
         Me.listViewAddress.UseCompatibleStateImageBehavior = False
         Me.listViewAddress.View = System.Windows.Forms.View.Details
         '
         'buttonCc
         '
         Me.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.buttonCc.Location = New System.Drawing.Point(340, 273)
         Me.buttonCc.Name = "buttonCc"
         Me.buttonCc.Size = New System.Drawing.Size(55, 23)
         Me.buttonCc.TabIndex = 6
         Me.buttonCc.Text = "Cc >"
         '
         'buttonBcc
         '
         Me.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.buttonBcc.Location = New System.Drawing.Point(340, 428)
         Me.buttonBcc.Name = "buttonBcc"
         Me.buttonBcc.Size = New System.Drawing.Size(55, 23)
         Me.buttonBcc.TabIndex = 8
         Me.buttonBcc.Text = "Bcc >"
         '
         'radioCc
         '
         Me.radioCc.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.radioCc.Location = New System.Drawing.Point(323, 273)
         Me.radioCc.Name = "radioCc"
         Me.radioCc.Size = New System.Drawing.Size(12, 23)
         Me.radioCc.TabIndex = 5
         '
         'radioBcc
         '
         Me.radioBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
         Me.radioBcc.Location = New System.Drawing.Point(323, 428)
         Me.radioBcc.Name = "radioBcc"
         Me.radioBcc.Size = New System.Drawing.Size(12, 23)
         Me.radioBcc.TabIndex = 7
         '
         'FormAddressBook
         '
         Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
         Me.ClientSize = New System.Drawing.Size(720, 518)
         Me.Controls.Add(Me.radioTo)
         Me.Controls.Add(Me.buttonTo)
         Me.Controls.Add(Me.listBoxBcc)
         Me.Controls.Add(Me.listBoxCc)
         Me.Controls.Add(Me.listBoxTo)
         Me.Controls.Add(Me.listViewAddress)
         Me.Controls.Add(Me.buttonCc)
         Me.Controls.Add(Me.buttonBcc)
         Me.Controls.Add(Me.radioCc)
         Me.Controls.Add(Me.radioBcc)
         Me.Controls.Add(Me.toolStrip1)
         Me.Controls.Add(Me.menuStrip1)
         Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
         Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
         Me.MainMenuStrip = Me.menuStrip1
         Me.MaximizeBox = False
         Me.Name = "FormAddressBook"
         Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
         Me.Text = "Address Book"
         Me.menuStrip1.ResumeLayout(False)
         Me.menuStrip1.PerformLayout()
         Me.toolStrip1.ResumeLayout(False)
         Me.toolStrip1.PerformLayout()
         Me.ResumeLayout(False)
         Me.PerformLayout()

      End Sub

#End Region
   End Class
End Namespace
