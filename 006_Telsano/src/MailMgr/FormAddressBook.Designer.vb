Namespace MailMgr
Partial Class FormAddressBook
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private WithEvents menuAddressInput As System.Windows.Forms.MenuItem
    Private WithEvents toolBar1 As System.Windows.Forms.ToolBar
    Private toolBarButton1 As System.Windows.Forms.ToolBarButton
    Private toolBarButton2 As System.Windows.Forms.ToolBarButton
    Private toolBarButton3 As System.Windows.Forms.ToolBarButton
    Private toolBarButton4 As System.Windows.Forms.ToolBarButton
    Private imageListToolBar As System.Windows.Forms.ImageList
    Private toolBarButton5 As System.Windows.Forms.ToolBarButton
    Private radioStyle1 As System.Windows.Forms.RadioButton
    Private radioStyle2 As System.Windows.Forms.RadioButton
    Private radioTo As System.Windows.Forms.RadioButton
    Private radioCc As System.Windows.Forms.RadioButton
    Private radioBcc As System.Windows.Forms.RadioButton
    Private mainMenu1 As System.Windows.Forms.MainMenu
    Private menuFile As System.Windows.Forms.MenuItem
    Private menuFileLine1 As System.Windows.Forms.MenuItem
    Private menuAddress As System.Windows.Forms.MenuItem
    Private menuAddressLine1 As System.Windows.Forms.MenuItem
    Private menuAddressLine2 As System.Windows.Forms.MenuItem
    Private panel1 As System.Windows.Forms.Panel
    Private labelStyle As System.Windows.Forms.Label
    Private WithEvents menuFileClose As System.Windows.Forms.MenuItem
    Private WithEvents menuAddressDelete As System.Windows.Forms.MenuItem
    Private WithEvents menuAddressBcc As System.Windows.Forms.MenuItem
    Private WithEvents menuFileExport As System.Windows.Forms.MenuItem
    Private WithEvents listViewAddress As System.Windows.Forms.ListView
    Private WithEvents listBoxTo As System.Windows.Forms.ListBox
    Private WithEvents menuAddressAdd As System.Windows.Forms.MenuItem
    Private WithEvents menuAddressCc As System.Windows.Forms.MenuItem
    Private WithEvents listBoxCc As System.Windows.Forms.ListBox
    Private WithEvents listBoxBcc As System.Windows.Forms.ListBox
    Private WithEvents menuFileImport As System.Windows.Forms.MenuItem
    Private WithEvents buttonTo As System.Windows.Forms.Button
    Private WithEvents menuAddressTo As System.Windows.Forms.MenuItem
    Private WithEvents buttonCc As System.Windows.Forms.Button
    Private WithEvents buttonBcc As System.Windows.Forms.Button
    Private WithEvents menuAddressEdit As System.Windows.Forms.MenuItem
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(FormAddressBook))
        Me.listViewAddress = New System.Windows.Forms.ListView
        Me.listBoxTo = New System.Windows.Forms.ListBox
        Me.listBoxCc = New System.Windows.Forms.ListBox
        Me.listBoxBcc = New System.Windows.Forms.ListBox
        Me.buttonTo = New System.Windows.Forms.Button
        Me.buttonCc = New System.Windows.Forms.Button
        Me.buttonBcc = New System.Windows.Forms.Button
        Me.toolBar1 = New System.Windows.Forms.ToolBar
        Me.toolBarButton1 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton2 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton3 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton4 = New System.Windows.Forms.ToolBarButton
        Me.toolBarButton5 = New System.Windows.Forms.ToolBarButton
        Me.imageListToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.radioStyle1 = New System.Windows.Forms.RadioButton
        Me.radioStyle2 = New System.Windows.Forms.RadioButton
        Me.radioTo = New System.Windows.Forms.RadioButton
        Me.radioCc = New System.Windows.Forms.RadioButton
        Me.radioBcc = New System.Windows.Forms.RadioButton
        Me.mainMenu1 = New System.Windows.Forms.MainMenu
        Me.menuFile = New System.Windows.Forms.MenuItem
        Me.menuFileImport = New System.Windows.Forms.MenuItem
        Me.menuFileExport = New System.Windows.Forms.MenuItem
        Me.menuFileLine1 = New System.Windows.Forms.MenuItem
        Me.menuFileClose = New System.Windows.Forms.MenuItem
        Me.menuAddress = New System.Windows.Forms.MenuItem
        Me.menuAddressAdd = New System.Windows.Forms.MenuItem
        Me.menuAddressDelete = New System.Windows.Forms.MenuItem
        Me.menuAddressEdit = New System.Windows.Forms.MenuItem
        Me.menuAddressLine1 = New System.Windows.Forms.MenuItem
        Me.menuAddressTo = New System.Windows.Forms.MenuItem
        Me.menuAddressCc = New System.Windows.Forms.MenuItem
        Me.menuAddressBcc = New System.Windows.Forms.MenuItem
        Me.menuAddressLine2 = New System.Windows.Forms.MenuItem
        Me.menuAddressInput = New System.Windows.Forms.MenuItem
        Me.panel1 = New System.Windows.Forms.Panel
        Me.labelStyle = New System.Windows.Forms.Label
        Me.panel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'listViewAddress
        '
        Me.listViewAddress.Font = New System.Drawing.Font("MS UI Gothic", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(128, Byte))
        Me.listViewAddress.FullRowSelect = True
        Me.listViewAddress.HideSelection = False
        Me.listViewAddress.Location = New System.Drawing.Point(5, 28)
        Me.listViewAddress.Name = "listViewAddress"
        Me.listViewAddress.Size = New System.Drawing.Size(310, 458)
        Me.listViewAddress.TabIndex = 2
        Me.listViewAddress.View = System.Windows.Forms.View.Details
        '
        'listBoxTo
        '
        Me.listBoxTo.ItemHeight = 12
        Me.listBoxTo.Location = New System.Drawing.Point(405, 28)
        Me.listBoxTo.Name = "listBoxTo"
        Me.listBoxTo.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listBoxTo.Size = New System.Drawing.Size(310, 148)
        Me.listBoxTo.TabIndex = 9
        '
        'listBoxCc
        '
        Me.listBoxCc.ItemHeight = 12
        Me.listBoxCc.Location = New System.Drawing.Point(405, 183)
        Me.listBoxCc.Name = "listBoxCc"
        Me.listBoxCc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listBoxCc.Size = New System.Drawing.Size(310, 148)
        Me.listBoxCc.TabIndex = 10
        '
        'listBoxBcc
        '
        Me.listBoxBcc.ItemHeight = 12
        Me.listBoxBcc.Location = New System.Drawing.Point(405, 338)
        Me.listBoxBcc.Name = "listBoxBcc"
        Me.listBoxBcc.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.listBoxBcc.Size = New System.Drawing.Size(310, 148)
        Me.listBoxBcc.TabIndex = 11
        '
        'buttonTo
        '
        Me.buttonTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonTo.Location = New System.Drawing.Point(340, 91)
        Me.buttonTo.Name = "buttonTo"
        Me.buttonTo.Size = New System.Drawing.Size(55, 23)
        Me.buttonTo.TabIndex = 6
        Me.buttonTo.Text = "To >"
        '
        'buttonCc
        '
        Me.buttonCc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCc.Location = New System.Drawing.Point(340, 246)
        Me.buttonCc.Name = "buttonCc"
        Me.buttonCc.Size = New System.Drawing.Size(55, 23)
        Me.buttonCc.TabIndex = 7
        Me.buttonCc.Text = "Cc >"
        '
        'buttonBcc
        '
        Me.buttonBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonBcc.Location = New System.Drawing.Point(340, 401)
        Me.buttonBcc.Name = "buttonBcc"
        Me.buttonBcc.Size = New System.Drawing.Size(55, 23)
        Me.buttonBcc.TabIndex = 8
        Me.buttonBcc.Text = "Bcc >"
        '
        'toolBar1
        '
        Me.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat
        Me.toolBar1.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.toolBarButton1, Me.toolBarButton2, Me.toolBarButton3, Me.toolBarButton4, Me.toolBarButton5})
        Me.toolBar1.DropDownArrows = True
        Me.toolBar1.ImageList = Me.imageListToolBar
        Me.toolBar1.Name = "toolBar1"
        Me.toolBar1.ShowToolTips = True
        Me.toolBar1.Size = New System.Drawing.Size(720, 25)
        Me.toolBar1.TabIndex = 0
        Me.toolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right
        '
        'toolBarButton1
        '
        Me.toolBarButton1.ImageIndex = 0
        Me.toolBarButton1.Text = "Input to Mail"
        '
        'toolBarButton2
        '
        Me.toolBarButton2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'toolBarButton3
        '
        Me.toolBarButton3.ImageIndex = 1
        Me.toolBarButton3.ToolTipText = "Add"
        '
        'toolBarButton4
        '
        Me.toolBarButton4.ImageIndex = 2
        Me.toolBarButton4.ToolTipText = "Delete"
        '
        'toolBarButton5
        '
        Me.toolBarButton5.ImageIndex = 3
        Me.toolBarButton5.ToolTipText = "Edit"
        '
        'imageListToolBar
        '
        Me.imageListToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        Me.imageListToolBar.ImageSize = New System.Drawing.Size(16, 16)
        Me.imageListToolBar.ImageStream = CType(resources.GetObject("imageListToolBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imageListToolBar.TransparentColor = System.Drawing.Color.Transparent
        '
        'radioStyle1
        '
        Me.radioStyle1.Checked = True
        Me.radioStyle1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioStyle1.Location = New System.Drawing.Point(50, 0)
        Me.radioStyle1.Name = "radioStyle1"
        Me.radioStyle1.Size = New System.Drawing.Size(160, 19)
        Me.radioStyle1.TabIndex = 1
        Me.radioStyle1.TabStop = True
        Me.radioStyle1.Text = "Name <user@host.domain>"
        '
        'radioStyle2
        '
        Me.radioStyle2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioStyle2.Location = New System.Drawing.Point(210, 0)
        Me.radioStyle2.Name = "radioStyle2"
        Me.radioStyle2.Size = New System.Drawing.Size(115, 19)
        Me.radioStyle2.TabIndex = 2
        Me.radioStyle2.Text = "user@host.domain"
        '
        'radioTo
        '
        Me.radioTo.Checked = True
        Me.radioTo.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioTo.Location = New System.Drawing.Point(323, 91)
        Me.radioTo.Name = "radioTo"
        Me.radioTo.Size = New System.Drawing.Size(12, 23)
        Me.radioTo.TabIndex = 3
        Me.radioTo.TabStop = True
        '
        'radioCc
        '
        Me.radioCc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioCc.Location = New System.Drawing.Point(323, 246)
        Me.radioCc.Name = "radioCc"
        Me.radioCc.Size = New System.Drawing.Size(12, 23)
        Me.radioCc.TabIndex = 4
        '
        'radioBcc
        '
        Me.radioBcc.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioBcc.Location = New System.Drawing.Point(323, 401)
        Me.radioBcc.Name = "radioBcc"
        Me.radioBcc.Size = New System.Drawing.Size(12, 23)
        Me.radioBcc.TabIndex = 5
        '
        'mainMenu1
        '
        Me.mainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFile, Me.menuAddress})
        '
        'menuFile
        '
        Me.menuFile.Index = 0
        Me.menuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuFileImport, Me.menuFileExport, Me.menuFileLine1, Me.menuFileClose})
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
        'menuFileClose
        '
        Me.menuFileClose.Index = 3
        Me.menuFileClose.Text = "&Close"
        '
        'menuAddress
        '
        Me.menuAddress.Index = 1
        Me.menuAddress.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.menuAddressAdd, Me.menuAddressDelete, Me.menuAddressEdit, Me.menuAddressLine1, Me.menuAddressTo, Me.menuAddressCc, Me.menuAddressBcc, Me.menuAddressLine2, Me.menuAddressInput})
        Me.menuAddress.Text = "&Address"
        '
        'menuAddressAdd
        '
        Me.menuAddressAdd.Index = 0
        Me.menuAddressAdd.Text = "&Add"
        '
        'menuAddressDelete
        '
        Me.menuAddressDelete.Index = 1
        Me.menuAddressDelete.Text = "&Delete"
        '
        'menuAddressEdit
        '
        Me.menuAddressEdit.Index = 2
        Me.menuAddressEdit.Text = "&Edit"
        '
        'menuAddressLine1
        '
        Me.menuAddressLine1.Index = 3
        Me.menuAddressLine1.Text = "-"
        '
        'menuAddressTo
        '
        Me.menuAddressTo.Index = 4
        Me.menuAddressTo.Text = "Copy to &To Section"
        '
        'menuAddressCc
        '
        Me.menuAddressCc.Index = 5
        Me.menuAddressCc.Text = "Copy to &Cc Section"
        '
        'menuAddressBcc
        '
        Me.menuAddressBcc.Index = 6
        Me.menuAddressBcc.Text = "Copy to &Bcc Section"
        '
        'menuAddressLine2
        '
        Me.menuAddressLine2.Index = 7
        Me.menuAddressLine2.Text = "-"
        '
        'menuAddressInput
        '
        Me.menuAddressInput.Index = 8
        Me.menuAddressInput.Text = "&Input to Mail"
        '
        'panel1
        '
        Me.panel1.Controls.AddRange(New System.Windows.Forms.Control() {Me.labelStyle, Me.radioStyle1, Me.radioStyle2})
        Me.panel1.Location = New System.Drawing.Point(395, 5)
        Me.panel1.Name = "panel1"
        Me.panel1.Size = New System.Drawing.Size(325, 20)
        Me.panel1.TabIndex = 1
        '
        'labelStyle
        '
        Me.labelStyle.Name = "labelStyle"
        Me.labelStyle.Size = New System.Drawing.Size(50, 19)
        Me.labelStyle.TabIndex = 0
        Me.labelStyle.Text = "Format"
        Me.labelStyle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'FormAddressBook
        '
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(720, 492)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.panel1, Me.radioTo, Me.buttonTo, Me.listBoxBcc, Me.listBoxCc, Me.listBoxTo, Me.listViewAddress, Me.buttonCc, Me.buttonBcc, Me.toolBar1, Me.radioCc, Me.radioBcc})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.mainMenu1
        Me.Name = "FormAddressBook"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Address Book"
        Me.panel1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
End Namespace
