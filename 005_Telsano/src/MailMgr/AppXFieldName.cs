using System;

namespace MailMgr
{
public class AppXFieldName
// Namespace: MailMgr
// public Class ... : System.Object
{
	public const string X_Mailer = "X-Mailer";
	public const string X_MailMgr_PartCacheId = "X-MailMgr-PartCacheId";
	public const string X_MailMgr_NestLevel = "X-MailMgr-NestLevel";
} // AppXFieldName
} // namespace MailMgr
