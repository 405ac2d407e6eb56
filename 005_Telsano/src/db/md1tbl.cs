/*
 * Names the md1tbl table and its twenty columns as string constants, so queries can refer to them
 * by identifier; every column name carries the md1_ prefix.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class md1tbl
// Namespace: db
// public Class ... : System.Object
{
	/// <summary>
	/// tblname holds the table name itself, apart from the column constants that follow.
	/// </summary>
	public const string tblname = "md1tbl";
	public const string md1_id = "md1_id";
	public const string md1_from = "md1_from";
	public const string md1_sender = "md1_sender";
	public const string md1_replyto = "md1_replyto";
	public const string md1_to = "md1_to";
	public const string md1_cc = "md1_cc";
	public const string md1_bcc = "md1_bcc";
	public const string md1_subject = "md1_subject";
	public const string md1_messageid = "md1_messageid";
	public const string md1_inreplyto = "md1_inreplyto";
	public const string md1_references = "md1_references";
	/// <summary>
	/// The three date columns are told apart only by the digits 1 to 3.
	/// </summary>
	public const string md1_date1 = "md1_date1";
	public const string md1_date2 = "md1_date2";
	public const string md1_date3 = "md1_date3";
	public const string md1_size = "md1_size";
	public const string md1_attachment = "md1_attachment";
	public const string md1_opened = "md1_opened";
	public const string md1_permitedit = "md1_permitedit";
	public const string md1_permitsend = "md1_permitsend";
	public const string md1_nodeid = "md1_nodeid";
} // class md1tbl
} // namespace db
