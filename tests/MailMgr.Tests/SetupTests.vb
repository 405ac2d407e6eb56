Imports System.Windows.Forms
Imports Telsano.Setting
Imports MailMgr

Namespace MailMgr.Tests

    ''' <summary>Tools > Setup loads every setting from the INI file and writes them back on OK.</summary>
    Public Class SetupTests

        ''' <summary>
        ''' The test makes one OK pass and then one Cancel pass in the same session, so the Cancel
        ''' check compares against the INI file as the OK pass left it.
        ''' </summary>
        <Fact>
        Public Sub SetupLoadsAndSavesEverySettingAndSignature()
            ' UsePhonebook provides the entries Office and Home once per process, so the seeded
            ' ConnectEntryName "Home" is a name the dialog's entry combo can show.
            UsePhonebook()
            ' The account is seeded with an encrypted SMTP password, the entry Home and SMTP auth
            ' on; the asserts after Run check that the dialog shows them decrypted and as set.
            Using app As New AppSession(AppSession.Account("SmtpPassword", AppSession.Encrypted("smtp-pass"), "ConnectEntryName", "Home", "SmtpAuth", "True"))
                Dim loaded As New Dictionary(Of String, String)
                ' The handler gets the Setup form before it closes; it records the loaded values
                ' first, then edits the controls, and setting DialogResult last ends the dialog.
                app.OnDialog = Sub(f)
                                   loaded("pop") = Member(Of TextBox)(f, "textPopPassword").Text
                                   loaded("smtp") = Member(Of TextBox)(f, "textSmtpPassword").Text
                                   loaded("entry") = Member(Of ComboBox)(f, "comboConnectEntry").Text
                                   loaded("auth") = Member(Of CheckBox)(f, "checkSmtpAuth").Checked.ToString()
                                   Member(Of CheckBox)(f, "checkSmtpAuthCramMd5").Checked = True
                                   Member(Of CheckBox)(f, "checkSmtpUser").Checked = True
                                   Member(Of TextBox)(f, "textSmtpUserId").Text = "hanako"
                                   Member(Of TextBox)(f, "textSmtpPassword").Text = "secret2"
                                   Member(Of CheckBox)(f, "checkApop").Checked = True
                                   Member(Of RadioButton)(f, "radioConnectDialup").Checked = True
                                   ' Auto receive and signatures are Professional groups: behind the gate.
                                   loaded("gate") = Member(Of GroupBox)(f, "groupBox3_2").Enabled.ToString() & Member(Of GroupBox)(f, "groupBox5_1").Enabled.ToString()
                                   ' Auto receive is set from code even though its group is
                                   ' disabled; the INI and timer asserts below show that these
                                   ' values are still saved and applied.
                                   Member(Of CheckBox)(f, "checkAutoReceive").Checked = True
                                   ' The interval is in minutes: 5 becomes 5 * 60 * 1000 = 300000
                                   ' on the main window's timer.
                                   Member(Of NumericUpDown)(f, "numericAutoReceiveInterval").Value = 5
                                   ' buttonAdd_Click adds one signature row, and its name
                                   ' "Signature" is read back from sgntbl after OK.
                                   CallPrivate(f, "buttonAdd_Click", Nothing, EventArgs.Empty)
                                   Member(Of TextBox)(f, "textSignatureBody").Text = "-- Taro"
                                   ' Moving focus from the body to the OK button makes the body
                                   ' leave focus, as a user's click on OK would, before the dialog
                                   ' closes.
                                   Member(Of TextBox)(f, "textSignatureBody").Focus()
                                   Member(Of Button)(f, "buttonOk").Focus()
                                   f.DialogResult = DialogResult.OK
                               End Sub
                ' Run calls the main form's menu handler by name; the callback above runs inside
                ' it, and the asserts after it see the state left once it returns.
                app.Run("menuToolSetup_Click")
                ' The POP password must equal the account's MailServers.Password, and the SMTP one
                ' the decrypted "smtp-pass".
                Assert.Equal(MailServers.Password, loaded("pop"))
                Assert.Equal("smtp-pass", loaded("smtp"))
                Assert.Equal("Home", loaded("entry"))
                Assert.Equal("True", loaded("auth"))
                ' The two Enabled values are joined in order, group 3_2 then 5_1, so "FalseFalse"
                ' means both Professional groups are disabled.
                Assert.Equal("FalseFalse", loaded("gate"))

                ' A new AwIni reads the file itself, so these checks see what the dialog wrote.
                Dim ini As New AwIni(AppSession.IniFile)
                Assert.Equal("True", ini.GetValue(AppCommon.MAILER_NAME, "SmtpAuthCramMd5", ""))
                Assert.Equal("hanako", ini.GetValue(AppCommon.MAILER_NAME, "SmtpUserId", ""))
                ' The password is stored in encrypted form, and it is compared with the same
                ' Encrypted call that seeded the account.
                Assert.Equal(AppSession.Encrypted("secret2"), ini.GetValue(AppCommon.MAILER_NAME, "SmtpPassword", ""))
                Assert.Equal("True", ini.GetValue(AppCommon.MAILER_NAME, "ConnectDialup", ""))
                Assert.Equal("5", ini.GetValue(AppCommon.MAILER_NAME, "AutoReceiveInterval", ""))
                ' The main window hands the new values on.
                Dim smtp As Telsano.Mail.AwSmtp = app.Field(Of Telsano.Mail.AwSmtp)("_smtp")
                ' The main window's private SMTP, POP and timer objects carry the new values at
                ' once, without a restart.
                Assert.True(smtp.AuthCramMd5)
                Assert.Equal("hanako", smtp.UserId)
                Assert.True(app.Field(Of Telsano.Mail.AwPop)("_pop").Apop)
                Assert.Equal(5 * 60 * 1000, app.Field(Of Timer)("timerAutoReceive").Interval)
                ' Signatures are kept in the data file, not in the INI.
                Dim sgn As New Telsano.Data.AwDbData(AppCommon.DataFileName)
                Assert.Equal("Signature", sgn.ExecuteScalar("SELECT sgn_name FROM sgntbl", True))

                ' Cancel writes nothing.
                app.OnDialog = Sub(f)
                                   ' This FromName must be discarded, because the dialog ends with
                                   ' Cancel.
                                   Member(Of TextBox)(f, "textFromName").Text = "Someone else"
                                   f.DialogResult = DialogResult.Cancel
                               End Sub
                app.Run("menuToolSetup_Click")
                ' FromName still reads "Taro", the value it had before this pass, so Cancel wrote
                ' nothing.
                Assert.Equal("Taro", ini.GetValue(AppCommon.MAILER_NAME, "FromName", ""))
            End Using
        End Sub

        ''' <summary>
        ''' Delete and keep must act on the signature whose name was typed, even though the combo
        ''' selects nothing after the typing.
        ''' </summary>
        <Fact>
        Public Sub SignatureNamedByTypingIsTheOneDeletedAndKept()
            Using app As New AppSession()
                app.OnDialog = Sub(f)
                                   Dim name As ComboBox = Member(Of ComboBox)(f, "comboSignatureName")
                                   ' A name typed into the box, then focus leaving it: Mono's combo then selects nothing.
                                   Dim type As Action(Of String) = Sub(t)
                                                                       ' Each typed name goes through the inner text box's
                                                                       ' key press, then its text, then the binding's
                                                                       ' write, then the form's Leave handler, in the order
                                                                       ' a user's typing and leaving produce.
                                                                       CallPrivate(Member(Of TextBox)(name, "textbox_ctrl"), "OnKeyPress", New KeyPressEventArgs(t(0)))
                                                                       Member(Of TextBox)(name, "textbox_ctrl").Text = t
                                                                       ' WriteValue puts the combo's text into the bound
                                                                       ' row before the Leave handler runs.
                                                                       name.DataBindings(0).WriteValue()
                                                                       CallPrivate(f, "comboSignatureName_Leave", name, EventArgs.Empty)
                                                                   End Sub
                                   ' The signature controls are on tabPage5.
                                   Member(Of TabControl)(f, "tabControl1").SelectedTab = Member(Of TabPage)(f, "tabPage5")
                                   ' Three adds, then one delete, leave two rows: index 0 keeps
                                   ' "Signature" and index 1 is renamed "Work", which gives the
                                   ' expected list.
                                   For i As Integer = 1 To 3
                                       CallPrivate(f, "buttonAdd_Click", Nothing, EventArgs.Empty)
                                   Next
                                   ' The current row is renamed "Gone" and then deleted, so that
                                   ' name must not remain.
                                   type("Gone")
                                   CallPrivate(f, "buttonDelete_Click", Nothing, EventArgs.Empty)
                                   ' Index 1 is the second of the two rows left after the delete.
                                   name.SelectedIndex = 1
                                   type("Work")
                                   f.DialogResult = DialogResult.OK
                               End Sub
                app.Run("menuToolSetup_Click")
                Assert.Equal(New String() {"Signature", "Work"}, AppCommon.DvSgn.Cast(Of DataRowView)().Select(Function(r) CStr(r("sgn_name"))).ToArray())
                ' SgnIndex "1" is the saved selection, the row renamed "Work".
                Assert.Equal("1", New AwIni(AppSession.IniFile).GetValue(AppCommon.MAILER_NAME, "SgnIndex", ""))
            End Using
        End Sub

    End Class

End Namespace
