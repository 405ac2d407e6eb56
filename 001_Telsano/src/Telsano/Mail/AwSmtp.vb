Option Explicit On 
Option Strict On

Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Net.Security
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading

Namespace Telsano.Mail
    ''' <summary>
    ''' Runs one SMTP session over a TcpClient. Connect opens the socket, reads the greeting, sends
    ''' HELO or EHLO and can authenticate. SendMessage then sends MAIL, RCPT and DATA for one
    ''' message text. Close sends QUIT and drops the socket. All traffic goes through _stream, which
    ''' is Nothing before Connect and after Close or ForciblyClose; while it is Nothing, sends
    ''' return False and reads return an empty string. Connect reads the properties only once, so
    ''' they must be set before it is called.
    ''' </summary>
    Public Class AwSmtp

#Region "Private Constant Member Variable"
        ''' <summary>
        ''' Ends every command, and is the line ending that receiveResponseText waits for before it
        ''' treats a read as complete.
        ''' </summary>
        Private Const CRLF As String = ControlChars.CrLf
#End Region

#Region "Private Member Variable"
        ' Server name
        Private _server As String = ""

        ' User ID
        Private _userId As String = ""

        ' Password
        Private _password As String = ""

        ' Port number
        Private _port As Integer = 25
        ''' <summary>
        ''' Connect uses this port instead of _port when Smtps is True. No property exposes it, so
        ''' the Port setting has no effect on TLS connections.
        ''' </summary>
        Private _port_ssl As Integer = 465

        ' Timeout
        Private _timeout As Integer = 60000

        ' If authentication is enabled, set True
        Private _auth As Boolean = False

        ' If CRAM-MD5 is enabled, set True
        Private _authCramMd5 As Boolean = False

        ' If LOGIN is enabled, set True
        Private _authLogin As Boolean = False

        ' If PLAIN is enabled, set True
        Private _authPlain As Boolean = False

        ' If SSL/TLS connection is enabled, set True
        Private _smtps As Boolean = False

        ' TcpClient
        Private _tc As TcpClient

        ' NetworkStream or SslStream
        Private _stream As Stream
#End Region

