Imports System.Reflection
Imports System.Runtime.Serialization

Namespace MailMgr.Tests

    ''' <summary>Reaches the program's own private steps the way FormMain runs them.</summary>
    Public Module TestProgram

        ''' <summary>A FormMain without a window, for its steps that use no control.</summary>
        Public Function BareFormMain() As Global.MailMgr.FormMain
            Dim f As Global.MailMgr.FormMain = CType(FormatterServices.GetUninitializedObject(GetType(Global.MailMgr.FormMain)), Global.MailMgr.FormMain)
            GC.SuppressFinalize(f)
            Return f
        End Function

        Public Function CallPrivate(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
            Dim m As MethodInfo = target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public)
            If m Is Nothing Then Throw New MissingMethodException(target.GetType().Name, name)
            Try
                Return m.Invoke(target, args)
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function

        ''' <summary>A member of a window (WithEvents controls are properties).</summary>
        Public Function Member(Of T)(ByVal target As Object, ByVal name As String) As T
            Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
            Dim p As PropertyInfo = target.GetType().GetProperty(name, flags)
            If p IsNot Nothing Then Return CType(p.GetValue(target, Nothing), T)
            Dim type As Type = target.GetType()
            While type.GetField(name, flags) Is Nothing
                type = type.BaseType
            End While
            Return CType(type.GetField(name, flags).GetValue(target), T)
        End Function

        ''' <summary>Answers Mono's open or save file dialog with the given file names, as typed into its name box.</summary>
        Public Sub AnswerFileDialog(ByVal dialogForm As Windows.Forms.Form, ByVal ParamArray fileNames() As String)
            Dim owner As Object = Member(Of Object)(dialogForm, "owner")
            Dim box As Windows.Forms.ComboBox = Member(Of Windows.Forms.ComboBox)(owner, "fileNameComboBox")
            If fileNames.Length = 1 Then
                box.Text = fileNames(0)
            Else
                box.Text = """" & String.Join(""" """, fileNames) & """"
            End If
            Member(Of Windows.Forms.Button)(owner, "openSaveButton").PerformClick()
        End Sub

        ''' <summary>What the program handed to the system to open (opener/xdg-open records it), since the last call.</summary>
        Public Function Opened() As String()
            Dim record As String = Environment.GetEnvironmentVariable("MAILMGR_OPENED")
            If record Is Nothing Then
                Dim dir As String = AppDomain.CurrentDomain.BaseDirectory
                While Not Directory.Exists(Path.Combine(dir, "opener"))
                    dir = Path.GetDirectoryName(dir.TrimEnd("/"c))
                End While
                Environment.SetEnvironmentVariable("PATH", Path.Combine(dir, "opener") & ":" & Environment.GetEnvironmentVariable("PATH"))
                record = Path.Combine(NewFolder(), "opened.txt")
                Environment.SetEnvironmentVariable("MAILMGR_OPENED", record)
            End If
            Threading.Thread.Sleep(300)
            Dim lines As String() = If(File.Exists(record), File.ReadAllLines(record), New String() {})
            File.Delete(record)
            Return lines
        End Function

        ''' <summary>Gives the dial-up stand-in a phonebook with the entries Office and Home.</summary>
        Public Sub UsePhonebook()
            If Environment.GetEnvironmentVariable("MAILMGR_PHONEBOOK") IsNot Nothing Then Exit Sub
            Dim book As String = NewFolder() & "/phonebook.txt"
            File.WriteAllLines(book, New String() {"Office", "Home"})
            Environment.SetEnvironmentVariable("MAILMGR_PHONEBOOK", book)
        End Sub

        ''' <summary>A new empty folder for one test's data file.</summary>
        Public Function NewFolder() As String
            Dim dir As String = Path.Combine(Path.GetTempPath(), "mailmgr-test-" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
            Return dir
        End Function

    End Module

End Namespace
