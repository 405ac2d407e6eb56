using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class stmtbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "stmtbl";
	public const string stm_name = "stm_name";
	public const string stm_dataver = "stm_dataver";
} // class stmtbl
} // namespace db
