Option Explicit On
Option Strict On

Imports System
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography


Namespace Telsano.Mail

    ''' <summary>Sends email using the SMTP.</summary>
    Public Class AwSmtp

#Region " Private Constants "
        ''' <summary>
        ''' Terminates every SMTP command line, and receiveResponseText treats it as the
        ''' end-of-reply marker.
        ''' </summary>
        Private Const CRLF As String = ControlChars.CrLf
#End Region

#Region " Private Variables "
        ''' <summary>
        ''' Used both as the TCP host and as the argument of HELO or EHLO. An empty value makes
        ''' Connect return False before any socket is created.
        ''' </summary>
        Private _server As String = ""
        Private _userId As String = ""
        Private _password As String = ""
        Private _port As Integer = 25
        ''' <summary>
        ''' Milliseconds. Connect applies it to both sending and receiving, so a stalled read throws
        ''' inside receiveResponseText, which then returns an empty string.
        ''' </summary>
        Private _timeout As Integer = 60000
        ''' <summary>
        ''' Chooses between a plain HELO session and an EHLO session with authentication. The three
        ''' mechanism flags below are read only when this is True, and are tried in the order
        ''' CRAM-MD5, LOGIN, PLAIN.
        ''' </summary>
        Private _auth As Boolean = False
        Private _authCramMd5 As Boolean = False
        Private _authLogin As Boolean = False
        Private _authPlain As Boolean = False
        Private _smtps As Boolean = False
        ''' <summary>
        ''' _tc and _stream are set in Connect and set to Nothing by Close and ForciblyClose. The
        ''' send and receive helpers check _stream for Nothing and return False or "" instead of
        ''' throwing.
        ''' </summary>
        Private _tc As TcpClient
        Private _stream As Stream
#End Region

#Region " Public Properties "

        ''' <summary>The SMTP server address name.</summary>
        Public Property Server() As String
            Get
                Return _server
            End Get
            Set(ByVal Value As String)
                _server = Value
            End Set
        End Property

        ''' <summary>Authenticated user ID.</summary>
        Public Property UserId() As String
            Get
                Return _userId
            End Get
            Set(ByVal Value As String)
                _userId = Value
            End Set
        End Property

        ''' <summary>Authenticated password.</summary>
        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal Value As String)
                _password = Value
            End Set
        End Property

        ''' <summary>Port number of the SMTP server.</summary>
        Public Property Port() As Integer
            Get
                Return _port
            End Get
            Set(ByVal Value As Integer)
                _port = Value
            End Set
        End Property

        ''' <summary>Timeout object.</summary>
        Public Property Timeout() As Integer
            Get
                Return _timeout
            End Get
            Set(ByVal Value As Integer)
                ' Read only by Connect, so a change made after connecting does not affect the
                ' socket already open.
                _timeout = Value
            End Set
        End Property

        ''' <summary>Uses an authentication option.</summary>
        Public Property Auth() As Boolean
            Get
                Return _auth
            End Get
            Set(ByVal Value As Boolean)
                _auth = Value
            End Set
        End Property

        ''' <summary>Uses the <b>CRAM-MD5</b> authentication when <b>Auth</b> property is <b>True</b>.</summary>
        Public Property AuthCramMd5() As Boolean
            Get
                Return _authCramMd5
            End Get
            Set(ByVal Value As Boolean)
                _authCramMd5 = Value
            End Set
        End Property

        ''' <summary>Uses the <b>LOGIN</b> authentication when <b>Auth</b> property is <b>True</b>.</summary>
        Public Property AuthLogin() As Boolean
            Get
                Return _authLogin
            End Get
            Set(ByVal Value As Boolean)
                _authLogin = Value
            End Set
        End Property

        ''' <summary>Uses the <b>PLAIN</b> authentication when <b>Auth</b> property is <b>True</b>.</summary>
        Public Property AuthPlain() As Boolean
            Get
                Return _authPlain
            End Get
            Set(ByVal Value As Boolean)
                _authPlain = Value
            End Set
        End Property

        ''' <summary>Reserved for future use.</summary>
        Public Property Smtps() As Boolean
            Get
                Return _smtps
            End Get
            Set(ByVal Value As Boolean)
                _smtps = Value
            End Set
        End Property


#End Region

#Region " Public Methods "

        ''' <summary>Connects to the SMTP server using properties.</summary>
        Public Function Connect() As Boolean

            ' Returns before a TcpClient is allocated, so _tc keeps whatever it held before.
            If _server = "" Then
                Return False
            End If


            ' Each call overwrites _tc with a new client, so call Close first if a connection is
            ' already open.
            _tc = New TcpClient()

            ' ** KEY: to delayed the timeout **
            _tc.ReceiveTimeout = _timeout
            ' The timeouts are set before connecting so they also cover the 220 greeting read.
            _tc.SendTimeout = _timeout

            ' *** DO NOT CHANGE THE SEND BUFFER SIZE ***
            _tc.SendBufferSize = 1024 * 1024
            ' **************************************


            Try
                If _smtps = True Then
                    _tc.Connect(_server, _port)
                    _stream = _tc.GetStream()
                Else
                    _tc.Connect(_server, _port)
                    _stream = _tc.GetStream()
                End If
            Catch e As Exception
                ' Close sends QUIT only if a stream exists, then clears both fields, so a later
                ' Close or ForciblyClose is harmless.
                Me.Close()
                Return False
            Finally
            End Try

            Dim response As String
            Dim result As Boolean = True
            response = receiveResponseText()
            If response.StartsWith("220") = False Then
                ' A bad greeting only marks failure; the HELO or EHLO exchange still runs and QUIT
                ' is sent at the end.
                result = False
            End If


            If _auth = False Then

                ' Just 'HELO' message

                sendCommandText("HELO " + _server + CRLF)

                response = receiveResponseText()
                If response.StartsWith("250") = False Then
                    result = False
                End If

            Else

                ' Determine an appropriate authentication method

                ' ============ Extended HELLO ============

                sendCommandText("EHLO " + _server + CRLF)

                ' The EHLO reply is multi-line, and receiveResponseText reads until the final "250
                ' " line, so the whole capability list is in response.
                response = receiveResponseText()
                If response.StartsWith("250") = False Then
                    result = False
                End If


                Dim authSupported As String
                ' Case-insensitively captures the first line like "250-AUTH LOGIN PLAIN" up to its
                ' CRLF. If no AUTH line is advertised, authSupported is empty and no mechanism
                ' branch below can run.
                Dim regex1 As New Regex("(?i)250[- ]AUTH\s.+?\r\n")
                Dim match1 As Match = regex1.Match(response)
                authSupported = match1.ToString()


                ' IndexOf is case-sensitive, so a mechanism must appear in upper case. A mechanism
                ' is used only if it is both enabled and advertised, checked in the order written.
                If _authCramMd5 = True AndAlso authSupported.IndexOf("CRAM-MD5") >= 0 Then
                    sendCommandText("AUTH CRAM-MD5" + CRLF)

                    response = receiveResponseText()
                    ' A failure here sends QUIT and returns False at once, skipping the shared 235
                    ' check; the socket itself stays open.
                    If response.StartsWith("334") = False Then
                        sendCommandText("QUIT" + CRLF)
                        Return False
                    End If


                    ' The reply is "334 " followed by the base64 challenge, so Substring(4) drops
                    ' the code and space. The trailing CRLF is whitespace that
                    ' Convert.FromBase64String skips.
                    Dim authResponse As String = getCramMd5Response(response.Substring(4))
                    ' The server's verdict on this line is read by the shared 235 check after the
                    ' branches.
                    sendCommandText(authResponse + CRLF)

                ElseIf _authLogin = True AndAlso authSupported.IndexOf("LOGIN") >= 0 Then
                    ' LOGIN takes two 334 prompts: the user ID and then the password are each sent
                    ' base64-encoded on their own line.
                    sendCommandText("AUTH LOGIN" + CRLF)

                    response = receiveResponseText()
                    If response.StartsWith("334") = False Then
                        result = False
                    End If


                    Dim authResponse1 As String
                    Dim authResponse2 As String


                    ' Encoding.ASCII turns any non-ASCII character into '?', so such credentials
                    ' are not sent as typed.
                    Dim src1 As Byte() = Encoding.ASCII.GetBytes(_userId)
                    authResponse1 = Convert.ToBase64String(src1)

                    sendCommandText(authResponse1 + CRLF)

                    response = receiveResponseText()
                    If response.StartsWith("334") = False Then
                        result = False
                    End If


                    Dim src2 As Byte() = Encoding.ASCII.GetBytes(_password)
                    authResponse2 = Convert.ToBase64String(src2)

                    ' The reply to the password is read by the shared 235 check below.
                    sendCommandText(authResponse2 + CRLF)


                ElseIf _authPlain = True AndAlso authSupported.IndexOf("PLAIN") >= 0 Then

                    Dim src3 As Byte() = Encoding.ASCII.GetBytes(_userId)
                    Dim src4 As Byte() = Encoding.ASCII.GetBytes(_password)
                    ' PLAIN sends its credentials inside the AUTH command as NUL, user ID, NUL,
                    ' password. The length is both strings plus 2 for the NULs; for example, user
                    ' "ab" and password "xyz" give 7 bytes: 0,a,b,0,x,y,z.
                    Dim srcPlain(src3.Length + src4.Length + 2 - 1) As Byte

                    srcPlain(0) = CType(0, Byte)
                    Array.Copy(src3, 0, srcPlain, 1, src3.Length)
                    ' The second NUL sits directly after the user ID, and the password is copied
                    ' in after it.
                    srcPlain(src3.Length + 1) = CType(0, Byte)
                    Array.Copy(src4, 0, srcPlain, src3.Length + 2, src4.Length)

                    Dim dstPlain As String = Convert.ToBase64String(srcPlain)
                    sendCommandText("AUTH PLAIN " + dstPlain + CRLF)

                End If


                ' 235 means authentication succeeded. If no branch above ran, nothing was sent, so
                ' this read waits out the timeout, returns "", and result becomes False.
                response = receiveResponseText()
                If response.StartsWith("235") = False Then
                    result = False
                End If


            End If


            If result = False Then
                ' Any failed step ends the SMTP session with QUIT, but the socket is left open;
                ' the caller still needs Close or ForciblyClose.
                sendCommandText("QUIT" + CRLF)
            End If

            ' True only if every reply checked above began with the expected code.
            Return result

        End Function

        ''' <summary>Closes the SMTP connection.</summary>
        ''' <remarks>If closing is failed, it okay if closing again.</remarks>
        Public Function Close() As Boolean
            Dim result As Boolean = True

            ' QUIT is written without reading its reply. With no stream, sendMessageText returns
            ' False and nothing is written.
            sendCommandText("QUIT" + CRLF)
            Try
                ' Calling Close a second time makes _tc Nothing here; the exception is caught,
                ' result is False, and the fields stay cleared.
                _tc.Close()
            Catch e As Exception
                result = False
            Finally
                _stream = Nothing
                _tc = Nothing
            End Try

            ' GC !!   important !!
            GC.Collect()
            ' Forces a full collection and blocks until queued finalizers have run, so every close
            ' waits for that work.
            GC.WaitForPendingFinalizers()

            Return result
        End Function

        ''' <summary>Forcibly closes the SMTP connection.</summary>
        ''' <remarks>If closing is failed, it okay if closing again.</remarks>
        Public Sub ForciblyClose()
            ' Unlike Close, no QUIT is sent and every error is swallowed, so this is usable even
            ' when the stream is already broken.
            Try
                _tc.Close()
            Catch e As Exception
            Finally
                _stream = Nothing
                _tc = Nothing
            End Try

            ' GC !!   important !!
            GC.Collect()
            GC.WaitForPendingFinalizers()
        End Sub

        ''' <summary>Sends a message.</summary>
        ''' <remarks>The SMTP connection must exist when calling this method.</remarks>
        Public Function SendMessage(ByVal message As String) As Boolean
            ' Uses ASCII for the message text; use the other overload for any other encoding.
            Return SendMessage(message, Encoding.ASCII)
        End Function

        ''' <summary>Sends a message.</summary>
        ''' <remarks>The SMTP connection must exist when calling this method.</remarks>
        Public Function SendMessage(ByVal message As String, ByVal enc As System.Text.Encoding) As Boolean
            '' 1. The SMTP connection must exist when calling this method.
            '' 2. "DATA:354" line is needed
            '' 3. SMTP specification:
            ''      newline:    <CR><LF>
            ''      The end of message:                 "CRLF.CRLF"

            If message = "" Then
                ' An empty message is rejected before any SMTP command is sent.
                Return False
            End If

            ' Temporary use
            Dim i, posEndOfMessage As Integer

            ' Recipients
            Dim from, toRecipients, ccRecipients, bccRecipients As String
            Dim arrOneField() As String

            ' Message
            Dim body As String
            Dim line As String

            Dim result As Boolean = True
            Dim response As String = ""


            ' Split the message into each field

            Dim msdRead As New AwMessageRead(message, enc)
            ' The header values come from the AwMessageRead parse; only the addresses found in
            ' them are used for the envelope.
            from = msdRead.Header.From
            toRecipients = msdRead.Header.To
            ccRecipients = msdRead.Header.Cc
            bccRecipients = msdRead.Header.Bcc


            ' SMTP enevelope recipient

            ' Save the original "FROM" field
            Dim regexEmail As New Regex("[\w.-]+@([\w.-]+\.)+\w+")

            Dim mCapFrom As Match
            Dim mCapTo, mCapCc, mCapBcc As MatchCollection

            ' The regex pulls bare addresses out of display forms, so a name followed by an
            ' angle-bracketed address yields just the address. From uses only its first match; To,
            ' Cc and Bcc keep every match in order.
            mCapFrom = regexEmail.Match(from)
            mCapTo = regexEmail.Matches(toRecipients)
            mCapCc = regexEmail.Matches(ccRecipients)
            mCapBcc = regexEmail.Matches(bccRecipients)

            ' Fields holds the header lines one by one; Nothing means no header could be taken
            ' from the message.
            arrOneField = msdRead.Header.Fields

            If arrOneField Is Nothing Then
                Return False
            End If


            ' Construct the final header
            Dim recipientsHeader As String = ""
            ' Every field is kept except those whose text starts with "bcc:" in any case. Bcc
            ' addresses therefore still get RCPT commands below but do not appear in the
            ' transmitted header.
            For i = 0 To arrOneField.Length - 1
                ' Leave the other fields as they are, but do not write the "BCC" field
                If arrOneField(i).ToLower().StartsWith("bcc:") = False Then ' not bcc
                    ' Each field gets its own CRLF; one more CRLF is added before the body to form
                    ' the blank separator line.
                    recipientsHeader &= arrOneField(i) + CRLF
                End If
            Next

            ' The message body
            body = msdRead.Body.BodyText
            ' The body may already hold an end-of-data marker. Everything from the first CRLF.CRLF
            ' is dropped, so the marker appended at send time is the only one; for example, "Hi",
            ' CRLF, ".", CRLF, "rest" becomes "Hi".
            posEndOfMessage = body.IndexOf(CRLF + "." + CRLF)
            ' Sometimes leaves the tailing CRLF,    See CRLF + "." + CRLF

            If posEndOfMessage >= 0 Then
                body = body.Substring(0, posEndOfMessage)
            ElseIf body.EndsWith(CRLF + ".") = True Then
                body = body.TrimEnd("."c)
                body = body.TrimEnd(ControlChars.Lf)
                body = body.TrimEnd(ControlChars.Cr)
            End If

            ' Reconstruct the message
            line = recipientsHeader + CRLF + body


            ' Sends the message

            Try

                ' MAIL FROM
                sendCommandText("MAIL FROM:<" + mCapFrom.Value + ">" + CRLF)

                ' Uses the first address found in From. If none matched, Value is empty and "MAIL
                ' FROM:<>" is sent.
                response = receiveResponseText()
                If response.StartsWith("250") = False Then
                    result = False
                End If

                ' SMTP enevelope recipients
                For i = 0 To mCapTo.Count - 1
                    ' RCPT TO (SMTP envelope recipient)
                    sendCommandText("RCPT TO:<" + mCapTo(i).Value + ">" + CRLF)

                    ' Each RCPT gets its own reply. A rejection only marks failure, so the
                    ' remaining recipients and DATA still go ahead, and the message may be
                    ' delivered to some recipients while False is returned.
                    response = receiveResponseText()
                    If response.StartsWith("250") = False Then
                        result = False
                    End If
                Next

                ' The envelope order is To, then Cc, then Bcc. An address listed in several
                ' headers is sent once per occurrence.
                For i = 0 To mCapCc.Count - 1
                    ' RCPT TO (SMTP envelope recipient)
                    sendCommandText("RCPT TO:<" + mCapCc(i).Value + ">" + CRLF)

                    response = receiveResponseText()
                    If response.StartsWith("250") = False Then
                        result = False
                    End If

                Next

                For i = 0 To mCapBcc.Count - 1
                    ' RCPT TO (SMTP envelope recipient)
                    sendCommandText("RCPT TO:<" + mCapBcc(i).Value + ">" + CRLF)

                    response = receiveResponseText()
                    If response.StartsWith("250") = False Then
                        result = False
                    End If

                Next


                ' DATA
                sendCommandText("DATA" + CRLF)

                response = receiveResponseText()
                ' Without 354 the server will not take message text, so the method returns at once
                ' without sending QUIT.
                If response.StartsWith("354") = False Then
                    Return False
                End If


                ' *** DO NOT CHANGE THIS!! ***
                sendMessageText(line + CRLF + "." + CRLF, enc)
                ' *** DO NOT CHANGE THIS!! ***


                response = receiveResponseText()
                ' The body's own end marker was stripped earlier, so the CRLF "." CRLF appended
                ' here is the single end-of-data marker, and this reply is the server's verdict on
                ' the whole message.
                If response.StartsWith("250") = False Then
                    result = False
                End If

            Catch e As Exception
                ' Any exception stops the exchange and yields False; commands not yet sent are
                ' never sent.
                result = False
            End Try

            Return result
        End Function

