/*
 * A modal settings dialog for a mail client. On Load it reads account, connection, send, receive,
 * message-encoding and signature options from an AwIni store into its controls. While it is open,
 * check boxes and combos enable or disable the panels that depend on them. On Closing with OK it
 * copies every value into the static AppCommon fields and writes it back to the ini; on any other
 * result it only discards pending signature row changes. Signatures are data-bound to
 * AppCommon.DvSgn through the binding manager that Load sets up, so the Add, Delete and signature
 * combo handlers rely on Load having run first.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Text;
using Telsano.Setting;
using Telsano.Dialup;

namespace MailMgr
{
	public class FormDlgSetup : System.Windows.Forms.Form
	{
		private System.Windows.Forms.TextBox textPopServer;
		private System.Windows.Forms.TextBox textSmtpServer;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label0;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.TextBox textFromName;
		private System.Windows.Forms.TextBox textFromAddress;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Button buttonCancel;
		private System.Windows.Forms.Button buttonOk;
		private System.Windows.Forms.ComboBox comboConnectEntry;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabPage1;
		private System.Windows.Forms.TabPage tabPage2;
		private System.Windows.Forms.TextBox textPopUserId;
		private System.Windows.Forms.TextBox textPopPassword;
		private System.Windows.Forms.RadioButton radioConnectLan;
		private System.Windows.Forms.RadioButton radioConnectDialup;
		private System.Windows.Forms.CheckBox checkSmtpAuth;
		private System.Windows.Forms.Panel panelSmtpAuth;
		private System.Windows.Forms.CheckBox checkSmtpAuthCramMd5;
		private System.Windows.Forms.CheckBox checkSmtpAuthPlain;
		private System.Windows.Forms.CheckBox checkSmtpAuthLogin;
		private System.Windows.Forms.CheckBox checkSmtpUser;
		private System.Windows.Forms.Panel panelSmtpUser;
		private System.Windows.Forms.TextBox textSmtpPassword;
		private System.Windows.Forms.TextBox textSmtpUserId;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.CheckBox checkPopBeforeSmtp;
		private System.Windows.Forms.TabPage tabPage3;
		private System.Windows.Forms.CheckBox checkAutoReceive;
		private System.Windows.Forms.CheckBox checkAutoReceiveDialog;
		private System.Windows.Forms.CheckBox checkLeaveMessage;
		private System.Windows.Forms.CheckBox checkApop;
		private System.Windows.Forms.NumericUpDown numericAutoReceiveInterval;
		private System.Windows.Forms.Label labelAutoReceive;
		private System.Windows.Forms.Panel panelAutoReceive;
		private System.Windows.Forms.CheckBox checkAutoReceiveSound;
		private System.Windows.Forms.TabPage tabPage4;
		private System.Windows.Forms.Button buttonAdd;
		private System.Windows.Forms.Button buttonDelete;
		private System.Windows.Forms.ComboBox comboSignatureName;
		private System.Windows.Forms.TextBox textSignatureBody;
		private System.Windows.Forms.Panel panelSignature;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Label label8;
		private System.Windows.Forms.NumericUpDown numericAdjustLen;
		private System.Windows.Forms.GroupBox groupBox1_2;
		private System.Windows.Forms.GroupBox groupBox1_1;
		private System.Windows.Forms.GroupBox groupBox1_3;
		private System.Windows.Forms.GroupBox groupBox2_1;
		private System.Windows.Forms.GroupBox groupBox3_3;
		private System.Windows.Forms.GroupBox groupBox3_2;
		private System.Windows.Forms.GroupBox groupBox3_1;
		private System.Windows.Forms.Label label10;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.Label label12;
		private ComboBox	comboLanguage;
		private TextBox		textCharset;
		private ComboBox comboContentTransferEncoding;
		private TabPage tabPage5;
		private Label label13;
		private Label label14;
		private GroupBox groupBox4_2;
		private GroupBox groupBox4_1;
		private GroupBox groupBox4_3;
		private GroupBox groupBox5_1;
		private ComboBox comboFieldEncoding;
		private ComboBox comboParameterEncoding;
		private Button buttonResetPage4;
		private Label label15;
		private ComboBox comboAttachmentEncoding;
		/// <summary>
		/// Currency manager for AppCommon.DvSgn, taken from this form's BindingContext in Load. The
		/// signature combo and body text box bind through it, so its Position and EndCurrentEdit
		/// act on both controls at once.
		/// </summary>
		private BindingManagerBase	_bmb;
		/// <summary>
		/// 必要なデザイナ変数です。
		/// </summary>
		private System.ComponentModel.Container components = null;

		public FormDlgSetup()
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}

		/// <summary>
		/// 使用されているリソースに後処理を実行します。
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Several panels start disabled (SMTP auth, SMTP user, auto receive, signature), and only
		/// their check-box handlers or setupControlStateSignature enable them. The auto-receive
		/// interval allows 1–60 with default 10. The adjust length allows 10–255 with default 70,
		/// which matches the fallback used in Load and the reset button.
		/// </summary>
		private void InitializeComponent()
		{
			this.groupBox1_2 = new System.Windows.Forms.GroupBox();
			this.textPopServer = new System.Windows.Forms.TextBox();
			this.textSmtpServer = new System.Windows.Forms.TextBox();
			this.textPopUserId = new System.Windows.Forms.TextBox();
			this.textPopPassword = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label5 = new System.Windows.Forms.Label();
			this.label4 = new System.Windows.Forms.Label();
			this.groupBox1_1 = new System.Windows.Forms.GroupBox();
			this.label0 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.textFromName = new System.Windows.Forms.TextBox();
			this.textFromAddress = new System.Windows.Forms.TextBox();
			this.buttonCancel = new System.Windows.Forms.Button();
			this.buttonOk = new System.Windows.Forms.Button();
			this.groupBox1_3 = new System.Windows.Forms.GroupBox();
			this.comboConnectEntry = new System.Windows.Forms.ComboBox();
			this.radioConnectLan = new System.Windows.Forms.RadioButton();
			this.radioConnectDialup = new System.Windows.Forms.RadioButton();
			this.groupBox2_1 = new System.Windows.Forms.GroupBox();
			this.checkSmtpAuth = new System.Windows.Forms.CheckBox();
			this.panelSmtpAuth = new System.Windows.Forms.Panel();
			this.checkSmtpAuthCramMd5 = new System.Windows.Forms.CheckBox();
			this.checkSmtpAuthPlain = new System.Windows.Forms.CheckBox();
			this.checkSmtpAuthLogin = new System.Windows.Forms.CheckBox();
			this.checkSmtpUser = new System.Windows.Forms.CheckBox();
			this.panelSmtpUser = new System.Windows.Forms.Panel();
			this.textSmtpPassword = new System.Windows.Forms.TextBox();
			this.textSmtpUserId = new System.Windows.Forms.TextBox();
			this.label7 = new System.Windows.Forms.Label();
			this.label6 = new System.Windows.Forms.Label();
			this.checkPopBeforeSmtp = new System.Windows.Forms.CheckBox();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabPage1 = new System.Windows.Forms.TabPage();
			this.tabPage2 = new System.Windows.Forms.TabPage();
			this.tabPage3 = new System.Windows.Forms.TabPage();
			this.groupBox3_3 = new System.Windows.Forms.GroupBox();
			this.checkLeaveMessage = new System.Windows.Forms.CheckBox();
			this.groupBox3_2 = new System.Windows.Forms.GroupBox();
			this.panelAutoReceive = new System.Windows.Forms.Panel();
			this.checkAutoReceiveSound = new System.Windows.Forms.CheckBox();
			this.labelAutoReceive = new System.Windows.Forms.Label();
			this.numericAutoReceiveInterval = new System.Windows.Forms.NumericUpDown();
			this.checkAutoReceiveDialog = new System.Windows.Forms.CheckBox();
			this.checkAutoReceive = new System.Windows.Forms.CheckBox();
			this.groupBox3_1 = new System.Windows.Forms.GroupBox();
			this.checkApop = new System.Windows.Forms.CheckBox();
			this.tabPage4 = new System.Windows.Forms.TabPage();
			this.groupBox4_2 = new System.Windows.Forms.GroupBox();
			this.comboAttachmentEncoding = new System.Windows.Forms.ComboBox();
			this.label15 = new System.Windows.Forms.Label();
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
			this.tabPage5 = new System.Windows.Forms.TabPage();
			this.groupBox5_1 = new System.Windows.Forms.GroupBox();
			this.buttonDelete = new System.Windows.Forms.Button();
			this.buttonAdd = new System.Windows.Forms.Button();
			this.panelSignature = new System.Windows.Forms.Panel();
			this.textSignatureBody = new System.Windows.Forms.TextBox();
			this.comboSignatureName = new System.Windows.Forms.ComboBox();
			this.groupBox1_2.SuspendLayout();
			this.groupBox1_1.SuspendLayout();
			this.groupBox1_3.SuspendLayout();
			this.groupBox2_1.SuspendLayout();
			this.panelSmtpAuth.SuspendLayout();
			this.panelSmtpUser.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tabPage1.SuspendLayout();
			this.tabPage2.SuspendLayout();
			this.tabPage3.SuspendLayout();
			this.groupBox3_3.SuspendLayout();
			this.groupBox3_2.SuspendLayout();
			this.panelAutoReceive.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericAutoReceiveInterval)).BeginInit();
			this.groupBox3_1.SuspendLayout();
			this.tabPage4.SuspendLayout();
			this.groupBox4_2.SuspendLayout();
			this.groupBox4_1.SuspendLayout();
			this.groupBox4_3.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.numericAdjustLen)).BeginInit();
			this.tabPage5.SuspendLayout();
			this.groupBox5_1.SuspendLayout();
			this.panelSignature.SuspendLayout();
			this.SuspendLayout();
			// 
			// groupBox1_2
			// 
			this.groupBox1_2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.textPopServer,
																					  this.textSmtpServer,
																					  this.textPopUserId,
																					  this.textPopPassword,
																					  this.label3,
																					  this.label2,
																					  this.label5,
																					  this.label4});
			this.groupBox1_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1_2.Location = new System.Drawing.Point(15, 115);
			this.groupBox1_2.Name = "groupBox1_2";
			this.groupBox1_2.Size = new System.Drawing.Size(486, 140);
			this.groupBox1_2.TabIndex = 1;
			this.groupBox1_2.TabStop = false;
			this.groupBox1_2.Text = "Server";
			// 
			// textPopServer
			// 
			this.textPopServer.Location = new System.Drawing.Point(100, 25);
			this.textPopServer.Name = "textPopServer";
			this.textPopServer.Size = new System.Drawing.Size(365, 19);
			this.textPopServer.TabIndex = 1;
			this.textPopServer.Text = "";
			// 
			// textSmtpServer
			// 
			this.textSmtpServer.Location = new System.Drawing.Point(100, 50);
			this.textSmtpServer.Name = "textSmtpServer";
			this.textSmtpServer.Size = new System.Drawing.Size(365, 19);
			this.textSmtpServer.TabIndex = 3;
			this.textSmtpServer.Text = "";
			// 
			// textPopUserId
			// 
			this.textPopUserId.Location = new System.Drawing.Point(100, 76);
			this.textPopUserId.Name = "textPopUserId";
			this.textPopUserId.Size = new System.Drawing.Size(365, 19);
			this.textPopUserId.TabIndex = 5;
			this.textPopUserId.Text = "";
			// 
			// textPopPassword
			// 
			this.textPopPassword.Location = new System.Drawing.Point(100, 101);
			this.textPopPassword.Name = "textPopPassword";
			this.textPopPassword.PasswordChar = '*';
			this.textPopPassword.Size = new System.Drawing.Size(365, 19);
			this.textPopPassword.TabIndex = 7;
			this.textPopPassword.Text = "";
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
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(20, 75);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(80, 20);
			this.label4.TabIndex = 4;
			this.label4.Text = "User ID";
			this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// groupBox1_1
			// 
			this.groupBox1_1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.label0,
																					  this.label1,
																					  this.textFromName,
																					  this.textFromAddress});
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
			this.textFromName.Text = "";
			// 
			// textFromAddress
			// 
			this.textFromAddress.Location = new System.Drawing.Point(100, 50);
			this.textFromAddress.Name = "textFromAddress";
			this.textFromAddress.Size = new System.Drawing.Size(365, 19);
			this.textFromAddress.TabIndex = 3;
			this.textFromAddress.Text = "";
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
			// groupBox1_3
			// 
			this.groupBox1_3.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.comboConnectEntry,
																					  this.radioConnectLan,
																					  this.radioConnectDialup});
			this.groupBox1_3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox1_3.Location = new System.Drawing.Point(15, 270);
			this.groupBox1_3.Name = "groupBox1_3";
			this.groupBox1_3.Size = new System.Drawing.Size(486, 90);
			this.groupBox1_3.TabIndex = 2;
			this.groupBox1_3.TabStop = false;
			this.groupBox1_3.Text = "Connection Method";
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
			// radioConnectDialup
			// 
			this.radioConnectDialup.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.radioConnectDialup.Location = new System.Drawing.Point(20, 52);
			this.radioConnectDialup.Name = "radioConnectDialup";
			this.radioConnectDialup.Size = new System.Drawing.Size(120, 17);
			this.radioConnectDialup.TabIndex = 1;
			this.radioConnectDialup.Text = "Dial-up Connection";
			// 
			// groupBox2_1
			// 
			this.groupBox2_1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.checkSmtpAuth,
																					  this.panelSmtpAuth,
																					  this.checkPopBeforeSmtp});
			this.groupBox2_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox2_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox2_1.Name = "groupBox2_1";
			this.groupBox2_1.Size = new System.Drawing.Size(486, 210);
			this.groupBox2_1.TabIndex = 0;
			this.groupBox2_1.TabStop = false;
			this.groupBox2_1.Text = "Authentication Method";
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
			this.panelSmtpAuth.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.checkSmtpAuthCramMd5,
																						this.checkSmtpAuthPlain,
																						this.checkSmtpAuthLogin,
																						this.checkSmtpUser,
																						this.panelSmtpUser});
			this.panelSmtpAuth.Enabled = false;
			this.panelSmtpAuth.Location = new System.Drawing.Point(10, 80);
			this.panelSmtpAuth.Name = "panelSmtpAuth";
			this.panelSmtpAuth.Size = new System.Drawing.Size(465, 120);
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
			this.panelSmtpUser.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.textSmtpPassword,
																						this.textSmtpUserId,
																						this.label7,
																						this.label6});
			this.panelSmtpUser.Enabled = false;
			this.panelSmtpUser.Location = new System.Drawing.Point(0, 60);
			this.panelSmtpUser.Name = "panelSmtpUser";
			this.panelSmtpUser.Size = new System.Drawing.Size(465, 60);
			this.panelSmtpUser.TabIndex = 4;
			// 
			// textSmtpPassword
			// 
			this.textSmtpPassword.Location = new System.Drawing.Point(100, 30);
			this.textSmtpPassword.Name = "textSmtpPassword";
			this.textSmtpPassword.PasswordChar = '*';
			this.textSmtpPassword.Size = new System.Drawing.Size(340, 19);
			this.textSmtpPassword.TabIndex = 3;
			this.textSmtpPassword.Text = "";
			// 
			// textSmtpUserId
			// 
			this.textSmtpUserId.Location = new System.Drawing.Point(100, 5);
			this.textSmtpUserId.Name = "textSmtpUserId";
			this.textSmtpUserId.Size = new System.Drawing.Size(340, 19);
			this.textSmtpUserId.TabIndex = 1;
			this.textSmtpUserId.Text = "";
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
			// checkPopBeforeSmtp
			// 
			this.checkPopBeforeSmtp.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.checkPopBeforeSmtp.Location = new System.Drawing.Point(20, 25);
			this.checkPopBeforeSmtp.Name = "checkPopBeforeSmtp";
			this.checkPopBeforeSmtp.Size = new System.Drawing.Size(450, 19);
			this.checkPopBeforeSmtp.TabIndex = 0;
			this.checkPopBeforeSmtp.Text = "Send after POP Authentication (POP before SMTP)";
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.tabPage1,
																					  this.tabPage2,
																					  this.tabPage3,
																					  this.tabPage4,
																					  this.tabPage5});
			this.tabControl1.Location = new System.Drawing.Point(10, 10);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(523, 410);
			this.tabControl1.TabIndex = 0;
			// 
			// tabPage1
			// 
			this.tabPage1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.groupBox1_1,
																				   this.groupBox1_2,
																				   this.groupBox1_3});
			this.tabPage1.Location = new System.Drawing.Point(4, 21);
			this.tabPage1.Name = "tabPage1";
			this.tabPage1.Size = new System.Drawing.Size(515, 385);
			this.tabPage1.TabIndex = 0;
			this.tabPage1.Text = "Basic Settings";
			// 
			// tabPage2
			// 
			this.tabPage2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.groupBox2_1});
			this.tabPage2.Location = new System.Drawing.Point(4, 21);
			this.tabPage2.Name = "tabPage2";
			this.tabPage2.Size = new System.Drawing.Size(515, 385);
			this.tabPage2.TabIndex = 1;
			this.tabPage2.Text = " Send ";
			// 
			// tabPage3
			// 
			this.tabPage3.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.groupBox3_3,
																				   this.groupBox3_2,
																				   this.groupBox3_1});
			this.tabPage3.Location = new System.Drawing.Point(4, 21);
			this.tabPage3.Name = "tabPage3";
			this.tabPage3.Size = new System.Drawing.Size(515, 385);
			this.tabPage3.TabIndex = 2;
			this.tabPage3.Text = " Receive ";
			// 
			// groupBox3_3
			// 
			this.groupBox3_3.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.checkLeaveMessage});
			this.groupBox3_3.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_3.Location = new System.Drawing.Point(15, 230);
			this.groupBox3_3.Name = "groupBox3_3";
			this.groupBox3_3.Size = new System.Drawing.Size(486, 60);
			this.groupBox3_3.TabIndex = 2;
			this.groupBox3_3.TabStop = false;
			this.groupBox3_3.Text = "Others";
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
			// groupBox3_2
			// 
			this.groupBox3_2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.panelAutoReceive,
																					  this.checkAutoReceive});
			this.groupBox3_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_2.Location = new System.Drawing.Point(15, 85);
			this.groupBox3_2.Name = "groupBox3_2";
			this.groupBox3_2.Size = new System.Drawing.Size(486, 135);
			this.groupBox3_2.TabIndex = 1;
			this.groupBox3_2.TabStop = false;
			this.groupBox3_2.Text = "Automatic Receiving";
			// 
			// panelAutoReceive
			// 
			this.panelAutoReceive.Controls.AddRange(new System.Windows.Forms.Control[] {
																						   this.checkAutoReceiveSound,
																						   this.labelAutoReceive,
																						   this.numericAutoReceiveInterval,
																						   this.checkAutoReceiveDialog});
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
			this.numericAutoReceiveInterval.Maximum = new System.Decimal(new int[] {
																					   60,
																					   0,
																					   0,
																					   0});
			this.numericAutoReceiveInterval.Minimum = new System.Decimal(new int[] {
																					   1,
																					   0,
																					   0,
																					   0});
			this.numericAutoReceiveInterval.Name = "numericAutoReceiveInterval";
			this.numericAutoReceiveInterval.Size = new System.Drawing.Size(40, 19);
			this.numericAutoReceiveInterval.TabIndex = 0;
			this.numericAutoReceiveInterval.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.numericAutoReceiveInterval.Value = new System.Decimal(new int[] {
																					 10,
																					 0,
																					 0,
																					 0});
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
			// groupBox3_1
			// 
			this.groupBox3_1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.checkApop});
			this.groupBox3_1.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox3_1.Location = new System.Drawing.Point(15, 15);
			this.groupBox3_1.Name = "groupBox3_1";
			this.groupBox3_1.Size = new System.Drawing.Size(486, 60);
			this.groupBox3_1.TabIndex = 0;
			this.groupBox3_1.TabStop = false;
			this.groupBox3_1.Text = "Authentication Method";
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
			// tabPage4
			// 
			this.tabPage4.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.groupBox4_2,
																				   this.groupBox4_1,
																				   this.groupBox4_3,
																				   this.buttonResetPage4});
			this.tabPage4.Location = new System.Drawing.Point(4, 21);
			this.tabPage4.Name = "tabPage4";
			this.tabPage4.Size = new System.Drawing.Size(515, 385);
			this.tabPage4.TabIndex = 3;
			this.tabPage4.Text = "Message Creation";
			// 
			// groupBox4_2
			// 
			this.groupBox4_2.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.comboAttachmentEncoding,
																					  this.label15,
																					  this.comboParameterEncoding,
																					  this.comboFieldEncoding,
																					  this.label14,
																					  this.label13});
			this.groupBox4_2.FlatStyle = System.Windows.Forms.FlatStyle.System;
			this.groupBox4_2.Location = new System.Drawing.Point(15, 110);
			this.groupBox4_2.Name = "groupBox4_2";
			this.groupBox4_2.Size = new System.Drawing.Size(486, 82);
			this.groupBox4_2.TabIndex = 1;
			this.groupBox4_2.TabStop = false;
			this.groupBox4_2.Text = "Encoding Method";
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
			// label15
			// 
			this.label15.Location = new System.Drawing.Point(20, 50);
			this.label15.Name = "label15";
			this.label15.Size = new System.Drawing.Size(80, 19);
			this.label15.TabIndex = 4;
			this.label15.Text = "Attachment";
			this.label15.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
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
			this.groupBox4_1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.comboContentTransferEncoding,
																					  this.label12,
																					  this.label11,
																					  this.label10,
																					  this.textCharset,
																					  this.comboLanguage});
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
			this.textCharset.Text = "";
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
			this.groupBox4_3.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.label9,
																					  this.label8,
																					  this.numericAdjustLen});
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
			this.numericAdjustLen.Maximum = new System.Decimal(new int[] {
																			 255,
																			 0,
																			 0,
																			 0});
			this.numericAdjustLen.Minimum = new System.Decimal(new int[] {
																			 10,
																			 0,
																			 0,
																			 0});
			this.numericAdjustLen.Name = "numericAdjustLen";
			this.numericAdjustLen.Size = new System.Drawing.Size(45, 19);
			this.numericAdjustLen.TabIndex = 1;
			this.numericAdjustLen.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			this.numericAdjustLen.Value = new System.Decimal(new int[] {
																		   70,
																		   0,
																		   0,
																		   0});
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
			// tabPage5
			// 
			this.tabPage5.Controls.AddRange(new System.Windows.Forms.Control[] {
																				   this.groupBox5_1});
			this.tabPage5.Location = new System.Drawing.Point(4, 21);
			this.tabPage5.Name = "tabPage5";
			this.tabPage5.Size = new System.Drawing.Size(515, 385);
			this.tabPage5.TabIndex = 4;
			this.tabPage5.Text = " Signature ";
			// 
			// groupBox5_1
			// 
			this.groupBox5_1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					  this.buttonDelete,
																					  this.buttonAdd,
																					  this.panelSignature});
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
			this.panelSignature.Controls.AddRange(new System.Windows.Forms.Control[] {
																						 this.textSignatureBody,
																						 this.comboSignatureName});
			this.panelSignature.Enabled = false;
			this.panelSignature.Location = new System.Drawing.Point(15, 20);
			this.panelSignature.Name = "panelSignature";
			this.panelSignature.Size = new System.Drawing.Size(458, 240);
			this.panelSignature.TabIndex = 2;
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
			this.textSignatureBody.Text = "";
			this.textSignatureBody.WordWrap = false;
			// 
			// comboSignatureName
			// 
			this.comboSignatureName.Location = new System.Drawing.Point(5, 5);
			this.comboSignatureName.MaxDropDownItems = 10;
			this.comboSignatureName.Name = "comboSignatureName";
			this.comboSignatureName.Size = new System.Drawing.Size(280, 20);
			this.comboSignatureName.TabIndex = 0;
			this.comboSignatureName.DropDown += new System.EventHandler(this.comboSignatureName_DropDown);
			this.comboSignatureName.Leave += new System.EventHandler(this.comboSignatureName_Leave);
			// 
			// FormDlgSetup
			// 
			this.AcceptButton = this.buttonOk;
			this.AutoScale = false;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
			this.CancelButton = this.buttonCancel;
			this.ClientSize = new System.Drawing.Size(544, 468);
			this.ControlBox = false;
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.tabControl1,
																		  this.buttonCancel,
																		  this.buttonOk});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Name = "FormDlgSetup";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Setup";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormDlgSetup_Closing);
			this.Load += new System.EventHandler(this.FormDlgSetup_Load);
			this.groupBox1_2.ResumeLayout(false);
			this.groupBox1_1.ResumeLayout(false);
			this.groupBox1_3.ResumeLayout(false);
			this.groupBox2_1.ResumeLayout(false);
			this.panelSmtpAuth.ResumeLayout(false);
			this.panelSmtpUser.ResumeLayout(false);
			this.tabControl1.ResumeLayout(false);
			this.tabPage1.ResumeLayout(false);
			this.tabPage2.ResumeLayout(false);
			this.tabPage3.ResumeLayout(false);
			this.groupBox3_3.ResumeLayout(false);
			this.groupBox3_2.ResumeLayout(false);
			this.panelAutoReceive.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericAutoReceiveInterval)).EndInit();
			this.groupBox3_1.ResumeLayout(false);
			this.tabPage4.ResumeLayout(false);
			this.groupBox4_2.ResumeLayout(false);
			this.groupBox4_1.ResumeLayout(false);
			this.groupBox4_3.ResumeLayout(false);
			((System.ComponentModel.ISupportInitialize)(this.numericAdjustLen)).EndInit();
			this.tabPage5.ResumeLayout(false);
			this.groupBox5_1.ResumeLayout(false);
			this.panelSignature.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		private void setupControlStateSignature()
		{
			// The signature editor is usable only while at least one signature row exists.
			if ( 0 < AppCommon.DvSgn.Count )
				panelSignature.Enabled = true;
			else
				panelSignature.Enabled = false;
			// Delete follows the panel, so it cannot be pressed on an empty table.
			buttonDelete.Enabled = panelSignature.Enabled;
		}

		/// <summary>
		/// Derives the charset text and transfer-encoding selection from the language combo. It
		/// expects both combos to be populated in the order Load adds them, and it runs on every
		/// language change as well as once explicitly from Load.
		/// </summary>
		private void setupControlStateLanguage()
		{
			AwIni	ini = new AwIni();
			// Index 0 ("Default") forces us-ascii with 7bit and locks both fields.
			if ( comboLanguage.SelectedIndex == 0 ) {
				textCharset.Enabled = false;
				comboContentTransferEncoding.Enabled = false;
				textCharset.Text = "us-ascii";
				comboContentTransferEncoding.SelectedIndex = 0;
			}
			else if ( comboLanguage.SelectedIndex == ( comboLanguage.Items.Count - 1 ) ) {
				// The last item ("Others") unlocks both fields so the user can type any charset
				// and pick any encoding.
				textCharset.Enabled = true;
				comboContentTransferEncoding.Enabled = true;
				// The stored charset is only filled in when the box is empty, so text already
				// typed while switching between items is kept.
				if ( textCharset.Text == "" )
					textCharset.Text = ini.GetValue( Application.ProductName, "Charset", "us-ascii" );
				// The encoding is restored from the ini only when nothing is selected yet. A
				// non-numeric or out-of-range stored index throws, and the catch falls back to 0
				// (7bit).
				if ( comboContentTransferEncoding.SelectedIndex < 0 ) {
					try {
						comboContentTransferEncoding.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "ContentTransferEncodingIndex", "0" ) );
					}
					catch {
						comboContentTransferEncoding.SelectedIndex = 0;
					}
				}
			}
			else {
				textCharset.Enabled = false;
				comboContentTransferEncoding.Enabled = false;
				// Any other item's text is itself the charset name. The switch then picks an
				// encoding by its index in the list Load adds (0 7bit, 1 8bit, 2 base64, 3
				// quoted-printable). For example, "iso-8859-2" gives index 3. If no language is
				// selected (index -1), this branch runs with empty text, which sets an empty
				// charset and 7bit.
				string	cs = comboLanguage.Text;
				textCharset.Text = cs;
				switch ( cs ) {
				case "us-ascii":
					comboContentTransferEncoding.SelectedIndex = 0;		//	7bit
					break;
				case "iso-8859-1":
				case "iso-8859-2":
					comboContentTransferEncoding.SelectedIndex = 3;		//	quoted-printable
					break;
				case "iso-2022-jp":
				case "utf-7":
					comboContentTransferEncoding.SelectedIndex = 0;		//	7bit
					break;
				case "utf-8":
					comboContentTransferEncoding.SelectedIndex = 1;		//	8bit
					break;
				default:
					comboContentTransferEncoding.SelectedIndex = 0;		//	7bit
					break;
				}
			}
		}

		private void setupControlStateForCurrentEdition()
		{
			// Any edition name other than "Professional Edition" disables auto receive, adjustment
			// and signatures. "Light Edition" additionally disables connection method and both
			// authentication groups.
			if ( AppValue.EditionName != "Professional Edition" ) {
				groupBox3_2.Enabled = false;		//	Setup -- Receive - Automatic Receiving
				groupBox4_3.Enabled = false;		//	Setup -- Message Creation - Adjustment
				groupBox5_1.Enabled = false;		//	Setup --- Signature
				if ( AppValue.EditionName == "Light Edition" ) {
					groupBox1_3.Enabled = false;		//	Setup -- Basic Settings - Connection Method
					groupBox2_1.Enabled = false;		//	Setup -- Send - Authentication Method
					groupBox3_1.Enabled = false;		//	Setup -- Receive - Authentication Method
				}
			}
		}

		/// <summary>
		/// Populating goes in this order: basic settings, send, receive, message creation,
		/// signature, then edition gating last, so that gating overrides any enabling done by
		/// CheckedChanged handlers fired while loading.
		/// </summary>
		private void FormDlgSetup_Load(object sender, System.EventArgs e)
		{
			AwIni	ini = new AwIni();
			//	Basic Settings
			textFromName.Text = ini.GetValue( Application.ProductName, "FromName", "" );
			textFromAddress.Text = ini.GetValue( Application.ProductName, "FromAddress", "" );
			textPopServer.Text = ini.GetValue( Application.ProductName, "PopServer", "" );
			textSmtpServer.Text = ini.GetValue( Application.ProductName, "SmtpServer", "" );
			textPopUserId.Text = ini.GetValue( Application.ProductName, "PopUserId", "" );
			//	encrypted password
			string	decryptedPassword = "";
			// Passwords are stored as Base64 of the AwCryptogram-encrypted UTF-16 bytes, the
			// reverse of what Closing writes. Any exception from decoding or decrypting leaves the
			// box empty.
			string	iniPassword = ini.GetValue( Application.ProductName, "PopPassword", "" );
			try {
				byte[] encryptedBytes = Convert.FromBase64String( iniPassword );
				byte[] decryptedBytes = Telsano.Utility.AwCryptogram.Decrypt( encryptedBytes, AppCommon.CryptogramKey );
				decryptedPassword = System.Text.Encoding.Unicode.GetString( decryptedBytes );
			}
			catch {
			}
			textPopPassword.Text = decryptedPassword;
			try {
				// An unparsable value leaves the designer default, which is LAN.
				radioConnectDialup.Checked = bool.Parse( ini.GetValue( Application.ProductName, "ConnectDialup", "False" ) );
				radioConnectLan.Checked = !radioConnectDialup.Checked;
			}
			catch {}
			AwDialupLE		dl = new AwDialupLE();
			string[]		entryNames = dl.GetEntryNames();
			int				i;
			// With no entry names, the combo stays empty and the stored entry name is not looked
			// up.
			if ( entryNames != null ) {
				for ( i = 0; i < entryNames.Length; i++ ) {
					comboConnectEntry.Items.Add( entryNames[i] );
				}
				string	eName = ini.GetValue( Application.ProductName, "ConnectEntryName", "" );
				if ( eName != "" ) {
					// The loop does not stop at the first match, so with duplicate names the last
					// one is selected. A stored name that is missing from the list leaves nothing
					// selected.
					for ( int n = 0; n < comboConnectEntry.Items.Count; n++ ) {
						if ( comboConnectEntry.Items[n].ToString() == eName )
							comboConnectEntry.SelectedIndex = n;
					}
				}
			}
			//	... Send
			try {
				// All six flags share one try, so the first unparsable value skips the rest and
				// leaves them unchecked. Setting Checked fires the CheckedChanged handlers, which
				// enable the matching panels. The key "PopBeforSmtp" must match the one written in
				// Closing.
				checkPopBeforeSmtp.Checked = bool.Parse( ini.GetValue( Application.ProductName, "PopBeforSmtp", "False" ) );
				checkSmtpAuth.Checked = bool.Parse( ini.GetValue( Application.ProductName, "SmtpAuth", "False" ) );
				checkSmtpAuthCramMd5.Checked = bool.Parse( ini.GetValue( Application.ProductName, "SmtpAuthCramMd5", "False" ) );
				checkSmtpAuthLogin.Checked = bool.Parse( ini.GetValue( Application.ProductName, "SmtpAuthLogin", "False" ) );
				checkSmtpAuthPlain.Checked = bool.Parse( ini.GetValue( Application.ProductName, "SmtpAuthPlain", "False" ) );
				checkSmtpUser.Checked = bool.Parse( ini.GetValue( Application.ProductName, "SmtpUser", "False" ) );
			}
			catch {}
			textSmtpUserId.Text = ini.GetValue( Application.ProductName, "SmtpUserId", "" );
			//	encrypted password
			decryptedPassword = "";
			iniPassword = ini.GetValue( Application.ProductName, "SmtpPassword", "" );
			try {
				byte[] encryptedBytes = Convert.FromBase64String( iniPassword );
				byte[] decryptedBytes = Telsano.Utility.AwCryptogram.Decrypt( encryptedBytes, AppCommon.CryptogramKey );
				decryptedPassword = System.Text.Encoding.Unicode.GetString( decryptedBytes );
			}
			catch {
			}
			textSmtpPassword.Text = decryptedPassword;
			//	... Receive
			try {
				checkApop.Checked = bool.Parse( ini.GetValue( Application.ProductName, "Apop", "False" ) );
			}
			catch {}
			try {
				checkAutoReceive.Checked = bool.Parse( ini.GetValue( Application.ProductName, "AutoReceive", "False" ) );
				// Setting Value outside 1–60 throws, so the catch also skips the dialog and sound
				// flags after it.
				numericAutoReceiveInterval.Value = decimal.Parse( ini.GetValue( Application.ProductName, "AutoReceiveInterval", "10" ) );
				checkAutoReceiveDialog.Checked = bool.Parse( ini.GetValue( Application.ProductName, "AutoReceiveDialog", "False" ) );
				checkAutoReceiveSound.Checked = bool.Parse( ini.GetValue( Application.ProductName, "AutoReceiveSound", "False" ) );
			}
			catch {}
			try {
				checkLeaveMessage.Checked = bool.Parse( ini.GetValue( Application.ProductName, "LeaveMessage", "False" ) );
			}
			catch {}
			//	... Message Creation
			comboLanguage.Items.Add( "Default" );
			comboLanguage.Items.Add( "us-ascii" );
			comboLanguage.Items.Add( "iso-8859-1" );
			comboLanguage.Items.Add( "iso-8859-2" );
			comboLanguage.Items.Add( "iso-2022-jp" );
			comboLanguage.Items.Add( "utf-7" );
			comboLanguage.Items.Add( "utf-8" );
			comboLanguage.Items.Add( "Others" );
			// This order defines the encoding indexes used by the language switch and by the
			// persisted ContentTransferEncodingIndex.
			comboContentTransferEncoding.Items.Add( "7bit" );
			comboContentTransferEncoding.Items.Add( "8bit" );
			comboContentTransferEncoding.Items.Add( "base64" );
			comboContentTransferEncoding.Items.Add( "quoted-printable" );
			try {
				// A successful set fires SelectedIndexChanged, which already runs
				// setupControlStateLanguage.
				comboLanguage.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "LanguageIndex", "0" ) );
			}
			catch {}
			// The explicit call covers the case where the stored index fails to parse and no
			// change event fires.
			setupControlStateLanguage();
			comboFieldEncoding.Items.Add( "Default" );
			comboFieldEncoding.Items.Add( "B Encoding" );
			comboFieldEncoding.Items.Add( "Q Encoding" );
			comboParameterEncoding.Items.Add( "Default" );
			comboParameterEncoding.Items.Add( "B Encoding" );
			comboParameterEncoding.Items.Add( "Q Encoding" );
			comboParameterEncoding.Items.Add( "RFC2231" );
			comboAttachmentEncoding.Items.Add( "Default" );
			comboAttachmentEncoding.Items.Add( "Base64" );
			comboAttachmentEncoding.Items.Add( "Quoted-Printable" );
			try {
				// One try covers all three combos, so an out-of-range or unparsable index stops
				// the remaining ones and leaves them with no selection.
				comboFieldEncoding.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "FieldEncodingIndex", "0" ) );
				comboParameterEncoding.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "ParameterEncodingIndex", "0" ) );
				comboAttachmentEncoding.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "AttachmentEncodingIndex", "0" ) );
			}
			catch {}
			try {
				// A stored value outside 10–255 throws on assignment and keeps the designer
				// default of 70.
				numericAdjustLen.Value = int.Parse( ini.GetValue( Application.ProductName, "AdjustLen", 70.ToString() ) );
			}
			catch {}
			//	... Signature
			_bmb = this.BindingContext[AppCommon.DvSgn];
			// DataSource fills the list with names, and the Text binding writes whatever is typed
			// in the combo back into the current row's sgn_name.
			comboSignatureName.DataSource = AppCommon.DvSgn;
			comboSignatureName.DisplayMember = "sgn_name";
			comboSignatureName.DataBindings.Add( "Text", AppCommon.DvSgn, "sgn_name" );
			textSignatureBody.DataBindings.Add( "Text", AppCommon.DvSgn, "sgn_body" );
			try {
				// Restores the last chosen signature. An invalid index throws and is ignored.
				comboSignatureName.SelectedIndex = int.Parse( ini.GetValue( Application.ProductName, "SgnIndex", "0" ) );
			}
			catch {
			}
			setupControlStateSignature();
			//	Disable controls
			setupControlStateForCurrentEdition();
		}

		/// <summary>
		/// Runs on every close. The OK and Cancel buttons set DialogResult through their designer
		/// properties, and this decides between saving and discarding.
		/// </summary>
		private void FormDlgSetup_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			AwIni	ini = new AwIni();
			if ( this.DialogResult == DialogResult.OK ) {
				//	Basic Settings
				AppCommon.FromName = textFromName.Text;
				AppCommon.FromAddress = textFromAddress.Text;
				ini.WriteValue( Application.ProductName, "FromName", AppCommon.FromName );
				ini.WriteValue( Application.ProductName, "FromAddress", AppCommon.FromAddress );
				AppCommon.PopServer = textPopServer.Text;
				AppCommon.SmtpServer = textSmtpServer.Text;
				AppCommon.PopUserId = textPopUserId.Text;
				AppCommon.PopPassword = textPopPassword.Text;
				ini.WriteValue( Application.ProductName, "PopServer", AppCommon.PopServer );
				ini.WriteValue( Application.ProductName, "SmtpServer", AppCommon.SmtpServer );
				ini.WriteValue( Application.ProductName, "PopUserId", AppCommon.PopUserId );
				// encrypt
				byte[]	bytesToEncrypt = System.Text.Encoding.Unicode.GetBytes( AppCommon.PopPassword );
				byte[]	encryptedBytes = Telsano.Utility.AwCryptogram.Encrypt( bytesToEncrypt, AppCommon.CryptogramKey );
				// Convert to Base64 / write "PopPassword"
				string	encryptedPassword = Convert.ToBase64String( encryptedBytes );
				ini.WriteValue( Application.ProductName, "PopPassword", encryptedPassword );
				//
				AppCommon.ConnectDialup = radioConnectDialup.Checked;
				// Text is empty when no dial-up entry is selected, and that empty name is what
				// gets saved.
				AppCommon.ConnectEntryName = comboConnectEntry.Text;
				ini.WriteValue( Application.ProductName, "ConnectDialup", AppCommon.ConnectDialup.ToString() );
				ini.WriteValue( Application.ProductName, "ConnectEntryName", AppCommon.ConnectEntryName );
				//	Send
				AppCommon.PopBeforSmtp = checkPopBeforeSmtp.Checked;
				AppCommon.SmtpAuth = checkSmtpAuth.Checked;
				AppCommon.SmtpAuthCramMd5 = checkSmtpAuthCramMd5.Checked;
				AppCommon.SmtpAuthLogin = checkSmtpAuthLogin.Checked;
				AppCommon.SmtpAuthPlain = checkSmtpAuthPlain.Checked;
				AppCommon.SmtpUser = checkSmtpUser.Checked;
				AppCommon.SmtpUserId = textSmtpUserId.Text;
				AppCommon.SmtpPassword = textSmtpPassword.Text;
				ini.WriteValue( Application.ProductName, "PopBeforSmtp", AppCommon.PopBeforSmtp.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpAuth", AppCommon.SmtpAuth.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpAuthCramMd5", AppCommon.SmtpAuthCramMd5.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpAuthLogin", AppCommon.SmtpAuthLogin.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpAuthPlain", AppCommon.SmtpAuthPlain.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpUser", AppCommon.SmtpUser.ToString() );
				ini.WriteValue( Application.ProductName, "SmtpUserId", AppCommon.SmtpUserId.ToString() );
				// encrypt
				byte[]	bytesToEncrypt2 = System.Text.Encoding.Unicode.GetBytes( AppCommon.SmtpPassword );
				byte[]	encryptedBytes2 = Telsano.Utility.AwCryptogram.Encrypt( bytesToEncrypt2, AppCommon.CryptogramKey );
				// Convert to Base64 / write "SmtpPassword"
				string	encryptedPassword2 = Convert.ToBase64String( encryptedBytes2 );
				ini.WriteValue( Application.ProductName, "SmtpPassword", encryptedPassword2 );
				//	Receive
				AppCommon.Apop = checkApop.Checked;
				ini.WriteValue( Application.ProductName, "Apop", AppCommon.Apop.ToString() );
				AppCommon.AutoReceive = checkAutoReceive.Checked;
				// Value goes through its string form into an int. The Leave clamp and the 1–60
				// limits keep it in range.
				AppCommon.AutoReceiveInterval = int.Parse( numericAutoReceiveInterval.Value.ToString() );
				AppCommon.AutoReceiveDialog = checkAutoReceiveDialog.Checked;
				AppCommon.AutoReceiveSound = checkAutoReceiveSound.Checked;
				ini.WriteValue( Application.ProductName, "AutoReceive", AppCommon.AutoReceive.ToString() );
				ini.WriteValue( Application.ProductName, "AutoReceiveInterval", AppCommon.AutoReceiveInterval.ToString() );
				ini.WriteValue( Application.ProductName, "AutoReceiveDialog", AppCommon.AutoReceiveDialog.ToString() );
				ini.WriteValue( Application.ProductName, "AutoReceiveSound", AppCommon.AutoReceiveSound.ToString() );
				AppCommon.LeaveMessage = checkLeaveMessage.Checked;
				ini.WriteValue( Application.ProductName, "LeaveMessage", AppCommon.LeaveMessage.ToString() );
				//	Message Creation
				//	語 - Language
				AppCommon.LanguageIndex = comboLanguage.SelectedIndex;
				AppCommon.Charset = textCharset.Text;
				AppCommon.ContentTransferEncodingIndex = comboContentTransferEncoding.SelectedIndex;
				ini.WriteValue( Application.ProductName, "LanguageIndex", AppCommon.LanguageIndex.ToString() );
				ini.WriteValue( Application.ProductName, "Charset", AppCommon.Charset );
				ini.WriteValue( Application.ProductName, "ContentTransferEncodingIndex", AppCommon.ContentTransferEncodingIndex.ToString() );
				// Called only after the language index, charset and encoding index have been
				// assigned to AppCommon.
				AppCommon.SetupCurrentEncoding();
				//	Encoding Method
				AppCommon.FieldEncodingIndex = comboFieldEncoding.SelectedIndex;
				AppCommon.ParameterEncodingIndex = comboParameterEncoding.SelectedIndex;
				AppCommon.AttachmentEncodingIndex = comboAttachmentEncoding.SelectedIndex;
				ini.WriteValue( Application.ProductName, "FieldEncodingIndex", AppCommon.FieldEncodingIndex.ToString() );
				ini.WriteValue( Application.ProductName, "ParameterEncodingIndex", AppCommon.ParameterEncodingIndex.ToString() );
				ini.WriteValue( Application.ProductName, "AttachmentEncodingIndex", AppCommon.AttachmentEncodingIndex.ToString() );
				// These three setup calls likewise come after their indexes are assigned.
				AppCommon.SetupFieldEncoding();
				AppCommon.SetupParameterEncoding();
				AppCommon.SetupAttachmentEncoding();
				//	調整 - Adjustment
				AppCommon.AdjustLen = (int)numericAdjustLen.Value;
				ini.WriteValue( Application.ProductName, "AdjustLen", AppCommon.AdjustLen.ToString() );
				//	Signature
				AppCommon.SgnIndex = comboSignatureName.SelectedIndex;
				// With no signature selected (index -1), 0 is stored instead.
				if ( AppCommon.SgnIndex < 0 )
					AppCommon.SgnIndex = 0;
				ini.WriteValue( Application.ProductName, "SgnIndex", AppCommon.SgnIndex.ToString() );
				//	save signature
				_bmb.EndCurrentEdit();
				AppCommon.DbExDataSgn.Update();
			}
			else {
				// Cancel undoes every signature row added, deleted or edited in the table since
				// its changes were last accepted.
				AppCommon.DvSgn.Table.RejectChanges();
			}
		}

		//	Send
		private void checkSmtpAuth_CheckedChanged(object sender, System.EventArgs e)
		{
			// CRAM-MD5/LOGIN/PLAIN and the SMTP user panel are only editable while SMTP
			// authentication is on. Their values are still saved when it is off.
			panelSmtpAuth.Enabled = checkSmtpAuth.Checked;
		}

		private void checkSmtpUser_CheckedChanged(object sender, System.EventArgs e)
		{
			// The SMTP user ID and password panel follows its check box; it sits inside
			// panelSmtpAuth, so it needs both boxes checked.
			panelSmtpUser.Enabled = checkSmtpUser.Checked;
		}

		//	Receive
		private void checkAutoReceive_CheckedChanged(object sender, System.EventArgs e)
		{
			// Interval, dialog and sound options are only editable while auto receive is checked.
			panelAutoReceive.Enabled = checkAutoReceive.Checked;
		}

		private void numericAutoReceiveInterval_Leave(object sender, System.EventArgs e)
		{
			// Clamps the interval into the 1–60 range when focus leaves the control.
			if ( numericAutoReceiveInterval.Value < numericAutoReceiveInterval.Minimum )
			{
				numericAutoReceiveInterval.Value = numericAutoReceiveInterval.Minimum;
			}
			if ( numericAutoReceiveInterval.Maximum < numericAutoReceiveInterval.Value )
			{
				numericAutoReceiveInterval.Value = numericAutoReceiveInterval.Maximum;
			}
		}

		//	Message Creation
		private void comboLanguage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			setupControlStateLanguage();
		}

		private void numericAdjustLen_Leave(object sender, System.EventArgs e)
		{
			// Clamps the adjustment length into the 10–255 range when focus leaves the control.
			if ( numericAdjustLen.Value < numericAdjustLen.Minimum )
			{
				numericAdjustLen.Value = numericAdjustLen.Minimum;
			}
			if ( numericAdjustLen.Maximum < numericAdjustLen.Value )
			{
				numericAdjustLen.Value = numericAdjustLen.Maximum;
			}
		}

		private void buttonResetPage4_Click(object sender, System.EventArgs e)
		{
			// Selecting index 0 fires SelectedIndexChanged, which also resets the charset to
			// us-ascii and the encoding to 7bit. Every other setting on the page goes back to
			// Default, and the length goes back to 70.
			comboLanguage.SelectedIndex = 0;
			comboFieldEncoding.SelectedIndex = 0;
			comboParameterEncoding.SelectedIndex = 0;
			comboAttachmentEncoding.SelectedIndex = 0;
			numericAdjustLen.Value = 70;
		}

		//	Signature
		private void buttonAdd_Click(object sender, System.EventArgs e)
		{
			// At most 10 signatures can exist. Further clicks do nothing.
			if ( 10 <= AppCommon.DvSgn.Count )
				return;
			// The new row gets a fresh Guid as sgn_id, the name "Signature" and an empty body.
			AppCommon.DbExDataSgn.AddNewRow( new string[] { "sgn_id", "sgn_name", "sgn_body" },
				new object[] { Guid.NewGuid(), "Signature", "" },
				false );
			// Moves the currency to the new last row, so the bound combo and body show it ready
			// for editing.
			_bmb.Position = AppCommon.DvSgn.Count - 1;
			setupControlStateSignature();
			// Re-applies edition gating after the signature panel state has changed.
			setupControlStateForCurrentEdition();
		}

		private void buttonDelete_Click(object sender, System.EventArgs e)
		{
			if ( AppCommon.DvSgn.Count == 0 )
				return;
			// Deletes the row at the combo's current position. Nothing is written to the database
			// until Closing with OK calls Update.
			AppCommon.DbExDataSgn.DeleteRow( comboSignatureName.SelectedIndex, false );
			setupControlStateSignature();
			setupControlStateForCurrentEdition();
		}

		private void comboSignatureName_Leave(object sender, System.EventArgs e)
		{
			// Commits a typed signature name into the row when focus leaves, so the drop-down list
			// shows it.
			_bmb.EndCurrentEdit();
		}

		private void comboSignatureName_DropDown(object sender, System.EventArgs e)
		{
			// Commits the typed name before the list opens, so the list shows the current text
			// rather than the stale one.
			_bmb.EndCurrentEdit();
		}
	}
}
