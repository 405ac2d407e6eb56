Imports Microsoft.VisualBasic
Imports System
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Net.Sockets
Imports System.Net.Security


Namespace Telsano.Mail

''' <summary>
''' POP操作を担当
''' </summary>
Public Class AwPop

	Private Const CRLF As String = vbCrLf	' 改行


#Region "POP"

	Private _server   As String  = ""	' POPサーバー
	Private _userId   As String  = ""	' ユーザー名
	Private _password As String  = ""	' パスワード
	''' <summary>
	''' Connect uses this value unchanged for both plain POP and POP3S, so a caller that enables
	''' Pop3s must set the port too.
	''' </summary>
	Private _port     As Integer = 110	' ポート
	''' <summary>
	''' Milliseconds, so 60000 is 60 seconds; it is applied to both the send and the receive timeout
	''' of the socket.
	''' </summary>
	Private _timeout  As Integer = 1000 * 60	' タイムアウト期間
	Private _apop     As Boolean = False	' APOP認証か
	Private _pop3s    As Boolean = False	' POP3S統合か

	''' <summary>
	''' The socket owns the connection; _stream is either its NetworkStream or an SslStream wrapping
	''' it.
	''' </summary>
	Private _tc       As TcpClient	' 接続
	''' <summary>
	''' Nothing before Connect and after Close, which makes the send and receive helpers return
	''' False, "" or Nothing instead of touching the network.
	''' </summary>
	Private _stream   As Stream	' TcpClient.GetStream()の格納場所


	''' <summary>
	''' POPサーバーを取得または設定します。（必須）
	''' </summary>
	''' <value>POPサーバー</value>
	''' <remarks></remarks>
	Public Property Server() As String
		Get
			Return _server
		End Get
		Set(ByVal Value As String)
			_server = Value
		End Set
	End Property

	''' <summary>
	''' ユーザー名を取得または設定します。（必須）
	''' </summary>
	''' <value>メールアドレスのユーザー名</value>
	''' <remarks></remarks>
	Public Property UserId() As String
		Get
			Return _userId
		End Get
		Set(ByVal Value As String)
			_userId = Value
		End Set
	End Property

	''' <summary>
	''' パスワードを取得または設定します。（必須）
	''' </summary>
	''' <value>メールアドレスのパスワード</value>
	''' <remarks></remarks>
	Public Property Password() As String
		Get
			Return _password
		End Get
		Set(ByVal Value As String)
			_password = Value
		End Set
	End Property

	''' <summary>
	''' 使用するポートを取得または設定します。（初期は110）
	''' </summary>
	''' <value>使用するポート</value>
	''' <remarks></remarks>
	Public Property Port() As Integer
		Get
			Return _port
		End Get
		Set(ByVal Value As Integer)
			_port = Value
		End Set
	End Property

	''' <summary>
	''' タイムアウト期間を取得または設定します。（初期は60秒）
	''' </summary>
	''' <value>タイムアウト期間</value>
	''' <remarks></remarks>
	Public Property Timeout() As Integer
		Get
			Return _timeout
		End Get
		Set(ByVal Value As Integer)
			_timeout = Value
		End Set
	End Property

	''' <summary>
	''' APOP認証かを取得または設定します。（初期は通常のUSER、PASS認証）
	''' </summary>
	''' <value>True == APOP</value>
	''' <remarks></remarks>
	Public Property Apop() As Boolean
		Get
			Return _apop
		End Get
		Set(ByVal Value As Boolean)
			_apop = Value
		End Set
	End Property

	''' <summary>
	''' POP3Sかを取得または設定します。（初期はPOP）
	''' </summary>
	''' <value>True == POP3S</value>
	''' <remarks></remarks>
	Public Property Pop3s() As Boolean
		Get
			Return _pop3s
		End Get
		Set(ByVal Value As Boolean)
			_pop3s = Value
		End Set
	End Property

#End Region


