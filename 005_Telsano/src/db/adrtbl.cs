using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class adrtbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "adrtbl";
	public const string adr_id = "adr_id";
	public const string adr_name = "adr_name";
	public const string adr_email = "adr_email";
} // class adrtbl
} // namespace db
