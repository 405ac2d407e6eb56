/*
 * Gathers the key names for the program's settings as public string constants, each equal to its
 * own identifier, so callers name a setting by a checked identifier instead of a repeated literal.
 * The class holds no state and has no methods, and each constant is compiled into every place that
 * uses it.
 */
using System;

namespace MailMgr
{
/// <summary>
/// Because these are const, a changed value reaches other assemblies only once they are rebuilt.
/// </summary>
public class AppIniKey
// Namespace: MailMgr
// public Class ... : System.Object
{
	public const string TreeViewNodeWidth = "TreeViewNodeWidth";
	public const string ListViewMessageHeight = "ListViewMessageHeight";
	public const string TreeViewSelectedNode = "TreeViewSelectedNode";
	/// <summary>
	/// The eight ListColWidth keys differ only in their trailing digit, 0 through 7; there is no
	/// key here for a ninth entry.
	/// </summary>
	public const string ListColWidth_0 = "ListColWidth_0";
	public const string ListColWidth_1 = "ListColWidth_1";
	public const string ListColWidth_2 = "ListColWidth_2";
	public const string ListColWidth_3 = "ListColWidth_3";
	public const string ListColWidth_4 = "ListColWidth_4";
	public const string ListColWidth_5 = "ListColWidth_5";
	public const string ListColWidth_6 = "ListColWidth_6";
	public const string ListColWidth_7 = "ListColWidth_7";
	public const string FromName = "FromName";
	public const string FromAddress = "FromAddress";
	public const string PopServer = "PopServer";
	public const string SmtpServer = "SmtpServer";
	public const string PopUserId = "PopUserId";
	public const string PopPassword = "PopPassword";
	public const string ConnectDialup = "ConnectDialup";
	public const string ConnectEntryName = "ConnectEntryName";
	/// <summary>
	/// The identifier and the key text are spelled the same, PopBeforSmtp, so renaming the
	/// identifier alone leaves the key string unchanged.
	/// </summary>
	public const string PopBeforSmtp = "PopBeforSmtp";
	public const string SmtpAuth = "SmtpAuth";
	/// <summary>
	/// There are three separate keys, one per method, beside SmtpAuth, rather than one key that
	/// holds a choice.
	/// </summary>
	public const string SmtpAuthCramMd5 = "SmtpAuthCramMd5";
	public const string SmtpAuthLogin = "SmtpAuthLogin";
	public const string SmtpAuthPlain = "SmtpAuthPlain";
	public const string SmtpUser = "SmtpUser";
	public const string SmtpUserId = "SmtpUserId";
	public const string SmtpPassword = "SmtpPassword";
	public const string Smtps = "Smtps";
	public const string Apop = "Apop";
	public const string Pop3s = "Pop3s";
	public const string AutoReceive = "AutoReceive";
	public const string AutoReceiveInterval = "AutoReceiveInterval";
	public const string AutoReceiveDialog = "AutoReceiveDialog";
	public const string AutoReceiveSound = "AutoReceiveSound";
	public const string LeaveMessage = "LeaveMessage";
	public const string LanguageIndex = "LanguageIndex";
	public const string Charset = "Charset";
	public const string ContentTransferEncodingIndex = "ContentTransferEncodingIndex";
	public const string FieldEncodingIndex = "FieldEncodingIndex";
	public const string ParameterEncodingIndex = "ParameterEncodingIndex";
	public const string AttachmentEncodingIndex = "AttachmentEncodingIndex";
	public const string AdjustLen = "AdjustLen";
	public const string SgnIndex = "SgnIndex";
	public const string AddressBookEntryStyle = "AddressBookEntryStyle";
	public const string AddressBookCol1 = "AddressBookCol1";
	public const string AddressBookCol2 = "AddressBookCol2";
} // AppIniKey
} // namespace MailMgr
