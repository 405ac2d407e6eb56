/*
 * Declares a three-value message kind enum, with Normal as default zero.
 */
namespace MailMgr
{
	public enum AppMessageType
	{
		Normal,

		Re,

		Fw
	}
}