#End Region

#Region " Private Methods "

        ' Sends a command
        Private Function sendCommandText(ByVal command As String) As Boolean
            Return sendMessageText(command, Encoding.ASCII)
        End Function

        ' Sends a message
        Private Function sendMessageText(ByVal text As String, ByVal enc As System.Text.Encoding) As Boolean
            ' The chunk size counts characters, not bytes, and equals the SendBufferSize set in
            ' Connect. With a multi-byte encoding a chunk can exceed that many bytes.
            Const SENDBUFFERLENGTH As Integer = 1024 * 1024
            Dim result As Boolean = True
            Dim dst As Byte()

            ' Returns False when there is no connection.
            If _stream Is Nothing Then
                Return False
            End If


            Dim sendAt, sendLength, tmpLength As Integer
            sendLength = SENDBUFFERLENGTH

            Try

                ' Chunks start at 0, 1048576 and so on, and empty text writes nothing and returns
                ' True. For example, 2,500,000 characters are written as 1,048,576, then
                ' 1,048,576, then 402,848 characters.
                For sendAt = 0 To text.Length - 1 Step sendLength
                    ' * The times normally repeated: one time.
                    ' * Less than SENDBUFFERLENGTH for the last loop.

                    tmpLength = SENDBUFFERLENGTH

                    If text.Length - sendAt < SENDBUFFERLENGTH Then
                        tmpLength = text.Length - sendAt
                    End If

                    ' Each chunk is encoded on its own before being written straight to the
                    ' network stream.
                    dst = enc.GetBytes(text.Substring(sendAt, tmpLength))    ' Converts a string to a byte array
                    _stream.Write(dst, 0, dst.Length)

                Next

            Catch e As Exception
                ' A write failure such as a timeout or closed socket is reported as False instead
                ' of an exception.
                result = False
            Finally
            End Try

            Return result
        End Function

        ' Receives a response message
        Private Function receiveResponseText() As String
            ' With no connection, callers get "", which fails every StartsWith code check.
            If _stream Is Nothing Then
                Return ""
            End If

            Dim response As String = ""

            ' *** DO NOT CHANGE THE RECEIVE BUFFER LENGTH! ***
            Dim src As Byte() = New Byte(1024 - 1) {}
            ' *** DO NOT CHANGE THE RECEIVE BUFFER LENGTH! ***

            Dim sbEnc As Encoding = Encoding.ASCII
            Dim recvLen As Integer

            Try

                ' Reads arrive in pieces of up to 1024 bytes that may hold part of a line or
                ' several lines, so reading continues until the accumulated text ends with CRLF.
                While True
                    ' DoEvents lets pending window messages be handled while waiting, and Sleep
                    ' pauses 10 ms before each blocking read.
                    Application.DoEvents()
                    System.Threading.Thread.Sleep(10)

                    recvLen = _stream.Read(src, 0, src.Length)     ' Receive a message up to the buffer size
                    ' Read returns 0 only when the peer has closed the connection; throwing sends
                    ' control to the Catch, so the result is "".
                    If recvLen = 0 Then Throw New IOException()
                    response += sbEnc.GetString(src, 0, recvLen)   ' Converts a byte array to a string

                    If response.EndsWith(CRLF) Then ' tail check
                        Exit While
                    End If
                End While

                ' Multi-line response check
                Dim responseCode As String = response.Substring(0, 3)
                ' A "-" after the three-digit code means more lines follow. Reading continues
                ' until a CRLF, the same code and a space appear, marking the last line. For
                ' example, "250-host" and "250-AUTH LOGIN" lines keep the loop going until a "250
                ' OK" line arrives. A reply shorter than four characters throws here and yields
                ' "".
                If response.Substring(3, 1) = "-" Then
                    While response.IndexOf(CRLF + responseCode + " ", 0) = -1      ' Receives remaining data
                        Do
                            Application.DoEvents()
                            System.Threading.Thread.Sleep(10)

                            recvLen = _stream.Read(src, 0, src.Length)
                            If recvLen = 0 Then Throw New IOException()
                            response += sbEnc.GetString(src, 0, recvLen)
                        Loop Until response.EndsWith(CRLF)     ' tail mark
                    End While
                End If

            Catch e As Exception
                ' A timeout, a closed connection or a malformed reply all produce "", so callers
                ' treat them as a failed step.
                response = ""
            End Try

            Return response
        End Function

        ' Converts a CRAM-MD5 challenge string into an authentication response string.
        Private Function getCramMd5Response(ByVal challenge As String) As String
            ' Computes HMAC-MD5 by hand with a 64-byte block: MD5 of (key XOR opad) followed by
            ' MD5 of (key XOR ipad) followed by the challenge.
            Dim hash As New MD5CryptoServiceProvider()
            Dim srcChallenge As Byte() = Convert.FromBase64String(challenge)
            Dim strChallenge As String = Encoding.ASCII.GetString(srcChallenge)

            Dim srcPassword As Byte() = Encoding.ASCII.GetBytes(_password)
            Dim strHmacMd5 As String
            Dim i As Integer
            Dim ipad(63) As Byte
            Dim opad(63) As Byte

            ' Creates the ipad and the opad
            For i = 0 To 63
                ' These are the standard HMAC inner and outer pad bytes.
                ipad(i) = CType(&H36, Byte)
                opad(i) = CType(&H5C, Byte)
            Next

            ' XOR process
            For i = 0 To srcPassword.Length - 1
                ' The password bytes are XORed into the leading bytes of both pads, and the rest
                ' keep their constant, which equals padding the key with zeros to 64 bytes.
                ipad(i) = ipad(i) Xor srcPassword(i)
                opad(i) = opad(i) Xor srcPassword(i)
            Next

            ' Computes a hash value
            Dim tmpIpad() As Byte
            ' The inner input is the 64 pad bytes followed by the raw decoded challenge bytes.
            tmpIpad = New Byte(ipad.Length + srcChallenge.Length - 1) {}
            Array.Copy(ipad, 0, tmpIpad, 0, ipad.Length)
            Array.Copy(srcChallenge, 0, tmpIpad, ipad.Length, srcChallenge.Length)

            Dim tmpIpadHashed() As Byte
            tmpIpadHashed = hash.ComputeHash(tmpIpad)

            ' Computes another hash value
            Dim tmpOpad() As Byte
            ' The outer input is the 64 pad bytes plus the 16-byte inner MD5 digest, 80 bytes in
            ' all.
            tmpOpad = New Byte(opad.Length + tmpIpadHashed.Length - 1) {}
            Array.Copy(opad, 0, tmpOpad, 0, opad.Length)
            Array.Copy(tmpIpadHashed, 0, tmpOpad, opad.Length, tmpIpadHashed.Length)

            Dim tmpOpadHashed() As Byte
            tmpOpadHashed = hash.ComputeHash(tmpOpad)

            ' Creates a HMAC-MD5 string
            strHmacMd5 = ""
            For i = 0 To tmpOpadHashed.Length - 1
                Dim tmp As String

                ' "X" gives uppercase hex without padding, such as "A" for 10, which becomes "0a".
                ' The 16 digest bytes give 32 characters.
                tmp = tmpOpadHashed(i).ToString("X")
                tmp = tmp.PadLeft(2, "0"c).ToLower()       ' 1byte   2 length
                strHmacMd5 += tmp
            Next

            ' Creates a response string and converts it to a base64 string
            Dim str As String = _userId + " " + strHmacMd5
            ' The user ID, a space and the hex digest are base64-encoded as one line, which
            ' Connect sends as the CRAM-MD5 answer.
            Dim src As Byte() = Encoding.ASCII.GetBytes(str)
            getCramMd5Response = Convert.ToBase64String(src)
        End Function

#End Region

    End Class

End Namespace
