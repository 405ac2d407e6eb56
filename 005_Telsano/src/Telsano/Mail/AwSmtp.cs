/*
 * Sends mail over SMTP on one TCP connection, optionally wrapped in TLS through SslStream. Connect
 * reads the 220 greeting, then sends HELO, or, when Auth is set, sends EHLO and logs in. For login
 * it uses the first allowed method the server advertises, in the order CRAM-MD5, LOGIN, PLAIN.
 * SendMessage parses a finished message, takes the sender and recipients from its From, To, Cc and
 * Bcc fields, and runs MAIL FROM, RCPT TO and DATA. All traffic goes through the shared _stream
 * via sendMessageText and receiveResponseText.
 */
using System;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;

namespace Telsano.Mail
{
    /// <summary>
    /// A class that handles sending and receiving of commands and SMTP connections
    /// </summary>
    public class AwSmtp
    {

        #region  Private fields

        private const string CRLF = "\r\n";
        /// <summary>
        /// Connect sets _tc and _stream, and Close or ForciblyClose clears them. While _stream is
        /// null the helpers return false or an empty string.
        /// </summary>
        private TcpClient _tc;
        private Stream _stream;
        private string _server = "";
        private string _userId = "";
        private string _password = "";
        private int _port = 25;
        private int _timeout = 60000;
        /// <summary>
        /// _auth switches between HELO and EHLO with login. The three method flags matter only when
        /// it is set, and only if the server advertises the method.
        /// </summary>
        private bool _auth = false;
        private bool _authCramMd5 = false;
        private bool _authLogin = false;
        private bool _authPlain = false;
        /// <summary>
        /// _smtps selects TLS from the start of the connection but does not change the port.
        /// </summary>
        private bool _smtps = false;

        #endregion

        #region  Constructors

        /// <summary>
        /// Initialize the instance
        /// </summary>
        public AwSmtp()
        {
        }

        #endregion

        #region  Public properties

        /// <summary>
        /// Server
        /// </summary>
        public string Server
        {
            get { return _server; }
            set { _server = value; }
        }

        /// <summary>
        /// User ID
        /// </summary>
        public string UserId
        {
            get { return _userId; }
            set { _userId = value; }
        }

        /// <summary>
        /// Password
        /// </summary>
        public string Password
        {
            get { return _password; }
            set { _password = value; }
        }

        /// <summary>
        /// Port(General, 25 in SMTP, 587 in SUBMISSION, 465 in SMTPS)
        /// </summary>
        public int Port
        {
            get { return _port; }
            set { _port = value; }
        }

        /// <summary>
        /// Timeout time (sending and receiving)
        /// </summary>
        public int Timeout
        {
            get { return _timeout; }
            set { _timeout = value; }
        }

        /// <summary>
        /// Whether to perform SMTP connection with authentication
        /// </summary>
        public bool Auth
        {
            get { return _auth; }
            set { _auth = value; }
        }

        /// <summary>
        /// Whether to execute SMTP authentication CRAM-MD5
        /// </summary>
        public bool AuthCramMd5
        {
            get { return _authCramMd5; }
            set { _authCramMd5 = value; }
        }

        /// <summary>
        /// Whether to execute SMTP authentication LOGIN
        /// </summary>
        public bool AuthLogin
        {
            get { return _authLogin; }
            set { _authLogin = value; }
        }

        /// <summary>
        /// Whether to execute SMTP authentication PLAIN
        /// </summary>
        public bool AuthPlain
        {
            get { return _authPlain; }
            set { _authPlain = value; }
        }

        /// <summary>
        /// Whether to perform SMTPS connection
        /// </summary>
        public bool Smtps
        {
            get { return _smtps; }
            set { _smtps = value; }
        }

        #endregion

        #region  Public methods

