Imports Telsano.Mail
Imports System
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Net.Sockets
Imports System.Threading

Namespace Mail
    ''' <summary>
    ''' Talks SMTP over one TcpClient: Connect opens a plain or TLS stream and runs the greeting and
    ''' optional authentication, SendMessage runs one MAIL/RCPT/DATA transaction on that session,
    ''' and Close or ForciblyClose drop it. Connect must succeed before SendMessage, because both
    ''' private helpers return False or "" while _stream is Nothing.
    ''' </summary>
    Public Class AwSmtp

        Private Const CRLF As String = ControlChars.CrLf

        Private _server As String = ""
        Private _userId As String = ""
        Private _password As String = ""

        'SMTP default parameters.
        Private _port As Integer = 25
        ''' <summary>
        ''' Used instead of Port whenever Smtps is true, and no property changes it.
        ''' </summary>
        Private _port_ssl As Integer = 465
        ''' <summary>
        ''' Milliseconds, applied to both the send and receive timeouts of the TcpClient in Connect.
        ''' A server that stays silent makes a blocked Read fail after this long, and
        ''' receiveResponseText turns that into "".
        ''' </summary>
        Private _timeout As Integer = 60000

        ''' <summary>
        ''' True makes Connect greet with EHLO and attempt authentication; false greets with HELO
        ''' and skips authentication entirely.
        ''' </summary>
        Private _auth As Boolean = False
        ''' <summary>
        ''' Each flag only enables a method. Connect runs at most one of them, preferring CRAM-MD5,
        ''' then LOGIN, then PLAIN, and only if the server's AUTH line also names it.
        ''' </summary>
        Private _authCramMd5 As Boolean = False
        Private _authLogin As Boolean = False
        Private _authPlain As Boolean = False
        Private _smtps As Boolean = False

        ''' <summary>
        ''' Created by Connect and cleared by Close and ForciblyClose. _stream is an SslStream over
        ''' it when Smtps is set, otherwise its NetworkStream, and every command and reply passes
        ''' through _stream.
        ''' </summary>
        Private _tc As TcpClient
        Private _stream As Stream


        '*** Property *************************************************************************
        Public Property Server() As String
            Get
                Return _server
            End Get
            Set(ByVal value As String)
                _server = value
            End Set
        End Property


        '*** Property *************************************************************************
        Public Property UserId() As String
            Get
                Return _userId
            End Get
            Set(ByVal value As String)
                _userId = value
            End Set
        End Property


        '*** Property *************************************************************************
        Public Property Password() As String
            Get
                Return _password
            End Get
            Set(ByVal value As String)
                _password = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property Port() As Integer
            Get
                Return _port
            End Get
            Set(ByVal value As Integer)
                _port = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property Timeout() As Integer
            Get
                Return _timeout
            End Get
            Set(ByVal value As Integer)
                _timeout = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property Auth() As Boolean
            Get
                Return _auth
            End Get
            Set(ByVal value As Boolean)
                _auth = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property AuthCramMd5() As Boolean
            Get
                Return _authCramMd5
            End Get
            Set(ByVal value As Boolean)
                _authCramMd5 = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property AuthLogin() As Boolean
            Get
                Return _authLogin
            End Get
            Set(ByVal value As Boolean)
                _authLogin = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property AuthPlain() As Boolean
            Get
                Return _authPlain
            End Get
            Set(ByVal value As Boolean)
                _authPlain = value
            End Set
        End Property

        '*** Property *************************************************************************
        Public Property Smtps() As Boolean
            Get
                Return _smtps
            End Get
            Set(ByVal value As Boolean)
                _smtps = value
            End Set
        End Property

        '*** Method ***************************************************************************
        Public Function Connect() As Boolean

            'Check Mail Server.
            If _server = "" Then Return (False)

            Dim success As Boolean = True

            'Connect to AwSmtp server.
            _tc = New TcpClient
            _tc.ReceiveTimeout = _timeout
            _tc.SendTimeout = _timeout
            ' The 1 MiB buffer matches the slice size sendMessageText writes, although that slice
            ' is counted in characters rather than bytes.
            _tc.SendBufferSize = 1 * 1024 * 1024
            Try
                If _smtps = True Then
                    ' The SMTPS path always dials the fixed _port_ssl, so the Port property has no
                    ' effect here.
                    _tc.Connect(_server, _port_ssl)
                    Dim ns As New System.Net.Security.SslStream(_tc.GetStream, False, New System.Net.Security.RemoteCertificateValidationCallback(AddressOf validateServerCertificate), Nothing)
                    ' The handshake checks the server certificate through
                    ' validateServerCertificate, with Server as the expected host name.
                    ns.AuthenticateAsClient(_server)
                    _stream = ns  'Get SslStream.

                Else
                    _tc.Connect(_server, _port)
                    _stream = _tc.GetStream()  'Get NetworkStream.

                End If

            Catch
                ' Close still sends QUIT, but while _stream is Nothing that send returns False
                ' without writing anything; Close then closes the TcpClient.
                Close()
                Return (False)

            Finally

            End Try


            'Get reply.
            Dim response As String = receiveResponseText()
            ' 220 is the server greeting. An empty string from a failed read also fails this
            ' check.
            If Not response.StartsWith("220") Then
                success = False
            End If

            'Send HELO to request AwSmtp connection.
            If Not _auth Then
                ' HELO and EHLO carry the server's own name as their argument.
                sendCommandText("HELO " + _server + CRLF)
                response = receiveResponseText()
                If Not response.StartsWith("250") Then
                    success = False
                End If
            Else
                ' The EHLO reply spans several lines, and receiveResponseText gathers all of them
                ' so the AUTH line can be searched below.
                sendCommandText("EHLO " + _server + CRLF)
                response = receiveResponseText()
                If Not response.StartsWith("250") Then
                    success = False
                End If

                'AwSmtp Auth
                '"(?i)\s" matches " " and other blank character.
                Dim sAuth As String = "(?i)250[- ]AUTH\s.+?\r\n"
                Dim reAuth As New Regex(sAuth)
                Dim m As Match = reAuth.Match(response)
                ' With no AUTH line, aSupported is "", every IndexOf below returns -1 and no
                ' method is tried. The line is found case-insensitively, but method names are then
                ' matched case-sensitively; for example, "250-AUTH LOGIN PLAIN\r\n" enables LOGIN
                ' and PLAIN.
                Dim aSupported As String = m.ToString()
                Dim authFinished As Boolean = False

                ' authFinished lets only the first method that is both enabled and advertised run.
                If Not authFinished Then
                    If _authCramMd5 = True AndAlso 0 <= aSupported.IndexOf("CRAM-MD5") Then
                        sendCommandText("AUTH CRAM-MD5" + ControlChars.CrLf)
                        response = receiveResponseText()
                        ' A non-334 reply here ends Connect immediately after QUIT, returning
                        ' False without reaching the shared 235 check.
                        If Not response.StartsWith("334") Then
                            sendCommandText("QUIT" + ControlChars.CrLf)
                            Return False
                        End If

                        ' Substring(4) skips "334 ", leaving the base-64 challenge plus its
                        ' trailing CRLF, which Convert.FromBase64String skips as white space.
                        Dim sAuthCmdLine As String = getCramMd5Response(response.Substring(4)) '334
                        sendCommandText(sAuthCmdLine + CRLF)
                        ' The server's verdict on the digest is read by the shared 235 check
                        ' below.
                        authFinished = True
                    End If
                End If

                If Not authFinished Then
                    If _authLogin = True AndAlso 0 <= aSupported.IndexOf("LOGIN") Then
                        sendCommandText("AUTH LOGIN" + ControlChars.CrLf)
                        response = receiveResponseText()
                        If Not response.StartsWith("334") Then
                            success = False
                        End If

                        'username
                        Dim byteUser() As Byte = System.Text.Encoding.ASCII.GetBytes(_userId)
                        Dim sUser As String = System.Convert.ToBase64String(byteUser)
                        sendCommandText(sUser + CRLF)
                        response = receiveResponseText()
                        If Not response.StartsWith("334") Then
                            success = False
                        End If

                        'password
                        Dim bytePass() As Byte = System.Text.Encoding.ASCII.GetBytes(_password)
                        Dim sPass As String = System.Convert.ToBase64String(bytePass)
                        sendCommandText(sPass + CRLF)
                        ' The reply to the password is read by the shared 235 check below.
                        authFinished = True
                    End If
                End If

                If Not authFinished Then
                    If _authPlain = True AndAlso 0 <= aSupported.IndexOf("PLAIN") Then
                        '<null character><UserId><null character><Password>
                        Dim byteUser() As Byte = System.Text.Encoding.ASCII.GetBytes(_userId)
                        Dim bytePass() As Byte = System.Text.Encoding.ASCII.GetBytes(_password)
                        ' VB declares an upper bound, so the length is user + password + 2. For
                        ' example, user "ab" and password "xy" give the bytes 0,'a','b',0,'x','y'.
                        Dim byteUser_Pass(byteUser.Length + bytePass.Length + 2 - 1) As Byte
                        byteUser_Pass(0) = 0
                        Array.Copy(byteUser, 0, byteUser_Pass, 1, byteUser.Length)
                        byteUser_Pass(byteUser.Length + 1) = 0
                        Array.Copy(bytePass, 0, byteUser_Pass, byteUser.Length + 2, bytePass.Length)
                        Dim sUserPass As String = System.Convert.ToBase64String(byteUser_Pass)

                        ' The credentials travel on the AUTH PLAIN command itself, so this method
                        ' needs no 334 round trip.
                        sendCommandText("AUTH PLAIN " + sUserPass + CRLF)
                        authFinished = True
                    End If
                End If

                'Check auth success.
                response = receiveResponseText()
                ' 235 means the server accepted whichever method ran above.
                If Not response.StartsWith("235") Then
                    success = False
                End If

            End If


            'Quick check if the AwSmtp-Initial-Connection was failed.
            If Not success Then
                'If failed from any reason, send QUIT to aquit to prevent the accumulation of connection.
                sendCommandText("QUIT" + ControlChars.CrLf)
            End If

            Return success

        End Function


        '*** Method ***************************************************************************
        Public Function Close() As Boolean
            Dim result As Boolean = True

            'Send QUIT to aquit any time without caring of how many sessions are left unclosed.
            sendCommandText("QUIT" + ControlChars.CrLf)

            Try
                _tc.Close()

            Catch

                result = False

            Finally
                _stream = Nothing
                _tc = Nothing

            End Try

            ' Forces a full collection and waits for pending finalizers before returning.
            GC.Collect()
            GC.WaitForPendingFinalizers()

            Return result
        End Function

        '*** Method ***************************************************************************
        Public Sub ForciblyClose()
            Try
                _tc.Close()

            Catch

            Finally
                _stream = Nothing
                _tc = Nothing

            End Try

            GC.Collect()
            GC.WaitForPendingFinalizers()

        End Sub

        '*** Method ***************************************************************************
        Public Function SendMessage(ByVal message As String) As Boolean
            ' This overload sends the body in ASCII.
            Return SendMessage(message, Encoding.ASCII)
        End Function

        '*** Method ***************************************************************************
        Public Function SendMessage(ByVal message As String, ByVal enc As System.Text.Encoding) As Boolean

            If message = "" Then Return False

            Dim pos As Integer
            Dim fields() As String
            Dim strFrom As String, strTo As String, strCc As String, strBcc As String
            Dim body As AwMessageRead

            Dim success As Boolean = True
            Dim reply As String = ""

            Dim strBody As String, strFields As String, data As String

            'Read message text and create message header for SMTP
            body = New AwMessageRead(message, enc)

            'Pick up necessary lines.
            strFrom = body.Header.From
            strTo = body.Header.To
            strCc = body.Header.Cc
            strBcc = body.Header.Bcc

            Dim reName As New Regex("[\w.-]+@([\w.-]+\.)+\w+")
            Dim matchName As Match = reName.Match(strFrom)
            Dim matchesTo As MatchCollection = reName.Matches(strTo)
            Dim matchesCc As MatchCollection = reName.Matches(strCc)
            Dim matchesBcc As MatchCollection = reName.Matches(strBcc)


            fields = body.Header.Fields
            ' Returns before any command has been sent.
            If fields Is Nothing Then Return False

            strFields = ""
            For i As Integer = 0 To fields.Length - 1
                ' Bcc recipients still get RCPT TO below, but their header line is not
                ' transmitted. The test is on lowercased text, so "BCC:" is dropped too.
                If Not fields(i).ToLower.StartsWith("bcc:") Then
                    strFields = strFields + fields(i) + CRLF
                End If
            Next

            strBody = body.Body.BodyText

            'If stringBody contains "\r\n.\r\n", cut the body before it. A trailing "\r\n." is trimmed away.
            pos = strBody.IndexOf(CRLF + "." + CRLF)
            ' Keeps only one end-of-data marker, the one appended at send time. "Hi\r\n.\r\nmore"
            ' becomes "Hi". "Hi\r\n." also becomes "Hi", because TrimEnd strips every trailing
            ' dot, then trailing LFs, then trailing CRs.
            If 0 <= pos Then
                strBody = strBody.Substring(0, pos)

            ElseIf strBody.EndsWith(CRLF + ".") Then
                strBody = strBody.TrimEnd("."c)
                strBody = strBody.TrimEnd(ControlChars.Lf)
                strBody = strBody.TrimEnd(ControlChars.Cr)
            End If

            ' Each field already ends in CRLF, so this extra CRLF forms the blank line that
            ' separates header from body.
            data = strFields + CRLF + strBody

            Try
                '1.MAIL(FROM:<sender>) -> 250
                sendCommandText("MAIL FROM:<" + matchName.Value + ">" + ControlChars.CrLf)
                reply = receiveResponseText()
                If Not reply.StartsWith("250") Then
                    success = False
                End If

                '2.RCPT(TO:<recipient>) -> 250
                For i As Integer = 0 To matchesTo.Count - 1
                    sendCommandText("RCPT TO:<" + matchesTo(i).Value + ">" + ControlChars.CrLf)
                    reply = receiveResponseText()
                    If Not reply.StartsWith("250") Then
                        success = False
                    End If
                Next

                For i As Integer = 0 To matchesCc.Count - 1
                    sendCommandText("RCPT TO:<" + matchesCc(i).Value + ">" + ControlChars.CrLf)
                    reply = receiveResponseText()
                    If Not reply.StartsWith("250") Then
                        success = False
                    End If
                Next

                For i As Integer = 0 To matchesBcc.Count - 1
                    sendCommandText("RCPT TO:<" + matchesBcc(i).Value + ">" + ControlChars.CrLf)
                    reply = receiveResponseText()
                    If Not reply.StartsWith("250") Then
                        success = False
                    End If
                Next

                '3.DATA -> 354
                sendCommandText("DATA" + ControlChars.CrLf)
                reply = receiveResponseText()
                If Not reply.StartsWith("354") Then
                    ' Leaves without sending any message data; success is not consulted here.
                    Return False
                End If

                '4-1.Send message   "\r\n.\r\n" -> 250
                sendMessageText(data + CRLF + "." + CRLF, enc)
                reply = receiveResponseText()
                If Not reply.StartsWith("250") Then
                    success = False
                End If

            Catch
                success = False

            End Try


            Return success
        End Function


        '*** Method ***************************************************************************
        Private Function sendCommandText(ByVal command As String) As Boolean
            Return sendMessageText(command, Encoding.ASCII)
        End Function

        '*** Method ***************************************************************************
        Private Function sendMessageText(ByVal text As String, ByVal enc As System.Text.Encoding) As Boolean
            Dim success As Boolean = True
            Dim data() As Byte
            If _stream Is Nothing Then Return False
            'Send text.
            Dim sndBufLength As Integer = 1 * 1024 * 1024  '1MB
            Try

                For st As Integer = 0 To text.Length - 1 Step sndBufLength
                    Dim nSubLength As Integer = sndBufLength
                    If text.Length - st < sndBufLength Then nSubLength = text.Length - st
                    data = enc.GetBytes(text.Substring(st, nSubLength))
                    _stream.Write(data, 0, data.Length)
                Next
            Catch
                success = False
            End Try

            Return success
        End Function

        '*** Method ***************************************************************************
        Private Function receiveResponseText() As String
            If _stream Is Nothing Then Return ""

            Dim received() As Byte
            Dim enc As System.Text.Encoding
            Dim numReceived As Integer
            Dim response As String = ""

            received = New Byte(1024 - 1) {}
            enc = System.Text.Encoding.ASCII

            Try
                Do
                    ' DoEvents keeps a Windows Forms message loop responsive between reads, and
                    ' the 10 ms sleep spaces out the reads.
                    System.Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(10)
                    numReceived = _stream.Read(received, 0, received.Length)
                    If numReceived = 0 Then Throw New IOException()
                    response = response + enc.GetString(received, 0, numReceived)
                Loop Until response.EndsWith(CRLF)

                ' The first line's code is used to recognise the final line, which repeats the
                ' same code followed by a space.
                Dim str_res As String = response.Substring(0, 3)
                'Do while any 4th character not being Chr(32) (=" ", white space)
                If response.Substring(3, 1) = "-" Then
                    Do
                        If response.EndsWith(CRLF) Then
                            'If response(in-between) contains crlf + 3digit + Space, then quit loop
                            If response.IndexOf(CRLF + str_res + " ", 0) <> -1 Then Exit Do  'Sourounding " " means white spacce.
                        End If
                        System.Windows.Forms.Application.DoEvents()
                        Threading.Thread.Sleep(10)
                        numReceived = _stream.Read(received, 0, received.Length)
                        If numReceived = 0 Then Throw New IOException()
                        response = response + enc.GetString(received, 0, numReceived)
                    Loop
                End If

            Catch
                response = ""
            End Try

            Return response
        End Function


        '*** Method ***************************************************************************
        Private Function getCramMd5Response(ByVal challenge As String) As String
            Dim md5 As System.Security.Cryptography.MD5 = New System.Security.Cryptography.MD5CryptoServiceProvider()
            Dim challengeDigest() As Byte = Convert.FromBase64String(challenge)
            Dim strChallenge As String = System.Text.Encoding.ASCII.GetString(challengeDigest)
            Dim bytePassword() As Byte = System.Text.Encoding.ASCII.GetBytes(_password)
            Dim iPad(63) As Byte
            Dim oPad(63) As Byte
            Dim i As Integer
            ' Fills both 64-byte pads, then XORs the password bytes into their leading positions.
            ' Positions past the password keep 0x36 and 0x5C, which equals XOR with a zero-padded
            ' key.
            For i = 0 To 63
                iPad(i) = &H36
                oPad(i) = &H5C
            Next i

            For i = 0 To bytePassword.Length - 1
                iPad(i) = CByte(iPad(i) Xor bytePassword(i))
                oPad(i) = CByte(oPad(i) Xor bytePassword(i))
            Next
            Dim byteConcatIPad() As Byte = New Byte(iPad.Length + challengeDigest.Length - 1) {}
            Array.Copy(iPad, 0, byteConcatIPad, 0, iPad.Length)
            Array.Copy(challengeDigest, 0, byteConcatIPad, iPad.Length, challengeDigest.Length)
            Dim firstDigest() As Byte = md5.ComputeHash(byteConcatIPad)
            Dim byteConcatOPad() As Byte = New Byte(oPad.Length + firstDigest.Length - 1) {}
            Array.Copy(oPad, 0, byteConcatOPad, 0, oPad.Length)
            Array.Copy(firstDigest, 0, byteConcatOPad, oPad.Length, firstDigest.Length)
            Dim secondDigest() As Byte = md5.ComputeHash(byteConcatOPad)
            Dim strToEncode As String = ""
            For i = 0 To secondDigest.Length - 1
                ' "X" gives uppercase hex with no leading zero, so 0x0A becomes "A", then "0a"
                ' after padding and lowercasing. The 16-byte digest therefore yields 32 lowercase
                ' hex characters.
                Dim s As String = secondDigest(i).ToString("X")
                s = s.PadLeft(2, "0"c).ToLower()
                strToEncode = strToEncode + s
            Next i
            Dim strLogin As String = _userId + " " + strToEncode
            Dim bytes() As Byte = System.Text.Encoding.ASCII.GetBytes(strLogin)
            Dim result As String = System.Convert.ToBase64String(bytes)
            Return result
        End Function


        '*** Method ***************************************************************************
        Private Function validateServerCertificate(ByVal sender As Object, _
                                                   ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, _
                                                   ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, _
                                                   ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
            ' Accepts the certificate only when SslStream reports no policy errors. Otherwise
            ' AuthenticateAsClient throws, and Connect closes and returns False.
            Return (sslPolicyErrors = System.Net.Security.SslPolicyErrors.None)
        End Function

    End Class

End Namespace
