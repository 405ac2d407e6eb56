/*
 * Talks to a POP3 server over one TCP connection, optionally wrapped in TLS through SslStream.
 * Connect opens the stream and logs in with USER/PASS or an APOP digest. Each public command then
 * sends one ASCII line and reads the reply through the shared _stream. Single-line replies are
 * read up to CRLF, and multi-line replies up to the "\r\n.\r\n" terminator or the end of a "-"
 * reply. Failures come back as false, -1, empty strings or null, which is also what callers get
 * before Connect or after Close.
 */
using System;
using System.IO;
using System.Net.Security;
using System.Net.Sockets;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Telsano.ExNetwork;

namespace Telsano.Mail
{
    /// <summary>
    /// A class that process the POP connection and sending and receiving of commands
    /// </summary>
    public class AwPop
    {

        #region  Private fields

        private const string CRLF = "\r\n";
        /// <summary>
        /// Connect sets _tc and _stream, and Close or ForciblyClose clears them. Every send and
        /// receive helper checks _stream for null first.
        /// </summary>
        private TcpClient _tc;
        private Stream _stream;
        private string _server = "";
        private string _userId = "";
        private string _password = "";
        private int _port = 110;
        /// <summary>
        /// Used in milliseconds for both send and receive on the TcpClient; 60000 is one minute.
        /// </summary>
        private int _timeout = 60000;
        private bool _apop = false;
        /// <summary>
        /// _pop3s selects TLS at connect time but does not change the port, so Port must be set to
        /// match.
        /// </summary>
        private bool _pop3s = false;

        #endregion

        #region  Constructors

        /// <summary>
        /// Initialize the instance
        /// </summary>
        public AwPop()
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
        /// Port(In general, when it is not POP3S, 110, when it is POP3S, 995.)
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
        /// Flag to use APOP protocol
        /// </summary>
        public bool Apop
        {
            get { return _apop; }
            set { _apop = value; }
        }

