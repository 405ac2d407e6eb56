Imports Telsano.Setting
Imports Telsano.Dialup
Imports Telsano.IO

Namespace MailMgr.Tests

    ''' <summary>The program's calls into the Windows DLLs, as the settings, dial-up and export jobs make them.</summary>
    Public Class WindowsCallTests

        ''' <summary>
        ''' One AwIni instance writes and reads in turn, and the test covers overwriting, empty
        ''' values and a long value.
        ''' </summary>
        <Fact>
        Public Sub SettingsAreWrittenAndReadBackFromTheIniFile()
            Dim iniFile As String = NewFolder() & "\MailMgr.ini"
            Dim ini As New AwIni(iniFile)
            ' A key that was never written returns the given default.
            Assert.Equal("dflt", ini.GetValue("MailMgr", "PopServer", "dflt"))
            ini.WriteValue("MailMgr", "PopServer", " pop.mailmgr.test ")
            ini.WriteValue("MailMgr", "SmtpServer", "smtp.mailmgr.test")
            ini.WriteValue("FormMain", "Width", "640")
            ' The second write to PopServer replaces the first, so the value with spaces is never
            ' read back.
            ini.WriteValue("MailMgr", "PopServer", "127.0.0.1")
            ' An empty value is still written as a key: it reads back as "", not the default, and
            ' the file holds "FromName=" followed by a line break.
            ini.WriteValue("MailMgr", "FromName", "")
            Assert.Equal("127.0.0.1", ini.GetValue("MailMgr", "PopServer", ""))
            Assert.Equal("smtp.mailmgr.test", ini.GetValue("MailMgr", "SmtpServer", ""))
            Assert.Equal("640", ini.GetValue("FormMain", "Width", ""))
            Assert.Equal("", ini.GetValue("MailMgr", "FromName", "dflt"))
            Assert.Contains("FromName=" & vbCrLf, File.ReadAllText(iniFile.Replace("\", "/")))
            ' A value longer than the first buffer is read whole.
            ini.WriteValue("MailMgr", "Long", New String("x"c, 300))
            ' A length of 300 shows that the value was not cut off at the buffer size.
            Assert.Equal(300, ini.GetValue("MailMgr", "Long", "").Length)
        End Sub

        <Fact>
        Public Sub DialupDialsOnlyAPhonebookEntry()
            UsePhonebook()
            Dim dialup As New AwDialupLE()
            Assert.Equal(New String() {"Office", "Home"}, dialup.GetEntryNames())
            ' A name outside the phonebook is not dialed and leaves the connection down.
            Assert.False(dialup.ShowInternetDialDialog(IntPtr.Zero, "Nowhere"))
            Assert.False(dialup.Connected)
            ' Home is a phonebook entry, so it connects, and HangUp ends the connection.
            Assert.True(dialup.ShowInternetDialDialog(IntPtr.Zero, "Home"))
            Assert.True(dialup.Connected)
            dialup.HangUp()
            Assert.False(dialup.Connected)
        End Sub

        <Fact>
        Public Sub FolderDialogAnswersTheChosenFolderOrCancel()
            Dim chosen As String = NewFolder()
            Dim dialog As New AwFolderDialog()
            ' With MAILMGR_BROWSE_FOLDER unset, GetDirectory returns "", the cancel answer.
            Assert.Equal("", dialog.GetDirectory("Selection", "Please select a destination folder.", ""))
            Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", chosen)
            Try
                ' The trailing "/" is trimmed because the chosen path may come back with one.
                Assert.Equal(chosen, dialog.GetDirectory("Selection", "Please select a destination folder.", "").TrimEnd("/"c))
            Finally
                ' The variable is cleared in Finally so that later code sees the cancel case
                ' again.
                Environment.SetEnvironmentVariable("MAILMGR_BROWSE_FOLDER", Nothing)
            End Try
        End Sub

    End Class

End Namespace
