Namespace MailMgr
	''' <summary>Provides the message type for the mail management software.</summary>
	Public Enum AppMessageType
		''' <summary>
		''' Normal is 0, so an unset AppMessageType means Normal.
		''' </summary>
		Normal = 0
		Re = 1
		Fw = 2
	End Enum
End Namespace
