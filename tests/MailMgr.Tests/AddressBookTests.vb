Imports System.Windows.Forms
Imports Telsano.Data
Imports Telsano.Setting
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>The address book and its edit dialog, opened from the main window.</summary>
    Public Class AddressBookTests
        Implements IDisposable

        ''' <summary>
        ''' xUnit makes a new instance of the class for each test and disposes it afterwards, so
        ''' this runs after every test, passed or failed, before the next one looks for open
        ''' windows.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            EditorTests.DisposeLeftWindows()
        End Sub

        ''' <summary>
        ''' The main window's Tools handler opens the book, and RunOn's pump gives it time to show;
        ''' OpenForm then returns the first open FormAddressBook, or Nothing if none was opened.
        ''' </summary>
        Private Shared Function OpenBook(ByVal app As AppSession) As FormAddressBook
            app.Run("menuToolAddressBook_Click")
            Return AppSession.OpenForm(Of FormAddressBook)()
        End Function

        ''' <summary>
        ''' With no arguments the private handler gets Nothing and EventArgs.Empty, as a menu click
        ''' would give it.
        ''' </summary>
        Private Shared Function Run(ByVal book As Form, ByVal name As String, ByVal ParamArray args() As Object) As Object
            Return EditorTests.Run(book, name, args)
        End Function

        ''' <summary>The address book's rows as name=email, in the data file's order by name.</summary>
        Private Shared Function Rows() As String()
            ' A fresh reader on the data file shows what the book actually wrote, not what its
            ' list displays; sorting by adr_name puts an empty name before any other, which is why
            ' the unnamed entry comes first in the expected arrays.
            Dim adr As New AwDbExData(AppCommon.DataFileName, "adrtbl")
            adr.Fill("SELECT * FROM adrtbl ORDER BY adr_name")
            Return adr.Table.Rows.Cast(Of DataRow)().Select(Function(r) r("adr_name").ToString() & "=" & r("adr_email").ToString()).ToArray()
        End Function

        Private Shared Function Shown(ByVal book As FormAddressBook) As String()
            ' Subitems 1 and 2 hold name and address, joined the same way as in Rows, so the two
            ' arrays compare directly when the list keeps the data file's order.
            Return Member(Of ListView)(book, "listViewAddress").Items.Cast(Of ListViewItem)() _
                .Select(Function(i) i.SubItems(1).Text & "=" & i.SubItems(2).Text).ToArray()
        End Function

        Private Shared Sub SelectOnly(ByVal book As FormAddressBook, ByVal ParamArray indices() As Integer)
            Dim list As ListView = Member(Of ListView)(book, "listViewAddress")
            ' Every item is set, not only the listed ones, so a selection left by an earlier step
            ' never carries into the next command; an index past the end is simply never matched.
            For i As Integer = 0 To list.Items.Count - 1
                list.Items(i).Selected = indices.Contains(i)
            Next
        End Sub

        ''' <summary>Answers the next address dialog: with a name and address and OK, or Cancel when name is Nothing.</summary>
        Private Shared Sub AnswerAddressDialog(ByVal app As AppSession, ByVal name As String, ByVal email As String, Optional ByVal shown As List(Of String) = Nothing)
            ' The handler clears OnDialog before anything else, so it answers one dialog only;
            ' AppSession's timer calls it on a tick while the modal dialog is visible, and any
            ' dialog after that is cancelled by AppSession.
            app.OnDialog = Sub(f As Form)
                               app.OnDialog = Nothing
                               ' The fields are recorded before they are overwritten, which is how
                               ' the edit test sees what the dialog was filled with.
                               If shown IsNot Nothing Then shown.Add(Member(Of TextBox)(f, "textFn").Text & "=" & Member(Of TextBox)(f, "textEmail").Text)
                               ' Only Nothing cancels; an empty string takes the OK path and is
                               ' stored as an empty name.
                               If name Is Nothing Then
                                   Member(Of Button)(f, "buttonCancel").PerformClick()
                               Else
                                   Member(Of TextBox)(f, "textFn").Text = name
                                   Member(Of TextBox)(f, "textEmail").Text = email
                                   Member(Of Button)(f, "buttonOK").PerformClick()
                               End If
                           End Sub
        End Sub

        <Fact>
        Public Sub AddressesAreAddedEditedAndDeleted()
            Using app As New AppSession()
                Dim book As FormAddressBook = OpenBook(app)
                AnswerAddressDialog(app, "Hanako", "hanako@mailmgr.test")
                Run(book, "menuAddressAdd_Click")
                ' An empty name is kept empty.
                AnswerAddressDialog(app, "", "anon@mailmgr.test")
                Run(book, "menuAddressAdd_Click")
                ' Cancel leaves the table unchanged, so the two rows asserted next come from the
                ' two OK answers only.
                AnswerAddressDialog(app, Nothing, Nothing)
                Run(book, "menuAddressAdd_Click")
                Assert.Equal(New String() {"=anon@mailmgr.test", "Hanako=hanako@mailmgr.test"}, Rows())
                Assert.Equal(Rows(), Shown(book))

                Dim shownInDialog As New List(Of String)
                ' Index 1 is the named entry, because the list is in the same order as Rows.
                SelectOnly(book, 1)
                AnswerAddressDialog(app, "Hanako Sato", "sato@mailmgr.test", shownInDialog)
                Run(book, "menuAddressEdit_Click")
                ' Exactly one string means the dialog opened once, filled with the selected entry
                ' before the new values went in.
                Assert.Equal(New String() {"Hanako=hanako@mailmgr.test"}, shownInDialog.ToArray())
                Assert.Equal(New String() {"=anon@mailmgr.test", "Hanako Sato=sato@mailmgr.test"}, Rows())

                SelectOnly(book, 0)
                ' No to the confirmation keeps the row; the selection of index 0 stays for the
                ' next delete.
                app.Answers.Enqueue(DialogResult.No)
                Run(book, "menuAddressDelete_Click")
                Assert.Equal(2, Rows().Length)
                ' Nothing is queued now, so AppSession answers Yes and the unnamed entry goes.
                Run(book, "menuAddressDelete_Click")
                Assert.Equal(New String() {"Hanako Sato=sato@mailmgr.test"}, Rows())
                Assert.Equal(Rows(), Shown(book))
                Assert.Equal(New String() {"Do you allow delete?    ", "Do you allow delete?    "}, app.Messages.ToArray())
                book.Close()
            End Using
        End Sub

        <Fact>
        Public Sub SelectedAddressesAreCopiedRemovedAndInputToANewMail()
            Using app As New AppSession()
                ' Added before the book opens, so it loads them into its list.
                EditorTests.AddAddresses("Hanako", "hanako@mailmgr.test", "Jiro", "jiro@mailmgr.test", "", "anon@mailmgr.test")
                Dim book As FormAddressBook = OpenBook(app)
                Assert.Equal(New String() {"=anon@mailmgr.test", "Hanako=hanako@mailmgr.test", "Jiro=jiro@mailmgr.test"}, Shown(book))
                SelectOnly(book, 0, 1)
                ' Menu and button are two ways to the same To list; both add entries 0 and 1.
                Run(book, "menuAddressTo_Click")
                Run(book, "buttonTo_Click")
                SelectOnly(book, 2)
                Run(book, "menuAddressCc_Click")
                ' Style 2 applies to the adds that follow, so Bcc gets bare addresses: entry 2,
                ' still selected, then entry 1.
                Member(Of RadioButton)(book, "radioStyle2").Checked = True
                Run(book, "menuAddressBcc_Click")
                SelectOnly(book, 1)
                Run(book, "buttonBcc_Click")
                ' A name is quoted in style 1, an empty one leaves the bare address; the same entry is not added twice.
                Assert.Equal("anon@mailmgr.test, ""Hanako"" <hanako@mailmgr.test>", book.To)
                Assert.Equal("""Jiro"" <jiro@mailmgr.test>", book.Cc)
                ' Bcc keeps the order of adding, the third entry before the second, not the list's
                ' order.
                Assert.Equal("jiro@mailmgr.test, hanako@mailmgr.test", book.Bcc)

                Dim bcc As ListBox = Member(Of ListBox)(book, "listBoxBcc")
                ' Deleting at index 0 of the list box removes the first Bcc entry, and Bcc follows
                ' the list box.
                bcc.SelectedIndex = 0
                Run(book, "listBoxBcc_KeyDown", bcc, New KeyEventArgs(Keys.Delete))
                Assert.Equal("hanako@mailmgr.test", book.Bcc)

                Run(book, "menuAddressInput_Click")
                Dim editor As FormMailEdit = AppSession.OpenForm(Of FormMailEdit)()
                Assert.Equal(book.To, editor.To)
                Assert.Equal(book.Cc, editor.Cc)
                Assert.Equal("hanako@mailmgr.test", editor.Bcc)
                book.Close()
                app.Answers.Enqueue(DialogResult.No)
                editor.Close()
            End Using
        End Sub

        <Fact>
        Public Sub VCardsRoundTripBehindTheGate()
            ' The folder outlives the first session; the second starts on a new, empty data file,
            ' so everything it holds afterwards came from the import.
            Dim folder As String = NewFolder()
            Using app As New AppSession()
                EditorTests.AddAddresses("Hanako", "hanako@mailmgr.test", "Jiro", "jiro@mailmgr.test")
                Dim book As FormAddressBook = OpenBook(app)
                ' The export menu is disabled, yet calling its handler directly still exports.
                Assert.False(Member(Of MenuItem)(book, "menuFileExport").Enabled)
                SelectOnly(book, 0, 1)
                Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", folder)
                ' The variable is cleared in Finally, so a failing export cannot leave it set for
                ' later tests; the export is expected to write into this folder.
                Try
                    Run(book, "menuFileExport_Click")
                Finally
                    Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", Nothing)
                End Try
                Assert.Equal(New String() {"Selected addresses are exported.    ", "Completed the export.    "}, app.Messages.ToArray())
                ' One file per selected entry, named after the entry; its lines are joined with |
                ' so the whole card is checked in one comparison.
                Assert.Equal("BEGIN:VCARD|VERSION:3.0|FN:Hanako|N:Hanako;|EMAIL;TYPE=INTERNET,PREF:hanako@mailmgr.test|END:VCARD", _
                             String.Join("|", File.ReadAllLines(folder & "/Hanako.vcf")))
                book.Close()
            End Using
            ' A file of another program may hold several cards.
            File.WriteAllText(folder & "/More.vcf", "BEGIN:VCARD|FN:Saburo|EMAIL:saburo@mailmgr.test|END:VCARD|BEGIN:VCARD|FN:Shiro|EMAIL:shiro@mailmgr.test|END:VCARD|".Replace("|", vbCrLf))
            Using app As New AppSession()
                Dim book As FormAddressBook = OpenBook(app)
                Assert.False(Member(Of MenuItem)(book, "menuFileImport").Enabled)
                EditorTests.AnswerNextFileDialog(app, folder & "/Hanako.vcf", folder & "/Jiro.vcf", folder & "/More.vcf")
                Run(book, "menuFileImport_Click")
                Assert.Equal(New String() {"Completed the import.    "}, app.Messages.ToArray())
                ' Four rows: one card from each exported file and two from the other program's
                ' file, which has no VERSION line.
                Assert.Equal(New String() {"Hanako=hanako@mailmgr.test", "Jiro=jiro@mailmgr.test", "Saburo=saburo@mailmgr.test", "Shiro=shiro@mailmgr.test"}, Rows())
                Assert.Equal(Rows(), Shown(book))
                book.Close()
            End Using
        End Sub

        <Fact>
        Public Sub ColumnSortStartsBehindTheGate()
            Using app As New AppSession()
                EditorTests.AddAddresses("Akiko", "zz@mailmgr.test", "Jiro", "aa@mailmgr.test", "Hanako", "mm@mailmgr.test")
                Dim book As FormAddressBook = OpenBook(app)
                Dim list As ListView = Member(Of ListView)(book, "listViewAddress")
                ' The header is not clickable, so only a direct call reaches the sort.
                Assert.Equal(ColumnHeaderStyle.Nonclickable, list.HeaderStyle)
                ' Column 2 is the address; names and addresses were added in opposite orders, so a
                ' sort by address is told apart from one by name, and the first click sorts
                ' ascending.
                Run(book, "listViewAddress_ColumnClick", list, New ColumnClickEventArgs(2))
                Assert.Equal(New String() {"Jiro=aa@mailmgr.test", "Hanako=mm@mailmgr.test", "Akiko=zz@mailmgr.test"}, Shown(book))
                Run(book, "listViewAddress_ColumnClick", list, New ColumnClickEventArgs(2))
                Assert.Equal(New String() {"Akiko=zz@mailmgr.test", "Hanako=mm@mailmgr.test", "Jiro=aa@mailmgr.test"}, Shown(book))
                book.Close()
            End Using
        End Sub

        <Fact>
        Public Sub ColumnWidthsAndEntryStyleAreKeptInTheIni()
            Using app As New AppSession()
                Dim book As FormAddressBook = OpenBook(app)
                Dim list As ListView = Member(Of ListView)(book, "listViewAddress")
                list.Columns(1).Width = 140
                list.Columns(2).Width = 180
                Member(Of RadioButton)(book, "radioStyle2").Checked = True
                book.Close()
                ' A new AwIni reads the file after the book has closed, so the values are on disk
                ' and not only in memory.
                Dim ini As New AwIni(AppSession.IniFile)
                Assert.Equal("140", ini.GetValue(AppCommon.MAILER_NAME, "AddressBookCol1", ""))
                Assert.Equal("180", ini.GetValue(AppCommon.MAILER_NAME, "AddressBookCol2", ""))
                Assert.Equal("2", ini.GetValue(AppCommon.MAILER_NAME, "AddressBookEntryStyle", ""))

                book = OpenBook(app)
                list = Member(Of ListView)(book, "listViewAddress")
                Assert.Equal(140, list.Columns(1).Width)
                Assert.Equal(180, list.Columns(2).Width)
                Assert.True(Member(Of RadioButton)(book, "radioStyle2").Checked)
                book.Close()
            End Using
        End Sub

    End Class

End Namespace
