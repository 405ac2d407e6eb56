Namespace MailMgr
Partial Class FormDlgSetup
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.label15 = New System.Windows.Forms.Label
        Me.comboAttachmentEncoding = New System.Windows.Forms.ComboBox
        Me.tabPage4 = New System.Windows.Forms.TabPage
        Me.groupBox4_2 = New System.Windows.Forms.GroupBox
        Me.comboParameterEncoding = New System.Windows.Forms.ComboBox
        Me.comboFieldEncoding = New System.Windows.Forms.ComboBox
        Me.label14 = New System.Windows.Forms.Label
        Me.label13 = New System.Windows.Forms.Label
        Me.groupBox4_1 = New System.Windows.Forms.GroupBox
        Me.comboContentTransferEncoding = New System.Windows.Forms.ComboBox
        Me.label12 = New System.Windows.Forms.Label
        Me.label11 = New System.Windows.Forms.Label
        Me.label10 = New System.Windows.Forms.Label
        Me.textCharset = New System.Windows.Forms.TextBox
        Me.comboLanguage = New System.Windows.Forms.ComboBox
        Me.groupBox4_3 = New System.Windows.Forms.GroupBox
        Me.label9 = New System.Windows.Forms.Label
        Me.label8 = New System.Windows.Forms.Label
        Me.numericAdjustLen = New System.Windows.Forms.NumericUpDown
        Me.buttonResetPage4 = New System.Windows.Forms.Button
        Me.checkApop = New System.Windows.Forms.CheckBox
        Me.groupBox3_1 = New System.Windows.Forms.GroupBox
        Me.checkPop3s = New System.Windows.Forms.CheckBox
        Me.groupBox3_2 = New System.Windows.Forms.GroupBox
        Me.panelAutoReceive = New System.Windows.Forms.Panel
        Me.checkAutoReceiveSound = New System.Windows.Forms.CheckBox
        Me.labelAutoReceive = New System.Windows.Forms.Label
        Me.numericAutoReceiveInterval = New System.Windows.Forms.NumericUpDown
        Me.checkAutoReceiveDialog = New System.Windows.Forms.CheckBox
        Me.checkAutoReceive = New System.Windows.Forms.CheckBox
        Me.checkLeaveMessage = New System.Windows.Forms.CheckBox
        Me.textSignatureBody = New System.Windows.Forms.TextBox
        Me.tabPage5 = New System.Windows.Forms.TabPage
        Me.groupBox5_1 = New System.Windows.Forms.GroupBox
        Me.buttonDelete = New System.Windows.Forms.Button
        Me.buttonAdd = New System.Windows.Forms.Button
        Me.panelSignature = New System.Windows.Forms.Panel
        Me.comboSignatureName = New System.Windows.Forms.ComboBox
        Me.groupBox1_1 = New System.Windows.Forms.GroupBox
        Me.label0 = New System.Windows.Forms.Label
        Me.label1 = New System.Windows.Forms.Label
        Me.textFromName = New System.Windows.Forms.TextBox
        Me.textFromAddress = New System.Windows.Forms.TextBox
        Me.comboConnectEntry = New System.Windows.Forms.ComboBox
        Me.radioConnectLan = New System.Windows.Forms.RadioButton
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.buttonOk = New System.Windows.Forms.Button
        Me.label4 = New System.Windows.Forms.Label
        Me.textPopServer = New System.Windows.Forms.TextBox
        Me.textSmtpServer = New System.Windows.Forms.TextBox
        Me.textPopUserId = New System.Windows.Forms.TextBox
        Me.textPopPassword = New System.Windows.Forms.TextBox
        Me.groupBox1_2 = New System.Windows.Forms.GroupBox
        Me.label3 = New System.Windows.Forms.Label
        Me.label2 = New System.Windows.Forms.Label
        Me.label5 = New System.Windows.Forms.Label
        Me.groupBox1_3 = New System.Windows.Forms.GroupBox
        Me.radioConnectDialup = New System.Windows.Forms.RadioButton
        Me.checkPopBeforeSmtp = New System.Windows.Forms.CheckBox
        Me.textSmtpUserId = New System.Windows.Forms.TextBox
        Me.label7 = New System.Windows.Forms.Label
        Me.label6 = New System.Windows.Forms.Label
        Me.tabControl1 = New System.Windows.Forms.TabControl
        Me.tabPage1 = New System.Windows.Forms.TabPage
        Me.tabPage2 = New System.Windows.Forms.TabPage
        Me.groupBox2_1 = New System.Windows.Forms.GroupBox
        Me.checkSmtps = New System.Windows.Forms.CheckBox
        Me.checkSmtpAuth = New System.Windows.Forms.CheckBox
        Me.panelSmtpAuth = New System.Windows.Forms.Panel
        Me.checkSmtpAuthCramMd5 = New System.Windows.Forms.CheckBox
        Me.checkSmtpAuthPlain = New System.Windows.Forms.CheckBox
        Me.checkSmtpAuthLogin = New System.Windows.Forms.CheckBox
        Me.checkSmtpUser = New System.Windows.Forms.CheckBox
        Me.panelSmtpUser = New System.Windows.Forms.Panel
        Me.textSmtpPassword = New System.Windows.Forms.TextBox
        Me.tabPage3 = New System.Windows.Forms.TabPage
        Me.groupBox3_3 = New System.Windows.Forms.GroupBox
        Me.tabPage4.SuspendLayout()
        Me.groupBox4_2.SuspendLayout()
        Me.groupBox4_1.SuspendLayout()
        Me.groupBox4_3.SuspendLayout()
        CType(Me.numericAdjustLen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.groupBox3_1.SuspendLayout()
        Me.groupBox3_2.SuspendLayout()
        Me.panelAutoReceive.SuspendLayout()
        CType(Me.numericAutoReceiveInterval, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tabPage5.SuspendLayout()
        Me.groupBox5_1.SuspendLayout()
        Me.panelSignature.SuspendLayout()
        Me.groupBox1_1.SuspendLayout()
        Me.groupBox1_2.SuspendLayout()
        Me.groupBox1_3.SuspendLayout()
        Me.tabControl1.SuspendLayout()
        Me.tabPage1.SuspendLayout()
        Me.tabPage2.SuspendLayout()
        Me.groupBox2_1.SuspendLayout()
        Me.panelSmtpAuth.SuspendLayout()
        Me.panelSmtpUser.SuspendLayout()
        Me.tabPage3.SuspendLayout()
        Me.groupBox3_3.SuspendLayout()
        Me.SuspendLayout()
        '
        'label15
        '
        Me.label15.Location = New System.Drawing.Point(20, 50)
        Me.label15.Name = "label15"
        Me.label15.Size = New System.Drawing.Size(80, 19)
        Me.label15.TabIndex = 4
        Me.label15.Text = "Attachment"
        Me.label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'comboAttachmentEncoding
        '
        Me.comboAttachmentEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboAttachmentEncoding.Location = New System.Drawing.Point(105, 49)
        Me.comboAttachmentEncoding.MaxDropDownItems = 10
        Me.comboAttachmentEncoding.Name = "comboAttachmentEncoding"
        Me.comboAttachmentEncoding.Size = New System.Drawing.Size(130, 20)
        Me.comboAttachmentEncoding.TabIndex = 5
        '
        'tabPage4
        '
        Me.tabPage4.Controls.Add(Me.groupBox4_2)
        Me.tabPage4.Controls.Add(Me.groupBox4_1)
        Me.tabPage4.Controls.Add(Me.groupBox4_3)
        Me.tabPage4.Controls.Add(Me.buttonResetPage4)
        Me.tabPage4.Location = New System.Drawing.Point(4, 21)
        Me.tabPage4.Name = "tabPage4"
        Me.tabPage4.Size = New System.Drawing.Size(515, 385)
        Me.tabPage4.TabIndex = 3
        Me.tabPage4.Text = "Message Creation"
        '
        'groupBox4_2
        '
        Me.groupBox4_2.Controls.Add(Me.comboAttachmentEncoding)
        Me.groupBox4_2.Controls.Add(Me.label15)
        Me.groupBox4_2.Controls.Add(Me.comboParameterEncoding)
        Me.groupBox4_2.Controls.Add(Me.comboFieldEncoding)
        Me.groupBox4_2.Controls.Add(Me.label14)
        Me.groupBox4_2.Controls.Add(Me.label13)
        Me.groupBox4_2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox4_2.Location = New System.Drawing.Point(15, 110)
        Me.groupBox4_2.Name = "groupBox4_2"
        Me.groupBox4_2.Size = New System.Drawing.Size(486, 82)
        Me.groupBox4_2.TabIndex = 1
        Me.groupBox4_2.TabStop = False
        Me.groupBox4_2.Text = "Encoding Method"
        '
        'comboParameterEncoding
        '
        Me.comboParameterEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboParameterEncoding.Location = New System.Drawing.Point(370, 19)
        Me.comboParameterEncoding.MaxDropDownItems = 10
        Me.comboParameterEncoding.Name = "comboParameterEncoding"
        Me.comboParameterEncoding.Size = New System.Drawing.Size(100, 20)
        Me.comboParameterEncoding.TabIndex = 3
        '
        'comboFieldEncoding
        '
        Me.comboFieldEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboFieldEncoding.Location = New System.Drawing.Point(105, 19)
        Me.comboFieldEncoding.MaxDropDownItems = 10
        Me.comboFieldEncoding.Name = "comboFieldEncoding"
        Me.comboFieldEncoding.Size = New System.Drawing.Size(100, 20)
        Me.comboFieldEncoding.TabIndex = 1
        '
        'label14
        '
        Me.label14.Location = New System.Drawing.Point(230, 20)
        Me.label14.Name = "label14"
        Me.label14.Size = New System.Drawing.Size(135, 19)
        Me.label14.TabIndex = 2
        Me.label14.Text = "Header Field Parameter"
        Me.label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label13
        '
        Me.label13.Location = New System.Drawing.Point(20, 20)
        Me.label13.Name = "label13"
        Me.label13.Size = New System.Drawing.Size(80, 19)
        Me.label13.TabIndex = 0
        Me.label13.Text = "Header Field"
        Me.label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'groupBox4_1
        '
        Me.groupBox4_1.Controls.Add(Me.comboContentTransferEncoding)
        Me.groupBox4_1.Controls.Add(Me.label12)
        Me.groupBox4_1.Controls.Add(Me.label11)
        Me.groupBox4_1.Controls.Add(Me.label10)
        Me.groupBox4_1.Controls.Add(Me.textCharset)
        Me.groupBox4_1.Controls.Add(Me.comboLanguage)
        Me.groupBox4_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox4_1.Location = New System.Drawing.Point(15, 15)
        Me.groupBox4_1.Name = "groupBox4_1"
        Me.groupBox4_1.Size = New System.Drawing.Size(486, 82)
        Me.groupBox4_1.TabIndex = 0
        Me.groupBox4_1.TabStop = False
        Me.groupBox4_1.Text = "Language"
        '
        'comboContentTransferEncoding
        '
        Me.comboContentTransferEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboContentTransferEncoding.Location = New System.Drawing.Point(340, 49)
        Me.comboContentTransferEncoding.MaxDropDownItems = 10
        Me.comboContentTransferEncoding.Name = "comboContentTransferEncoding"
        Me.comboContentTransferEncoding.Size = New System.Drawing.Size(130, 20)
        Me.comboContentTransferEncoding.TabIndex = 5
        '
        'label12
        '
        Me.label12.Location = New System.Drawing.Point(280, 50)
        Me.label12.Name = "label12"
        Me.label12.Size = New System.Drawing.Size(60, 19)
        Me.label12.TabIndex = 4
        Me.label12.Text = "Encoding"
        Me.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label11
        '
        Me.label11.Location = New System.Drawing.Point(20, 50)
        Me.label11.Name = "label11"
        Me.label11.Size = New System.Drawing.Size(60, 19)
        Me.label11.TabIndex = 2
        Me.label11.Text = "Charset"
        Me.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label10
        '
        Me.label10.Location = New System.Drawing.Point(20, 20)
        Me.label10.Name = "label10"
        Me.label10.Size = New System.Drawing.Size(60, 19)
        Me.label10.TabIndex = 0
        Me.label10.Text = "Language"
        Me.label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textCharset
        '
        Me.textCharset.Location = New System.Drawing.Point(80, 50)
        Me.textCharset.Name = "textCharset"
        Me.textCharset.Size = New System.Drawing.Size(180, 19)
        Me.textCharset.TabIndex = 3
        '
        'comboLanguage
        '
        Me.comboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboLanguage.Location = New System.Drawing.Point(80, 19)
        Me.comboLanguage.MaxDropDownItems = 10
        Me.comboLanguage.Name = "comboLanguage"
        Me.comboLanguage.Size = New System.Drawing.Size(180, 20)
        Me.comboLanguage.TabIndex = 1
        '
        'groupBox4_3
        '
        Me.groupBox4_3.Controls.Add(Me.label9)
        Me.groupBox4_3.Controls.Add(Me.label8)
        Me.groupBox4_3.Controls.Add(Me.numericAdjustLen)
        Me.groupBox4_3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox4_3.Location = New System.Drawing.Point(15, 205)
        Me.groupBox4_3.Name = "groupBox4_3"
        Me.groupBox4_3.Size = New System.Drawing.Size(486, 55)
        Me.groupBox4_3.TabIndex = 2
        Me.groupBox4_3.TabStop = False
        Me.groupBox4_3.Text = "Adjustment"
        '
        'label9
        '
        Me.label9.Location = New System.Drawing.Point(140, 22)
        Me.label9.Name = "label9"
        Me.label9.Size = New System.Drawing.Size(100, 19)
        Me.label9.TabIndex = 2
        Me.label9.Text = "Bytes"
        Me.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label8
        '
        Me.label8.Location = New System.Drawing.Point(20, 22)
        Me.label8.Name = "label8"
        Me.label8.Size = New System.Drawing.Size(60, 19)
        Me.label8.TabIndex = 0
        Me.label8.Text = "Length"
        Me.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numericAdjustLen
        '
        Me.numericAdjustLen.Location = New System.Drawing.Point(85, 22)
        Me.numericAdjustLen.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.numericAdjustLen.Minimum = New Decimal(New Integer() {10, 0, 0, 0})
        Me.numericAdjustLen.Name = "numericAdjustLen"
        Me.numericAdjustLen.Size = New System.Drawing.Size(45, 19)
        Me.numericAdjustLen.TabIndex = 1
        Me.numericAdjustLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numericAdjustLen.Value = New Decimal(New Integer() {70, 0, 0, 0})
        '
        'buttonResetPage4
        '
        Me.buttonResetPage4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonResetPage4.Location = New System.Drawing.Point(411, 345)
        Me.buttonResetPage4.Name = "buttonResetPage4"
        Me.buttonResetPage4.Size = New System.Drawing.Size(90, 23)
        Me.buttonResetPage4.TabIndex = 3
        Me.buttonResetPage4.Text = "Set to Std."
        '
        'checkApop
        '
        Me.checkApop.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkApop.Location = New System.Drawing.Point(20, 25)
        Me.checkApop.Name = "checkApop"
        Me.checkApop.Size = New System.Drawing.Size(450, 19)
        Me.checkApop.TabIndex = 0
        Me.checkApop.Text = "Use APOP Authentication"
        '
        'groupBox3_1
        '
        Me.groupBox3_1.Controls.Add(Me.checkPop3s)
        Me.groupBox3_1.Controls.Add(Me.checkApop)
        Me.groupBox3_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox3_1.Location = New System.Drawing.Point(15, 15)
        Me.groupBox3_1.Name = "groupBox3_1"
        Me.groupBox3_1.Size = New System.Drawing.Size(486, 95)
        Me.groupBox3_1.TabIndex = 0
        Me.groupBox3_1.TabStop = False
        Me.groupBox3_1.Text = "Authentication Method"
        '
        'checkPop3s
        '
        Me.checkPop3s.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkPop3s.Location = New System.Drawing.Point(20, 55)
        Me.checkPop3s.Name = "checkPop3s"
        Me.checkPop3s.Size = New System.Drawing.Size(450, 19)
        Me.checkPop3s.TabIndex = 1
        Me.checkPop3s.Text = "Use POP3S (POP3 over SSL/TLS)"
        '
        'groupBox3_2
        '
        Me.groupBox3_2.Controls.Add(Me.panelAutoReceive)
        Me.groupBox3_2.Controls.Add(Me.checkAutoReceive)
        Me.groupBox3_2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox3_2.Location = New System.Drawing.Point(15, 125)
        Me.groupBox3_2.Name = "groupBox3_2"
        Me.groupBox3_2.Size = New System.Drawing.Size(486, 135)
        Me.groupBox3_2.TabIndex = 1
        Me.groupBox3_2.TabStop = False
        Me.groupBox3_2.Text = "Automatic Receiving"
        '
        'panelAutoReceive
        '
        Me.panelAutoReceive.Controls.Add(Me.checkAutoReceiveSound)
        Me.panelAutoReceive.Controls.Add(Me.labelAutoReceive)
        Me.panelAutoReceive.Controls.Add(Me.numericAutoReceiveInterval)
        Me.panelAutoReceive.Controls.Add(Me.checkAutoReceiveDialog)
        Me.panelAutoReceive.Enabled = False
        Me.panelAutoReceive.Location = New System.Drawing.Point(20, 45)
        Me.panelAutoReceive.Name = "panelAutoReceive"
        Me.panelAutoReceive.Size = New System.Drawing.Size(450, 75)
        Me.panelAutoReceive.TabIndex = 1
        '
        'checkAutoReceiveSound
        '
        Me.checkAutoReceiveSound.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkAutoReceiveSound.Location = New System.Drawing.Point(20, 52)
        Me.checkAutoReceiveSound.Name = "checkAutoReceiveSound"
        Me.checkAutoReceiveSound.Size = New System.Drawing.Size(410, 19)
        Me.checkAutoReceiveSound.TabIndex = 3
        Me.checkAutoReceiveSound.Text = "Ring Sound When Received"
        '
        'labelAutoReceive
        '
        Me.labelAutoReceive.Location = New System.Drawing.Point(65, 5)
        Me.labelAutoReceive.Name = "labelAutoReceive"
        Me.labelAutoReceive.Size = New System.Drawing.Size(200, 19)
        Me.labelAutoReceive.TabIndex = 1
        Me.labelAutoReceive.Text = "Minutes"
        Me.labelAutoReceive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'numericAutoReceiveInterval
        '
        Me.numericAutoReceiveInterval.Location = New System.Drawing.Point(20, 5)
        Me.numericAutoReceiveInterval.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.numericAutoReceiveInterval.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.numericAutoReceiveInterval.Name = "numericAutoReceiveInterval"
        Me.numericAutoReceiveInterval.Size = New System.Drawing.Size(40, 19)
        Me.numericAutoReceiveInterval.TabIndex = 0
        Me.numericAutoReceiveInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.numericAutoReceiveInterval.Value = New Decimal(New Integer() {10, 0, 0, 0})
        '
        'checkAutoReceiveDialog
        '
        Me.checkAutoReceiveDialog.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkAutoReceiveDialog.Location = New System.Drawing.Point(20, 30)
        Me.checkAutoReceiveDialog.Name = "checkAutoReceiveDialog"
        Me.checkAutoReceiveDialog.Size = New System.Drawing.Size(410, 19)
        Me.checkAutoReceiveDialog.TabIndex = 2
        Me.checkAutoReceiveDialog.Text = "Display Dialogue When Received"
        '
        'checkAutoReceive
        '
        Me.checkAutoReceive.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkAutoReceive.Location = New System.Drawing.Point(20, 25)
        Me.checkAutoReceive.Name = "checkAutoReceive"
        Me.checkAutoReceive.Size = New System.Drawing.Size(450, 19)
        Me.checkAutoReceive.TabIndex = 0
        Me.checkAutoReceive.Text = "Receive Automatically"
        '
        'checkLeaveMessage
        '
        Me.checkLeaveMessage.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkLeaveMessage.Location = New System.Drawing.Point(20, 25)
        Me.checkLeaveMessage.Name = "checkLeaveMessage"
        Me.checkLeaveMessage.Size = New System.Drawing.Size(450, 19)
        Me.checkLeaveMessage.TabIndex = 0
        Me.checkLeaveMessage.Text = "Leave Received Mail in Server"
        '
        'textSignatureBody
        '
        Me.textSignatureBody.AcceptsReturn = True
        Me.textSignatureBody.Location = New System.Drawing.Point(5, 35)
        Me.textSignatureBody.Multiline = True
        Me.textSignatureBody.Name = "textSignatureBody"
        Me.textSignatureBody.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.textSignatureBody.Size = New System.Drawing.Size(448, 200)
        Me.textSignatureBody.TabIndex = 1
        Me.textSignatureBody.WordWrap = False
        '
        'tabPage5
        '
        Me.tabPage5.Controls.Add(Me.groupBox5_1)
        Me.tabPage5.Location = New System.Drawing.Point(4, 21)
        Me.tabPage5.Name = "tabPage5"
        Me.tabPage5.Size = New System.Drawing.Size(515, 385)
        Me.tabPage5.TabIndex = 4
        Me.tabPage5.Text = " Signature "
        '
        'groupBox5_1
        '
        Me.groupBox5_1.Controls.Add(Me.buttonDelete)
        Me.groupBox5_1.Controls.Add(Me.buttonAdd)
        Me.groupBox5_1.Controls.Add(Me.panelSignature)
        Me.groupBox5_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox5_1.Location = New System.Drawing.Point(15, 15)
        Me.groupBox5_1.Name = "groupBox5_1"
        Me.groupBox5_1.Size = New System.Drawing.Size(486, 275)
        Me.groupBox5_1.TabIndex = 0
        Me.groupBox5_1.TabStop = False
        Me.groupBox5_1.Text = "Signature"
        '
        'buttonDelete
        '
        Me.buttonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonDelete.Location = New System.Drawing.Point(370, 25)
        Me.buttonDelete.Name = "buttonDelete"
        Me.buttonDelete.Size = New System.Drawing.Size(55, 21)
        Me.buttonDelete.TabIndex = 1
        Me.buttonDelete.Text = "Delete"
        '
        'buttonAdd
        '
        Me.buttonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonAdd.Location = New System.Drawing.Point(310, 25)
        Me.buttonAdd.Name = "buttonAdd"
        Me.buttonAdd.Size = New System.Drawing.Size(55, 21)
        Me.buttonAdd.TabIndex = 0
        Me.buttonAdd.Text = "Add"
        '
        'panelSignature
        '
        Me.panelSignature.Controls.Add(Me.textSignatureBody)
        Me.panelSignature.Controls.Add(Me.comboSignatureName)
        Me.panelSignature.Enabled = False
        Me.panelSignature.Location = New System.Drawing.Point(15, 20)
        Me.panelSignature.Name = "panelSignature"
        Me.panelSignature.Size = New System.Drawing.Size(458, 240)
        Me.panelSignature.TabIndex = 2
        '
        'comboSignatureName
        '
        Me.comboSignatureName.Location = New System.Drawing.Point(5, 5)
        Me.comboSignatureName.MaxDropDownItems = 10
        Me.comboSignatureName.Name = "comboSignatureName"
        Me.comboSignatureName.Size = New System.Drawing.Size(280, 20)
        Me.comboSignatureName.TabIndex = 0
        '
        'groupBox1_1
        '
        Me.groupBox1_1.Controls.Add(Me.label0)
        Me.groupBox1_1.Controls.Add(Me.label1)
        Me.groupBox1_1.Controls.Add(Me.textFromName)
        Me.groupBox1_1.Controls.Add(Me.textFromAddress)
        Me.groupBox1_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox1_1.Location = New System.Drawing.Point(15, 15)
        Me.groupBox1_1.Name = "groupBox1_1"
        Me.groupBox1_1.Size = New System.Drawing.Size(486, 85)
        Me.groupBox1_1.TabIndex = 0
        Me.groupBox1_1.TabStop = False
        Me.groupBox1_1.Text = "User"
        '
        'label0
        '
        Me.label0.Location = New System.Drawing.Point(20, 25)
        Me.label0.Name = "label0"
        Me.label0.Size = New System.Drawing.Size(80, 19)
        Me.label0.TabIndex = 0
        Me.label0.Text = "Name"
        Me.label0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(20, 50)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(80, 19)
        Me.label1.TabIndex = 2
        Me.label1.Text = "Mail Address"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textFromName
        '
        Me.textFromName.Location = New System.Drawing.Point(100, 25)
        Me.textFromName.Name = "textFromName"
        Me.textFromName.Size = New System.Drawing.Size(365, 19)
        Me.textFromName.TabIndex = 1
        '
        'textFromAddress
        '
        Me.textFromAddress.Location = New System.Drawing.Point(100, 50)
        Me.textFromAddress.Name = "textFromAddress"
        Me.textFromAddress.Size = New System.Drawing.Size(365, 19)
        Me.textFromAddress.TabIndex = 3
        '
        'comboConnectEntry
        '
        Me.comboConnectEntry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.comboConnectEntry.Location = New System.Drawing.Point(140, 50)
        Me.comboConnectEntry.Name = "comboConnectEntry"
        Me.comboConnectEntry.Size = New System.Drawing.Size(200, 20)
        Me.comboConnectEntry.TabIndex = 2
        '
        'radioConnectLan
        '
        Me.radioConnectLan.Checked = True
        Me.radioConnectLan.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioConnectLan.Location = New System.Drawing.Point(20, 25)
        Me.radioConnectLan.Name = "radioConnectLan"
        Me.radioConnectLan.Size = New System.Drawing.Size(440, 17)
        Me.radioConnectLan.TabIndex = 0
        Me.radioConnectLan.TabStop = True
        Me.radioConnectLan.Text = "LAN Connection"
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(440, 432)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(90, 23)
        Me.buttonCancel.TabIndex = 2
        Me.buttonCancel.Text = "Cancel"
        '
        'buttonOk
        '
        Me.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOk.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOk.Location = New System.Drawing.Point(342, 432)
        Me.buttonOk.Name = "buttonOk"
        Me.buttonOk.Size = New System.Drawing.Size(90, 23)
        Me.buttonOk.TabIndex = 1
        Me.buttonOk.Text = "OK"
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(20, 75)
        Me.label4.Name = "label4"
        Me.label4.Size = New System.Drawing.Size(80, 20)
        Me.label4.TabIndex = 4
        Me.label4.Text = "User ID"
        Me.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textPopServer
        '
        Me.textPopServer.Location = New System.Drawing.Point(100, 25)
        Me.textPopServer.Name = "textPopServer"
        Me.textPopServer.Size = New System.Drawing.Size(365, 19)
        Me.textPopServer.TabIndex = 1
        '
        'textSmtpServer
        '
        Me.textSmtpServer.Location = New System.Drawing.Point(100, 50)
        Me.textSmtpServer.Name = "textSmtpServer"
        Me.textSmtpServer.Size = New System.Drawing.Size(365, 19)
        Me.textSmtpServer.TabIndex = 3
        '
        'textPopUserId
        '
        Me.textPopUserId.Location = New System.Drawing.Point(100, 76)
        Me.textPopUserId.Name = "textPopUserId"
        Me.textPopUserId.Size = New System.Drawing.Size(365, 19)
        Me.textPopUserId.TabIndex = 5
        '
        'textPopPassword
        '
        Me.textPopPassword.Location = New System.Drawing.Point(100, 101)
        Me.textPopPassword.Name = "textPopPassword"
        Me.textPopPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textPopPassword.Size = New System.Drawing.Size(365, 19)
        Me.textPopPassword.TabIndex = 7
        '
        'groupBox1_2
        '
        Me.groupBox1_2.Controls.Add(Me.textPopServer)
        Me.groupBox1_2.Controls.Add(Me.textSmtpServer)
        Me.groupBox1_2.Controls.Add(Me.textPopUserId)
        Me.groupBox1_2.Controls.Add(Me.textPopPassword)
        Me.groupBox1_2.Controls.Add(Me.label3)
        Me.groupBox1_2.Controls.Add(Me.label2)
        Me.groupBox1_2.Controls.Add(Me.label5)
        Me.groupBox1_2.Controls.Add(Me.label4)
        Me.groupBox1_2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox1_2.Location = New System.Drawing.Point(15, 115)
        Me.groupBox1_2.Name = "groupBox1_2"
        Me.groupBox1_2.Size = New System.Drawing.Size(486, 140)
        Me.groupBox1_2.TabIndex = 1
        Me.groupBox1_2.TabStop = False
        Me.groupBox1_2.Text = "Server"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(20, 50)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(80, 19)
        Me.label3.TabIndex = 2
        Me.label3.Text = "SMTP Server"
        Me.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(20, 25)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(80, 19)
        Me.label2.TabIndex = 0
        Me.label2.Text = "POP Server"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(20, 100)
        Me.label5.Name = "label5"
        Me.label5.Size = New System.Drawing.Size(80, 20)
        Me.label5.TabIndex = 6
        Me.label5.Text = "Password"
        Me.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'groupBox1_3
        '
        Me.groupBox1_3.Controls.Add(Me.comboConnectEntry)
        Me.groupBox1_3.Controls.Add(Me.radioConnectLan)
        Me.groupBox1_3.Controls.Add(Me.radioConnectDialup)
        Me.groupBox1_3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox1_3.Location = New System.Drawing.Point(15, 270)
        Me.groupBox1_3.Name = "groupBox1_3"
        Me.groupBox1_3.Size = New System.Drawing.Size(486, 90)
        Me.groupBox1_3.TabIndex = 2
        Me.groupBox1_3.TabStop = False
        Me.groupBox1_3.Text = "Connection Method"
        '
        'radioConnectDialup
        '
        Me.radioConnectDialup.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.radioConnectDialup.Location = New System.Drawing.Point(20, 52)
        Me.radioConnectDialup.Name = "radioConnectDialup"
        Me.radioConnectDialup.Size = New System.Drawing.Size(120, 17)
        Me.radioConnectDialup.TabIndex = 1
        Me.radioConnectDialup.Text = "Dial-up Connection"
        '
        'checkPopBeforeSmtp
        '
        Me.checkPopBeforeSmtp.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkPopBeforeSmtp.Location = New System.Drawing.Point(20, 25)
        Me.checkPopBeforeSmtp.Name = "checkPopBeforeSmtp"
        Me.checkPopBeforeSmtp.Size = New System.Drawing.Size(450, 19)
        Me.checkPopBeforeSmtp.TabIndex = 0
        Me.checkPopBeforeSmtp.Text = "Send after POP Authentication (POP before SMTP)"
        '
        'textSmtpUserId
        '
        Me.textSmtpUserId.Location = New System.Drawing.Point(100, 5)
        Me.textSmtpUserId.Name = "textSmtpUserId"
        Me.textSmtpUserId.Size = New System.Drawing.Size(340, 19)
        Me.textSmtpUserId.TabIndex = 1
        '
        'label7
        '
        Me.label7.Location = New System.Drawing.Point(25, 29)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(70, 20)
        Me.label7.TabIndex = 2
        Me.label7.Text = "Password"
        Me.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'label6
        '
        Me.label6.Location = New System.Drawing.Point(25, 4)
        Me.label6.Name = "label6"
        Me.label6.Size = New System.Drawing.Size(70, 20)
        Me.label6.TabIndex = 0
        Me.label6.Text = "User ID"
        Me.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'tabControl1
        '
        Me.tabControl1.Controls.Add(Me.tabPage1)
        Me.tabControl1.Controls.Add(Me.tabPage2)
        Me.tabControl1.Controls.Add(Me.tabPage3)
        Me.tabControl1.Controls.Add(Me.tabPage4)
        Me.tabControl1.Controls.Add(Me.tabPage5)
        Me.tabControl1.Location = New System.Drawing.Point(10, 10)
        Me.tabControl1.Name = "tabControl1"
        Me.tabControl1.SelectedIndex = 0
        Me.tabControl1.Size = New System.Drawing.Size(523, 410)
        Me.tabControl1.TabIndex = 0
        '
        'tabPage1
        '
        Me.tabPage1.Controls.Add(Me.groupBox1_1)
        Me.tabPage1.Controls.Add(Me.groupBox1_2)
        Me.tabPage1.Controls.Add(Me.groupBox1_3)
        Me.tabPage1.Location = New System.Drawing.Point(4, 21)
        Me.tabPage1.Name = "tabPage1"
        Me.tabPage1.Size = New System.Drawing.Size(515, 385)
        Me.tabPage1.TabIndex = 0
        Me.tabPage1.Text = "Basic Settings"
        '
        'tabPage2
        '
        Me.tabPage2.Controls.Add(Me.groupBox2_1)
        Me.tabPage2.Location = New System.Drawing.Point(4, 21)
        Me.tabPage2.Name = "tabPage2"
        Me.tabPage2.Size = New System.Drawing.Size(515, 385)
        Me.tabPage2.TabIndex = 1
        Me.tabPage2.Text = " Send "
        '
        'groupBox2_1
        '
        Me.groupBox2_1.Controls.Add(Me.checkSmtps)
        Me.groupBox2_1.Controls.Add(Me.checkSmtpAuth)
        Me.groupBox2_1.Controls.Add(Me.panelSmtpAuth)
        Me.groupBox2_1.Controls.Add(Me.checkPopBeforeSmtp)
        Me.groupBox2_1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox2_1.Location = New System.Drawing.Point(15, 15)
        Me.groupBox2_1.Name = "groupBox2_1"
        Me.groupBox2_1.Size = New System.Drawing.Size(486, 240)
        Me.groupBox2_1.TabIndex = 0
        Me.groupBox2_1.TabStop = False
        Me.groupBox2_1.Text = "Authentication Method"
        '
        'checkSmtps
        '
        Me.checkSmtps.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtps.Location = New System.Drawing.Point(20, 205)
        Me.checkSmtps.Name = "checkSmtps"
        Me.checkSmtps.Size = New System.Drawing.Size(450, 19)
        Me.checkSmtps.TabIndex = 3
        Me.checkSmtps.Text = "Use SMTPS (SMTP over SSL/TLS)"
        '
        'checkSmtpAuth
        '
        Me.checkSmtpAuth.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtpAuth.Location = New System.Drawing.Point(20, 55)
        Me.checkSmtpAuth.Name = "checkSmtpAuth"
        Me.checkSmtpAuth.Size = New System.Drawing.Size(450, 19)
        Me.checkSmtpAuth.TabIndex = 1
        Me.checkSmtpAuth.Text = "Use SMTP Authentication"
        '
        'panelSmtpAuth
        '
        Me.panelSmtpAuth.Controls.Add(Me.checkSmtpAuthCramMd5)
        Me.panelSmtpAuth.Controls.Add(Me.checkSmtpAuthPlain)
        Me.panelSmtpAuth.Controls.Add(Me.checkSmtpAuthLogin)
        Me.panelSmtpAuth.Controls.Add(Me.checkSmtpUser)
        Me.panelSmtpAuth.Controls.Add(Me.panelSmtpUser)
        Me.panelSmtpAuth.Enabled = False
        Me.panelSmtpAuth.Location = New System.Drawing.Point(10, 80)
        Me.panelSmtpAuth.Name = "panelSmtpAuth"
        Me.panelSmtpAuth.Size = New System.Drawing.Size(465, 115)
        Me.panelSmtpAuth.TabIndex = 2
        '
        'checkSmtpAuthCramMd5
        '
        Me.checkSmtpAuthCramMd5.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtpAuthCramMd5.Location = New System.Drawing.Point(25, 5)
        Me.checkSmtpAuthCramMd5.Name = "checkSmtpAuthCramMd5"
        Me.checkSmtpAuthCramMd5.Size = New System.Drawing.Size(90, 19)
        Me.checkSmtpAuthCramMd5.TabIndex = 0
        Me.checkSmtpAuthCramMd5.Text = "CRAM-MD5"
        '
        'checkSmtpAuthPlain
        '
        Me.checkSmtpAuthPlain.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtpAuthPlain.Location = New System.Drawing.Point(200, 5)
        Me.checkSmtpAuthPlain.Name = "checkSmtpAuthPlain"
        Me.checkSmtpAuthPlain.Size = New System.Drawing.Size(60, 19)
        Me.checkSmtpAuthPlain.TabIndex = 2
        Me.checkSmtpAuthPlain.Text = "PLAIN"
        '
        'checkSmtpAuthLogin
        '
        Me.checkSmtpAuthLogin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtpAuthLogin.Location = New System.Drawing.Point(125, 5)
        Me.checkSmtpAuthLogin.Name = "checkSmtpAuthLogin"
        Me.checkSmtpAuthLogin.Size = New System.Drawing.Size(60, 19)
        Me.checkSmtpAuthLogin.TabIndex = 1
        Me.checkSmtpAuthLogin.Text = "LOGIN"
        '
        'checkSmtpUser
        '
        Me.checkSmtpUser.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.checkSmtpUser.Location = New System.Drawing.Point(25, 35)
        Me.checkSmtpUser.Name = "checkSmtpUser"
        Me.checkSmtpUser.Size = New System.Drawing.Size(410, 19)
        Me.checkSmtpUser.TabIndex = 3
        Me.checkSmtpUser.Text = "Use User for SMTP Authentication"
        '
        'panelSmtpUser
        '
        Me.panelSmtpUser.Controls.Add(Me.textSmtpPassword)
        Me.panelSmtpUser.Controls.Add(Me.textSmtpUserId)
        Me.panelSmtpUser.Controls.Add(Me.label7)
        Me.panelSmtpUser.Controls.Add(Me.label6)
        Me.panelSmtpUser.Enabled = False
        Me.panelSmtpUser.Location = New System.Drawing.Point(0, 60)
        Me.panelSmtpUser.Name = "panelSmtpUser"
        Me.panelSmtpUser.Size = New System.Drawing.Size(465, 55)
        Me.panelSmtpUser.TabIndex = 4
        '
        'textSmtpPassword
        '
        Me.textSmtpPassword.Location = New System.Drawing.Point(100, 30)
        Me.textSmtpPassword.Name = "textSmtpPassword"
        Me.textSmtpPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.textSmtpPassword.Size = New System.Drawing.Size(340, 19)
        Me.textSmtpPassword.TabIndex = 3
        '
        'tabPage3
        '
        Me.tabPage3.Controls.Add(Me.groupBox3_3)
        Me.tabPage3.Controls.Add(Me.groupBox3_2)
        Me.tabPage3.Controls.Add(Me.groupBox3_1)
        Me.tabPage3.Location = New System.Drawing.Point(4, 21)
        Me.tabPage3.Name = "tabPage3"
        Me.tabPage3.Size = New System.Drawing.Size(515, 385)
        Me.tabPage3.TabIndex = 2
        Me.tabPage3.Text = " Receive "
        '
        'groupBox3_3
        '
        Me.groupBox3_3.Controls.Add(Me.checkLeaveMessage)
        Me.groupBox3_3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.groupBox3_3.Location = New System.Drawing.Point(15, 275)
        Me.groupBox3_3.Name = "groupBox3_3"
        Me.groupBox3_3.Size = New System.Drawing.Size(486, 60)
        Me.groupBox3_3.TabIndex = 2
        Me.groupBox3_3.TabStop = False
        Me.groupBox3_3.Text = "Others"
        '
        'FormDlgSetup
        '
        Me.AcceptButton = Me.buttonOk
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(544, 468)
        Me.ControlBox = False
        Me.Controls.Add(Me.buttonCancel)
        Me.Controls.Add(Me.buttonOk)
        Me.Controls.Add(Me.tabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FormDlgSetup"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Setup"
        Me.tabPage4.ResumeLayout(False)
        Me.groupBox4_2.ResumeLayout(False)
        Me.groupBox4_1.ResumeLayout(False)
        Me.groupBox4_1.PerformLayout()
        Me.groupBox4_3.ResumeLayout(False)
        CType(Me.numericAdjustLen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.groupBox3_1.ResumeLayout(False)
        Me.groupBox3_2.ResumeLayout(False)
        Me.panelAutoReceive.ResumeLayout(False)
        CType(Me.numericAutoReceiveInterval, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tabPage5.ResumeLayout(False)
        Me.groupBox5_1.ResumeLayout(False)
        Me.panelSignature.ResumeLayout(False)
        Me.panelSignature.PerformLayout()
        Me.groupBox1_1.ResumeLayout(False)
        Me.groupBox1_1.PerformLayout()
        Me.groupBox1_2.ResumeLayout(False)
        Me.groupBox1_2.PerformLayout()
        Me.groupBox1_3.ResumeLayout(False)
        Me.tabControl1.ResumeLayout(False)
        Me.tabPage1.ResumeLayout(False)
        Me.tabPage2.ResumeLayout(False)
        Me.groupBox2_1.ResumeLayout(False)
        Me.panelSmtpAuth.ResumeLayout(False)
        Me.panelSmtpUser.ResumeLayout(False)
        Me.panelSmtpUser.PerformLayout()
        Me.tabPage3.ResumeLayout(False)
        Me.groupBox3_3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private label15 As System.Windows.Forms.Label
    Private comboAttachmentEncoding As System.Windows.Forms.ComboBox
    Private tabPage4 As System.Windows.Forms.TabPage
    Private groupBox4_2 As System.Windows.Forms.GroupBox
    Private comboParameterEncoding As System.Windows.Forms.ComboBox
    Private comboFieldEncoding As System.Windows.Forms.ComboBox
    Private label14 As System.Windows.Forms.Label
    Private label13 As System.Windows.Forms.Label
    Private groupBox4_1 As System.Windows.Forms.GroupBox
    Private comboContentTransferEncoding As System.Windows.Forms.ComboBox
    Private label12 As System.Windows.Forms.Label
    Private label11 As System.Windows.Forms.Label
    Private label10 As System.Windows.Forms.Label
    Private textCharset As System.Windows.Forms.TextBox
    Private WithEvents comboLanguage As System.Windows.Forms.ComboBox
    Private groupBox4_3 As System.Windows.Forms.GroupBox
    Private label9 As System.Windows.Forms.Label
    Private label8 As System.Windows.Forms.Label
    Private WithEvents numericAdjustLen As System.Windows.Forms.NumericUpDown
    Private WithEvents buttonResetPage4 As System.Windows.Forms.Button
    Private checkApop As System.Windows.Forms.CheckBox
    Private groupBox3_1 As System.Windows.Forms.GroupBox
    Private groupBox3_2 As System.Windows.Forms.GroupBox
    Private panelAutoReceive As System.Windows.Forms.Panel
    Private checkAutoReceiveSound As System.Windows.Forms.CheckBox
    Private labelAutoReceive As System.Windows.Forms.Label
    Private WithEvents numericAutoReceiveInterval As System.Windows.Forms.NumericUpDown
    Private checkAutoReceiveDialog As System.Windows.Forms.CheckBox
    Private WithEvents checkAutoReceive As System.Windows.Forms.CheckBox
    Private checkLeaveMessage As System.Windows.Forms.CheckBox
    Private textSignatureBody As System.Windows.Forms.TextBox
    Private tabPage5 As System.Windows.Forms.TabPage
    Private groupBox5_1 As System.Windows.Forms.GroupBox
    Private WithEvents buttonDelete As System.Windows.Forms.Button
    Private WithEvents buttonAdd As System.Windows.Forms.Button
    Private panelSignature As System.Windows.Forms.Panel
    Private WithEvents comboSignatureName As System.Windows.Forms.ComboBox
    Private groupBox1_1 As System.Windows.Forms.GroupBox
    Private label0 As System.Windows.Forms.Label
    Private label1 As System.Windows.Forms.Label
    Private textFromName As System.Windows.Forms.TextBox
    Private textFromAddress As System.Windows.Forms.TextBox
    Private comboConnectEntry As System.Windows.Forms.ComboBox
    Private radioConnectLan As System.Windows.Forms.RadioButton
    Private buttonCancel As System.Windows.Forms.Button
    Private buttonOk As System.Windows.Forms.Button
    Private label4 As System.Windows.Forms.Label
    Private textPopServer As System.Windows.Forms.TextBox
    Private textSmtpServer As System.Windows.Forms.TextBox
    Private textPopUserId As System.Windows.Forms.TextBox
    Private textPopPassword As System.Windows.Forms.TextBox
    Private groupBox1_2 As System.Windows.Forms.GroupBox
    Private label3 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private label5 As System.Windows.Forms.Label
    Private groupBox1_3 As System.Windows.Forms.GroupBox
    Private radioConnectDialup As System.Windows.Forms.RadioButton
    Private checkPopBeforeSmtp As System.Windows.Forms.CheckBox
    Private textSmtpUserId As System.Windows.Forms.TextBox
    Private label7 As System.Windows.Forms.Label
    Private label6 As System.Windows.Forms.Label
    Private tabControl1 As System.Windows.Forms.TabControl
    Private tabPage1 As System.Windows.Forms.TabPage
    Private tabPage2 As System.Windows.Forms.TabPage
    Private groupBox2_1 As System.Windows.Forms.GroupBox
    Private WithEvents checkSmtpAuth As System.Windows.Forms.CheckBox
    Private panelSmtpAuth As System.Windows.Forms.Panel
    Private checkSmtpAuthCramMd5 As System.Windows.Forms.CheckBox
    Private checkSmtpAuthPlain As System.Windows.Forms.CheckBox
    Private checkSmtpAuthLogin As System.Windows.Forms.CheckBox
    Private WithEvents checkSmtpUser As System.Windows.Forms.CheckBox
    Private panelSmtpUser As System.Windows.Forms.Panel
    Private textSmtpPassword As System.Windows.Forms.TextBox
    Private tabPage3 As System.Windows.Forms.TabPage
    Private groupBox3_3 As System.Windows.Forms.GroupBox
    Private checkSmtps As System.Windows.Forms.CheckBox
    Private checkPop3s As System.Windows.Forms.CheckBox

End Class
End Namespace
