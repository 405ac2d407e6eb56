Imports System.Reflection
Imports System.Windows.Forms
Imports Telsano.Setting

Namespace MailMgr.Tests

    ''' <summary>
    ''' The program started in this process as FormMain.Main starts it, with its data file and folders
    ''' in a new folder. Message boxes and dialogs that the program opens are answered by Answer.
    ''' </summary>
    Public Class AppSession
        Implements IDisposable

        Public ReadOnly Folder As String
        Public ReadOnly Form As Global.MailMgr.FormMain
        ''' <summary>The texts of the message boxes the program showed, in order.</summary>
        Public ReadOnly Messages As New List(Of String)
        ''' <summary>What the next message boxes are answered; Yes (or OK) when none is queued.</summary>
        Public ReadOnly Answers As New Queue(Of DialogResult)
        ''' <summary>Called with each other modal dialog the program opens; it must close it. Without it the dialog is cancelled.</summary>
        Public OnDialog As Action(Of Form)
        Private ReadOnly _timer As New Timer()

        ''' <summary>The program's web requests go through a proxy on this machine, set before any is made.</summary>
        Public Const ProxyPort As Integer = 18431

        Shared Sub New()
            Environment.SetEnvironmentVariable("http_proxy", "http://127.0.0.1:" & ProxyPort & "/")
        End Sub

        Public Shared ReadOnly Property IniFile() As String
            Get
                ' The program's Application.ProductName, as its own code sees it.
                Return Application.StartupPath & "\" & Global.MailMgr.AppCommon.MAILER_NAME & ".ini"
            End Get
        End Property

        ''' <summary>Settings of the [MailMgr] section written before the start (the account by default).</summary>
        ''' <summary>With a folder of an earlier session the program starts again on its data and settings.</summary>
        Public Sub New(Optional ByVal settings As Dictionary(Of String, String) = Nothing, Optional ByVal dataFolder As String = Nothing)
            Folder = If(dataFolder, NewFolder())
            If dataFolder Is Nothing Then File.Delete(IniFile.Replace("\", "/"))
            Dim ini As New AwIni(IniFile)
            If settings Is Nothing Then settings = Account()
            For Each kv As KeyValuePair(Of String, String) In settings
                ini.WriteValue(Global.MailMgr.AppCommon.MAILER_NAME, kv.Key, kv.Value)
            Next
            Global.MailMgr.AppCommon.DataFileName = Folder & "\MailMgrData.mdb"
            Global.MailMgr.AppCommon.AppSrcMessagePath = Folder & "\SrcMessage"
            Global.MailMgr.AppCommon.AppCachePath = Folder & "\Cache"
            Global.MailMgr.AppCommon.AppWorkSpacePath = Folder & "\WorkSpace"
            Opened()
            _timer.Interval = 50
            AddHandler _timer.Tick, AddressOf answerOpenDialogs
            _timer.Start()
            Form = New Global.MailMgr.FormMain()
            Form.Show()
            Pump(1500)
        End Sub

        ''' <summary>The settings that reach the test servers (tests/servers/account.env).</summary>
        Public Shared Function Account() As Dictionary(Of String, String)
            Dim d As New Dictionary(Of String, String)
            d("FromName") = "Taro"
            d("FromAddress") = MailServers.Address
            d("PopServer") = "127.0.0.1"
            d("SmtpServer") = "127.0.0.1"
            d("PopUserId") = MailServers.User
            d("PopPassword") = Encrypted(MailServers.Password)
            Return d
        End Function

        ''' <summary>The account with more settings, given as name and value pairs.</summary>
        Public Shared Function Account(ByVal ParamArray pairs() As String) As Dictionary(Of String, String)
            Dim d As Dictionary(Of String, String) = Account()
            For i As Integer = 0 To pairs.Length - 1 Step 2
                d(pairs(i)) = pairs(i + 1)
            Next
            Return d
        End Function

        ''' <summary>A password as the setup dialog stores it.</summary>
        Public Shared Function Encrypted(ByVal password As String) As String
            Return Convert.ToBase64String(Telsano.Utility.AwCryptogram.Encrypt( _
                System.Text.Encoding.Unicode.GetBytes(password), Global.MailMgr.AppCommon.CryptogramKey))
        End Function

        Private Sub answerOpenDialogs(ByVal sender As Object, ByVal e As EventArgs)
            For Each f As Form In Application.OpenForms
                If Not f.Modal OrElse Not f.Visible Then Continue For
                If f.GetType().Name = "MessageBoxForm" Then
                    Messages.Add(CStr(f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                    f.DialogResult = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.Yes)
                    Exit For
                ElseIf OnDialog IsNot Nothing Then
                    OnDialog(f)
                    Exit For
                Else
                    f.DialogResult = DialogResult.Cancel
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>Runs the window's messages for a while.</summary>
        Public Shared Sub Pump(ByVal milliseconds As Integer)
            Dim until As DateTime = DateTime.Now.AddMilliseconds(milliseconds)
            While DateTime.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
        End Sub

        ''' <summary>Runs a handler or step of FormMain as its menu, key or mouse would.</summary>
        Public Function Run(ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return RunOn(Form, name, args)
        End Function

        ''' <summary>Runs a handler or step of one of the program's windows; without arguments as a click.</summary>
        Public Shared Function RunOn(ByVal window As Form, ByVal name As String, ByVal ParamArray args() As Object) As Object
            Dim result As Object = CallPrivate(window, name, If(args.Length = 0, New Object() {Nothing, EventArgs.Empty}, args))
            Pump(100)
            Return result
        End Function

        Public Function Field(Of T)(ByVal name As String) As T
            Return Member(Of T)(Form, name)
        End Function

        ''' <summary>The first open window of a type, such as the editor the program opened.</summary>
        Public Shared Function OpenForm(Of T As Form)() As T
            For Each f As Form In Application.OpenForms
                If TypeOf f Is T Then Return CType(f, T)
            Next
            Return Nothing
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            If Not Form.IsDisposed Then Form.Close()
            Pump(100)
            _timer.Stop()
            _timer.Dispose()
        End Sub

    End Class

End Namespace
