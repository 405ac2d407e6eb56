' Declares enumerations for message kinds, content transfer encodings and header encodings, whose
' members take implicit Integer values counting up from zero.
Namespace MailMgr

#Region " Public Enumerations "
    Public Enum AppMessageType
        Normal
        Re
        Fw
    End Enum
#End Region

End Namespace


Namespace Telsano.Mail

#Region " Public Enumerations "
    Public Enum AwContentTransferEncodingType
        SevenBit
        EightBit
        Binary
        ''' <summary>
        ''' The underscore takes the place of the hyphen in quoted-printable, because Visual Basic
        ''' identifiers cannot contain hyphens.
        ''' </summary>
        Quoted_Printable
        Base64
    End Enum

    Public Enum AwHeaderEncodingType
        Q
        B
        RFC2231
    End Enum
#End Region

End Namespace
