using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class uidtbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "uidtbl";
	public const string uid_id = "uid_id";
} // class uidtbl
} // namespace db
