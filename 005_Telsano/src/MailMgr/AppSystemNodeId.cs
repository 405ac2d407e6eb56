/*
 * Holds six fixed Guid values, one for each named node from Root to Trash, built once by static
 * initialization before the class is first used and shared by every reader.
 */
using System;

namespace MailMgr
{
public class AppSystemNodeId
// Namespace: MailMgr
// public Class ... : System.Object
{
	public static Guid Root = new Guid("11c8fa25-bb6a-491c-830a-05d715e0650b");
	public static Guid Receive = new Guid("b2331de1-613a-4737-a322-ac4de1f0f603");
	public static Guid Send = new Guid("fd5f7373-4c5b-479c-82f6-a976587a27b7");
	public static Guid Sent = new Guid("ae4b9a13-5776-482b-8fdf-06f3bc786641");
	public static Guid Draft = new Guid("e87fa8fb-b5f5-42c8-9154-3e70ec3a2fb2");
	public static Guid Trash = new Guid("33f59ba6-649f-4f6b-9c4e-cd734e938aac");
} // AppSystemNodeId
} // namespace MailMgr
