using System;
using System.Windows.Forms;
// System.Windows.Forms.ListViewItem.Tag

namespace MailMgr
{
public class AppPartMessageListViewItemTag
// Namespace: MailMgr
// public Class ... : System.Object
{
	public String Type = "";
	public String FileName = "";
	public String Encoding = "";
  public String CacheId = "";
}
} // namespace MailMgr
