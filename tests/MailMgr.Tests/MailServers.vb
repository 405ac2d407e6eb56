Namespace MailMgr.Tests

    ''' <summary>The POP3 and SMTP servers that tests/servers/start.sh runs on this machine.</summary>
    Public Module MailServers

        ''' <summary>
        ''' Module fields initialise in the order written, and readEnv reads from _folder, so
        ''' _folder must stay declared above _env.
        ''' </summary>
        Private ReadOnly _folder As String = findFolder()
        Private ReadOnly _env As Dictionary(Of String, String) = readEnv()

        ''' <summary>
        ''' Starts at the test binaries' directory and climbs one parent at a time until a directory
        ''' holds tests/servers/account.env. The loop has no other exit, so the file must exist in
        ''' some ancestor.
        ''' </summary>
        Private Function findFolder() As String
            Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
            While Not File.Exists(Path.Combine(dir, "tests/servers/account.env"))
                ' The trailing "/" is trimmed first because GetDirectoryName of "a/b/" returns
                ' "a/b", which would never move up.
                dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
            End While
            Return Path.Combine(dir, "tests/servers")
        End Function

        ''' <summary>
        ''' Keeps KEY=VALUE pairs split at the first "=", so a value may itself contain "=". Lines
        ''' starting with "#" and lines without "=" are skipped, and a repeated key keeps its last
        ''' value.
        ''' </summary>
        Private Function readEnv() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            For Each line As String In File.ReadAllLines(Path.Combine(_folder, "account.env"))
                If line.StartsWith("#") OrElse Not line.Contains("=") Then Continue For
                d(line.Substring(0, line.IndexOf("="c))) = line.Substring(line.IndexOf("="c) + 1)
            Next
            Return d
        End Function

        Public ReadOnly Property User() As String
            Get
                Return _env("MAIL_USER")
            End Get
        End Property

        Public ReadOnly Property Password() As String
            Get
                Return _env("MAIL_PASS")
            End Get
        End Property

        Public ReadOnly Property Address() As String
            Get
                Return _env("MAIL_ADDR")
            End Get
        End Property

        ''' <summary>
        ''' Runs the named script with bash, writes the input to its standard input and closes it so
        ''' the script sees end of input, then waits. A nonzero exit code becomes an
        ''' InvalidOperationException naming the script.
        ''' </summary>
        Private Sub script(ByVal name As String, ByVal input As String)
            Dim psi As New ProcessStartInfo("bash", Path.Combine(_folder, name))
            psi.UseShellExecute = False
            psi.RedirectStandardInput = True
            Using p As Process = Process.Start(psi)
                p.StandardInput.Write(input)
                p.StandardInput.Close()
                p.WaitForExit()
                If p.ExitCode <> 0 Then Throw New InvalidOperationException(name & " failed")
            End Using
        End Sub

        ''' <summary>Empties the test mailboxes.</summary>
        Public Sub Clear()
            script("clear.sh", "")
        End Sub

        ''' <summary>Puts a raw message into the test account's mailbox.</summary>
        Public Sub Deliver(ByVal message As String)
            script("deliver.sh", message)
        End Sub

        ''' <summary>How many lines of a server's log (postfix or dovecot) hold the text, after a moment for the server to write.</summary>
        Public Function LogCount(ByVal server As String, ByVal text As String) As Integer
            ' The pause gives the server time to write its log line before the file is read. A
            ' line counts once however often the text appears in it.
            Threading.Thread.Sleep(300)
            Dim n As Integer = 0
            For Each line As String In File.ReadAllLines("/var/log/mailmgr-" & server & ".log")
                If line.Contains(text) Then n += 1
            Next
            Return n
        End Function

        ''' <summary>The number of messages in the mailbox, read over POP3.</summary>
        Public Function Count() As Integer
            ' A minimal POP3 exchange reads one reply line each for the greeting, USER, PASS and
            ' STAT, with no check for +OK. STAT answers "+OK count size", so the second
            ' space-separated field is the count; for example "+OK 2 640" gives 2.
            Using client As New Net.Sockets.TcpClient("127.0.0.1", 110)
                Dim s As New StreamReader(client.GetStream())
                Dim w As New StreamWriter(client.GetStream())
                w.AutoFlush = True
                s.ReadLine()
                w.Write("USER " & User & vbCrLf) : s.ReadLine()
                w.Write("PASS " & Password & vbCrLf) : s.ReadLine()
                w.Write("STAT" & vbCrLf)
                Dim stat As String = s.ReadLine()
                w.Write("QUIT" & vbCrLf)
                Return Integer.Parse(stat.Split(" "c)(1))
            End Using
        End Function

    End Module

End Namespace
