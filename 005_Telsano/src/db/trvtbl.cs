using System;
using System.Data.Common;
using System.Data.OleDb;
using System.Windows.Forms;

namespace db
{
public class trvtbl
// Namespace: db
// public Class ... : System.Object
{
	public const string tblname = "trvtbl";
	public const string trv_xml = "trv_xml";
} // class trvtbl
} // namespace db