        /// <summary>
        /// Flag to use POP3S protocol
        /// </summary>
        public bool Pop3s
        {
            get { return _pop3s; }
            set { _pop3s = value; }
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
            // An empty server name fails before any socket is created.
            if (_server == "")
            {
                return false;
            }
            _tc = new TcpClient();
            _tc.ReceiveTimeout = _timeout;
            _tc.SendTimeout = _timeout;
            // 1 MB, the same size as the read buffer used for multi-line replies.
            _tc.ReceiveBufferSize = 1048576;
            try
            {
                if (_pop3s)
                {
                    _tc.Connect(_server, _port);
                    SslStream sslStream = new SslStream(_tc.GetStream());
                    // The server name is passed as the target host that AuthenticateAsClient
                    // checks the server certificate against.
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
                // If this failure came from the TLS step, _stream is still null, so Close sends no
                // QUIT and only closes the socket.
                return false;
            }
            finally
            {
            }
            // The greeting is read first. A greeting other than "+OK" marks failure, but the login
            // commands are still sent.
            string responseText = receiveResponseText();
            if (!responseText.StartsWith("+OK"))
            {
                ret = false;
            }
            if (_apop)
            {
                // The lazy pattern takes the first angle-bracket token in the greeting, brackets
                // included; "+OK ready <abc>" gives "<abc>". That token with the password appended
                // is what getApopResponse hashes.
                string pattern = "<.+?>";
                Regex regex = new Regex(pattern);
                Match match = regex.Match(responseText);
                if (match.Success)
                {
                    string challenge = match.Value;
                    string responseApop = getApopResponse(challenge + _password);
                    sendCommandText("APOP " + _userId + " " + responseApop + CRLF);
                    responseText = receiveResponseText();
                    if (!responseText.StartsWith("+OK"))
                    {
                        ret = false;
                    }
                }
                else
                {
                    // A greeting with no angle-bracket token has no APOP challenge, so login fails
                    // without sending APOP.
                    ret = false;
                }
            }
            else
            {
                // PASS is sent even when USER was rejected. Either rejection leaves ret false.
                sendCommandText("USER " + _userId + CRLF);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("+OK"))
                {
                    ret = false;
                }
                sendCommandText("PASS " + _password + CRLF);
                responseText = receiveResponseText();
                if (!responseText.StartsWith("+OK"))
                {
                    ret = false;
                }
            }
            // After any failed step QUIT is sent, but the socket stays open and _stream stays set,
            // so the caller still has to close it.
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
            // The reply to QUIT is not read before the socket is closed.
            sendCommandText("QUIT" + CRLF);
            try
            {
                // If Connect never ran, _tc is null. The exception from calling Close on it is
                // caught here and turns into false.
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
            // The client is dropped, then a collection is forced and finalizers are awaited; the
            // receive helpers do the same after each transfer.
            GC.Collect();
            GC.WaitForPendingFinalizers();
            return ret;
        }

        /// <summary>
        /// Force closure of the connection
        /// </summary>
        public void ForciblyClose()
        {
            // Unlike Close, this sends no QUIT, so it does not depend on the stream still
            // accepting writes.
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
        /// Gets the number of messages in the mailbox
        /// </summary>
        /// <returns>number of Message</returns>
        public int GetMessageCount()
        {
            int messageCount = 0;
            string responseText = "";
            // STAT answers on one line, for example "+OK 3 1200", and the second space-separated
            // token, 3, is the count. Any other reply, including the empty string a read error
            // produces, gives -1.
            sendCommandText("STAT" + CRLF);
            responseText = receiveResponseText();
            if (responseText.StartsWith("+OK"))
            {
                // int.Parse throws if that token is missing or not a number, and this method does
                // not catch it.
                messageCount = int.Parse(responseText.Split(' ')[1]);
            }
            else
            {
                messageCount = -1;
            }
            return messageCount;
        }

        /// <summary>
        /// Gets a list of messages on the mailbox
        /// </summary>
        /// <returns>Message list</returns>
        public string[] GetMessageList()
        {
            string[] messageList = null;
            string responseText = "";
            sendCommandText("LIST" + CRLF);
            responseText = receiveMessageTextToEnd(Encoding.ASCII);
            if (responseText.StartsWith("+OK"))
            {
                // Turning each CRLF into a lone CR lets a single-character split break the reply
                // into lines.
                string stringTargetText = responseText.Replace(CRLF, "\r");
                string[] stringArray = stringTargetText.Split('\r');
                int messageListCount = 0;
                string[] messageListTemp = new string[stringArray.Length];
                for (int i = 0; i < stringArray.Length; i++)
                {
                    // Index 0 is the "+OK" status line and is skipped, and the scan stops at the
                    // lone "." terminator. "+OK\r\n1 120\r\n2 200\r\n.\r\n" gives {"1 120", "2
                    // 200"}.
                    if (i != 0)
                    {
                        if (stringArray[i] == ".")
                        {
                            break;
                        }
                        else
                        {
                            messageListTemp[messageListCount] = stringArray[i];
                            messageListCount += 1;
                        }
                    }
                }
                // An empty listing returns null, the same as an error reply.
                if (messageListCount > 0)
                {
                    messageList = new string[messageListCount];
                    Array.Copy(messageListTemp, messageList, messageListCount);
                }
            }
            else
            {
                messageList = null;
            }
            return messageList;
        }

        /// <summary>
        /// Gets a list of unique IDs of messages in the mailbox
        /// </summary>
        /// <returns>List of unique ID of the message</returns>
        public string[] GetMessageUniqueIdList()
        {
            string[] messageList = null;
            string responseText = "";
            // A UIDL reply has the same shape as a LIST reply, so the parsing is identical.
            // Entries come back as whole "number id" strings.
            sendCommandText("UIDL" + CRLF);
            responseText = receiveMessageTextToEnd(Encoding.ASCII);
            if (responseText.StartsWith("+OK"))
            {
                string stringTargetText = responseText.Replace(CRLF, "\r");
                string[] stringArray = stringTargetText.Split('\r');
                int messageListCount = 0;
                string[] messageListTemp = new string[stringArray.Length];
                for (int i = 0; i < stringArray.Length; i++)
                {
                    if (i != 0)
                    {
                        if (stringArray[i] == ".")
                        {
                            break;
                        }
                        else
                        {
                            messageListTemp[messageListCount] = stringArray[i];
                            messageListCount += 1;
                        }
                    }
                }
                if (messageListCount > 0)
                {
                    messageList = new string[messageListCount];
                    Array.Copy(messageListTemp, messageList, messageListCount);
                }
            }
            else
            {
                messageList = null;
            }
            return messageList;
        }

        /// <summary>
        /// Gets the header of the specified message number
        /// </summary>
        /// <param name="targetNum">Message number</param>
        /// <returns>Header text</returns>
        public string ReceiveMessageHeader(int targetNum)
        {
            return ReceiveMessageHeader(targetNum, Encoding.ASCII);
        }

        /// <summary>
        /// Gets the header of the specified message number
        /// </summary>
        /// <param name="targetNum">Message number</param>
        /// <param name="enc">Character encoding</param>
        /// <returns>Header text</returns>
        public string ReceiveMessageHeader(int targetNum, Encoding enc)
        {
            string targetMessageText = "";
            string returnText = "";
            // TOP with 0 body lines asks for the header only.
            sendCommandText("TOP " + targetNum.ToString() + " 0" + CRLF);
            targetMessageText = receiveMessageTextToEnd(enc);
            if (targetMessageText.StartsWith("+OK"))
            {
                // Drops the status line up to and including its CRLF.
                int beginPos = targetMessageText.IndexOf(CRLF);
                targetMessageText = targetMessageText.Substring(beginPos + CRLF.Length);
                // Removes the last 5 characters, "\r\n.\r\n". For example, "A: b\r\n\r\n.\r\n"
                // becomes "A: b\r\n", so the blank line ending the header block goes too.
                int trimPos = CRLF.Length + CRLF.Length + 1; //Trim .CRLF
                returnText = targetMessageText.Substring(0, targetMessageText.Length - trimPos);
            }
            else
            {
                returnText = "";
            }
            return returnText;
        }

        /// <summary>
        /// Obtains the specified message
        /// </summary>
        /// <param name="targetNum">Message number</param>
        /// <returns>message</returns>
        public string ReceiveMessage(int targetNum)
        {
            return ReceiveMessage(targetNum, Encoding.ASCII);
        }

        /// <summary>
        /// Obtains the specified message
        /// </summary>
        /// <param name="targetNum">Message number</param>
        /// <param name="enc">character code</param>
        /// <returns>message</returns>
        public string ReceiveMessage(int targetNum, Encoding enc)
        {
            string targetMessageText = "";
            string returnText = "";
            // Same extraction as ReceiveMessageHeader, but RETR returns the whole message, so the
            // result is header, blank line and body.
            sendCommandText("RETR " + targetNum.ToString() + CRLF);
            targetMessageText = receiveMessageTextToEnd(enc);
            if (targetMessageText.StartsWith("+OK"))
            {
                int beginPos = targetMessageText.IndexOf(CRLF);
                targetMessageText = targetMessageText.Substring(beginPos + CRLF.Length);
                int trimPos = CRLF.Length + CRLF.Length + 1; //Trim .CRLF
                returnText = targetMessageText.Substring(0, targetMessageText.Length - trimPos);
            }
            else
            {
                returnText = "";
            }
            return returnText;
        }

        /// <summary>
        /// Obtains the specified message in binary
        /// </summary>
        /// <param name="targetNum">Message number</param>
        /// <returns>message</returns>
        public byte[] ReceiveMessageBytes(int targetNum)
        {
            byte[] targetMessageBytes = null;
            byte[] returnBytes = null;
            sendCommandText("RETR " + targetNum.ToString() + CRLF);
            // The bytes come back undecoded, which leaves the choice of charset to the caller.
            returnBytes = receiveMessageBytesToEnd();
            if (returnBytes == null)
            {
                return null;
            }
            string headerText = "";
            // Finds the first CRLF. headerText is the status line with its CRLF, decoded as ASCII
            // so that its length equals the byte count used below.
            for (int i = 0; i < returnBytes.Length; i++)
            {
                if (i > 0 && returnBytes[i - 1] == '\r' && returnBytes[i] == '\n')
                {
                    headerText = Encoding.ASCII.GetString(returnBytes, 0, i + 1);
                    break;
                }
            }
            if (headerText.StartsWith("+OK"))
            {
                int headerLength = headerText.Length;
                // Removes the status line at the front and the 5-byte "\r\n.\r\n" terminator at
                // the end. A 100-byte reply with a 10-byte status line gives an 85-byte message.
                int bodyLength = returnBytes.Length - headerLength - 5;
                targetMessageBytes = new byte[bodyLength];
                Array.Copy(returnBytes, headerLength, targetMessageBytes, 0, bodyLength);
            }
            // Stays null when the status line does not start with "+OK".
            return targetMessageBytes;
        }

        /// <summary>
        /// Deletes the specified message
        /// </summary>
        /// <param name="targetNum">Message number</param>
        public void DeleteMessage(int targetNum)
        {
            sendCommandText("DELE " + targetNum.ToString() + CRLF);
            // The reply is read so the next command lines up with its own reply, but the result is
            // discarded and a refused DELE is not reported.
            receiveResponseText();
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
            bool ret = true;
            // Returns false without throwing when not connected, and write errors also become
            // false.
            if (_stream == null)
            {
                return false;
            }
            try
            {
                // Commands are always sent as ASCII, so non-ASCII characters in the user ID or
                // password are replaced by the encoder's fallback.
                Encoding enc = Encoding.ASCII;
                byte[] writeBytes = enc.GetBytes(command);
                _stream.Write(writeBytes, 0, writeBytes.Length);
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
            Encoding enc = Encoding.ASCII;
            try
            {
                do
                {
                    // DoEvents processes pending Windows messages before each read. The read
                    // itself still blocks for up to the receive timeout.
                    Application.DoEvents();
                    int byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                    // A 0-byte read means the peer closed the stream. Throwing sends it to the
                    // catch, which returns an empty string, as a timeout also does.
                    if (byteCount == 0)
                    {
                        throw new IOException();
                    }
                    responseText += enc.GetString(readBytes, 0, byteCount);
                }
                while (!(responseText.EndsWith(CRLF)));
            }
            catch
            {
                //When opening a stream, it may throw an error if an error such as an IOException occurs.
                responseText = "";
            }
            return responseText;
        }

        /// <summary>
        /// Receive mail data to the end
        /// </summary>
        /// <param name="enc">Character encoding</param>
        /// <returns>Mail text</returns>
        private string receiveMessageTextToEnd(Encoding enc)
        {
            if (_stream == null)
            {
                return "";
            }
            string targetMessageText = "";
            MemoryStream memStrm = new MemoryStream();
            byte[] readBytes = new byte[1048576];
            string last5Chars = "";
            try
            {
                // Reading stops at the "\r\n.\r\n" terminator. It also stops at the first line end
                // when the first byte received is '-', because an "-ERR" reply is a single line
                // with no terminator.
                do
                {
                    Application.DoEvents();
                    int byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                    if (byteCount == 0)
                    {
                        throw new IOException();
                    }
                    memStrm.Write(readBytes, 0, byteCount);
                    // Keeps the tail of the received data. A chunk of 5 or more bytes replaces the
                    // tail, and a shorter chunk is appended to it. This catches a terminator split
                    // across reads: a chunk ending "xy\r\n." followed by "\r\n" leaves
                    // "xy\r\n.\r\n".
                    if (5 <= byteCount)
                    {
                        last5Chars = Encoding.ASCII.GetString(readBytes, byteCount - 5, 5);
                    }
                    else
                    {
                        last5Chars = last5Chars + Encoding.ASCII.GetString(readBytes, 0, byteCount);
                    }
                }
                while (!(last5Chars.EndsWith("\r\n.\r\n")) && !(memStrm.GetBuffer()[0] == (byte)'-' && last5Chars.EndsWith(CRLF)));
                try
                {
                    // If enc throws while decoding, ASCII is tried, and an empty string is
                    // returned if that fails too.
                    targetMessageText = enc.GetString(memStrm.ToArray());
                }
                catch
                {
                    try
                    {
                        targetMessageText = Encoding.ASCII.GetString(memStrm.ToArray());
                    }
                    catch
                    {
                        targetMessageText = "";
                    }
                }
            }
            catch
            {
                //When opening a stream, it may throw an error if an error such as an IOException occurs.
                targetMessageText = "";
            }
            memStrm.Close();
            memStrm = null;
            readBytes = null;
            GC.Collect();
            GC.WaitForPendingFinalizers();
            return targetMessageText;
        }

        /// <summary>
        /// Receive all data in byte sequence
        /// </summary>
        /// <returns>Data</returns>
        private byte[] receiveMessageBytesToEnd()
        {
            // Uses the same stop rule as receiveMessageTextToEnd. Any failure yields null, and the
            // bytes include the status line and the terminator.
            if (_stream == null)
            {
                return null;
            }
            MemoryStream memStrm = new MemoryStream();
            byte[] readBytes = new byte[1048576];
            string last5Chars = "";
            try
            {
                do
                {
                    Application.DoEvents();
                    int byteCount = _stream.Read(readBytes, 0, readBytes.Length);
                    if (byteCount == 0)
                    {
                        throw new IOException();
                    }
                    memStrm.Write(readBytes, 0, byteCount);
                    if (5 <= byteCount)
                    {
                        last5Chars = Encoding.ASCII.GetString(readBytes, byteCount - 5, 5);
                    }
                    else
                    {
                        last5Chars = last5Chars + Encoding.ASCII.GetString(readBytes, 0, byteCount);
                    }
                }
                while (!(last5Chars.EndsWith("\r\n.\r\n")) && !(memStrm.GetBuffer()[0] == (byte)'-' && last5Chars.EndsWith(CRLF)));
                readBytes = null;
                GC.Collect();
                GC.WaitForPendingFinalizers();
                return memStrm.ToArray();
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Get a challenge response of authentication APOP
        /// </summary>
        /// <param name="challenge">challenge</param>
        /// <returns>Challenge response</returns>
        private string getApopResponse(string challenge)
        {
            // The APOP digest is the MD5 of the challenge with the password appended, as lowercase
            // hex with BitConverter's dashes removed. Bytes 9E 10 give "9e10", and the full result
            // is 32 characters.
            MD5 md5 = new MD5CryptoServiceProvider();
            byte[] challeneBytes = Encoding.ASCII.GetBytes(challenge);
            byte[] hashBytes = md5.ComputeHash(challeneBytes);
            string hashText = BitConverter.ToString(hashBytes);
            hashText = hashText.Replace("-", "").ToLower();
            return hashText;
        }

        #endregion

    }

}
