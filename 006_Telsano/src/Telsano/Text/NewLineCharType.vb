Namespace Telsano.Text
	''' <summary>Provides the type of the new-line character.</summary>
	Public Enum NewLineCharType
		''' <summary>
		''' CR is 0, so an unset NewLineCharType means CR, not CRLF.
		''' </summary>
		CR = 0
		LF = 1
		CRLF = 2
	End Enum
End Namespace
