namespace MailMgr
{
	partial class FormDlgSetup
	{
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.Label label15;
		private System.Windows.Forms.ComboBox comboAttachmentEncoding;
		private System.Windows.Forms.TabPage tabPage4;
		private System.Windows.Forms.GroupBox groupBox4_2;
		private System.Windows.Forms.ComboBox comboParameterEncoding;
		private System.Windows.Forms.ComboBox comboFieldEncoding;
		private System.Windows.Forms.Label label14;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.GroupBox groupBox4_1;
		private System.Windows.Forms.ComboBox comboContentTransferEncoding;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.TextBox textCharset;
		private System.Windows.Forms.ComboBox comboLanguage;
		private System.Windows.Forms.GroupBox groupBox4_3;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.NumericUpDown numericAdjustLen;
		private System.Windows.Forms.Button buttonResetPage4;
		private System.Windows.Forms.CheckBox checkApop;
		private System.Windows.Forms.GroupBox groupBox3_1;
		private System.Windows.Forms.GroupBox groupBox3_2;
		private System.Windows.Forms.Panel panelAutoReceive;
		private System.Windows.Forms.CheckBox checkAutoReceiveSound;
		private System.Windows.Forms.Label labelAutoReceive;
		private System.Windows.Forms.NumericUpDown numericAutoReceiveInterval;
		private System.Windows.Forms.CheckBox checkAutoReceiveDialog;
		private System.Windows.Forms.CheckBox checkAutoReceive;
		private System.Windows.Forms.CheckBox checkLeaveMessage;
		private System.Windows.Forms.TextBox textSignatureBody;
		private System.Windows.Forms.TabPage tabPage5;
		private System.Windows.Forms.GroupBox groupBox5_1;
		private System.Windows.Forms.Button buttonDelete;
		private System.Windows.Forms.Button buttonAdd;
		private System.Windows.Forms.Panel panelSignature;
		private System.Windows.Forms.ComboBox comboSignatureName;
		private System.Windows.Forms.GroupBox groupBox1_1;
		private System.Windows.Forms.Label label0;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox textFromName;
		private System.Windows.Forms.TextBox textFromAddress;
		private System.Windows.Forms.ComboBox comboConnectEntry;
		private System.Windows.Forms.RadioButton radioConnectLan;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonOk;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox textPopServer;
		private System.Windows.Forms.TextBox textSmtpServer;
		private System.Windows.Forms.TextBox textPopUserId;
		private System.Windows.Forms.TextBox textPopPassword;
		private System.Windows.Forms.GroupBox groupBox1_2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.GroupBox groupBox1_3;
		private System.Windows.Forms.RadioButton radioConnectDialup;
		private System.Windows.Forms.CheckBox checkPopBeforeSmtp;
		private System.Windows.Forms.TextBox textSmtpUserId;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.GroupBox groupBox2_1;
		private System.Windows.Forms.CheckBox checkSmtpAuth;
		private System.Windows.Forms.Panel panelSmtpAuth;
		private System.Windows.Forms.CheckBox checkSmtpAuthCramMd5;
		private System.Windows.Forms.CheckBox checkSmtpAuthPlain;
		private System.Windows.Forms.CheckBox checkSmtpAuthLogin;
		private System.Windows.Forms.CheckBox checkSmtpUser;
		private System.Windows.Forms.Panel panelSmtpUser;
		private System.Windows.Forms.TextBox textSmtpPassword;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.GroupBox groupBox3_3;
		private System.Windows.Forms.CheckBox checkSmtps;
		private System.Windows.Forms.CheckBox checkPop3s;

		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null) {
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.label15 = new System.Windows.Forms.Label();
			this.comboAttachmentEncoding = new System.Windows.Forms.ComboBox();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.groupBox4_2 = new System.Windows.Forms.GroupBox();
			this.comboParameterEncoding = new System.Windows.Forms.ComboBox();
			this.comboFieldEncoding = new System.Windows.Forms.ComboBox();
			this.label14 = new System.Windows.Forms.Label();
			this.label13 = new System.Windows.Forms.Label();
			this.groupBox4_1 = new System.Windows.Forms.GroupBox();
			this.comboContentTransferEncoding = new System.Windows.Forms.ComboBox();
			this.label12 = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.label10 = new System.Windows.Forms.Label();
			this.textCharset = new System.Windows.Forms.TextBox();
			this.comboLanguage = new System.Windows.Forms.ComboBox();
			this.groupBox4_3 = new System.Windows.Forms.GroupBox();
			this.label9 = new System.Windows.Forms.Label();
			this.label8 = new System.Windows.Forms.Label();
			this.numericAdjustLen = new System.Windows.Forms.NumericUpDown();
			this.buttonResetPage4 = new System.Windows.Forms.Button();
			this.checkApop = new System.Windows.Forms.CheckBox();
			this.groupBox3_1 = new System.Windows.Forms.GroupBox();
			this.checkPop3s = new System.Windows.Forms.CheckBox();
			this.groupBox3_2 = new System.Windows.Forms.GroupBox();
			this.panelAutoReceive = new System.Windows.Forms.Panel();
			this.checkAutoReceiveSound = new System.Windows.Forms.CheckBox();
			this.labelAutoReceive = new System.Windows.Forms.Label();
			this.numericAutoReceiveInterval = new System.Windows.Forms.NumericUpDown();
			this.checkAutoReceiveDialog = new System.Windows.Forms.CheckBox();
			this.checkAutoReceive = new System.Windows.Forms.CheckBox();
			this.checkLeaveMessage = new System.Windows.Forms.CheckBox();
			this.textSignatureBody = new System.Windows.Forms.TextBox();
			this.tabPage5 = new System.Windows.Forms.TabPage();
			this.groupBox5_1 = new System.Windows.Forms.GroupBox();
			this.buttonDelete = new System.Windows.Forms.Button();
			this.buttonAdd = new System.Windows.Forms.Button();
			this.panelSignature = new System.Windows.Forms.Panel();
			this.comboSignatureName = new System.Windows.Forms.ComboBox();
			this.groupBox1_1 = new System.Windows.Forms.GroupBox();
			this.label0 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.textFromName = new System.Windows.Forms.TextBox();
			this.textFromAddress = new System.Windows.Forms.TextBox();
			this.comboConnectEntry = new System.Windows.Forms.ComboBox();
			this.radioConnectLan = new System.Windows.Forms.RadioButton();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOk = new System.Windows.Forms.Button();
			this.label4 = new System.Windows.Forms.Label();
			this.textPopServer = new System.Windows.Forms.TextBox();
			this.textSmtpServer = new System.Windows.Forms.TextBox();
			this.textPopUserId = new System.Windows.Forms.TextBox();
			this.textPopPassword = new System.Windows.Forms.TextBox();
			this.groupBox1_2 = new System.Windows.Forms.GroupBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.groupBox1_3 = new System.Windows.Forms.GroupBox();
			this.radioConnectDialup = new System.Windows.Forms.RadioButton();
			this.checkPopBeforeSmtp = new System.Windows.Forms.CheckBox();
			this.textSmtpUserId = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.groupBox2_1 = new System.Windows.Forms.GroupBox();
			this.checkSmtps = new System.Windows.Forms.CheckBox();
			this.checkSmtpAuth = new System.Windows.Forms.CheckBox();
			this.panelSmtpAuth = new System.Windows.Forms.Panel();
			this.checkSmtpAuthCramMd5 = new System.Windows.Forms.CheckBox();
			this.checkSmtpAuthPlain = new System.Windows.Forms.CheckBox();
			this.checkSmtpAuthLogin = new System.Windows.Forms.CheckBox();
			this.checkSmtpUser = new System.Windows.Forms.CheckBox();
			this.panelSmtpUser = new System.Windows.Forms.Panel();
			this.textSmtpPassword = new System.Windows.Forms.TextBox();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.groupBox3_3 = new System.Windows.Forms.GroupBox();
			this.tabPage4.SuspendLayout();
			this.groupBox4_2.SuspendLayout();
			this.groupBox4_1.SuspendLayout();
			this.groupBox4_3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericAdjustLen)).BeginInit();
			this.groupBox3_1.SuspendLayout();
			this.groupBox3_2.SuspendLayout();
			this.panelAutoReceive.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericAutoReceiveInterval)).BeginInit();
			this.tabPage5.SuspendLayout();
			this.groupBox5_1.SuspendLayout();
			this.panelSignature.SuspendLayout();
			this.groupBox1_1.SuspendLayout();
			this.groupBox1_2.SuspendLayout();
			this.groupBox1_3.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.groupBox2_1.SuspendLayout();
			this.panelSmtpAuth.SuspendLayout();
			this.panelSmtpUser.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.groupBox3_3.SuspendLayout();
			this.SuspendLayout();
			//
			// label15
			//
			this.label15.Location = new System.Drawing.Point(20, 50);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(80, 19);
			this.label15.TabIndex = 4;
			this.label15.Text = "Attachment";
			this.label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// comboAttachmentEncoding
			//
			this.comboAttachmentEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboAttachmentEncoding.Location = new System.Drawing.Point(105, 49);
			this.comboAttachmentEncoding.MaxDropDownItems = 10;
			this.comboAttachmentEncoding.Name = "comboAttachmentEncoding";
			this.comboAttachmentEncoding.Size = new System.Drawing.Size(130, 20);
			this.comboAttachmentEncoding.TabIndex = 5;
			//
			// tabPage4
			//
			this.tabPage4.Controls.Add(this.groupBox4_2);
			this.tabPage4.Controls.Add(this.groupBox4_1);
			this.tabPage4.Controls.Add(this.groupBox4_3);
			this.tabPage4.Controls.Add(this.buttonResetPage4);
			this.tabPage4.Location = new System.Drawing.Point(4, 21);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(515, 385);
			this.tabPage4.TabIndex = 3;
			this.tabPage4.Text = "Message Creation";
			//
			// groupBox4_2
			//
			this.groupBox4_2.Controls.Add(this.comboAttachmentEncoding);
			this.groupBox4_2.Controls.Add(this.label15);
			this.groupBox4_2.Controls.Add(this.comboParameterEncoding);
			this.groupBox4_2.Controls.Add(this.comboFieldEncoding);
			this.groupBox4_2.Controls.Add(this.label14);
			this.groupBox4_2.Controls.Add(this.label13);
			this.groupBox4_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox4_2.Location = new System.Drawing.Point(15, 110);
			this.groupBox4_2.Name = "groupBox4_2";
			this.groupBox4_2.Size = new System.Drawing.Size(486, 82);
			this.groupBox4_2.TabIndex = 1;
			this.groupBox4_2.TabStop = false;
			this.groupBox4_2.Text = "Encoding Method";
			//
			// comboParameterEncoding
			//
			this.comboParameterEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboParameterEncoding.Location = new System.Drawing.Point(370, 19);
			this.comboParameterEncoding.MaxDropDownItems = 10;
			this.comboParameterEncoding.Name = "comboParameterEncoding";
			this.comboParameterEncoding.Size = new System.Drawing.Size(100, 20);
			this.comboParameterEncoding.TabIndex = 3;
			//
			// comboFieldEncoding
			//
			this.comboFieldEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboFieldEncoding.Location = new System.Drawing.Point(105, 19);
			this.comboFieldEncoding.MaxDropDownItems = 10;
			this.comboFieldEncoding.Name = "comboFieldEncoding";
			this.comboFieldEncoding.Size = new System.Drawing.Size(100, 20);
			this.comboFieldEncoding.TabIndex = 1;
			//
			// label14
			//
			this.label14.Location = new System.Drawing.Point(230, 20);
			this.label14.Name = "label14";
			this.label14.Size = new System.Drawing.Size(135, 19);
			this.label14.TabIndex = 2;
			this.label14.Text = "Header Field Parameter";
			this.label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label13
			//
			this.label13.Location = new System.Drawing.Point(20, 20);
			this.label13.Name = "label13";
			this.label13.Size = new System.Drawing.Size(80, 19);
			this.label13.TabIndex = 0;
			this.label13.Text = "Header Field";
			this.label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// groupBox4_1
			//
			this.groupBox4_1.Controls.Add(this.comboContentTransferEncoding);
			this.groupBox4_1.Controls.Add(this.label12);
			this.groupBox4_1.Controls.Add(this.label11);
			this.groupBox4_1.Controls.Add(this.label10);
			this.groupBox4_1.Controls.Add(this.textCharset);
			this.groupBox4_1.Controls.Add(this.comboLanguage);
			this.groupBox4_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox4_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox4_1.Name = "groupBox4_1";
			this.groupBox4_1.Size = new System.Drawing.Size(486, 82);
			this.groupBox4_1.TabIndex = 0;
			this.groupBox4_1.TabStop = false;
			this.groupBox4_1.Text = "Language";
			//
			// comboContentTransferEncoding
			//
			this.comboContentTransferEncoding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboContentTransferEncoding.Location = new System.Drawing.Point(340, 49);
			this.comboContentTransferEncoding.MaxDropDownItems = 10;
			this.comboContentTransferEncoding.Name = "comboContentTransferEncoding";
			this.comboContentTransferEncoding.Size = new System.Drawing.Size(130, 20);
			this.comboContentTransferEncoding.TabIndex = 5;
			//
			// label12
			//
			this.label12.Location = new System.Drawing.Point(280, 50);
			this.label12.Name = "label12";
			this.label12.Size = new System.Drawing.Size(60, 19);
			this.label12.TabIndex = 4;
			this.label12.Text = "Encoding";
			this.label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label11
			//
			this.label11.Location = new System.Drawing.Point(20, 50);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(60, 19);
			this.label11.TabIndex = 2;
			this.label11.Text = "Charset";
			this.label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label10
			//
			this.label10.Location = new System.Drawing.Point(20, 20);
			this.label10.Name = "label10";
			this.label10.Size = new System.Drawing.Size(60, 19);
			this.label10.TabIndex = 0;
			this.label10.Text = "Language";
			this.label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// textCharset
			//
			this.textCharset.Location = new System.Drawing.Point(80, 50);
			this.textCharset.Name = "textCharset";
			this.textCharset.Size = new System.Drawing.Size(180, 19);
			this.textCharset.TabIndex = 3;
			//
			// comboLanguage
			//
			this.comboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboLanguage.Location = new System.Drawing.Point(80, 19);
			this.comboLanguage.MaxDropDownItems = 10;
			this.comboLanguage.Name = "comboLanguage";
			this.comboLanguage.Size = new System.Drawing.Size(180, 20);
			this.comboLanguage.TabIndex = 1;
			this.comboLanguage.SelectedIndexChanged += new System.EventHandler(this.comboLanguage_SelectedIndexChanged);
			//
			// groupBox4_3
			//
			this.groupBox4_3.Controls.Add(this.label9);
			this.groupBox4_3.Controls.Add(this.label8);
			this.groupBox4_3.Controls.Add(this.numericAdjustLen);
			this.groupBox4_3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox4_3.Location = new System.Drawing.Point(15, 205);
			this.groupBox4_3.Name = "groupBox4_3";
			this.groupBox4_3.Size = new System.Drawing.Size(486, 55);
			this.groupBox4_3.TabIndex = 2;
			this.groupBox4_3.TabStop = false;
			this.groupBox4_3.Text = "Adjustment";
			//
			// label9
			//
			this.label9.Location = new System.Drawing.Point(140, 22);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(100, 19);
			this.label9.TabIndex = 2;
			this.label9.Text = "Bytes";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label8
			//
			this.label8.Location = new System.Drawing.Point(20, 22);
			this.label8.Name = "label8";
			this.label8.Size = new System.Drawing.Size(60, 19);
			this.label8.TabIndex = 0;
			this.label8.Text = "Length";
			this.label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// numericAdjustLen
			//
			this.numericAdjustLen.Location = new System.Drawing.Point(85, 22);
			this.numericAdjustLen.Maximum = new decimal(new int[] { 255, 0, 0, 0 });
			this.numericAdjustLen.Minimum = new decimal(new int[] { 10, 0, 0, 0 });
			this.numericAdjustLen.Name = "numericAdjustLen";
			this.numericAdjustLen.Size = new System.Drawing.Size(45, 19);
			this.numericAdjustLen.TabIndex = 1;
			this.numericAdjustLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.numericAdjustLen.Value = new decimal(new int[] { 70, 0, 0, 0 });
			this.numericAdjustLen.Leave += new System.EventHandler(this.numericAdjustLen_Leave);
			//
			// buttonResetPage4
			//
			this.buttonResetPage4.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonResetPage4.Location = new System.Drawing.Point(411, 345);
			this.buttonResetPage4.Name = "buttonResetPage4";
			this.buttonResetPage4.Size = new System.Drawing.Size(90, 23);
			this.buttonResetPage4.TabIndex = 3;
			this.buttonResetPage4.Text = "Set to Std.";
			this.buttonResetPage4.Click += new System.EventHandler(this.buttonResetPage4_Click);
			//
			// checkApop
			//
			this.checkApop.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkApop.Location = new System.Drawing.Point(20, 25);
			this.checkApop.Name = "checkApop";
			this.checkApop.Size = new System.Drawing.Size(450, 19);
			this.checkApop.TabIndex = 0;
			this.checkApop.Text = "Use APOP Authentication";
			//
			// groupBox3_1
			//
			this.groupBox3_1.Controls.Add(this.checkPop3s);
			this.groupBox3_1.Controls.Add(this.checkApop);
			this.groupBox3_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox3_1.Name = "groupBox3_1";
			this.groupBox3_1.Size = new System.Drawing.Size(486, 95);
			this.groupBox3_1.TabIndex = 0;
			this.groupBox3_1.TabStop = false;
			this.groupBox3_1.Text = "Authentication Method";
			//
			// checkPop3s
			//
			this.checkPop3s.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPop3s.Location = new System.Drawing.Point(20, 55);
			this.checkPop3s.Name = "checkPop3s";
			this.checkPop3s.Size = new System.Drawing.Size(450, 19);
			this.checkPop3s.TabIndex = 1;
			this.checkPop3s.Text = "Use POP3S (POP3 over SSL/TLS)";
			//
			// groupBox3_2
			//
			this.groupBox3_2.Controls.Add(this.panelAutoReceive);
			this.groupBox3_2.Controls.Add(this.checkAutoReceive);
			this.groupBox3_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_2.Location = new System.Drawing.Point(15, 125);
			this.groupBox3_2.Name = "groupBox3_2";
			this.groupBox3_2.Size = new System.Drawing.Size(486, 135);
			this.groupBox3_2.TabIndex = 1;
			this.groupBox3_2.TabStop = false;
			this.groupBox3_2.Text = "Automatic Receiving";
			//
			// panelAutoReceive
			//
			this.panelAutoReceive.Controls.Add(this.checkAutoReceiveSound);
			this.panelAutoReceive.Controls.Add(this.labelAutoReceive);
			this.panelAutoReceive.Controls.Add(this.numericAutoReceiveInterval);
			this.panelAutoReceive.Controls.Add(this.checkAutoReceiveDialog);
			this.panelAutoReceive.Enabled = false;
			this.panelAutoReceive.Location = new System.Drawing.Point(20, 45);
			this.panelAutoReceive.Name = "panelAutoReceive";
			this.panelAutoReceive.Size = new System.Drawing.Size(450, 75);
			this.panelAutoReceive.TabIndex = 1;
			//
			// checkAutoReceiveSound
			//
			this.checkAutoReceiveSound.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkAutoReceiveSound.Location = new System.Drawing.Point(20, 52);
			this.checkAutoReceiveSound.Name = "checkAutoReceiveSound";
			this.checkAutoReceiveSound.Size = new System.Drawing.Size(410, 19);
			this.checkAutoReceiveSound.TabIndex = 3;
			this.checkAutoReceiveSound.Text = "Ring Sound When Received";
			//
			// labelAutoReceive
			//
			this.labelAutoReceive.Location = new System.Drawing.Point(65, 5);
			this.labelAutoReceive.Name = "labelAutoReceive";
			this.labelAutoReceive.Size = new System.Drawing.Size(200, 19);
			this.labelAutoReceive.TabIndex = 1;
			this.labelAutoReceive.Text = "Minutes";
			this.labelAutoReceive.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// numericAutoReceiveInterval
			//
			this.numericAutoReceiveInterval.Location = new System.Drawing.Point(20, 5);
			this.numericAutoReceiveInterval.Maximum = new decimal(new int[] { 60, 0, 0, 0 });
			this.numericAutoReceiveInterval.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
			this.numericAutoReceiveInterval.Name = "numericAutoReceiveInterval";
			this.numericAutoReceiveInterval.Size = new System.Drawing.Size(40, 19);
			this.numericAutoReceiveInterval.TabIndex = 0;
			this.numericAutoReceiveInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.numericAutoReceiveInterval.Value = new decimal(new int[] { 10, 0, 0, 0 });
			this.numericAutoReceiveInterval.Leave += new System.EventHandler(this.numericAutoReceiveInterval_Leave);
			//
			// checkAutoReceiveDialog
			//
			this.checkAutoReceiveDialog.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkAutoReceiveDialog.Location = new System.Drawing.Point(20, 30);
			this.checkAutoReceiveDialog.Name = "checkAutoReceiveDialog";
			this.checkAutoReceiveDialog.Size = new System.Drawing.Size(410, 19);
			this.checkAutoReceiveDialog.TabIndex = 2;
			this.checkAutoReceiveDialog.Text = "Display Dialogue When Received";
			//
			// checkAutoReceive
			//
			this.checkAutoReceive.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkAutoReceive.Location = new System.Drawing.Point(20, 25);
			this.checkAutoReceive.Name = "checkAutoReceive";
			this.checkAutoReceive.Size = new System.Drawing.Size(450, 19);
			this.checkAutoReceive.TabIndex = 0;
			this.checkAutoReceive.Text = "Receive Automatically";
			this.checkAutoReceive.CheckedChanged += new System.EventHandler(this.checkAutoReceive_CheckedChanged);
			//
			// checkLeaveMessage
			//
			this.checkLeaveMessage.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkLeaveMessage.Location = new System.Drawing.Point(20, 25);
			this.checkLeaveMessage.Name = "checkLeaveMessage";
			this.checkLeaveMessage.Size = new System.Drawing.Size(450, 19);
			this.checkLeaveMessage.TabIndex = 0;
			this.checkLeaveMessage.Text = "Leave Received Mail in Server";
			//
			// textSignatureBody
			//
			this.textSignatureBody.AcceptsReturn = true;
			this.textSignatureBody.Location = new System.Drawing.Point(5, 35);
			this.textSignatureBody.Multiline = true;
			this.textSignatureBody.Name = "textSignatureBody";
			this.textSignatureBody.ScrollBars = System.Windows.Forms.ScrollBars.Both;
			this.textSignatureBody.Size = new System.Drawing.Size(448, 200);
			this.textSignatureBody.TabIndex = 1;
			this.textSignatureBody.WordWrap = false;
			//
			// tabPage5
			//
			this.tabPage5.Controls.Add(this.groupBox5_1);
			this.tabPage5.Location = new System.Drawing.Point(4, 21);
			this.tabPage5.Name = "tabPage5";
			this.tabPage5.Size = new System.Drawing.Size(515, 385);
			this.tabPage5.TabIndex = 4;
			this.tabPage5.Text = " Signature ";
			//
			// groupBox5_1
			//
			this.groupBox5_1.Controls.Add(this.buttonDelete);
			this.groupBox5_1.Controls.Add(this.buttonAdd);
			this.groupBox5_1.Controls.Add(this.panelSignature);
			this.groupBox5_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox5_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox5_1.Name = "groupBox5_1";
			this.groupBox5_1.Size = new System.Drawing.Size(486, 275);
			this.groupBox5_1.TabIndex = 0;
			this.groupBox5_1.TabStop = false;
			this.groupBox5_1.Text = "Signature";
			//
			// buttonDelete
			//
			this.buttonDelete.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonDelete.Location = new System.Drawing.Point(370, 25);
			this.buttonDelete.Name = "buttonDelete";
			this.buttonDelete.Size = new System.Drawing.Size(55, 21);
			this.buttonDelete.TabIndex = 1;
			this.buttonDelete.Text = "Delete";
			this.buttonDelete.Click += new System.EventHandler(this.buttonDelete_Click);
			//
			// buttonAdd
			//
			this.buttonAdd.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonAdd.Location = new System.Drawing.Point(310, 25);
			this.buttonAdd.Name = "buttonAdd";
			this.buttonAdd.Size = new System.Drawing.Size(55, 21);
			this.buttonAdd.TabIndex = 0;
			this.buttonAdd.Text = "Add";
			this.buttonAdd.Click += new System.EventHandler(this.buttonAdd_Click);
			//
			// panelSignature
			//
			this.panelSignature.Controls.Add(this.textSignatureBody);
			this.panelSignature.Controls.Add(this.comboSignatureName);
			this.panelSignature.Enabled = false;
			this.panelSignature.Location = new System.Drawing.Point(15, 20);
			this.panelSignature.Name = "panelSignature";
			this.panelSignature.Size = new System.Drawing.Size(458, 240);
			this.panelSignature.TabIndex = 2;
			//
			// comboSignatureName
			//
			this.comboSignatureName.Location = new System.Drawing.Point(5, 5);
			this.comboSignatureName.MaxDropDownItems = 10;
			this.comboSignatureName.Name = "comboSignatureName";
			this.comboSignatureName.Size = new System.Drawing.Size(280, 20);
			this.comboSignatureName.TabIndex = 0;
			this.comboSignatureName.Leave += new System.EventHandler(this.comboSignatureName_Leave);
			this.comboSignatureName.DropDown += new System.EventHandler(this.comboSignatureName_DropDown);
			//
			// groupBox1_1
			//
			this.groupBox1_1.Controls.Add(this.label0);
			this.groupBox1_1.Controls.Add(this.label1);
			this.groupBox1_1.Controls.Add(this.textFromName);
			this.groupBox1_1.Controls.Add(this.textFromAddress);
			this.groupBox1_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox1_1.Name = "groupBox1_1";
			this.groupBox1_1.Size = new System.Drawing.Size(486, 85);
			this.groupBox1_1.TabIndex = 0;
			this.groupBox1_1.TabStop = false;
			this.groupBox1_1.Text = "User";
			//
			// label0
			//
			this.label0.Location = new System.Drawing.Point(20, 25);
			this.label0.Name = "label0";
			this.label0.Size = new System.Drawing.Size(80, 19);
			this.label0.TabIndex = 0;
			this.label0.Text = "Name";
			this.label0.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label1
			//
			this.label1.Location = new System.Drawing.Point(20, 50);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(80, 19);
			this.label1.TabIndex = 2;
			this.label1.Text = "Mail Address";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// textFromName
			//
			this.textFromName.Location = new System.Drawing.Point(100, 25);
			this.textFromName.Name = "textFromName";
			this.textFromName.Size = new System.Drawing.Size(365, 19);
			this.textFromName.TabIndex = 1;
			//
			// textFromAddress
			//
			this.textFromAddress.Location = new System.Drawing.Point(100, 50);
			this.textFromAddress.Name = "textFromAddress";
			this.textFromAddress.Size = new System.Drawing.Size(365, 19);
			this.textFromAddress.TabIndex = 3;
			//
			// comboConnectEntry
			//
			this.comboConnectEntry.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboConnectEntry.Location = new System.Drawing.Point(140, 50);
			this.comboConnectEntry.Name = "comboConnectEntry";
			this.comboConnectEntry.Size = new System.Drawing.Size(200, 20);
			this.comboConnectEntry.TabIndex = 2;
			//
			// radioConnectLan
			//
			this.radioConnectLan.Checked = true;
			this.radioConnectLan.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioConnectLan.Location = new System.Drawing.Point(20, 25);
			this.radioConnectLan.Name = "radioConnectLan";
			this.radioConnectLan.Size = new System.Drawing.Size(440, 17);
			this.radioConnectLan.TabIndex = 0;
			this.radioConnectLan.TabStop = true;
			this.radioConnectLan.Text = "LAN Connection";
			//
			// buttonCancel
			//
			this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonCancel.Location = new System.Drawing.Point(440, 432);
			this.buttonCancel.Name = "buttonCancel";
			this.buttonCancel.Size = new System.Drawing.Size(90, 23);
			this.buttonCancel.TabIndex = 2;
			this.buttonCancel.Text = "Cancel";
			//
			// buttonOk
			//
			this.buttonOk.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.buttonOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.buttonOk.Location = new System.Drawing.Point(342, 432);
			this.buttonOk.Name = "buttonOk";
			this.buttonOk.Size = new System.Drawing.Size(90, 23);
			this.buttonOk.TabIndex = 1;
			this.buttonOk.Text = "OK";
			//
			// label4
			//
			this.label4.Location = new System.Drawing.Point(20, 75);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(80, 20);
			this.label4.TabIndex = 4;
			this.label4.Text = "User ID";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// textPopServer
			//
			this.textPopServer.Location = new System.Drawing.Point(100, 25);
			this.textPopServer.Name = "textPopServer";
			this.textPopServer.Size = new System.Drawing.Size(365, 19);
			this.textPopServer.TabIndex = 1;
			//
			// textSmtpServer
			//
			this.textSmtpServer.Location = new System.Drawing.Point(100, 50);
			this.textSmtpServer.Name = "textSmtpServer";
			this.textSmtpServer.Size = new System.Drawing.Size(365, 19);
			this.textSmtpServer.TabIndex = 3;
			//
			// textPopUserId
			//
			this.textPopUserId.Location = new System.Drawing.Point(100, 76);
			this.textPopUserId.Name = "textPopUserId";
			this.textPopUserId.Size = new System.Drawing.Size(365, 19);
			this.textPopUserId.TabIndex = 5;
			//
			// textPopPassword
			//
			this.textPopPassword.Location = new System.Drawing.Point(100, 101);
			this.textPopPassword.Name = "textPopPassword";
			this.textPopPassword.PasswordChar = '*';
			this.textPopPassword.Size = new System.Drawing.Size(365, 19);
			this.textPopPassword.TabIndex = 7;
			//
			// groupBox1_2
			//
			this.groupBox1_2.Controls.Add(this.textPopServer);
			this.groupBox1_2.Controls.Add(this.textSmtpServer);
			this.groupBox1_2.Controls.Add(this.textPopUserId);
			this.groupBox1_2.Controls.Add(this.textPopPassword);
			this.groupBox1_2.Controls.Add(this.label3);
			this.groupBox1_2.Controls.Add(this.label2);
			this.groupBox1_2.Controls.Add(this.label5);
			this.groupBox1_2.Controls.Add(this.label4);
			this.groupBox1_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1_2.Location = new System.Drawing.Point(15, 115);
			this.groupBox1_2.Name = "groupBox1_2";
			this.groupBox1_2.Size = new System.Drawing.Size(486, 140);
			this.groupBox1_2.TabIndex = 1;
			this.groupBox1_2.TabStop = false;
			this.groupBox1_2.Text = "Server";
			//
			// label3
			//
			this.label3.Location = new System.Drawing.Point(20, 50);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(80, 19);
			this.label3.TabIndex = 2;
			this.label3.Text = "SMTP Server";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label2
			//
			this.label2.Location = new System.Drawing.Point(20, 25);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(80, 19);
			this.label2.TabIndex = 0;
			this.label2.Text = "POP Server";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label5
			//
			this.label5.Location = new System.Drawing.Point(20, 100);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(80, 20);
			this.label5.TabIndex = 6;
			this.label5.Text = "Password";
			this.label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// groupBox1_3
			//
			this.groupBox1_3.Controls.Add(this.comboConnectEntry);
			this.groupBox1_3.Controls.Add(this.radioConnectLan);
			this.groupBox1_3.Controls.Add(this.radioConnectDialup);
			this.groupBox1_3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1_3.Location = new System.Drawing.Point(15, 270);
			this.groupBox1_3.Name = "groupBox1_3";
			this.groupBox1_3.Size = new System.Drawing.Size(486, 90);
			this.groupBox1_3.TabIndex = 2;
			this.groupBox1_3.TabStop = false;
			this.groupBox1_3.Text = "Connection Method";
			//
			// radioConnectDialup
			//
			this.radioConnectDialup.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioConnectDialup.Location = new System.Drawing.Point(20, 52);
			this.radioConnectDialup.Name = "radioConnectDialup";
			this.radioConnectDialup.Size = new System.Drawing.Size(120, 17);
			this.radioConnectDialup.TabIndex = 1;
			this.radioConnectDialup.Text = "Dial-up Connection";
			//
			// checkPopBeforeSmtp
			//
			this.checkPopBeforeSmtp.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPopBeforeSmtp.Location = new System.Drawing.Point(20, 25);
			this.checkPopBeforeSmtp.Name = "checkPopBeforeSmtp";
			this.checkPopBeforeSmtp.Size = new System.Drawing.Size(450, 19);
			this.checkPopBeforeSmtp.TabIndex = 0;
			this.checkPopBeforeSmtp.Text = "Send after POP Authentication (POP before SMTP)";
			//
			// textSmtpUserId
			//
			this.textSmtpUserId.Location = new System.Drawing.Point(100, 5);
			this.textSmtpUserId.Name = "textSmtpUserId";
			this.textSmtpUserId.Size = new System.Drawing.Size(340, 19);
			this.textSmtpUserId.TabIndex = 1;
			//
			// label7
			//
			this.label7.Location = new System.Drawing.Point(25, 29);
			this.label7.Name = "label7";
			this.label7.Size = new System.Drawing.Size(70, 20);
			this.label7.TabIndex = 2;
			this.label7.Text = "Password";
			this.label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// label6
			//
			this.label6.Location = new System.Drawing.Point(25, 4);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(70, 20);
			this.label6.TabIndex = 0;
			this.label6.Text = "User ID";
			this.label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// tabControl1
			//
			this.tabControl1.Controls.Add(this.tabPage1);
			this.tabControl1.Controls.Add(this.tabPage2);
			this.tabControl1.Controls.Add(this.tabPage3);
			this.tabControl1.Controls.Add(this.tabPage4);
			this.tabControl1.Controls.Add(this.tabPage5);
			this.tabControl1.Location = new System.Drawing.Point(10, 10);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(523, 410);
			this.tabControl1.TabIndex = 0;
			//
			// tabPage1
			//
			this.tabPage1.Controls.Add(this.groupBox1_1);
			this.tabPage1.Controls.Add(this.groupBox1_2);
			this.tabPage1.Controls.Add(this.groupBox1_3);
			this.tabPage1.Location = new System.Drawing.Point(4, 21);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(515, 385);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Basic Settings";
			//
			// tabPage2
			//
			this.tabPage2.Controls.Add(this.groupBox2_1);
			this.tabPage2.Location = new System.Drawing.Point(4, 21);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(515, 385);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = " Send ";
			//
			// groupBox2_1
			//
			this.groupBox2_1.Controls.Add(this.checkSmtps);
			this.groupBox2_1.Controls.Add(this.checkSmtpAuth);
			this.groupBox2_1.Controls.Add(this.panelSmtpAuth);
			this.groupBox2_1.Controls.Add(this.checkPopBeforeSmtp);
			this.groupBox2_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox2_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox2_1.Name = "groupBox2_1";
			this.groupBox2_1.Size = new System.Drawing.Size(486, 240);
			this.groupBox2_1.TabIndex = 0;
			this.groupBox2_1.TabStop = false;
			this.groupBox2_1.Text = "Authentication Method";
			//
			// checkSmtps
			//
			this.checkSmtps.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtps.Location = new System.Drawing.Point(20, 205);
			this.checkSmtps.Name = "checkSmtps";
			this.checkSmtps.Size = new System.Drawing.Size(450, 19);
			this.checkSmtps.TabIndex = 3;
			this.checkSmtps.Text = "Use SMTPS (SMTP over SSL/TLS)";
			//
			// checkSmtpAuth
			//
			this.checkSmtpAuth.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtpAuth.Location = new System.Drawing.Point(20, 55);
			this.checkSmtpAuth.Name = "checkSmtpAuth";
			this.checkSmtpAuth.Size = new System.Drawing.Size(450, 19);
			this.checkSmtpAuth.TabIndex = 1;
			this.checkSmtpAuth.Text = "Use SMTP Authentication";
			this.checkSmtpAuth.CheckedChanged += new System.EventHandler(this.checkSmtpAuth_CheckedChanged);
			//
			// panelSmtpAuth
			//
			this.panelSmtpAuth.Controls.Add(this.checkSmtpAuthCramMd5);
			this.panelSmtpAuth.Controls.Add(this.checkSmtpAuthPlain);
			this.panelSmtpAuth.Controls.Add(this.checkSmtpAuthLogin);
			this.panelSmtpAuth.Controls.Add(this.checkSmtpUser);
			this.panelSmtpAuth.Controls.Add(this.panelSmtpUser);
			this.panelSmtpAuth.Enabled = false;
			this.panelSmtpAuth.Location = new System.Drawing.Point(10, 80);
			this.panelSmtpAuth.Name = "panelSmtpAuth";
			this.panelSmtpAuth.Size = new System.Drawing.Size(465, 115);
			this.panelSmtpAuth.TabIndex = 2;
			//
			// checkSmtpAuthCramMd5
			//
			this.checkSmtpAuthCramMd5.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtpAuthCramMd5.Location = new System.Drawing.Point(25, 5);
			this.checkSmtpAuthCramMd5.Name = "checkSmtpAuthCramMd5";
			this.checkSmtpAuthCramMd5.Size = new System.Drawing.Size(90, 19);
			this.checkSmtpAuthCramMd5.TabIndex = 0;
			this.checkSmtpAuthCramMd5.Text = "CRAM-MD5";
			//
			// checkSmtpAuthPlain
			//
			this.checkSmtpAuthPlain.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtpAuthPlain.Location = new System.Drawing.Point(200, 5);
			this.checkSmtpAuthPlain.Name = "checkSmtpAuthPlain";
			this.checkSmtpAuthPlain.Size = new System.Drawing.Size(60, 19);
			this.checkSmtpAuthPlain.TabIndex = 2;
			this.checkSmtpAuthPlain.Text = "PLAIN";
			//
			// checkSmtpAuthLogin
			//
			this.checkSmtpAuthLogin.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtpAuthLogin.Location = new System.Drawing.Point(125, 5);
			this.checkSmtpAuthLogin.Name = "checkSmtpAuthLogin";
			this.checkSmtpAuthLogin.Size = new System.Drawing.Size(60, 19);
			this.checkSmtpAuthLogin.TabIndex = 1;
			this.checkSmtpAuthLogin.Text = "LOGIN";
			//
			// checkSmtpUser
			//
			this.checkSmtpUser.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkSmtpUser.Location = new System.Drawing.Point(25, 35);
			this.checkSmtpUser.Name = "checkSmtpUser";
			this.checkSmtpUser.Size = new System.Drawing.Size(410, 19);
			this.checkSmtpUser.TabIndex = 3;
			this.checkSmtpUser.Text = "Use User for SMTP Authentication";
			this.checkSmtpUser.CheckedChanged += new System.EventHandler(this.checkSmtpUser_CheckedChanged);
			//
			// panelSmtpUser
			//
			this.panelSmtpUser.Controls.Add(this.textSmtpPassword);
			this.panelSmtpUser.Controls.Add(this.textSmtpUserId);
			this.panelSmtpUser.Controls.Add(this.label7);
			this.panelSmtpUser.Controls.Add(this.label6);
			this.panelSmtpUser.Enabled = false;
			this.panelSmtpUser.Location = new System.Drawing.Point(0, 60);
			this.panelSmtpUser.Name = "panelSmtpUser";
			this.panelSmtpUser.Size = new System.Drawing.Size(465, 55);
			this.panelSmtpUser.TabIndex = 4;
			//
			// textSmtpPassword
			//
			this.textSmtpPassword.Location = new System.Drawing.Point(100, 30);
			this.textSmtpPassword.Name = "textSmtpPassword";
			this.textSmtpPassword.PasswordChar = '*';
			this.textSmtpPassword.Size = new System.Drawing.Size(340, 19);
			this.textSmtpPassword.TabIndex = 3;
			//
			// tabPage3
			//
			this.tabPage3.Controls.Add(this.groupBox3_3);
			this.tabPage3.Controls.Add(this.groupBox3_2);
			this.tabPage3.Controls.Add(this.groupBox3_1);
			this.tabPage3.Location = new System.Drawing.Point(4, 21);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(515, 385);
			this.tabPage3.TabIndex = 2;
			this.tabPage3.Text = " Receive ";
			//
			// groupBox3_3
			//
			this.groupBox3_3.Controls.Add(this.checkLeaveMessage);
			this.groupBox3_3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_3.Location = new System.Drawing.Point(15, 275);
			this.groupBox3_3.Name = "groupBox3_3";
			this.groupBox3_3.Size = new System.Drawing.Size(486, 60);
			this.groupBox3_3.TabIndex = 2;
			this.groupBox3_3.TabStop = false;
			this.groupBox3_3.Text = "Others";
			//
			// FormDlgSetup
			//
			this.AcceptButton = this.buttonOk;
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None;
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(544, 468);
			this.ControlBox = false;
			this.Controls.Add(this.buttonCancel);
			this.Controls.Add(this.buttonOk);
			this.Controls.Add(this.tabControl1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "FormDlgSetup";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Setup";
			this.Load += new System.EventHandler(this.FormDlgSetup_Load);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormDlgSetup_FormClosing);
			this.tabPage4.ResumeLayout(false);
			this.groupBox4_2.ResumeLayout(false);
			this.groupBox4_1.ResumeLayout(false);
			this.groupBox4_1.PerformLayout();
			this.groupBox4_3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericAdjustLen)).EndInit();
			this.groupBox3_1.ResumeLayout(false);
			this.groupBox3_2.ResumeLayout(false);
			this.panelAutoReceive.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericAutoReceiveInterval)).EndInit();
			this.tabPage5.ResumeLayout(false);
			this.groupBox5_1.ResumeLayout(false);
			this.panelSignature.ResumeLayout(false);
			this.panelSignature.PerformLayout();
			this.groupBox1_1.ResumeLayout(false);
			this.groupBox1_1.PerformLayout();
			this.groupBox1_2.ResumeLayout(false);
			this.groupBox1_2.PerformLayout();
			this.groupBox1_3.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.groupBox2_1.ResumeLayout(false);
			this.panelSmtpAuth.ResumeLayout(false);
			this.panelSmtpUser.ResumeLayout(false);
			this.panelSmtpUser.PerformLayout();
			this.tabPage3.ResumeLayout(false);
			this.groupBox3_3.ResumeLayout(false);
			this.ResumeLayout(false);
		}
	}
}
