' Assembles the body of an outgoing message as a list of MIME part strings. The constructor fixes
' the charset, the parameter encoding style and the transfer encoding, turning the
' transfer-encoding enum into its header token. DisplayText holds the plain message text, and the
' first AddPartMessage call turns it into a text/plain part at index 0 before appending anything,
' so it must be set before parts are added. The file overload builds a complete attachment part
' with encoded name and filename parameters, then goes through the string overload.
' ClearPartMessage empties the list, so the next add rebuilds the text part from the current
' DisplayText.
Imports System
Imports System.Text
Imports Telsano.ExEncoding
Imports Telsano.Utility

Namespace Telsano.Mail
''' -------------------------------------------------------------------
''' <summary>
''' The Body class stores body data.
''' </summary>
''' -------------------------------------------------------------------
Public Class AwBodyWrite
    Private Const CRLF As String = ControlChars.CrLf

    ' Fields ----------------------------------------------------------

    ' ENCODING ===========
    Private _charsetEnc As Encoding = Encoding.ASCII
    Private _fieldEncodingType As AwHeaderEncodingType = AwHeaderEncodingType.B
    ''' <summary>
    ''' Style used to encode the attachment name and filename parameters through
    ''' ConvertToFoldedEncodedParameter.
    ''' </summary>
    Private _parameterEncodingType As AwHeaderEncodingType = AwHeaderEncodingType.RFC2231

    ' HEADER =============
    Private _contentTransferEncodingType As AwContentTransferEncodingType = AwContentTransferEncodingType.SevenBit
    ''' <summary>
    ''' Token written into the text part's Content-Transfer-Encoding header and used to pick its
    ''' encoder; the second constructor keeps it in step with _contentTransferEncodingType.
    ''' </summary>
    Private _contentTransferEncoding As String = "7bit"
    ' --- original field (CAN WRITE)
    Private _displayText As String = ""
    ' --- original field (CAN WRITE)
    Private _partMessages() As String = Nothing


    ' Constructors ----------------------------------------------------
    ''' <summary>
    ''' If you use this constcurctor, please set header the following field.
    ''' - Content-Transfer-Encoding
    ''' </summary>
    ''' <remarks>Set body default charset.</remarks>
    Public Sub New()
        ' Repeats the field initializers, so a body built this way sends DisplayText as 7bit text
        ' in the ASCII charset.
        _charsetEnc = Encoding.ASCII
        _fieldEncodingType = AwHeaderEncodingType.B
        _parameterEncodingType = AwHeaderEncodingType.RFC2231
        _contentTransferEncodingType = AwContentTransferEncodingType.SevenBit
        _contentTransferEncoding = "7bit"
    End Sub

    ''' <summary>
    ''' Set default input application charset.
    ''' </summary>
    ''' <remarks>Set body default charset.</remarks>
    Public Sub New(ByVal charsetEnc As Encoding, _
                   ByVal fieldEncodingType As AwHeaderEncodingType, _
                   ByVal parameterEncodingType As AwHeaderEncodingType, _
                   ByVal contentTransferEncodingType As AwContentTransferEncodingType)
        _charsetEnc = charsetEnc
        _fieldEncodingType = fieldEncodingType
        _parameterEncodingType = parameterEncodingType

        ' HEADER =============
        _contentTransferEncodingType = contentTransferEncodingType
        ' An enum value not listed here leaves the initializer's 7bit token in place, while
        ' _contentTransferEncodingType keeps the other value.
        Select Case _contentTransferEncodingType
            Case AwContentTransferEncodingType.SevenBit
                _contentTransferEncoding = "7bit"
            Case AwContentTransferEncodingType.EightBit
                _contentTransferEncoding = "8bit"
            Case AwContentTransferEncodingType.Binary
                _contentTransferEncoding = "binary"
            Case AwContentTransferEncodingType.Quoted_Printable
                _contentTransferEncoding = "quoted-printable"
            Case AwContentTransferEncodingType.Base64
                _contentTransferEncoding = "base64"
        End Select
    End Sub


    ' Properties --------------------------------------------------------
    Public Property DisplayText() As String
        Get
            Return _displayText
        End Get
        Set(ByVal value As String)
            _displayText = value
        End Set
    End Property

    ''' <summary>
    ''' Setting a non-Nothing array skips the automatic text part, because AddPartMessage builds
    ''' that part only when the array is Nothing.
    ''' </summary>
    Public Property PartMessages() As String()
        Get
            Return _partMessages
        End Get
        Set(ByVal value As String())
            _partMessages = value
        End Set
    End Property

    ' Methods -----------------------------------------------------------
    Public Sub AddPartMessage(ByVal partMessage As String)
        ' Runs only on the first add. DisplayText is frozen into part 0 at this point, so later
        ' changes to it do not reach the message until ClearPartMessage is called.
        If _partMessages Is Nothing Then

            ' Default header set
            Dim tempHeader As String = ""
            tempHeader &= "Content-Type: text/plain; charset=""" & _charsetEnc.WebName & """" & CRLF
            ' No CRLF follows the last header line; the message built below adds it together with
            ' the blank line that separates header from body.
            tempHeader &= "Content-Transfer-Encoding: " & _contentTransferEncoding

            Dim tempBody As String = ""
            Dim defaultEnc As Encoding = Encoding.Unicode
            Dim charsetEnc As Encoding = _charsetEnc
            ' Encoding.Unicode is UTF-16, the form .NET strings use, so the conversion starts from
            ' the exact characters of DisplayText.
            Dim defaultBinary() As Byte = defaultEnc.GetBytes(_displayText)
            ' DisplayText is converted to the target charset. Characters that charset cannot
            ' represent do not survive.
            Dim tempBodyBinary() As Byte = Encoding.Convert(defaultEnc, charsetEnc, defaultBinary)
            ' For quoted-printable the converted bytes are decoded back to a string for the
            ' encoder, for base64 the bytes are folded directly, and any other token sends the
            ' converted text unencoded.
            Select Case _contentTransferEncoding
                Case "quoted-printable"
                    tempBody = (New AwQuotedPrintable()).EncodeFromString(charsetEnc.GetString(tempBodyBinary), charsetEnc)
                Case "base64"
                    tempBody = AwMessageProcessing.ConvertBinaryToFoldedBase64Text(tempBodyBinary)
                Case Else
                    tempBody = charsetEnc.GetString(tempBodyBinary)
            End Select
            '[o] dot EndOf period
            tempBody = AwMessageProcessing.ConvertToDoubleDotStart(tempBody)

            'Create new message
            Dim tempMessage As String = ""
            ' The result is the Content-Type line, CRLF, the Content-Transfer-Encoding line, CRLF,
            ' an empty line, and then the body.
            tempMessage &= tempHeader & CRLF
            tempMessage &= CRLF
            tempMessage &= tempBody

            '[o] Initialize first message
            ReDim _partMessages(0)
            _partMessages(0) = tempMessage
        End If

        '[-] Resize array.
        '[-] Add message to last.
        _partMessages = AwArrayConvert.ConvertArrayLength(_partMessages, _partMessages.Length + 1)
        ' The array grows by one on each call and the new part goes last; on the first call the
        ' text part sits at index 0 and this part at index 1.
        _partMessages(_partMessages.Length - 1) = partMessage
    End Sub

    ''' <param name="filePath">Path of the file to attach.</param>
    ''' <param name="fileEncodingType">Transfer encoding of the file.</param>
    Public Sub AddPartMessage(ByVal filePath As String, ByVal fileEncodingType As AwContentTransferEncodingType)
        Dim tempHeader As String = ""
        Dim tempBody As String = ""

        'Make header 
        ' Make name field
        Dim tempOutputPath As String = System.IO.Path.GetFileName(filePath)
        ' Only the file name, without its directory, goes into the name and filename parameters,
        ' each encoded and folded with the body charset and the parameter encoding style.
        Dim tempName As String = "name=""" & tempOutputPath & """"
        tempName = AwMessageProcessing.ConvertToFoldedEncodedParameter(tempName, _charsetEnc, _parameterEncodingType)
        Dim tempFilename As String = "filename=""" & tempOutputPath & """"
        tempFilename = AwMessageProcessing.ConvertToFoldedEncodedParameter(tempFilename, _charsetEnc, _parameterEncodingType)

        ' Each parameter sits on its own continuation line starting with a space, which makes it
        ' part of the preceding header field.
        tempHeader = "Content-Type: application/octet-stream;" & CRLF
        tempHeader &= " " & tempName & CRLF
        tempHeader &= "Content-Disposition: attachment;" & CRLF
        tempHeader &= " " & tempFilename & CRLF
        Select Case fileEncodingType
            ' Content-Transfer-Encoding:
            ' Support: Base64
            ' Support: Quoted Printable
            Case AwContentTransferEncodingType.Base64
                tempHeader &= "Content-Transfer-Encoding: base64"
            Case AwContentTransferEncodingType.Quoted_Printable
                tempHeader &= "Content-Transfer-Encoding: quoted-printable"
            Case Else
                ' Any other encoding is rejected before the file is read.
                Throw New Exception("Please select Base64 or Quoted-Printable.    ")
        End Select

        'Make body
        tempBody = AwMessageProcessing.ConvertFileToFoldedEncodedText(filePath, fileEncodingType)

        'End part message
        If tempBody <> "" Then
            ' Reached only for a non-empty encoded body; an empty one adds nothing, not even the
            ' text part from DisplayText.
            Dim tempMessage As String = ""
            tempMessage &= tempHeader & CRLF & CRLF
            tempMessage &= tempBody
            ' Delegating to the string overload means that an attachment added first still has the
            ' DisplayText part placed ahead of it.
            AddPartMessage(tempMessage)
        End If
    End Sub

    ''' <summary>
    ''' After clearing, the next AddPartMessage again creates the text part from the current
    ''' DisplayText.
    ''' </summary>
    Public Sub ClearPartMessage()
        _partMessages = Nothing
    End Sub

End Class
End Namespace
