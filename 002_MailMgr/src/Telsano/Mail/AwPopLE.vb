Namespace Telsano.Mail

''' <summary>
''' POP かんたんクラス。
''' 当クラスを使用いただくには Socket を使ってプログラムするのと同程度の知識が必要です。
''' </summary>
''' <remarks></remarks>
Public Class AwPopLE

    ''' <summary>
    ''' 区切り文字（CRLF）
    ''' </summary>
    ''' <remarks></remarks>
    Private Const CRLF As String = ChrW(13) & ChrW(10)

    ''' <summary>
    ''' POP サーバーの名前
    ''' </summary>
    ''' <value>このプロパティを設定後でないと接続できません。</value>
    ''' <returns>POP サーバーの名前を返します。</returns>
    ''' <remarks></remarks>
    Property Server() As String
        Get
            Return _server
        End Get
        Set(ByVal Value As String)
            _server = Value
        End Set
    End Property
    Private _server As String = ""


    ''' <summary>
    ''' POP サーバーのユーザー ID
    ''' </summary>
    ''' <value>このプロパティを設定後でないと接続できません。</value>
    ''' <returns>POP サーバーのユーザー ID を返します。</returns>
    ''' <remarks></remarks>
    Property UserId() As String
        Get
            Return _userId
        End Get
        Set(ByVal Value As String)
            _userId = Value
        End Set
    End Property
    Private _userId As String = ""


    ''' <summary>
    ''' POP サーバーの Password
    ''' </summary>
    ''' <value>このプロパティを設定後でないと接続できません。</value>
    ''' <returns>POP サーバーの Password を返します。</returns>
    ''' <remarks></remarks>
    Property Password() As String
        Get
            Return _password
        End Get
        Set(ByVal Value As String)
            _password = Value
        End Set
    End Property
    Private _password As String = ""


    ''' <summary>
    ''' POP サーバーのポート番号。
    ''' </summary>
    ''' <value>設定を行わない場合は既定の値（110）が入ります。</value>
    ''' <returns>POP サーバーのポート番号を返します。</returns>
    ''' <remarks></remarks>
    Property Port() As Integer
        Get
            Return _port
        End Get
        Set(ByVal Value As Integer)
            _port = Value
        End Set
    End Property
    ''' <summary>
    ''' 110 is the standard POP3 port.
    ''' </summary>
    Private _port As Integer = 110


    ''' <summary>
    ''' タイムアウトするまでのミリ秒。
    ''' </summary>
    ''' <value>設定を行わない場合は既定の値（60000）が入ります。</value>
    ''' <returns>タイムアウトするまでのミリ秒を返します。</returns>
    ''' <remarks></remarks>
    Property Timeout() As Integer
        Get
            Return _timeout
        End Get
        Set(ByVal Value As Integer)
            _timeout = Value
        End Set
    End Property
    ''' <summary>
    ''' 60,000 ms is 60 seconds. Connect applies it to both sending and receiving, so changing it
    ''' afterwards does not affect an open connection.
    ''' </summary>
    Private _timeout As Integer = 1000 * 60


    ''' <summary>
    ''' TCP クライアント
    ''' </summary>
    ''' <remarks></remarks>
    Private _tc As System.Net.Sockets.TcpClient

    ''' <summary>
    ''' TCP 接続された時のストリーム
    ''' </summary>
    ''' <remarks></remarks>
    Private _stream As System.IO.Stream


    ''' <summary>
    ''' POP サーバーに接続します。
    ''' </summary>
    ''' <returns>成功した場合は True を返します。失敗した場合は False を返します。</returns>
    ''' <remarks>事前に設定されている値（プロパティー）を元に POP Server への接続を行います。
    ''' </remarks>
    Function Connect() As Boolean
        ' A failed step only sets this flag. USER and PASS are still sent even if the greeting was
        ' not +OK.
        Dim success As Boolean = True  '成功したかどうか

        'サーバー名が不明の場合、失敗となる
        If _server = "" Then Return False

        'TCP 接続 start =========================================
        _tc = New System.Net.Sockets.TcpClient

        'タイムアウトの発生するミリ秒を設定
        _tc.ReceiveTimeout = _timeout
        _tc.SendTimeout = _timeout

        '受信バッファを1MBに拡大する
        _tc.ReceiveBufferSize = 1048576 * 1

        Try
            ' If the connection fails, Close() runs. No QUIT goes out because no stream exists
            ' yet, and the client fields are cleared.
            _tc.Connect(_server, _port)  '指定したアドレスとポートを指定し接続
            '----------------------
            _stream = _tc.GetStream()
        Catch
            Me.Close()
            Return False
        Finally

        End Try

        ' The server greeting has to be read before USER, because a POP3 server sends it first.
        Dim retData As String = receiveResponseText()  '受信したデーター
        ' Only the status indicator is checked. A "-ERR" reply and the "" returned on a receive
        ' failure both count as failure.
        If Not retData.StartsWith("+OK") Then success = False
        '-------------------------------------------------

        'ユーザー名
        sendCommandText("USER " & Me._userId & CRLF)
        retData = receiveResponseText()
        If Not retData.StartsWith("+OK") Then success = False
        '-------------------------------------------------

        'パスワード
        sendCommandText("PASS " & Me._password & CRLF)
        retData = receiveResponseText()
        If Not retData.StartsWith("+OK") Then success = False
        '-------------------------------------------------

        If Not success Then
            '失敗している場合は QUIT で終了。
            sendCommandText("QUIT" & CRLF)
        End If

        ' After a False return from the login steps the TcpClient is still held. ForciblyClose
        ' releases it without sending a second QUIT.
        Return success
    End Function 'Connect

    ''' <summary>
    ''' サーバーの接続を切断します。
    ''' </summary>
    ''' <remarks>失敗した場合は無視します。成功失敗問わず接続をすべて切断し終了したものとみなします。
    ''' </remarks>
    Function Close() As Boolean
        ' The result is False only when TcpClient.Close throws. That includes calling Close when
        ' no connection exists, because _tc is then Nothing. A failed QUIT does not change the
        ' result.
        Dim success As Boolean = True
        '-----------------------------
        sendCommandText("QUIT" & CRLF)
        '-----------------------------
        Try
            _tc.Close()  'TCP 接続を切断
        Catch
            success = False
        Finally
            ' Both fields are cleared in Finally, so the same instance can call Connect again.
            _stream = Nothing
            _tc = Nothing
        End Try

        'ストリームは破棄する。
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return success
    End Function 'Close
    ''' <summary>
    ''' 接続、認証などの操作で失敗した場合に GC を行うために呼び出す専用の関数です。
    ''' QUIT を送らずに接続を切断します。通常は Close() を呼び出してください。
    ''' </summary>
    ''' <remarks></remarks>
    Sub ForciblyClose()
        Try
            ' The empty Catch ignores every failure, including the case where _tc is already
            ' Nothing.
            _tc.Close()  'TCP 接続を切断
        Catch
        Finally
            _stream = Nothing
            _tc = Nothing
        End Try

        'ストリームは破棄する。
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
    End Sub 'ForciblyClose

    ''' <summary>
    ''' コマンドをサーバーに送信します。
    ''' </summary>
    ''' <param name="command">送信するコマンド</param>
    ''' <returns>成功したかを返します。</returns>
    ''' <remarks></remarks>
    Private Function sendCommandText(ByVal command As String) As Boolean
        Dim success As Boolean = True  '成功したかどうか

        ' Without a stream nothing is sent. The receive that follows then returns "" or Nothing,
        ' so the caller's status check fails.
        If _stream Is Nothing Then Return False

        Try

            Dim enc As System.Text.Encoding = System.Text.Encoding.ASCII
            ' Commands are sent as ASCII, so any non-ASCII character in the user ID or password is
            ' sent as "?".
            Dim result As Byte() = enc.GetBytes(command)

            _stream.Write(result, 0, result.Length)

        Catch
            success = False
        End Try
        Return success
    End Function 'sendCommandText

    ''' <summary>
    ''' １レスポンス分のテキストを受信します。
    ''' </summary>
    ''' <returns>CRLF を含む、１レスポンス分のレスポンステキストを返します。</returns>
    ''' <remarks></remarks>
    Private Function receiveResponseText() As String

        Dim retData As String = ""      '受信したデーター
        Const BUF_SIZE As Integer = 1024
        Dim resData(BUF_SIZE - 1) As Byte  '受信用のデータを入れるための配列（1024byte分の入れ物）
        Dim enc As System.Text.Encoding = System.Text.Encoding.ASCII

        If _stream Is Nothing Then Return ""

        Try
            Do
                'ストリームに受信を行う
                System.Windows.Forms.Application.DoEvents()
                ' DoEvents runs before each Read so the Windows Forms message loop keeps running
                ' between reads. Each Read still blocks for up to ReceiveTimeout.
                Dim bytes As Integer = _stream.Read(resData, 0, resData.Length)
                ' A Read that returns 0 means the server closed the connection. It is treated as a
                ' failure, and the method returns "".
                If bytes = 0 Then Throw New System.IO.IOException()
                ' This is for single-line replies: reading stops at the first point where the
                ' received text ends with CRLF.
                retData += enc.GetString(resData, 0, bytes)

            Loop While Not retData.EndsWith(CRLF)
        Catch
            ' Any exception, including a timeout, gives "".
            retData = ""
        End Try

        Return retData
    End Function 'receiveResponseText

    ''' <summary>
    ''' Reads a multi-line reply up to the terminator CRLF "." CRLF. The result includes the status
    ''' line and the terminator. All bytes are decoded together with enc, so a multi-byte character
    ''' split between reads still decodes whole.
    ''' </summary>
    Private Function receiveMessageTextToEnd(ByVal enc As System.Text.Encoding) As String

        If _stream Is Nothing Then Return ""

        Dim retData As String = ""      '受信したデーター

        Const BUF_SIZE As Integer = 1048576 * 1
        '-------------------------------
        Dim ms As New System.IO.MemoryStream()
        Dim resData(BUF_SIZE - 1) As Byte  '受信用のデータを入れるための配列（1MB分の入れ物）
        ' A chunk of 5 or more bytes replaces tmp with its last 5 bytes; a shorter chunk is
        ' appended. This finds a terminator split across reads, for example "ab" CRLF "." followed
        ' by a 2-byte chunk CRLF.
        Dim tmp As String = ""      '"\r\n.\r\n" で終わっているかの検索用（末尾５バイト分）
        '-------------------------------
        Try
            Dim bytes As Integer  '受け取ったバイト数
            Do
                'ストリームに受信を行う
                Application.DoEvents()
                bytes = _stream.Read(resData, 0, resData.Length)
                ' Bytes are collected in the MemoryStream and are not decoded chunk by chunk.
                ms.Write(resData, 0, bytes)

                '終端なのか（５個前からを検索）
                If 5 <= bytes Then
                    tmp = System.Text.Encoding.ASCII.GetString(resData, bytes - 5, 5)
                Else
                    tmp &= System.Text.Encoding.ASCII.GetString(resData, 0, bytes)
                End If

            Loop While 0 < bytes AndAlso Not tmp.EndsWith(CRLF & "." & CRLF) AndAlso Not (ms.GetBuffer()(0) = AscW("-"c) AndAlso tmp.EndsWith(CRLF))

            ' If the connection closes before the terminator arrives, the result is "".
            If Not tmp.EndsWith(CRLF & "." & CRLF) Then Throw New System.IO.IOException()

            Try
                ' If decoding with enc throws, ASCII is tried next, then "".
                retData = enc.GetString(ms.ToArray())
            Catch
                Try
                    retData = System.Text.Encoding.ASCII.GetString(ms.ToArray())
                Catch
                    retData = ""
                End Try
            End Try
        Catch
            retData = ""
        End Try

        ms.Close()
        ms = Nothing

        resData = Nothing

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return retData
    End Function 'receiveMessageTextToEnd

    ''' <summary>
    ''' Byte version of the method above. It returns the raw reply, including the status line and
    ''' the terminator, or Nothing on failure.
    ''' </summary>
    Private Function receiveMessageBytesToEnd() As Byte()

        If _stream Is Nothing Then Return Nothing

        Dim retData As Byte() = Nothing      '受信したデーター

        Const BUF_SIZE As Integer = 1048576 * 1
        '-------------------------------
        Dim ms As New System.IO.MemoryStream()
        Dim resData(BUF_SIZE - 1) As Byte  '受信用のデータを入れるための配列（1MB分の入れ物）
        Dim tmp As String = ""      '"\r\n.\r\n" で終わっているかの検索用（末尾５バイト分）
        '-------------------------------
        Try
            Dim bytes As Integer  '受け取ったバイト数
            Do
                'ストリームに受信を行う
                Application.DoEvents()
                bytes = _stream.Read(resData, 0, resData.Length)
                ms.Write(resData, 0, bytes)

                '終端なのか（５個前からを検索）
                If 5 <= bytes Then
                    tmp = System.Text.Encoding.ASCII.GetString(resData, bytes - 5, 5)
                Else
                    tmp &= System.Text.Encoding.ASCII.GetString(resData, 0, bytes)
                End If

            Loop While 0 < bytes AndAlso Not tmp.EndsWith(CRLF & "." & CRLF) AndAlso Not (ms.GetBuffer()(0) = AscW("-"c) AndAlso tmp.EndsWith(CRLF))

            If Not tmp.EndsWith(CRLF & "." & CRLF) Then Throw New System.IO.IOException()

            resData = Nothing

            System.GC.Collect()
            System.GC.WaitForPendingFinalizers()

            retData = ms.ToArray()
        Catch
            retData = Nothing
        End Try

        Return retData
    End Function 'receiveMessageBytesToEnd

    ''' <summary>
    ''' 何通メールがあるか。成功したら数値、失敗したら -1
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetMessageCount() As Integer

        Dim retCount As Integer = 0
        Dim retData As String = ""

        sendCommandText("STAT" & CRLF)
        retData = receiveResponseText()
        If retData.StartsWith("+OK") Then
            Dim s As String = retData
            ' For "+OK 2 320", Split(" ")(1) is "2". If the second token is not numeric,
            ' Integer.Parse throws to the caller.
            retCount = Integer.Parse(s.Split(" "c)(1))  '件数
        Else
            ' -1 is also returned when the receive failed and gave "".
            retCount = -1
        End If

        Return retCount
    End Function

    ''' <summary> 
    ''' 「POP3セッションリスト」を取得します。
    ''' </summary> 
    ''' <returns> 
    ''' ID と メールサイズが行ごとに ID 順に入った配列を返します。取得してから接続を終了するまでの間、
    ''' メールの追加や削除がなかった場合、Indexと戻り値に対応する LIST 番号は完全一致します。
    ''' 失敗した時、または該当件数がない場合は Nothing が返ります。
    ''' </returns> 
    ''' <remarks> 
    ''' メールのサイズはオクテット数で返されます。
    ''' </remarks> 
    Function GetMessageList() As String()

        Dim retMessages() As String = Nothing
        Dim retData As String = ""

        sendCommandText("LIST" & CRLF)
        retData = receiveMessageTextToEnd(System.Text.Encoding.ASCII)
        If retData.StartsWith("+OK") Then
            ' Collapsing CRLF to CR allows a split on one character. Index 0 is the status line
            ' and is skipped, and collection stops at the "." line. For example, "+OK" CRLF "1
            ' 120" CRLF "2 200" CRLF "." CRLF gives {"1 120", "2 200"}.
            Dim tmp As String = retData.Replace(CRLF, ControlChars.Cr)
            Dim arrTmps As String() = tmp.Split(ControlChars.Cr)
            Dim count As Integer = 0
            Dim arrTmp(arrTmps.Length - 1) As String
            For i As Integer = 0 To arrTmps.Length - 1
                If Not i = 0 Then
                    If arrTmps(i) = "." Then Exit For  '終了を意味する
                    arrTmp(count) = arrTmps(i)
                    count += 1
                End If
            Next
            ' When count is 0 the result stays Nothing, so an empty mailbox returns the same value
            ' as a failure.
            If 0 < count Then
                ReDim retMessages(count - 1)
                Array.Copy(arrTmp, retMessages, count)
            End If
        Else
            'ERR 
            retMessages = Nothing
        End If

        Return retMessages

    End Function 'GetMessageList

    ''' <summary> 
    ''' 「汎用一意 ID リスト」を取得します。
    ''' </summary> 
    ''' <returns> 
    ''' ID と ユニークID が行ごとに ID 順に入った配列を返します。接続している間、メールの追加や削除
    ''' がなければ、Indexと戻り値に対応する LIST 番号は完全一致します。
    ''' 失敗した時、または該当件数がない場合は Nothing が返ります。
    ''' </returns> 
    ''' <remarks></remarks> 
    Function GetMessageUniqueIdList() As String()

        Dim retMessages() As String = Nothing
        Dim retData As String = ""

        sendCommandText("UIDL" & CRLF)
        retData = receiveMessageTextToEnd(System.Text.Encoding.ASCII)
        ' Same format as LIST, with each entry holding the message number and the unique ID.
        If retData.StartsWith("+OK") Then
            Dim tmp As String = retData.Replace(CRLF, ControlChars.Cr)
            Dim arrTmps As String() = tmp.Split(ControlChars.Cr)
            Dim count As Integer = 0
            Dim arrTmp(arrTmps.Length - 1) As String
            For i As Integer = 0 To arrTmps.Length - 1
                If Not i = 0 Then
                    If arrTmps(i) = "." Then Exit For  '終了を意味する
                    arrTmp(count) = arrTmps(i)
                    count += 1
                End If
            Next
            If 0 < count Then
                ReDim retMessages(count - 1)
                Array.Copy(arrTmp, retMessages, count)
            End If
        Else
            'ERR 
            retMessages = Nothing
        End If

        Return retMessages

    End Function

    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）のヘッダーを取得 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <returns> 指定 ID のヘッダー文字列 </returns> 
    ''' <remarks></remarks> 
    Function ReceiveMessageHeader(ByVal targetNum As Integer) As String
        Return ReceiveMessageHeader(targetNum, System.Text.Encoding.ASCII)
    End Function
    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）のヘッダーを取得 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <param name="enc"> 取得する時に指定する Encoding </param> 
    ''' <returns> 指定 ID のヘッダー文字列 </returns> 
    ''' <remarks></remarks> 
    Function ReceiveMessageHeader(ByVal targetNum As Integer, ByVal enc As System.Text.Encoding) As String
        Dim retMessage As String = ""
        Dim retData As String = ""

        ' TOP with 0 lines asks for the header only.
        sendCommandText("TOP " + targetNum.ToString() + " 0" & CRLF)
        retData = receiveMessageTextToEnd(enc)
        If retData.StartsWith("+OK") Then
            ' Drop the status line, including its CRLF.
            Dim n As Integer = retData.IndexOf(CRLF)
            retData = retData.Substring(n + CRLF.Length)

            ' Removes the last 5 characters, CRLF "." CRLF. For example, "A: b" CRLF CRLF "." CRLF
            ' (11 characters) becomes "A: b" CRLF (6 characters). Lines that start with ".." keep
            ' both dots.
            Dim len As Integer = CRLF.Length + CRLF.Length + ".".Length  'CRLF + CRLF + . 分
            retMessage = retData.Substring(0, retData.Length - len)
        Else
            retMessage = ""
        End If

        Return retMessage

    End Function


    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）の本文を取得 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <returns> 指定 ID の本文文字列 </returns> 
    ''' <remarks></remarks> 
    Function ReceiveMessage(ByVal targetNum As Integer) As String
        Return ReceiveMessage(targetNum, System.Text.Encoding.ASCII)
    End Function
    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）の本文を取得 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <param name="enc"> 取得する時に指定する Encoding </param> 
    ''' <returns> 指定 ID の本文文字列 </returns> 
    ''' <remarks></remarks> 
    Function ReceiveMessage(ByVal targetNum As Integer, ByVal enc As System.Text.Encoding) As String
        Dim retMessage As String = ""
        Dim retData As String = ""

        sendCommandText("RETR " + targetNum.ToString() & CRLF)
        retData = receiveMessageTextToEnd(enc)
        If retData.StartsWith("+OK") Then
            Dim n As Integer = retData.IndexOf(CRLF)
            ' Same trimming as in ReceiveMessageHeader: remove the status line and the 5-character
            ' terminator.
            retData = retData.Substring(n + CRLF.Length)

            Dim len As Integer = CRLF.Length + CRLF.Length + ".".Length  'CRLF + CRLF + . 分
            retMessage = retData.Substring(0, retData.Length - len)
        Else
            retMessage = ""
        End If

        Return retMessage

    End Function

    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）の本文を取得 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <returns> 指定 ID の本文バイト列 </returns> 
    ''' <remarks></remarks> 
    Function ReceiveMessageBytes(ByVal targetNum As Integer) As Byte()
        Dim retMessage As Byte() = Nothing
        Dim retData As Byte() = Nothing

        sendCommandText("RETR " + targetNum.ToString() & CRLF)
        retData = receiveMessageBytesToEnd()
        If retData IsNot Nothing Then
            Dim preData As String = ""
            For i As Integer = 0 To retData.Length - 1
                ' Finds the first LF preceded by CR. preData is then the status line including its
                ' CRLF, and its length is where the message bytes start. If no CRLF is found,
                ' preData stays "" and the result is Nothing.
                If 0 < i AndAlso retData(i - 1) = 13 AndAlso retData(i) = 10 Then
                    preData = System.Text.Encoding.ASCII.GetString(retData, 0, i + 1)
                    Exit For
                End If
            Next
            If preData.StartsWith("+OK") Then
                Dim retDataStartIndex As Integer = preData.Length

                ' For example, a 20-byte reply with a 5-byte "+OK" CRLF and a 5-byte terminator
                ' gives 10 message bytes.
                Dim len As Integer = retData.Length - retDataStartIndex - (CRLF.Length + CRLF.Length + ".".Length)
                'CRLF + CRLF + . 分
                ReDim retMessage(len - 1)
                Array.Copy(retData, retDataStartIndex, retMessage, 0, len)
            Else
                retMessage = Nothing
            End If
        End If

        Return retMessage

    End Function 'ReceiveMessageBytes


    ''' <summary> 指定 ID（リストタブの Index = LIST の 番号）のメール・削除 </summary> 
    ''' <param name="targetNum"> メッセージ指定 ID（リストタブの Index = LIST の 番号）。 </param> 
    ''' <remarks></remarks> 
    Sub DeleteMessage(ByVal targetNum As Integer)

        ' The reply is read to keep the stream in step with the commands, but its status is not
        ' checked. Under POP3, a marked message is removed only when QUIT ends the session.
        sendCommandText("DELE " + targetNum.ToString() & CRLF)
        Dim retData As String = receiveResponseText()

    End Sub 'DeleteMessage

End Class
End Namespace
