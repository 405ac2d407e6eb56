Imports System.Reflection
Imports System.Windows.Forms
Imports Telsano.Data
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>The mail editor opened from the main window, through its own handlers.</summary>
    Public Class EditorTests

        ''' <summary>Settings with every encoding away from its default.</summary>
        Friend Shared Function EncodedAccount() As Dictionary(Of String, String)
            Return AppSession.Account("LanguageIndex", "1", "Charset", "utf-8", "ContentTransferEncodingIndex", "2", _
                "FieldEncodingIndex", "2", "ParameterEncodingIndex", "1", "AttachmentEncodingIndex", "2")
        End Function

        Friend Shared Function NewEditor(ByVal app As AppSession) As FormMailEdit
            app.Run("menuMailNew_Click")
            Return AppSession.OpenForm(Of FormMailEdit)()
        End Function

        Friend Shared Function Run(ByVal editor As Form, ByVal name As String, ByVal ParamArray args() As Object) As Object
            Dim result As Object = CallPrivate(editor, name, If(args.Length = 0, New Object() {Nothing, EventArgs.Empty}, args))
            AppSession.Pump(100)
            Return result
        End Function

        ''' <summary>The message file the program wrote, as text.</summary>
        Friend Shared Function Eml(ByVal app As AppSession, ByVal id As Guid) As String
            Return File.ReadAllText(app.Folder & "/SrcMessage/" & id.ToString() & ".eml")
        End Function

        ''' <summary>A row of a table as the data file holds it now.</summary>
        Friend Shared Function Row(ByVal table As String, ByVal id As Guid) As DataRow
            Dim data As New AwDbExData(AppCommon.DataFileName, table)
            data.Fill("SELECT * FROM " & table)
            Return data.GetDataRow(New Object() {id})
        End Function

        ''' <summary>A file in a new folder.</summary>
        Friend Shared Function NewFile(ByVal name As String, ByVal text As String) As String
            Dim p As String = NewFolder() & "/" & name
            File.WriteAllText(p, text)
            Return p
        End Function

        ''' <summary>Answers the next open or save file dialog with a file (Mono shows it as a CommonDialog form).</summary>
        Friend Shared Sub AnswerFileDialog(ByVal app As AppSession, ByVal fileName As String)
            app.OnDialog = Sub(f As Form)
                               Dim owner As Object = f.GetType().GetField("owner", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)
                               CType(owner, FileDialog).FileName = fileName
                               f.DialogResult = DialogResult.OK
                               app.OnDialog = Nothing
                           End Sub
        End Sub

        Friend Shared Function Drop(ByVal ParamArray paths() As String) As DragEventArgs
            Return New DragEventArgs(New DataObject(DataFormats.FileDrop, paths), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.None)
        End Function

        <Fact>
        Public Sub SaveToSendWritesTheMessageWithTheSettingsEncodings()
            Using app As New AppSession(EncodedAccount())
                Dim editor As FormMailEdit = NewEditor(app)
                Dim id As Guid = editor.SrcId
                Member(Of TextBox)(editor, "textTo").Text = "Hanako <hanako@mailmgr.test>"
                Member(Of TextBox)(editor, "textSubject").Text = "Grüße"
                Member(Of RichTextBox)(editor, "richDisplayText").Text = "Schöne Grüße."
                Dim list As ListView = Member(Of ListView)(editor, "listViewPartMessage")
                Dim dropped As DragEventArgs = Drop(NewFile("Büro.txt", "Zimmer 5"))
                Run(editor, "listViewPartMessage_DragEnter", list, dropped)
                Assert.Equal(DragDropEffects.Copy, dropped.Effect)
                Run(editor, "listViewPartMessage_DragDrop", list, dropped)
                Assert.Equal("Büro", list.Items(0).Text)
                Run(editor, "menuMailSaveSend_Click")
                Assert.True(editor.IsDisposed)
                Assert.Empty(app.Messages)

                Dim message As String = Eml(app, id)
                File.WriteAllText("/tmp/eml.txt", message)
                Assert.Contains("Subject: =?utf-8?Q?Gr=C3=BC=C3=9Fe?=", message)
                Assert.Contains("To: Hanako <hanako@mailmgr.test>", message)
                Assert.Contains("Content-Type: text/plain; charset=""utf-8""" & vbCrLf & "Content-Transfer-Encoding: base64", message)
                Assert.Contains(Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("Schöne Grüße.")), message)
                Assert.Contains("name==?utf-8?B?" & Convert.ToBase64String(Text.Encoding.UTF8.GetBytes("""Büro.txt""")), message)
                Assert.Contains("Content-Transfer-Encoding: quoted-printable" & vbCrLf & vbCrLf & "Zimmer 5", message)
                Assert.True(File.Exists(app.Folder & "/Cache/" & id.ToString() & ".eml"))

                Dim md1 As DataRow = Row("md1tbl", id)
                Assert.Equal("Grüße", md1("md1_subject"))
                Assert.Equal(AppSystemNodeId.Send, md1("md1_nodeid"))
                Assert.Equal(True, md1("md1_permitsend"))
                Assert.Equal(True, md1("md1_attachment"))
                Dim md2 As DataRow = Row("md2tbl", id)
                Assert.Equal("Büro.txt", md2("md2_filename"))
                Assert.Contains("Schöne Grüße.", CStr(md2("md2_text")))

                Dim sendList As ListView = ReceiveSendTests.ShowFolder(app, AppSystemNodeId.Send)
                Assert.Equal(1, sendList.Items.Count)
                Assert.Equal("Grüße", sendList.Items(0).SubItems(1).Text)
            End Using
        End Sub

    End Class

End Namespace