#Region "POPクライアント"

	''' <summary>
	''' POP に接続します。
	''' </summary>
	''' <returns>成功された時 True、失敗された時 False を返します。</returns>
	''' <remarks></remarks>
	Public Function Connect() As Boolean

		' An empty server name fails at once without creating a socket.
		If (_server = "") Then Return False

		_tc = New TcpClient()
		_tc.ReceiveTimeout = _timeout
		_tc.SendTimeout = _timeout
		' Raises the socket receive buffer to 1 MiB, matching the 1 MiB read chunk used for
		' multi-line replies.
		_tc.ReceiveBufferSize = 1024 * 1024	' デフォルト 8192

		Try
			If (_pop3s) Then
				_tc.Connect(_server, _port)
				Dim ssl As New SslStream(_tc.GetStream(), False)
				' TLS handshake with the server name as the target host, so the certificate is
				' checked against _server under the default validation.
				ssl.AuthenticateAsClient(_server)
				_stream = ssl
			Else
				_tc.Connect(_server, _port)
				_stream = _tc.GetStream()
			End If
		Catch
			' A failed connect or handshake closes the socket and returns False; the QUIT that
			' Close sends simply fails when _stream is still Nothing.
			Me.Close()
			Return False
		End Try

		' A failed read yields "", which does not start with "+OK" and so marks the attempt as
		' failed.
		Dim res As String = receiveResponseText()
		Dim rslt As Boolean = True

		' A bad greeting sets the result to False, but the login commands below are still sent;
		' nothing later sets it back to True.
		If (res.StartsWith("+OK") = False) Then rslt = False

		' ユーザー認証
		If (_apop) Then
			' APOP
			Dim ptn     As String = "<.+?>"
			' The non-greedy pattern takes the first <...> in the greeting as the timestamp, so
			' "+OK ready <123.456@host>" gives "<123.456@host>", angle brackets included.
			Dim rgx     As New Regex(ptn)
			Dim apopres As Match  = rgx.Match(res)

			If (apopres.Success) Then
				Dim challenge As String = apopres.Value
				' The digest is taken over the timestamp followed directly by the password.
				Dim result    As String = getApopResponse(challenge + Me._password)

				sendCommandText("APOP " + Me._userId + " " + result + CRLF)
				res = receiveResponseText()
				If (res.StartsWith("+OK") = False) Then rslt = False
			Else
				' Without a timestamp in the greeting APOP cannot be answered, so the attempt
				' fails without sending a login command.
				rslt = False
			End If
		Else
			' ユーザー名送信
			sendCommandText("USER " + Me._userId + CRLF)
			' USER and PASS are both sent and checked in turn; a rejected USER still lets PASS go
			' out, and either failure makes the result False.
			res = receiveResponseText()
			If (res.StartsWith("+OK") = False) Then rslt = False

			' パスワード送信
			sendCommandText("PASS " + Me._password + CRLF)
			res = receiveResponseText()
			If (res.StartsWith("+OK") = False) Then rslt = False
		End If

		If (rslt = False) Then
			' QUIT is sent on failure but the socket stays open; the caller still has to call
			' Close or ForciblyClose.
			sendCommandText("QUIT" + CRLF)
		End If

		Return rslt
	End Function

	''' <summary>
	''' POP を切断します。
	''' </summary>
	''' <returns>成功された時 True、失敗された時 False を返します。</returns>
	''' <remarks></remarks>
	Public Function Close() As Boolean
		Dim rslt As Boolean = True

		' QUIT is sent without waiting for the reply; with no stream the send just returns False.
		sendCommandText("QUIT" + CRLF)

		Try
			' If Connect never created a socket, _tc is Nothing, the call throws, and the
			' exception is caught so the method returns False.
			_tc.Close()
		Catch
			rslt = False
		Finally
			_stream = Nothing
			_tc     = Nothing
		End Try

		' A garbage collection is forced and its finalizers run before returning.
		System.GC.Collect()
		System.GC.WaitForPendingFinalizers()

		Return rslt
	End Function

	''' <summary>
	''' POP を強制切断します。
	''' </summary>
	''' <remarks></remarks>
	Public Sub ForciblyClose()
		' Closes the socket without sending QUIT; under POP3, messages marked with DELE are
		' removed only after QUIT, so they stay on the server.
		Try
			_tc.Close()
		Catch
		Finally
			_stream = Nothing
			_tc     = Nothing
		End Try

		System.GC.Collect()
		System.GC.WaitForPendingFinalizers()
	End Sub

	''' <summary>
	''' メールの総数を取得します。
	''' </summary>
	''' <returns>メールの総数を返します。失敗したら-1を返します。</returns>
	''' <remarks></remarks>
	Public Function GetMessageCount() As Integer
		Dim rslt     As Integer = 0
		Dim strArrary As String = ""

		' A STAT reply such as "+OK 2 320" splits into {"+OK","2","320"}, giving 2; a reply whose
		' second token is not an integer makes Integer.Parse throw out of this method.
		sendCommandText("STAT" + CRLF)
		strArrary = receiveResponseText()

		If (strArrary.StartsWith("+OK")) Then
			Dim vals As String() = strArrary.Split(" "c)
			rslt = Integer.Parse(vals(1))
		Else
			' An -ERR reply or a failed read returns -1.
			rslt = -1
		End If

		Return rslt
	End Function

	''' <summary>
	''' サーバー上のメール一覧を取得します。
	''' </summary>
	''' <returns>[通し番号],[受信量] をメールの数文だけ格納した配列を返します。</returns>
	''' <remarks></remarks>
	Public Function GetMessageList() As String()
		Dim rslt     As String() = Nothing
		Dim strArrary As String = ""

		sendCommandText("LIST" + CRLF)
		' LIST answers over several lines, so the reply is read up to the "." terminator line.
		strArrary = receiveMessageTextToEnd(Encoding.ASCII)

		If (strArrary.StartsWith("+OK")) Then
			' CRLF is replaced by CR before splitting; the status line at index 0 is skipped and
			' reading stops at ".", so "+OK\r\n1 120\r\n2 200\r\n.\r\n" gives {"1 120","2 200"}.
			Dim vals    As String() = strArrary.Replace(CRLF, vbCr).Split(vbCr)
			Dim valcnt  As Integer  = 0
			' The number of split lines is an upper bound on the entries, and only the first
			' valcnt are copied out.
			Dim temp As String() = New String(vals.Length - 1) {}

			For i As Integer = 0 To vals.Length - 1
				If (i = 0) Then Continue For
				If (vals(i) = ".") Then Exit For

				temp(valcnt) = vals(i)
				valcnt += 1
			Next

			' An empty list on the server returns Nothing, the same value as an error reply.
			If (0 < valcnt) Then
				rslt = New String(valcnt - 1) {}
				Array.Copy(temp, rslt, valcnt)
			End If
		Else
			rslt = Nothing
		End If

		Return rslt
	End Function

	''' <summary>
	''' サーバー上のID一覧を取得します。
	''' </summary>
	''' <returns>[通し番号],[ID] をメールの数文だけ格納した配列を返します。</returns>
	''' <remarks></remarks>
	Public Function GetMessageUniqueIdList() As String()
		Dim rslt     As String() = Nothing
		Dim strArrary As String = ""

		sendCommandText("UIDL" + CRLF)
		' Parsed exactly like LIST, giving entries of the form "number id".
		strArrary = receiveMessageTextToEnd(Encoding.ASCII)

		If (strArrary.StartsWith("+OK")) Then
			Dim vals    As String() = strArrary.Replace(CRLF, vbCr).Split(vbCr)
			Dim valcnt  As Integer  = 0
			Dim temp As String() = New String(vals.Length - 1) {}

			For i As Integer = 0 To vals.Length - 1
				If (i = 0) Then Continue For
				If (vals(i) = ".") Then Exit For

				temp(valcnt) = vals(i)
				valcnt += 1
			Next

			If (0 < valcnt) Then
				rslt = New String(valcnt - 1) {}
				Array.Copy(temp, rslt, valcnt)
			End If
		Else
			rslt = Nothing
		End If

		Return rslt
	End Function

	''' <summary>
	''' メールのヘッダのみを受信します。文字コードは ASCII が使われます。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <returns>受信されたメール（の一部）</returns>
	''' <remarks></remarks>
	Public Function ReceiveMessageHeader(ByVal targetNum As Integer) As String
		Return ReceiveMessageHeader(targetNum, Encoding.ASCII)
	End Function

	''' <summary>
	''' メールのヘッダのみを受信します。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <param name="enc">メールが使用する文字コード</param>
	''' <returns>受信されたメール（の一部）</returns>
	''' <remarks></remarks>
	Public Function ReceiveMessageHeader(ByVal targetNum As Integer, ByVal enc As Encoding) As String
		Dim rslt    As String = ""
		Dim strText As String = ""

		' TOP with 0 lines asks the server for the header and no body lines.
		sendCommandText("TOP " + targetNum.ToString() + " 0" + CRLF)
		strText = receiveMessageTextToEnd(enc)

		If (strText.StartsWith("+OK")) Then
			' The status line and its CRLF are removed, then the last 5 characters, CRLF "." CRLF,
			' are dropped: "Subject: x\r\n\r\n.\r\n" becomes "Subject: x\r\n".
			Dim fst  As Integer = strText.IndexOf(CRLF)
			Dim ed   As Integer
			strText     = strText.Substring(fst + CRLF.Length)
			ed       = CRLF.Length + CRLF.Length + 1
			rslt = strText.Substring(0, strText.Length - ed)
		Else
			rslt = ""
		End If

		Return rslt
	End Function

	''' <summary>
	''' メールを受信します。文字コードは ASCII が使用されます。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <returns>受信されたメール</returns>
	''' <remarks></remarks>
	Public Function ReceiveMessage(ByVal targetNum As Integer) As String
		Return ReceiveMessage(targetNum, Encoding.ASCII)
	End Function

	''' <summary>
	''' メールを受信します。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <param name="enc">メールが使用する文字コード</param>
	''' <returns>受信されたメール</returns>
	''' <remarks></remarks>
	Public Function ReceiveMessage(ByVal targetNum As Integer, ByVal enc As Encoding) As String
		Dim rslt    As String = ""
		Dim strText As String = ""

		sendCommandText("RETR " + targetNum.ToString() + CRLF)
		' The whole reply, status line included, is decoded with enc before the status line is
		' checked and removed.
		strText = receiveMessageTextToEnd(enc)

		If (strText.StartsWith("+OK")) Then
			Dim fst  As Integer = strText.IndexOf(CRLF)
			Dim ed   As Integer
			strText     = strText.Substring(fst + CRLF.Length)
			ed       = CRLF.Length + CRLF.Length + 1
			' The same trimming as in ReceiveMessageHeader removes the status line and the
			' 5-character terminator.
			rslt = strText.Substring(0, strText.Length - ed)
		Else
			rslt = ""
		End If

		Return rslt
	End Function

	''' <summary>
	''' メール（バイトデータ）を受信します。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <returns>受信されたメール</returns>
	''' <remarks></remarks>
	Public Function ReceiveMessageBytes(ByVal targetNum As Integer) As Byte()
		Dim rslt    As Byte() = Nothing
		Dim bytes() As Byte   = Nothing

		' The reply is kept as raw bytes so that the message text is never decoded with a
		' character set.
		sendCommandText("RETR " + targetNum.ToString() + CRLF)
		bytes = receiveMessageBytesToEnd()
		If (bytes Is Nothing) Then Return Nothing

		Dim strText As String = ""
		' Finds the first CR LF pair and decodes the status line through it as ASCII, one byte per
		' character, so its length equals its byte count.
		For i As Integer = 0 To bytes.Length - 1
			If (0 < i) Then
				If (bytes(i - 1) = 13) AndAlso (bytes(i) = 10) Then
					strText = Encoding.ASCII.GetString(bytes, 0, i + 1)
					Exit For
				End If
			End If
		Next

		' If no CR LF is found strText stays "" and the method returns Nothing.
		If (strText.StartsWith("+OK")) Then
			Dim len As Integer = strText.Length
			' Drops the status line and the 5 terminator bytes: a 100-byte reply with a 20-byte
			' status line copies 75 bytes starting at offset 20.
			Dim bodyLength As Integer = bytes.Length - len - 5
			rslt = New Byte(bodyLength - 1){}
			Array.Copy(bytes, len, rslt, 0, bodyLength)
		End If

		Return rslt
	End Function

	''' <summary>
	''' メールを削除します。
	''' </summary>
	''' <param name="targetNum">メール通し番号</param>
	''' <remarks></remarks>
	Public Sub DeleteMessage(ByVal targetNum As Integer)
		sendCommandText("DELE " + targetNum.ToString() + CRLF)
		' The reply is read only to keep the stream in step with the commands, so the next command
		' does not pick up this reply; its content is not checked.
		Dim res As String = receiveResponseText()
	End Sub

#End Region


#Region "制御処理"

	''' <summary>
	''' コマンドを送信します。
	''' </summary>
	''' <param name="command">送信するコマンド</param>
	''' <returns>送信された時はTrue、失敗した時はFalseを返します。</returns>
	''' <remarks></remarks>
	Private Function sendCommandText(ByVal command As String) As Boolean
		Dim rslt As Boolean = True

		' Returns False without throwing when there is no connection.
		If (_stream Is  Nothing) Then Return False

		Try
			Dim enc As Encoding = Encoding.ASCII
			' Commands are encoded as ASCII, so any non-ASCII character in the user name or
			' password is sent as "?".
			Dim str() As Byte = enc.GetBytes(command)
			_stream.Write(str, 0, str.Length)
		Catch
			rslt = False
		End Try

		Return rslt
	End Function

	''' <summary>
	''' レスポンスコードを取得します。
	''' </summary>
	''' <returns>取得できた文字列、失敗した場合""を返します。</returns>
	''' <remarks></remarks>
	Private Function receiveResponseText() As String
		If (_stream Is  Nothing) Then Return ""

		Dim rslt  As String     = ""
		Dim str() As Byte       = New Byte(1024 - 1) {}
		Dim enc   As Encoding   = Encoding.ASCII

		Try
			Do
				' Pending Windows Forms messages are processed before each blocking read.
				Application.DoEvents()
				Dim read As Integer = _stream.Read(str, 0, str.Length)
				' A zero-byte read means the server closed the connection; throwing it sends
				' control to the Catch, which returns "".
				If (read = 0) Then Throw New IOException()
				rslt += enc.GetString(str, 0, read)
			Loop While (rslt.EndsWith(CRLF) = False)
		Catch
			' Any failure, including a receive timeout, returns "".
			rslt = ""
		End Try

		Return rslt
	End Function

	''' <summary>
	''' バッファーに残されたデータを、CRLF + "." + CRLF が来るまで読み込みます。
	''' </summary>
	''' <returns>取得できた文字列、失敗した場合""を返します。</returns>
	''' <remarks></remarks>
	Private Function receiveMessageTextToEnd(ByVal enc As Encoding) As String
		If (_stream Is  Nothing) Then Return ""

		Dim rslt   As String      = ""
		Dim strBuf As New MemoryStream()
		Dim byt()  As Byte        = New Byte(1024 * 1024 - 1) {}
		Dim strEnd As String      = ""

		Try
			Do
				Application.DoEvents()
				Dim read As Integer = _stream.Read(byt, 0, byt.Length)
				If (read = 0) Then Throw New IOException()
				strBuf.Write(byt, 0, read)

				' strEnd holds the last 5 bytes of the newest chunk, and a chunk shorter than 5
				' bytes is appended to the previous tail, so a terminator split as "\r\n." plus
				' "\r\n" is still seen.
				If (5 <= read) Then
					strEnd = Encoding.ASCII.GetString(byt, read - 5, 5)
				Else
					strEnd += Encoding.ASCII.GetString(byt, 0, read)
				End If
			Loop While (strEnd.EndsWith(CRLF + "." + CRLF) = False) AndAlso Not (strBuf.GetBuffer()(0) = AscW("-"c) AndAlso strEnd.EndsWith(CRLF))

			Try
				' If decoding with enc throws, the bytes are decoded again as ASCII, and "" is
				' returned if that also fails.
				rslt = enc.GetString(strBuf.ToArray())
			Catch
				Try
					rslt = Encoding.ASCII.GetString(strBuf.ToArray())
				Catch
					rslt = ""
				End Try
			End Try
		Catch
			rslt = ""
		End Try

		' The buffers are dropped and a collection is forced after each large read.
		strBuf.Close()
		strBuf = Nothing
		byt = Nothing
		System.GC.Collect()
		System.GC.WaitForPendingFinalizers()

		Return rslt
	End Function

	''' <summary>
	''' バッファーに残されたデータを、CRLF + "." + CRLF が来るまで読み込みます。
	''' </summary>
	''' <returns>取得できたバイト列、失敗した場合 Nothing を返します。</returns>
	''' <remarks></remarks>
	Private Function receiveMessageBytesToEnd() As Byte()
		If (_stream Is  Nothing) Then Return Nothing

		Dim strBuf As New MemoryStream()
		Dim byt()  As Byte        = New Byte(1024 * 1024 - 1) {}
		Dim strEnd As String      = ""

		Try
			Do
				Application.DoEvents()
				Dim read As Integer = _stream.Read(byt, 0, byt.Length)
				If (read = 0) Then Throw New IOException()
				strBuf.Write(byt, 0, read)

				If (5 <= read) Then
					strEnd = Encoding.ASCII.GetString(byt, read - 5, 5)
				Else
					strEnd += Encoding.ASCII.GetString(byt, 0, read)
				End If
			Loop While (strEnd.EndsWith(CRLF + "." + CRLF) = False) AndAlso Not (strBuf.GetBuffer()(0) = AscW("-"c) AndAlso strEnd.EndsWith(CRLF))

			byt = Nothing
			System.GC.Collect()
			System.GC.WaitForPendingFinalizers()
			' Returns the raw reply, status line and terminator included; ReceiveMessageBytes
			' removes both.
			Return strBuf.ToArray()
		Catch
			Return Nothing
		End Try
	End Function

	''' <summary>
	''' APOP認証用返答文を取得します。
	''' </summary>
	''' <param name="challenge">取得時刻識別子（&lt;&gt;を含む）</param>
	''' <returns>返答文</returns>
	''' <remarks></remarks>
	Private Function getApopResponse(ByVal challenge As String) As String
		' Computes the MD5 of the ASCII bytes; BitConverter gives dashed uppercase hex such as
		' "AB-01-...", and removing the dashes and lowercasing leaves the 32 lowercase hex digits
		' that APOP sends.
		Dim cryptoApopRes As System.Security.Cryptography.MD5 = New System.Security.Cryptography.MD5CryptoServiceProvider()
		Dim byte1       As Byte() = Encoding.ASCII.GetBytes(challenge)
		Dim byte2      As Byte() = cryptoApopRes.ComputeHash(byte1)
		Dim apopResponse As String = System.BitConverter.ToString(byte2)

		apopResponse = apopResponse.Replace("-", "").ToLower()
		Return apopResponse
	End Function

#End Region

End Class ' AwPop
End Namespace
