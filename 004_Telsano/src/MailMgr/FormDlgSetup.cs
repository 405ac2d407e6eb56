/*
 * Loads account, server, receive and message-encoding settings from the INI store into the setup
 * dialog. It keeps dependent controls enabled or disabled as the user edits. On OK it copies the
 * values into AppCommon and writes them back to the INI store. Load fills the language and
 * encoding lists before selecting the stored indexes, derives charset and transfer encoding from
 * the language, and then disables groups the current edition does not offer. FormClosing persists
 * only when DialogResult is OK, so any other close leaves the stored settings untouched.
 */
using System;
using System.Windows.Forms;
using System.Data;
using System.Text;

using Telsano.Setting;
using Telsano.Utility;

namespace MailMgr
{
	/// <summary>
	/// FormDlgSetup の概要の説明です。
	/// </summary>
	public partial class FormDlgSetup : System.Windows.Forms.Form
	{
		public FormDlgSetup()
		{
			//
			// Windows フォーム デザイナ サポートに必要です。
			//
			InitializeComponent();
		}

		/// <summary>
		/// Derives the charset text and transfer encoding from the chosen language, relying on the
		/// item order added in FormDlgSetup_Load. Index 0 ("Default") locks them to us-ascii and
		/// 7bit. The last item ("Others") unlocks both and fills only a blank charset or an
		/// unselected encoding from the INI, so the user's own input survives reselection. Any
		/// named charset in between is copied into the charset box, and its encoding is chosen by
		/// the switch.
		/// </summary>
		private void setupControlStateLanguage()
		{
			AwIni awIni = new AwIni();
			// With nothing selected (-1), neither test matches and the else branch runs: Text is
			// "", so the charset becomes "" and the default case picks 7bit.
			if(comboLanguage.SelectedIndex == 0) {
				textCharset.Enabled = false;
				comboContentTransferEncoding.Enabled = false;
				textCharset.Text = "us-ascii";
				// Index 0 of the encoding list is "7bit".
				comboContentTransferEncoding.SelectedIndex = 0;
			}
			else if(comboLanguage.SelectedIndex == comboLanguage.Items.Count - 1) {
				textCharset.Enabled = true;
				comboContentTransferEncoding.Enabled = true;
				if(textCharset.Text == "") {
					textCharset.Text = awIni.GetValue(Application.ProductName, "Charset", "us-ascii");
				}
				if(comboContentTransferEncoding.SelectedIndex < 0) {
					// A stored index that is not a number, or is out of range, throws; the catch
					// then falls back to 7bit.
					try {
						comboContentTransferEncoding.SelectedIndex = 
							int.Parse(awIni.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"));
					} catch {
						comboContentTransferEncoding.SelectedIndex = 0;
					}
				}
			}
			else {
				textCharset.Enabled = false;
				comboContentTransferEncoding.Enabled = false;
				string languageName = comboLanguage.Text;
				textCharset.Text = languageName;
				switch(languageName) {
				case "us-ascii":
					comboContentTransferEncoding.SelectedIndex = 0;
					break;
				case "iso-8859-1":
				case "iso-8859-2":
					// Example: "iso-8859-2" sets the charset to iso-8859-2 and index 3,
					// "quoted-printable".
					comboContentTransferEncoding.SelectedIndex = 3;
					break;
				case "iso-2022-jp":
				case "utf-7":
					comboContentTransferEncoding.SelectedIndex = 0;
					break;
				case "utf-8":
					// Index 1 is "8bit".
					comboContentTransferEncoding.SelectedIndex = 1;
					break;
				default:
					comboContentTransferEncoding.SelectedIndex = 0;
					break;
				}
			}
		}


		/// <summary>
		/// Any edition other than "Professional Edition" loses the automatic receiving, adjustment
		/// and signature groups. "Light Edition" also loses connection method, send authentication
		/// and receive authentication. Disabling a GroupBox disables all of its child controls.
		/// </summary>
		private void setupControlStateForCurrentEdition()
		{
			if(AppValue.EditionName != "Professional Edition") {
				groupBox3_2.Enabled = false;
				groupBox4_3.Enabled = false;
				groupBox5_1.Enabled = false;
				if(AppValue.EditionName == "Light Edition") {
					groupBox1_3.Enabled = false;
					groupBox2_1.Enabled = false;
					groupBox3_1.Enabled = false;
				}
			}
		}


		private void FormDlgSetup_Load(object sender, System.EventArgs e)
		{
			AwIni awIni = new AwIni();

			// ユーザー
			textFromName.Text = awIni.GetValue(Application.ProductName, "FromName", "");
			textFromAddress.Text = awIni.GetValue(Application.ProductName, "FromAddress", "");

			// サーバー
			textPopServer.Text = awIni.GetValue(Application.ProductName, "PopServer", "");
			textSmtpServer.Text = awIni.GetValue(Application.ProductName, "SmtpServer", "");
			textPopUserId.Text = awIni.GetValue(Application.ProductName, "PopUserId", "");
			string password = "";
			// The stored password is Base64 of encrypted UTF-16 bytes, the reverse of the steps in
			// FormClosing. Any exception while decoding or decrypting leaves the box empty.
			string encBase64 = awIni.GetValue(Application.ProductName, "PopPassword", "");
			try {
				byte[] enc1 = Convert.FromBase64String(encBase64);
				byte[] enc2 = AwCryptogram.Decrypt(enc1, AppCommon.CryptogramKey);
				password = Encoding.Unicode.GetString(enc2);
			}
			catch {}
			textPopPassword.Text = password;

			// 受信
			try {
				// bool.Parse accepts the "True"/"False" text that bool.ToString writes on save.
				// Other text throws, and the box stays unchecked.
				checkLeaveMessage.Checked = bool.Parse(awIni.GetValue(Application.ProductName, "LeaveMessage", "False"));
			} catch {}

			// メッセージ作成
			comboLanguage.Items.Add("Default");
			comboLanguage.Items.Add("us-ascii");
			comboLanguage.Items.Add("iso-8859-1");
			comboLanguage.Items.Add("iso-8859-2");
			comboLanguage.Items.Add("iso-2022-jp");
			comboLanguage.Items.Add("utf-7");
			comboLanguage.Items.Add("utf-8");
			comboLanguage.Items.Add("Others");
			comboContentTransferEncoding.Items.Add("7bit");
			comboContentTransferEncoding.Items.Add("8bit");
			comboContentTransferEncoding.Items.Add("base64");
			comboContentTransferEncoding.Items.Add("quoted-printable");

			// Changing SelectedIndex raises SelectedIndexChanged, which already runs
			// setupControlStateLanguage. If parsing fails, the index stays -1 and no event fires,
			// so the explicit call below is still needed.
			try {
				comboLanguage.SelectedIndex = 
					int.Parse(awIni.GetValue(Application.ProductName, "LanguageIndex", "0"));
			}
			catch {
			}
			setupControlStateLanguage();

			// エンコーディング方式
			comboFieldEncoding.Items.Add("Default");
			comboFieldEncoding.Items.Add("B Encoding");
			comboFieldEncoding.Items.Add("Q Encoding");
			comboParameterEncoding.Items.Add("Default");
			comboParameterEncoding.Items.Add("B Encoding");
			comboParameterEncoding.Items.Add("Q Encoding");
			comboParameterEncoding.Items.Add("RFC2231");
			comboAttachmentEncoding.Items.Add("Default");
			comboAttachmentEncoding.Items.Add("Base64");
			comboAttachmentEncoding.Items.Add("Quoted-Printable");
			// All three selections share one try. If the field index fails, the parameter and
			// attachment combos are left unselected and would be saved as -1 on OK.
			try {
				comboFieldEncoding.SelectedIndex = 
					int.Parse(awIni.GetValue(Application.ProductName, "FieldEncodingIndex", "0"));
				comboParameterEncoding.SelectedIndex = 
					int.Parse(awIni.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"));
				comboAttachmentEncoding.SelectedIndex = 
					int.Parse(awIni.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"));
			}
			catch {
			}

			setupControlStateForCurrentEdition();
		}


		/// <summary>
		/// Each group is assigned to AppCommon first and then written under its INI key. The Setup*
		/// calls come after the values they sit beside have been assigned.
		/// </summary>
		private void FormDlgSetup_FormClosing(object sender, FormClosingEventArgs e)
		{
			AwIni awIni = new AwIni();
			if(this.DialogResult == DialogResult.OK) {
				// ユーザー
				AppCommon.FromName = textFromName.Text;
				AppCommon.FromAddress = textFromAddress.Text;
				awIni.WriteValue(Application.ProductName, "FromName", AppCommon.FromName);
				awIni.WriteValue(Application.ProductName, "FromAddress", AppCommon.FromAddress);

				// サーバー
				AppCommon.PopServer = textPopServer.Text;
				AppCommon.SmtpServer = textSmtpServer.Text;
				AppCommon.PopUserId = textPopUserId.Text;
				AppCommon.PopPassword = textPopPassword.Text;
				awIni.WriteValue(Application.ProductName, "PopServer", AppCommon.PopServer);
				awIni.WriteValue(Application.ProductName, "SmtpServer", AppCommon.SmtpServer);
				awIni.WriteValue(Application.ProductName, "PopUserId", AppCommon.PopUserId);
				// The steps are UTF-16 bytes, then encryption with AppCommon.CryptogramKey, then
				// Base64, so Load can undo them in reverse order.
				byte[] passBuffer = System.Text.Encoding.Unicode.GetBytes(AppCommon.PopPassword);
				byte[] enc1 = AwCryptogram.Encrypt(passBuffer, AppCommon.CryptogramKey);
				string encBase64 = Convert.ToBase64String(enc1);
				awIni.WriteValue(Application.ProductName, "PopPassword", encBase64);

				// 受信
				AppCommon.LeaveMessage = checkLeaveMessage.Checked;
				awIni.WriteValue(Application.ProductName, "LeaveMessage", AppCommon.LeaveMessage.ToString());

				// メッセージ作成
				AppCommon.LanguageIndex = comboLanguage.SelectedIndex;
				AppCommon.Charset = textCharset.Text;
				AppCommon.ContentTransferEncodingIndex = comboContentTransferEncoding.SelectedIndex;
				awIni.WriteValue(Application.ProductName, "LanguageIndex", AppCommon.LanguageIndex.ToString());
				awIni.WriteValue(Application.ProductName, "Charset", AppCommon.Charset);
				awIni.WriteValue(Application.ProductName, 
									"ContentTransferEncodingIndex", AppCommon.ContentTransferEncodingIndex.ToString());
				AppCommon.SetupCurrentEncoding();

				// エンコーディング方式
				AppCommon.FieldEncodingIndex = comboFieldEncoding.SelectedIndex;
				AppCommon.ParameterEncodingIndex = comboParameterEncoding.SelectedIndex;
				AppCommon.AttachmentEncodingIndex = comboAttachmentEncoding.SelectedIndex;
				awIni.WriteValue(Application.ProductName, "FieldEncodingIndex", AppCommon.FieldEncodingIndex.ToString());
				awIni.WriteValue(Application.ProductName, "ParameterEncodingIndex", AppCommon.ParameterEncodingIndex.ToString());
				awIni.WriteValue(Application.ProductName, "AttachmentEncodingIndex", AppCommon.AttachmentEncodingIndex.ToString());
				AppCommon.SetupFieldEncoding();
				AppCommon.SetupParameterEncoding();
				AppCommon.SetupAttachmentEncoding();
			}
		}


		private void checkSmtpAuth_CheckedChanged(object sender, System.EventArgs e)
		{
			// panelSmtpUser sits inside this panel, so clearing SMTP authentication also disables
			// the user fields, whatever checkSmtpUser shows.
			panelSmtpAuth.Enabled = checkSmtpAuth.Checked;
		}


		private void checkSmtpUser_CheckedChanged(object sender, System.EventArgs e)
		{
			panelSmtpUser.Enabled = checkSmtpUser.Checked;
		}


		private void checkAutoReceive_CheckedChanged(object sender, System.EventArgs e)
		{
			if(checkAutoReceive.Checked == true) {
				panelAutoReceive.Enabled = true;
			} else {
				panelAutoReceive.Enabled = false;
			}
		}


		/// <summary>
		/// Clamps the value into the 1–60 minute range set in the designer when focus leaves the
		/// field.
		/// </summary>
		private void numericAutoReceiveInterval_Leave(object sender, System.EventArgs e)
		{
			if(numericAutoReceiveInterval.Value < numericAutoReceiveInterval.Minimum) {
				numericAutoReceiveInterval.Value = numericAutoReceiveInterval.Minimum;
			}
			if(numericAutoReceiveInterval.Maximum < numericAutoReceiveInterval.Value) {
				numericAutoReceiveInterval.Value = numericAutoReceiveInterval.Maximum;
			}
		}


		private void comboLanguage_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			setupControlStateLanguage();
		}


		/// <summary>
		/// Clamps the value into the 10–255 byte range set in the designer.
		/// </summary>
		private void numericAdjustLen_Leave(object sender, System.EventArgs e)
		{
			if(numericAdjustLen.Value < numericAdjustLen.Minimum) {
				numericAdjustLen.Value = numericAdjustLen.Minimum;
			}
			if(numericAdjustLen.Maximum < numericAdjustLen.Value) {
				numericAdjustLen.Value = numericAdjustLen.Maximum;
			}
		}


		private void buttonResetPage4_Click(object sender, System.EventArgs e)
		{
			// Setting the language index to 0 fires SelectedIndexChanged, which also locks the
			// charset to us-ascii and the encoding to 7bit; the adjustment length is left as it
			// is.
			comboLanguage.SelectedIndex = 0;
			comboFieldEncoding.SelectedIndex = 0;
			comboParameterEncoding.SelectedIndex = 0;
			comboAttachmentEncoding.SelectedIndex = 0;
		}


		private void buttonAdd_Click(object sender, System.EventArgs e)
		{
		}


		private void buttonDelete_Click(object sender, System.EventArgs e)
		{
		}


		private void comboSignatureName_Leave(object sender, System.EventArgs e)
		{
		}

		private void comboSignatureName_DropDown(object sender, System.EventArgs e)
		{
		}
	}
}
