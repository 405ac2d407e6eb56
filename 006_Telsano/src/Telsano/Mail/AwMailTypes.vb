Namespace Telsano.Mail
	''' <summary>Provides the type of the content transfer encoding.</summary>
	Public Enum AwContentTransferEncodingType
		''' <summary>
		''' Names follow the MIME transfer encodings 7bit, 8bit, binary, quoted-printable and
		''' base64.
		''' </summary>
		SevenBit = 0
		EightBit = 1
		Binary = 2
		Quoted_Printable = 3
		Base64 = 4
	End Enum

	''' <summary>Provides the encoding type for the mail header.</summary>
	Public Enum AwHeaderEncodingType
		''' <summary>
		''' Q and B are the encoded-word encodings for header text.
		''' </summary>
		Q = 0
		B = 1
		RFC2231 = 2
	End Enum
End Namespace