#Region "Public Property"
        ''' <summary>
        ''' Besides being the host to connect to, this value is the TLS target name for the
        ''' certificate check and the argument of HELO and EHLO.
        ''' </summary>
        Public Property Server() As String
            Get
                Return Me._server
            End Get
            Set(ByVal Value As String)
                Me._server = Value
            End Set
        End Property

        Public Property UserId() As String
            Get
                Return Me._userId
            End Get
            Set(ByVal Value As String)
                Me._userId = Value
            End Set
        End Property

        Public Property Password() As String
            Get
                Return Me._password
            End Get
            Set(ByVal Value As String)
                Me._password = Value
            End Set
        End Property

        Public Property Port() As Integer
            Get
                Return Me._port
            End Get
            Set(ByVal Value As Integer)
                Me._port = Value
            End Set
        End Property

        ''' <summary>
        ''' Milliseconds, applied to both the receive and the send timeout in Connect. A Read that
        ''' blocks longer than this throws, and receiveResponseText turns that into an empty string,
        ''' so the reply check fails.
        ''' </summary>
        Public Property Timeout() As Integer
            Get
                Return Me._timeout
            End Get
            Set(ByVal Value As Integer)
                Me._timeout = Value
            End Set
        End Property

        ''' <summary>
        ''' False sends HELO with no authentication. True sends EHLO and then tries one of the
        ''' mechanisms enabled by the three flags below.
        ''' </summary>
        Public Property Auth() As Boolean
            Get
                Return Me._auth
            End Get
            Set(ByVal Value As Boolean)
                Me._auth = Value
            End Set
        End Property

        ''' <summary>
        ''' The mechanisms are tried in the fixed order CRAM-MD5, LOGIN, PLAIN. Only the first one
        ''' that is both enabled here and advertised by the server is used.
        ''' </summary>
        Public Property AuthCramMd5() As Boolean
            Get
                Return Me._authCramMd5
            End Get
            Set(ByVal Value As Boolean)
                Me._authCramMd5 = Value
            End Set
        End Property

        Public Property AuthLogin() As Boolean
            Get
                Return Me._authLogin
            End Get
            Set(ByVal Value As Boolean)
                Me._authLogin = Value
            End Set
        End Property

        Public Property AuthPlain() As Boolean
            Get
                Return Me._authPlain
            End Get
            Set(ByVal Value As Boolean)
                Me._authPlain = Value
            End Set
        End Property

        Public Property Smtps() As Boolean
            Get
                Return Me._smtps
            End Get
            Set(ByVal Value As Boolean)
                Me._smtps = Value
            End Set
        End Property
#End Region

#Region "Public Method"
        ''' <summary>
        ''' Returns True only when the greeting is 220, the HELO or EHLO reply is 250 and, with Auth
        ''' on, the final reply is 235. An empty Server returns False before any socket exists.
        ''' Other failures only set result, so later steps still run; then QUIT is sent but the
        ''' socket stays open, and the caller still has to call Close.
        ''' </summary>
        Public Function Connect() As Boolean
            Dim result As Boolean = True
            If Me._server = "" Then Return False

            Me._tc = New TcpClient
            ' Both timeouts come from the same Timeout value.
            Me._tc.ReceiveTimeout = Me._timeout
            Me._tc.SendTimeout = Me._timeout

            ' Add SendBufferSize @ 2006.04.28
            Me._tc.SendBufferSize = 1024 * 1024

            ' Any exception while connecting or during the TLS handshake lands in Catch, which
            ' calls Close and returns False. This includes an unreachable host or a certificate
            ' refused by validateServerCertificate.
            Try
                If Me._smtps = True Then
                    Me._tc.Connect(Me._server, Me._port_ssl)

                    ' The False argument means that closing the SslStream also closes the
                    ' underlying network stream. The callback decides whether the server
                    ' certificate is accepted.
                    Dim secureStream As New SslStream(Me._tc.GetStream(), False, _
                        New RemoteCertificateValidationCallback(AddressOf Me.validateServerCertificate), _
                        Nothing)

                    ' Blocks until the handshake finishes. The Server value is the name the
                    ' certificate must match.
                    secureStream.AuthenticateAsClient(Me._server)

                    Me._stream = secureStream
                Else
                    Me._tc.Connect(Me._server, Me._port)
                    Me._stream = Me._tc.GetStream()
                End If
            Catch
                Me.Close()
                Return False
            Finally
            End Try

            ' Add receiving greeting to confirm server connection @ 2007.02.28
            Dim retCode As String = Me.receiveResponseText()
            ' A wrong greeting only marks failure. The HELO or EHLO exchange still runs.
            If retCode.StartsWith("220") = False Then
                result = False
            End If

            ' Add SMTP AUTH @ 2006.04.26
            If Me._auth = False Then
                ' The argument is the configured server name, not a name for this machine.
                Me.sendCommandText("HELO " & Me._server & CRLF)
                retCode = Me.receiveResponseText()

                If retCode.StartsWith("250") = False Then
                    result = False
                End If
            Else
                ' SMTP AUTH type
                Me.sendCommandText("EHLO " & Me._server & CRLF)
                ' The EHLO reply has several lines. receiveResponseText gathers them until the
                ' final "250 " line, so the AUTH search below sees the whole list.
                retCode = Me.receiveResponseText()

                If retCode.StartsWith("250") = False Then
                    result = False
                End If

                ' get "250-AUTH..." or, as the last line, "250 AUTH..." line
                Dim authPattern As String = "(?i)250[- ]AUTH\s.+?\r\n"
                ' Case-insensitive and non-greedy, so it takes just the one AUTH line, ending in
                ' either "250-" or "250 " form. If no line matches, none of the branches below
                ' runs, and the read after them waits until the timeout, which gives an empty
                ' string and a False result.
                Dim authRegex As New Regex(authPattern)
                Dim authMatch As Match = authRegex.Match(retCode)
                ' Match.ToString gives an empty string when there is no match, so the IndexOf
                ' checks below are simply false rather than throwing.
                Dim targetLine As String = authMatch.ToString()

                ' Set by whichever branch runs first, so at most one mechanism is used.
                Dim isAlreadyAuthentication As Boolean = False

                ' IndexOf is case-sensitive here, although the regex matched AUTH in any case. The
                ' mechanism name must therefore be advertised in upper case.
                If isAlreadyAuthentication = False AndAlso Me._authCramMd5 = True _
                    AndAlso targetLine.IndexOf("CRAM-MD5") >= 0 Then
                    Me.sendCommandText("AUTH CRAM-MD5" & CRLF)
                    retCode = Me.receiveResponseText()

                    ' Unlike the other steps, a non-334 reply here returns at once, after QUIT.
                    If retCode.StartsWith("334") = False Then
                        Me.sendCommandText("QUIT" & CRLF)
                        Return False
                    End If

                    ' Substring(4) drops "334 ", leaving the base64 challenge. Its trailing CRLF
                    ' is whitespace, which Convert.FromBase64String ignores.
                    Dim authResponse As String = Me.getCramMd5Response(retCode.Substring(4))

                    ' The server's verdict on this reply is read once, after all branches, by the
                    ' shared read below.
                    Me.sendCommandText(authResponse & CRLF)
                    isAlreadyAuthentication = True
                End If

                If isAlreadyAuthentication = False AndAlso Me._authLogin = True _
                    AndAlso targetLine.IndexOf("LOGIN") >= 0 Then
                    ' LOGIN takes two 334 prompts, answered in turn with the base64 user ID and
                    ' the base64 password.
                    Me.sendCommandText("AUTH LOGIN" & CRLF)
                    retCode = Me.receiveResponseText()

                    If retCode.StartsWith("334") = False Then
                        result = False
                    End If

                    ' ASCII encoding turns any non-ASCII character into '?', so such credentials
                    ' are not sent as typed.
                    Dim authIdBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Me._userId)
                    Dim authIdEncoded As String = Convert.ToBase64String(authIdBytes)

                    Me.sendCommandText(authIdEncoded & CRLF)
                    retCode = Me.receiveResponseText()

                    If retCode.StartsWith("334") = False Then
                        result = False
                    End If

                    Dim passwordBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Me._password)
                    Dim passwordEncoded As String = Convert.ToBase64String(passwordBytes)

                    ' The reply to the password is read by the shared read after the branches.
                    Me.sendCommandText(passwordEncoded & CRLF)
                    isAlreadyAuthentication = True
                End If

                ' PLAIN sends all credentials in the AUTH command itself, with no 334 round trip.
                If isAlreadyAuthentication = False AndAlso Me._authPlain = True _
                    AndAlso targetLine.IndexOf("PLAIN") >= 0 Then
                    Dim authIdBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Me._userId)
                    Dim passwordBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Me._password)

                    ' Length is user bytes plus password bytes plus two NUL separators. For
                    ' example, user "ab" and password "xy" give six bytes: 00 61 62 00 78 79.
                    Dim authBuffer As Byte() = New Byte((authIdBytes.Length + passwordBytes.Length + 2) - 1) {}

                    ' authorization-id
                    authBuffer(0) = 0
                    ' The user ID starts at offset 1, just after the first NUL.
                    System.Array.Copy(authIdBytes, 0, authBuffer, 1, authIdBytes.Length)

                    ' authentication-id
                    authBuffer(authIdBytes.Length + 1) = 0
                    ' The password starts at userId length + 2, after the second NUL.
                    System.Array.Copy(passwordBytes, 0, authBuffer, authIdBytes.Length + 2, passwordBytes.Length)

                    Dim authEncoded As String = Convert.ToBase64String(authBuffer)

                    Me.sendCommandText("AUTH PLAIN " & authEncoded & CRLF)
                    isAlreadyAuthentication = True
                End If

                ' This one read answers the last step of whichever mechanism ran. 235 means
                ' authenticated.
                retCode = Me.receiveResponseText()
                If retCode.StartsWith("235") = False Then
                    result = False
                End If
            End If

            ' Any failed step ends the session with QUIT. The socket itself is released only by
            ' Close or ForciblyClose.
            If result = False Then
                Me.sendCommandText("QUIT" & CRLF)
            End If

            Return result
        End Function

        ''' <summary>
        ''' Sends QUIT first. If the stream is already Nothing, that send returns False and is
        ''' ignored. Returns False only when _tc.Close throws, which includes the case where _tc is
        ''' Nothing and the call raises a NullReferenceException. Both fields are cleared either
        ''' way.
        ''' </summary>
        Public Function Close() As Boolean
            Dim result As Boolean = True
            Me.sendCommandText("QUIT" & CRLF)

            Try
                Me._tc.Close()
            Catch
                result = False
            Finally
                ' With both fields cleared, later sends return False and later reads return an
                ' empty string, until Connect runs again.
                Me._stream = Nothing
                Me._tc = Nothing
            End Try

            ' Forces a collection and waits for finalizers after the socket references are
            ' dropped.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return result
        End Function

        ''' <summary>
        ''' Same as Close but with no QUIT and no result, for when talking to the server is no
        ''' longer possible. A missing _tc is swallowed.
        ''' </summary>
        Public Sub ForciblyClose()
            Try
                Me._tc.Close()
            Catch
            Finally
                Me._stream = Nothing
                Me._tc = Nothing
            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        ''' <summary>
        ''' Encodes the whole message text as ASCII.
        ''' </summary>
        Public Function SendMessage(ByVal message As String) As Boolean
            Return Me.SendMessage(message, System.Text.Encoding.ASCII)
        End Function

        ''' <summary>
        ''' Parses the message with AwMessageRead and takes envelope addresses from the From, To, Cc
        ''' and Bcc headers. Bcc lines are dropped from the headers that are sent, and the body is
        ''' cut at a dot terminator. Needs a prior Connect. Returns False for an empty message,
        ''' missing header fields or a DATA reply other than 354. Any other non-250 reply also gives
        ''' False, but the remaining steps still run.
        ''' </summary>
        Public Function SendMessage(ByVal message As String, ByVal enc As System.Text.Encoding) As Boolean
            If message = "" Then Return False

            Dim result As Boolean = True
            Dim retCode As String = ""

            ' read message
            Dim msgRead As New AwMessageRead(message, enc)

            ' from
            Dim fromRaw As String = msgRead.Header.From
            ' to
            Dim toRaw As String = msgRead.Header.To
            ' cc
            Dim ccRaw As String = msgRead.Header.Cc
            ' bcc
            Dim bccRaw As String = msgRead.Header.Bcc

            ' get mail address regex
            Dim pattern As String = "[\w.-]+@([\w.-]+\.)+\w+"
            ' Takes only the bare address out of header text, leaving out display names and angle
            ' brackets. Each address in a comma-separated list is a separate match.
            Dim addressRegex As New Regex(pattern)

            ' from
            Dim fromMatch As Match = addressRegex.Match(fromRaw)
            ' to
            Dim toMatchCollection As MatchCollection = addressRegex.Matches(toRaw)
            ' cc
            Dim ccMatchCollection As MatchCollection = addressRegex.Matches(ccRaw)
            ' bcc
            Dim bccMatchCollection As MatchCollection = addressRegex.Matches(bccRaw)

            ' get header fields
            Dim headerFields As String() = msgRead.Header.Fields
            ' Returns before any network traffic when the message has no parsed header fields.
            If headerFields Is Nothing Then Return False
            Dim headers As String = ""

            ' Bcc fields are found case-insensitively, and the remaining fields are each ended
            ' with CRLF.
            For i As Integer = 0 To (headerFields.Length - 1)
                If headerFields(i).ToLower().StartsWith("bcc:") = False Then
                    headers += headerFields(i) & CRLF
                End If
            Next i
            ' Add length checking @ 2006.04.26
            Dim body As String = msgRead.Body.BodyText

            ' Cuts the body at the first line that holds only a dot. For example,
            ' "hi\r\n.\r\nmore" becomes "hi".
            Dim index As Integer = body.IndexOf(CRLF & "." & CRLF)
            If index >= 0 Then
                body = body.Substring(0, index)
            ElseIf body.EndsWith(CRLF & ".") Then
                ' Each TrimEnd removes every trailing copy of its character. For example,
                ' "hi\r\n." becomes "hi".
                body = body.TrimEnd(New Char() {"."c}).TrimEnd(New Char() {ControlChars.Lf}).TrimEnd(New Char() {ControlChars.Cr})
            End If

            ' The empty line between headers and body comes from the CRLF after the last header
            ' plus this CRLF.
            Dim data As String = headers & CRLF & body

            Try
                ' MAIL
                Me.sendCommandText("MAIL FROM:<" & fromMatch.Value & ">" & CRLF)
                retCode = Me.receiveResponseText()

                If retCode.StartsWith("250") = False Then
                    result = False
                End If

                ' RCPT
                ' To
                For i As Integer = 0 To (toMatchCollection.Count - 1)
                    ' Each recipient gets its own RCPT. A rejected one sets result to False, but
                    ' the rest are still sent and DATA still runs.
                    Me.sendCommandText("RCPT TO:<" & toMatchCollection(i).Value & ">" & CRLF)
                    retCode = Me.receiveResponseText()

                    If retCode.StartsWith("250") = False Then
                        result = False
                    End If
                Next
                ' Cc
                For i As Integer = 0 To (ccMatchCollection.Count - 1)
                    Me.sendCommandText("RCPT TO:<" & ccMatchCollection(i).Value & ">" & CRLF)
                    retCode = Me.receiveResponseText()

                    If retCode.StartsWith("250") = False Then
                        result = False
                    End If
                Next
                ' Bcc
                For i As Integer = 0 To (bccMatchCollection.Count - 1)
                    Me.sendCommandText("RCPT TO:<" & bccMatchCollection(i).Value & ">" & CRLF)
                    retCode = Me.receiveResponseText()

                    If retCode.StartsWith("250") = False Then
                        result = False
                    End If
                Next

                ' DATA
                Me.sendCommandText("DATA" & CRLF)
                retCode = Me.receiveResponseText()
                ' Returns at once without sending the data or QUIT. The session is left open for
                ' the caller to close.
                If retCode.StartsWith("354") = False Then
                    Return False
                End If

                ' sending message
                Me.sendMessageText(data & CRLF & "." & CRLF, enc)
                ' This is the reply to the data and its CRLF.CRLF terminator. 250 means the server
                ' accepted the message.
                retCode = Me.receiveResponseText()

                If retCode.StartsWith("250") = False Then
                    result = False
                End If
            Catch
                result = False
            End Try

            Return result
        End Function
#End Region

#Region "Private Method"
        ''' <summary>
        ''' Commands always go out as ASCII, whatever encoding the message uses.
        ''' </summary>
        Private Function sendCommandText(ByVal command As String) As Boolean
            Return Me.sendMessageText(command, System.Text.Encoding.ASCII)
        End Function

        ''' <summary>
        ''' Writes the text in slices of 1048576 characters, each encoded on its own. For example,
        ''' 2500000 characters give slices of 1048576, 1048576 and 402848. Empty text writes nothing
        ''' and returns True. Returns False when there is no stream or a write throws.
        ''' </summary>
        Private Function sendMessageText(ByVal text As String, ByVal enc As System.Text.Encoding) As Boolean
            Dim result As Boolean = True
            If Me._stream Is Nothing Then Return False

            Dim buffer As Byte()
            Dim bufferSize As Integer = (1024 * 1024)
            Dim bufferLength As Integer

            Try
                ' Add bufferLength < bufferSize judgement @ 2006.04.28
                For index As Integer = 0 To (text.Length - 1) Step bufferSize
                    bufferLength = bufferSize
                    ' Shortens the last slice to the characters that remain.
                    If (text.Length - (index)) < bufferSize Then
                        bufferLength = text.Length - (index)
                    End If
                    buffer = enc.GetBytes(text.Substring(index, bufferLength))
                    Me._stream.Write(buffer, 0, buffer.Length)
                Next
            Catch
                result = False
            End Try

            Return result
        End Function

        ''' <summary>
        ''' Reads until the text ends in CRLF. If the fourth character is '-', the reply has several
        ''' lines, and reading continues until a line starting with the code and a space appears
        ''' after a CRLF. For example, "250-a\r\n250-b\r\n250 c\r\n" is returned whole. A timeout,
        ''' an exception or a closed connection gives an empty string.
        ''' </summary>
        Private Function receiveResponseText() As String
            If Me._stream Is Nothing Then Return ""

            Dim receiveText As String = ""
            Dim buffer As Byte() = New Byte(1024 - 1) {}
            Dim readByte As Integer
            Dim asciiEncoding As Encoding = System.Text.Encoding.ASCII

            Try
                Do
                    ' Keeps the Windows Forms message loop running while a caller on the UI thread
                    ' waits, and sleeps 10 ms before each read.
                    Application.DoEvents()
                    Thread.Sleep(10)

                    readByte = Me._stream.Read(buffer, 0, buffer.Length)
                    ' Read returns 0 when the peer has closed the connection. Throwing here routes
                    ' that into the Catch below, so the loop cannot spin forever.
                    If readByte = 0 Then Throw New IOException()
                    receiveText &= asciiEncoding.GetString(buffer, 0, readByte)
                Loop While receiveText.EndsWith(CRLF) = False

                ' A reply shorter than four characters makes Substring throw, which also ends in
                ' an empty string.
                Dim code As String = receiveText.Substring(0, 3)

                If receiveText.Substring(3, 1) = "-" Then
                    ' The search needs a CRLF before the code, so the final line can only be found
                    ' after at least one earlier line.
                    Do While receiveText.IndexOf(CRLF & code & " ", 0) = -1
                        Do
                            Application.DoEvents()
                            Thread.Sleep(10)

                            readByte = Me._stream.Read(buffer, 0, buffer.Length)
                            If readByte = 0 Then Throw New IOException()
                            receiveText &= asciiEncoding.GetString(buffer, 0, readByte)
                        Loop While receiveText.EndsWith(CRLF) = False
                    Loop
                End If
            Catch
                receiveText = ""
            End Try

            Return receiveText
        End Function

        ''' <summary>
        ''' Builds HMAC-MD5 by hand. The password, padded with zeros to 64 bytes, is XORed with 0x36
        ''' and hashed with the challenge. The result is then hashed after the same key XORed with
        ''' 0x5C. The 16-byte outer digest becomes 32 lowercase hex digits, and "userId digest" is
        ''' returned in base64.
        ''' </summary>
        Private Function getCramMd5Response(ByVal challenge As String) As String
            Dim md5Hash As MD5 = New MD5CryptoServiceProvider()

            Dim challengeBytes As Byte() = Convert.FromBase64String(challenge)
            Dim challengeText As String = System.Text.Encoding.ASCII.GetString(challengeBytes)

            Dim passwordBytes As Byte() = System.Text.Encoding.ASCII.GetBytes(Me._password)

            ' 64 bytes is the MD5 block size. Key bytes past the password's length keep the plain
            ' pad values, as if XORed with zero.
            Dim iPad As Byte() = New Byte(63) {}
            Dim oPad As Byte() = New Byte(63) {}

            For i As Integer = 0 To 63
                iPad(i) = CByte(54)
                oPad(i) = CByte(92)
            Next i

            For i As Integer = 0 To (passwordBytes.Length - 1)
                iPad(i) = CByte(iPad(i) Xor passwordBytes(i))
                oPad(i) = CByte(oPad(i) Xor passwordBytes(i))
            Next i

            Dim digestIn As Byte() = New Byte(iPad.Length + challengeBytes.Length - 1) {}
            Array.Copy(iPad, 0, digestIn, 0, iPad.Length)
            Array.Copy(challengeBytes, 0, digestIn, iPad.Length, challengeBytes.Length)
            Dim digestInner As Byte() = md5Hash.ComputeHash(digestIn)

            Dim digestOut As Byte() = New Byte(oPad.Length + digestInner.Length - 1) {}
            Array.Copy(oPad, 0, digestOut, 0, oPad.Length)
            Array.Copy(digestInner, 0, digestOut, oPad.Length, digestInner.Length)
            Dim digestOuter As Byte() = md5Hash.ComputeHash(digestOut)

            Dim secret As String = ""

            ' Each byte becomes two lowercase hex digits; for example, 0x0A gives "a" and is
            ' padded to "0a".
            For i As Integer = 0 To digestOuter.Length - 1
                Dim s As String = digestOuter(i).ToString("X")
                s = s.PadLeft(2, CChar("0")).ToLower()

                secret &= s
            Next i

            Dim text As String = Me._userId & " " & secret

            Dim response As String = Convert.ToBase64String(System.Text.Encoding.ASCII.GetBytes(text))

            Return response
        End Function

        ''' <summary>
        ''' Accepts the certificate only when there are no policy errors at all. A name mismatch, an
        ''' untrusted chain or a missing certificate all make AuthenticateAsClient throw, so Connect
        ''' returns False.
        ''' </summary>
        Private Function validateServerCertificate(ByVal sender As Object, _
            ByVal certificate As X509Certificate, _
            ByVal chain As X509Chain, _
            ByVal policyErrors As SslPolicyErrors) As Boolean
            Return policyErrors = SslPolicyErrors.None
        End Function
#End Region

    End Class
End Namespace
