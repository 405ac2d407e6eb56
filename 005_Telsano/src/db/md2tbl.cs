/*
 * Names the md2tbl table and its six columns, each prefixed md2_, as string constants for code
 * that refers to that table.
 */
using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class md2tbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "md2tbl";
	public const string md2_id = "md2_id";
	public const string md2_text = "md2_text";
	public const string md2_type = "md2_type";
	public const string md2_filename = "md2_filename";
	public const string md2_encoding = "md2_encoding";
	public const string md2_cacheid = "md2_cacheid";
} // class md2tbl
} // namespace db
