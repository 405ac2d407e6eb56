using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class sgntbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "sgntbl";
	public const string sgn_id = "sgn_id";
	public const string sgn_name = "sgn_name";
	public const string sgn_body = "sgn_body";
} // class sgntbl
} // namespace db