        /// <summary>
        /// Connect to the server
        /// </summary>
        /// <returns>True: Success, False: Failure</returns>
        public bool Connect()
        {
            bool ret = true;
            if (_server == "")
            {
                return false;
            }
            _tc = new TcpClient();
            _tc.ReceiveTimeout = _timeout;
            _tc.SendTimeout = _timeout;
            // 1 MB, matching the piece size used by sendMessageText.
            _tc.SendBufferSize = 1048576;
            try
            {
                if (_smtps)
                {
                    _tc.Connect(_server, _port);
                    SslStream sslStream = new SslStream(_tc.GetStream());
                    sslStream.AuthenticateAsClient(_server);
                    _stream = sslStream;
                }
                else
                {
                    _tc.Connect(_server, _port);
                    _stream = _tc.GetStream();
                }
            }
            catch
            {
                //when it is unable to connect, it closes the connection and terminates.
                Close();
                // If the TLS step failed, _stream is still null, so Close sends no QUIT and only
                // closes the socket.
                return false;
            }
            finally
            {
            }
            string responseText = receiveResponseText();
            // A greeting other than 220 marks failure, yet HELO or EHLO is still sent.
            if (!responseText.StartsWith("220"))
            {
                ret = false;
            }
            if (!_auth)
            {
                // The argument sent with HELO and EHLO is the host name held in Server.
                sendCommandText("HELO " + _server + CRLF);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("250"))
                {
                    ret = false;
                }
            }
            else
            {
                sendCommandText("EHLO " + _server + CRLF);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("250"))
                {
                    ret = false;
                }
                //Preferentially, perform SMTP authentication in the authentication method in the literal order of CRAM-MD5, LOGIN, PLAIN.
                string authMethod = "(?i)250[- ]AUTH\\s.+?\\r\\n";
                // The case-insensitive pattern captures the EHLO line starting "250-AUTH " or "250
                // AUTH " up to its CRLF, such as "250-AUTH LOGIN PLAIN\r\n". With no such line,
                // authText is empty and no method is chosen.
                Regex regexAuth = new Regex(authMethod);
                Match matchAuth = regexAuth.Match(responseText);
                string authText = matchAuth.ToString();
                // isCompleteAuth lets only the first usable method run.
                bool isCompleteAuth = false;
                // Method names are found as case-sensitive substrings of the captured line.
                if (!isCompleteAuth && _authCramMd5 && 0 <= authText.IndexOf("CRAM-MD5"))
                {
                    sendCommandText("AUTH CRAM-MD5" + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("334"))
                    {
                        sendCommandText("QUIT" + CRLF);
                        // A refused AUTH CRAM-MD5 ends Connect at once after QUIT, without trying
                        // LOGIN or PLAIN.
                        return false;
                    }
                    // The challenge is the text after "334 ". Its trailing CRLF stays in, and
                    // FromBase64String skips it as whitespace.
                    string responseCramMD5 = getCramMd5Response(responseText.Substring(4, responseText.Length - 4));
                    sendCommandText(responseCramMD5 + CRLF);
                    // The server's answer to this response is read by the shared check after the
                    // method blocks.
                    isCompleteAuth = true;
                }
                if (!isCompleteAuth && _authLogin && 0 <= authText.IndexOf("LOGIN"))
                {
                    sendCommandText("AUTH LOGIN" + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("334"))
                    {
                        // LOGIN keeps going after a refused step. The user name and password are
                        // sent anyway, and ret carries the failure.
                        ret = false;
                    }
                    // Sends the Base64 of the ASCII user name, so "u" becomes "dQ==". The password
                    // follows the same way.
                    byte[] reqAuthLogin = Encoding.ASCII.GetBytes(_userId);
                    string reqUserBase64 = Convert.ToBase64String(reqAuthLogin);
                    sendCommandText(reqUserBase64 + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("334"))
                    {
                        ret = false;
                    }
                    byte[] reqPasswordLogin = Encoding.ASCII.GetBytes(_password);
                    string reqPasswordBase64 = Convert.ToBase64String(reqPasswordLogin);
                    sendCommandText(reqPasswordBase64 + CRLF);
                    isCompleteAuth = true;
                }
                if (!isCompleteAuth && _authPlain && 0 <= authText.IndexOf("PLAIN"))
                {
                    byte[] reqUserPlain = Encoding.ASCII.GetBytes(_userId);
                    byte[] reqPasswordPlain = Encoding.ASCII.GetBytes(_password);
                    // PLAIN sends NUL, user, NUL, password as one Base64 token on the AUTH line.
                    // User "u" and password "p" give bytes 00 75 00 70, which encode to
                    // "AHUAcA==".
                    byte[] reqPlain = new byte[reqUserPlain.Length + reqPasswordPlain.Length + 2];
                    reqPlain[0] = 0;
                    Array.Copy(reqUserPlain, 0, reqPlain, 1, reqUserPlain.Length);
                    reqPlain[reqUserPlain.Length + 1] = 0;
                    Array.Copy(reqPasswordPlain, 0, reqPlain, reqUserPlain.Length + 2, reqPasswordPlain.Length);
                    string reqPlainBase64 = Convert.ToBase64String(reqPlain);
                    sendCommandText("AUTH PLAIN " + reqPlainBase64 + CRLF);
                    isCompleteAuth = true;
                }
                // One read covers the final reply of whichever method ran, and 235 means
                // authenticated. If no method ran, nothing has been sent since EHLO, so ret
                // depends on what arrives within the receive timeout.
                responseText = receiveResponseText();
                if (!responseText.StartsWith("235"))
                {
                    ret = false;
                }
            }
            // On failure QUIT is sent, but the socket stays open until Close or ForciblyClose.
            if (!ret)
            {
                sendCommandText("QUIT" + CRLF);
            }
            return ret;
        }

        /// <summary>
        /// Closes the connection to the server
        /// </summary>
        /// <returns>True: Success, False: Failure</returns>
        public bool Close()
        {
            bool ret = true;
            // The reply to QUIT is not read. If Connect never ran, the null _tc below throws, the
            // exception is caught, and the result is false.
            sendCommandText("QUIT" + CRLF);
            try
            {
                _tc.Close();
            }
            catch
            {
                //When closing the stream, it may throw an error if an error such as an IOException occurs.
                ret = false;
            }
            finally
            {
                _stream = null;
                _tc = null;
            }
            GC.Collect();
            GC.WaitForPendingFinalizers();
            return ret;
        }

        /// <summary>
        /// Force closure of the connection
        /// </summary>
        public void ForciblyClose()
        {
            // Unlike Close, this sends no QUIT before closing.
            try
            {
                _tc.Close();
            }
            catch
            {
                //When closing the stream, it may throw an error if an error such as an IOException occurs.
            }
            finally
            {
                _stream = null;
                _tc = null;
            }
            GC.Collect();
            GC.WaitForPendingFinalizers();
        }

        /// <summary>
        /// Send mail
        /// </summary>
        /// <param name="message">Transmission message text</param>
        /// <returns>True: Success, False: Failure</returns>
        public bool SendMessage(string message)
        {
            return SendMessage(message, Encoding.ASCII);
        }

        /// <summary>
        /// Send mail
        /// </summary>
        /// <param name="message">Transmission message text</param>
        /// <param name="enc">Encoding for sending</param>
        /// <returns>True: Success, False: Failure</returns>
        public bool SendMessage(string message, Encoding enc)
        {
            // Only an exactly empty message is rejected up front.
            if (message == "")
            {
                return false;
            }
            bool ret = true;
            string responseText = "";
            // The message is parsed with the same encoding later used to send it.
            AwMessageRead awMessageRead = new AwMessageRead(message, enc);
            string from = awMessageRead.Header.From;
            string to = awMessageRead.Header.To;
            string cc = awMessageRead.Header.Cc;
            string bcc = awMessageRead.Header.Bcc;
            // A loose address pattern: word characters, dots and hyphens, then "@", then dotted
            // labels. Display names and angle brackets around an address fall outside the match.
            string patternMailAddress = @"[\w.-]+@([\w.-]+\.)+\w+";
            Regex regexMailAddress = new Regex(patternMailAddress);
            // Only the first address in From becomes the envelope sender. With no match its Value
            // is "" and "MAIL FROM:<>" is sent.
            Match tmpFrom = regexMailAddress.Match(from);
            MatchCollection tmpTo = regexMailAddress.Matches(to);
            MatchCollection tmpCc = regexMailAddress.Matches(cc);
            MatchCollection tmpBcc = regexMailAddress.Matches(bcc);
            string[] fieldArray = awMessageRead.Header.Fields;
            // Without parsed header fields nothing is sent.
            if (fieldArray == null)
            {
                return false;
            }
            string tmpHeaderFields = "";
            for (int i = 0; i < fieldArray.Length; i++)
            {
                // Bcc lines, in any letter case, are left out of the transmitted header, while
                // their addresses still get RCPT TO below.
                if (!(fieldArray[i].ToLower().StartsWith("bcc:")))
                {
                    tmpHeaderFields = tmpHeaderFields + fieldArray[i] + CRLF;
                }
            }
            string tmpBody = awMessageRead.Body.BodyText;
            // The body is cut at the first "\r\n.\r\n", or a trailing "\r\n." is removed, because
            // "\r\n.\r\n" is appended when DATA is sent. "Hi\r\n.\r\nmore" becomes "Hi".
            int bodyTrimPos = tmpBody.IndexOf("\r\n.\r\n");
            if (0 <= bodyTrimPos)
            {
                tmpBody = tmpBody.Substring(0, bodyTrimPos);
            }
            else if (tmpBody.EndsWith("\r\n."))
            {
                // TrimEnd removes every trailing dot, then line feeds, then carriage returns, so
                // "text\r\n." becomes "text".
                tmpBody = tmpBody.TrimEnd('.');
                tmpBody = tmpBody.TrimEnd('\n');
                tmpBody = tmpBody.TrimEnd('\r');
            }
            string tmpText = tmpHeaderFields + CRLF + tmpBody;
            try
            {
                sendCommandText("MAIL FROM:<" + tmpFrom.Value + ">" + CRLF);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("250"))
                {
                    ret = false;
                }
                // Every To, Cc and Bcc match gets its own RCPT TO. A refused recipient sets ret
                // false, but the rest and DATA are still sent.
                for (int i = 0; i < tmpTo.Count; i++)
                {
                    sendCommandText("RCPT TO:<" + tmpTo[i].Value + ">" + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("250"))
                    {
                        ret = false;
                    }
                }
                for (int i = 0; i < tmpCc.Count; i++)
                {
                    sendCommandText("RCPT TO:<" + tmpCc[i].Value + ">" + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("250"))
                    {
                        ret = false;
                    }
                }
                for (int i = 0; i < tmpBcc.Count; i++)
                {
                    sendCommandText("RCPT TO:<" + tmpBcc[i].Value + ">" + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("250"))
                    {
                        ret = false;
                    }
                }
                sendCommandText("DATA" + CRLF);
                responseText = receiveResponseText();
                // Without 354 the text is not sent, and false is returned at once with no QUIT.
                if (!responseText.StartsWith("354"))
                {
                    return false;
                }
                // Header, blank line and trimmed body are sent in enc, followed by the end-of-data
                // line.
                sendMessageText(tmpText + "\r\n.\r\n", enc);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("250"))
                {
                    ret = false;
                }
            }
            catch
            {
                ret = false;
            }
            return ret;
        }

        #endregion

        #region  Private methods

        /// <summary>
        /// Send text
        /// </summary>
        /// <param name="command">text</param>
        /// <returns>True: Success, False: Failure</returns>
        private bool sendCommandText(string command)
        {
            // Commands are ASCII and go through the same chunked writer as message text.
            return sendMessageText(command, Encoding.ASCII);
        }

        /// <summary>
        /// Send text
        /// </summary>
        /// <param name="text">text</param>
        /// <param name="enc">Character encoding</param>
        /// <returns>True: Success, False: Failure</returns>
        private bool sendMessageText(string text, Encoding enc)
        {
            bool ret = true;
            if (_stream == null)
            {
                return false;
            }
            byte[] writeBytes;
            // Text is cut into pieces of up to 1,048,576 characters, not bytes, and each piece is
            // encoded and written separately. 2,500,000 characters go out as 1,048,576 + 1,048,576
            // + 402,848.
            int sendBufferSize = 1048576; //1MB
            try
            {
                int pos = 0;
                while (pos < text.Length)
                {
                    int tmpBufferSize = sendBufferSize;
                    if (text.Length - pos < sendBufferSize)
                    {
                        tmpBufferSize = text.Length - pos;
                    }
                    writeBytes = enc.GetBytes(text.Substring(pos, tmpBufferSize));
                    _stream.Write(writeBytes, 0, writeBytes.Length);
                    // pos advances by the full size even after the last, shorter piece, which
                    // passes the text length and ends the loop.
                    pos += sendBufferSize;
                }
            }
            catch
            {
                ret = false;
            }
            return ret;
        }

        /// <summary>
        /// Receive text
        /// </summary>
        /// <returns>text</returns>
        private string receiveResponseText()
        {
            if (_stream == null)
            {
                return "";
            }
            string responseText = "";
            byte[] readBytes = new byte[1024]; //1KB
            int byteCount;
            Encoding enc = Encoding.ASCII;
            try
            {
                do
                {
                    Application.DoEvents();
                    // Waits 10 ms and processes pending Windows messages before each blocking
                    // read.
                    Thread.Sleep(10);
                    byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                    if (byteCount == 0)
                    {
                        throw new IOException();
                    }
                    responseText += enc.GetString(readBytes, 0, byteCount);
                }
                while (!(responseText.EndsWith(CRLF)));
                // The first three characters are the reply code, and a '-' in the fourth marks a
                // multi-line reply. A reply shorter than four characters makes Substring throw, so
                // an empty string is returned, as for read errors.
                string statusCode = responseText.Substring(0, 3);
                if (responseText.Substring(3, 1) == "-")
                {
                    // Reads on until a CRLF followed by the same code and a space appears.
                    // "250-host\r\n250-AUTH LOGIN\r\n250 OK\r\n" is complete at "\r\n250 ". If the
                    // first read already held that, nothing more is read.
                    while ((-1) == (responseText.IndexOf(CRLF + statusCode + " ", 0)))
                    {
                        Application.DoEvents();
                        Thread.Sleep(10);
                        byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                        if (byteCount == 0)
                        {
                            throw new IOException();
                        }
                        responseText += enc.GetString(readBytes, 0, byteCount);
                        // After each extra chunk, reading continues until the text again ends in
                        // CRLF, so the last line is complete.
                        while (!(responseText.EndsWith(CRLF)))
                        {
                            Application.DoEvents();
                            Thread.Sleep(10);
                            byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                            if (byteCount == 0)
                            {
                                throw new IOException();
                            }
                            responseText += enc.GetString(readBytes, 0, byteCount);
                        }
                    }
                }
            }
            catch
            {
                //When opening a stream, it may throw an error if an error such as an IOException occurs.
                responseText = "";
            }
            return responseText;
        }

        /// <summary>
        /// Acquires the authentication response of CRAM-MD5
        /// </summary>
        /// <param name="challenge">challenge</param>
        /// <returns>CRAM-MD5 authentication response</returns>
        private string getCramMd5Response(string challenge)
        {
            MD5 md5 = new MD5CryptoServiceProvider();
            // The challenge is Base64-decoded, and the decoded bytes are what gets hashed.
            byte[] base64Bytes = Convert.FromBase64String(challenge);
            string base64Text = Encoding.ASCII.GetString(base64Bytes);
            byte[] passwordBytes = Encoding.ASCII.GetBytes(_password);
            // HMAC-MD5 keyed by the password: 64-byte inner and outer pads of 0x36 and 0x5C, each
            // XORed byte by byte with the password. The password therefore has to fit in 64 bytes.
            byte[] keyBytes1 = new byte[64];
            byte[] keyBytes2 = new byte[64];
            for (int i = 0; i < 64; i++)
            {
                keyBytes1[i] = 0x36;
                keyBytes2[i] = 0x5C;
            }
            for (int i = 0; i < passwordBytes.Length; i++)
            {
                keyBytes1[i] = (byte)(keyBytes1[i] ^ passwordBytes[i]);
                keyBytes2[i] = (byte)(keyBytes2[i] ^ passwordBytes[i]);
            }
            // The inner hash is MD5(inner pad + challenge); the outer hash is MD5(outer pad +
            // inner hash).
            byte[] tmpBytes1 = new byte[keyBytes1.Length + base64Bytes.Length];
            Array.Copy(keyBytes1, 0, tmpBytes1, 0, keyBytes1.Length);
            Array.Copy(base64Bytes, 0, tmpBytes1, keyBytes1.Length, base64Bytes.Length);
            byte[] hashBytes1 = md5.ComputeHash(tmpBytes1);
            byte[] tmpBytes2 = new byte[keyBytes2.Length + hashBytes1.Length];
            Array.Copy(keyBytes2, 0, tmpBytes2, 0, keyBytes2.Length);
            Array.Copy(hashBytes1, 0, tmpBytes2, keyBytes2.Length, hashBytes1.Length);
            byte[] hashBytes2 = md5.ComputeHash(tmpBytes2);
            string responseText = "";
            for (int i = 0; i < hashBytes2.Length; i++)
            {
                // Each byte becomes two lowercase hex digits; 0x0A gives "A", which is padded to
                // "0a".
                string hexText = hashBytes2[i].ToString("X");
                hexText = hexText.PadLeft(2, '0').ToLower();
                responseText = responseText + hexText;
            }
            // The answer is the user ID, a space and the 32-digit digest, sent as Base64.
            responseText = _userId + " " + responseText;
            byte[] responseBytes = Encoding.ASCII.GetBytes(responseText);
            string responseBase64 = Convert.ToBase64String(responseBytes);
            return responseBase64;
        }

        #endregion

    }

}
