' Settings dialog for the mail program. On Load it fills each control from the stored settings
' read through AwIni under Application.ProductName; both passwords are Base64 decoded and
' decrypted with AwCryptogram, the combos get fixed item lists, and the signature controls are
' bound to AppCommon.DvSgn through _bmb. When the form closes with DialogResult.OK, each control
' value is copied into AppCommon, written back the same way with passwords encrypted, and the
' AppCommon Setup* methods and the signature table save run; any other result rejects the
' signature table changes. The event handlers keep panels enabled in step with their checkboxes,
' clamp the numeric boxes and redo the language state. Combo items must be added before stored
' indexes are applied, because every index is a position in those lists.
Imports System.Text

Imports Telsano.Setting
Imports Telsano.Utility

Namespace MailMgr
Public Class FormDlgSetup

    ' Binding manager of AppCommon.DvSgn, shared by the signature name combo and body text.
    Private _bmb As BindingManagerBase

    ''' <summary>
    ''' InitializeComponent must run first, since the Load handler and every helper here read and
    ''' set the designer controls.
    ''' </summary>
    Public Sub New()
        ' Windows フォーム デザイナー サポートに必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しを行ってください。
    End Sub

    ''' <summary>
    ''' Called after the bindings are set in Load and after each Add or Delete, because the row
    ''' count is what decides the state.
    ''' </summary>
    Private Sub setupControlStateSignature()
        ' The signature fields and Delete are usable only while at least one signature exists.
        If 0 < AppCommon.DvSgn.Count Then
            Me.panelSignature.Enabled = True
        Else
            Me.panelSignature.Enabled = False
        End If
        ' Delete follows the panel, so it is disabled exactly when there is no row to delete.
        Me.buttonDelete.Enabled = Me.panelSignature.Enabled
    End Sub

    ''' <summary>
    ''' Works from the position of comboLanguage. The first item (Default) fixes us-ascii and 7bit.
    ''' The last item (Others) lets the user edit both. Any named charset in between copies its name
    ''' into textCharset and picks an encoding. Runs from Load and on every SelectedIndexChanged.
    ''' </summary>
    Private Sub setupControlStateLanguage()
        Dim ini As New AwIni

        If Me.comboLanguage.SelectedIndex = 0 Then
            Me.textCharset.Enabled = False
            Me.comboContentTransferEncoding.Enabled = False
            Me.textCharset.Text = "us-ascii"
            ' Index 0 is 7bit in the encoding list filled by Load.
            Me.comboContentTransferEncoding.SelectedIndex = 0
        ElseIf Me.comboLanguage.SelectedIndex = Me.comboLanguage.Items.Count - 1 Then
            Me.textCharset.Enabled = True
            Me.comboContentTransferEncoding.Enabled = True

            ' Charsetの初期化
            If Me.textCharset.Text = "" Then
                Me.textCharset.Text = ini.GetValue(Application.ProductName, "Charset", "us-ascii")
            End If

            ' ContentTransferEncodingの初期化
            If Me.comboContentTransferEncoding.SelectedIndex < 0 Then
                Try
                    Me.comboContentTransferEncoding.SelectedIndex = _
                    Integer.Parse(ini.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"))
                Catch
                    Me.comboContentTransferEncoding.SelectedIndex = 0
                End Try
            End If
        Else
            ' Also reached when nothing is selected (index -1). The combo Text then decides, and
            ' text that matches no name falls to Case Else.
            Me.textCharset.Enabled = False
            Me.comboContentTransferEncoding.Enabled = False

            Dim charsetString As String = comboLanguage.Text()

            Me.textCharset.Text = charsetString

            ' Maps the charset to a position in the encoding list: us-ascii, iso-2022-jp and utf-7
            ' get 0 (7bit), iso-8859-1 and iso-8859-2 get 3 (quoted-printable), utf-8 gets 1
            ' (8bit).
            Select Case charsetString
                Case "us-ascii"
                    Me.comboContentTransferEncoding.SelectedIndex = 0
                    Exit Select
                Case "iso-8859-1", "iso-8859-2"
                    Me.comboContentTransferEncoding.SelectedIndex = 3
                    Exit Select
                Case "iso-2022-jp", "utf-7"
                    Me.comboContentTransferEncoding.SelectedIndex = 0
                    Exit Select
                Case "utf-8"
                    Me.comboContentTransferEncoding.SelectedIndex = 1
                    Exit Select
                Case Else
                    Me.comboContentTransferEncoding.SelectedIndex = 0
                    Exit Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Any edition other than "Professional Edition" loses three groups, and "Light Edition" loses
    ''' three more. Add and Delete call it after setupControlStateSignature, so the edition limits
    ''' are applied last.
    ''' </summary>
    Private Sub setupControlStateForCurrentEdition()
        If Not AppValue.EditionName = "Professional Edition" Then
            Me.groupBox3_2.Enabled = False
            Me.groupBox4_3.Enabled = False
            Me.groupBox5_1.Enabled = False

            If AppValue.EditionName = "Light Edition" Then
                Me.groupBox1_3.Enabled = False
                Me.groupBox2_1.Enabled = False
                Me.groupBox3_1.Enabled = False
            End If
        End If
    End Sub

    Private Sub FormDlgSetup_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim ini As New AwIni

        ' [Basic Settings] - [User]
        Me.textFromName.Text = ini.GetValue(Application.ProductName, "FromName", "")
        Me.textFromAddress.Text = ini.GetValue(Application.ProductName, "FromAddress", "")
        ' [Basic Settings] - [Server]
        Me.textPopServer.Text = ini.GetValue(Application.ProductName, "PopServer", "")
        Me.textSmtpServer.Text = ini.GetValue(Application.ProductName, "SmtpServer", "")
        Me.textPopUserId.Text = ini.GetValue(Application.ProductName, "PopUserId", "")

        Dim tempString As String = ""
        Dim encryptedCommonData() As Byte
        Dim decryptedCommonData() As Byte

        ' The stored password is Base64 text of the encrypted UTF-16 bytes, which is the reverse
        ' of the encoding done in FormClosing.
        Dim cryptogramString As String = ini.GetValue(Application.ProductName, "PopPassword", "")

        ' A failure in Base64 decoding, decryption or text decoding is swallowed and leaves the
        ' password box empty, so a damaged value never stops the dialog from opening.
        Try
            encryptedCommonData = Convert.FromBase64String(cryptogramString)
            decryptedCommonData = AwCryptogram.Decrypt(encryptedCommonData, AppCommon.CryptogramKey)
            tempString = System.Text.Encoding.Unicode.GetString(decryptedCommonData)
        Catch
        End Try

        Me.textPopPassword.Text = tempString

        ' [Basic Settings] - [Connection Method]
        Try
            ' Boolean.Parse accepts the "True"/"False" text that Boolean.ToString writes on close.
            ' If parsing fails, neither radio button changes and the designer state stays.
            Me.radioConnectDialup.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "ConnectDialup", "False"))
            Me.radioConnectLan.Checked = Not Me.radioConnectDialup.Checked
        Catch
        End Try

        ' GetEntryNames returns Nothing when the phonebook cannot be read, and the list stays empty.
        Dim entryNames() As String = New Telsano.Dialup.AwDialupLE().GetEntryNames()
        If entryNames IsNot Nothing Then
            Me.comboConnectEntry.Items.AddRange(entryNames)
            ' A saved name that is no longer in the phonebook leaves the combo unselected.
            Me.comboConnectEntry.SelectedIndex = _
            Me.comboConnectEntry.Items.IndexOf(ini.GetValue(Application.ProductName, "ConnectEntryName", ""))
        End If

        ' [Send] - [Authentication Method]
        Try
            ' All six checkboxes share one Try. A value that fails to parse skips the rest.
            Me.checkPopBeforeSmtp.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "PopBeforSmtp", "False"))
            ' Setting Checked raises CheckedChanged only when the value changes, so when the
            ' stored value equals the designer value, the panel keeps its designer enabled state.
            Me.checkSmtpAuth.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuth", "False"))
            Me.checkSmtpAuthCramMd5.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthCramMd5", "False"))
            Me.checkSmtpAuthLogin.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthLogin", "False"))
            Me.checkSmtpAuthPlain.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpAuthPlain", "False"))
            Me.checkSmtpUser.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "SmtpUser", "False"))
        Catch
        End Try
        Me.textSmtpUserId.Text = ini.GetValue(Application.ProductName, "SmtpUserId", "")

        ' The SMTP password is stored like the POP one, and any failure also leaves it empty.
        tempString = ""
        cryptogramString = ini.GetValue(Application.ProductName, "SmtpPassword", "")
        Try
            encryptedCommonData = Convert.FromBase64String(cryptogramString)
            decryptedCommonData = AwCryptogram.Decrypt(encryptedCommonData, AppCommon.CryptogramKey)
            tempString = System.Text.Encoding.Unicode.GetString(decryptedCommonData)
        Catch
        End Try

        Me.textSmtpPassword.Text = tempString

        ' [Receive] - [Authentication Method]
        Try
            Me.checkApop.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "Apop", "False"))
        Catch
        End Try

        ' [Receive] - [Automatic Receiving]
        Try
            ' One Try for the group. A bad value, or an interval outside 1..60, skips the rest.
            Me.checkAutoReceive.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceive", "False"))
            Me.numericAutoReceiveInterval.Value = Decimal.Parse(ini.GetValue(Application.ProductName, "AutoReceiveInterval", "10"))
            Me.checkAutoReceiveDialog.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceiveDialog", "False"))
            Me.checkAutoReceiveSound.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "AutoReceiveSound", "False"))
        Catch
        End Try

        Try
            Me.checkLeaveMessage.Checked = Boolean.Parse(ini.GetValue(Application.ProductName, "LeaveMessage", "False"))
        Catch
        End Try

        ' The order is significant: setupControlStateLanguage treats index 0 and the last index
        ' specially, and LanguageIndex is stored as a position in this list.
        Me.comboLanguage.Items.Add("Default")
        Me.comboLanguage.Items.Add("us-ascii")
        Me.comboLanguage.Items.Add("iso-8859-1")
        Me.comboLanguage.Items.Add("iso-8859-2")
        Me.comboLanguage.Items.Add("iso-2022-jp")
        Me.comboLanguage.Items.Add("utf-7")
        Me.comboLanguage.Items.Add("utf-8")
        Me.comboLanguage.Items.Add("Others")

        ' setupControlStateLanguage and the stored ContentTransferEncodingIndex refer to these
        ' positions: 0 7bit, 1 8bit, 2 base64, 3 quoted-printable.
        Me.comboContentTransferEncoding.Items.Add("7bit")
        Me.comboContentTransferEncoding.Items.Add("8bit")
        Me.comboContentTransferEncoding.Items.Add("base64")
        Me.comboContentTransferEncoding.Items.Add("quoted-printable")

        ' [Mail Creation] - [Language]
        Try
            ' When the index changes, this assignment already raises SelectedIndexChanged.
            ' Unparsable text or an out-of-range index throws, is caught, and leaves nothing
            ' selected.
            Me.comboLanguage.SelectedIndex = _
            Integer.Parse(ini.GetValue(Application.ProductName, "LanguageIndex", "0"))
        Catch
        End Try
        ' Also runs when the stored index left nothing selected, so the charset and encoding
        ' controls are always set up.
        Me.setupControlStateLanguage()

        Me.comboFieldEncoding.Items.Add("Default")
        Me.comboFieldEncoding.Items.Add("B Encoding")
        Me.comboFieldEncoding.Items.Add("Q Encoding")

        Me.comboParameterEncoding.Items.Add("Default")
        Me.comboParameterEncoding.Items.Add("B Encoding")
        Me.comboParameterEncoding.Items.Add("Q Encoding")
        Me.comboParameterEncoding.Items.Add("RFC2231")

        Me.comboAttachmentEncoding.Items.Add("Default")
        Me.comboAttachmentEncoding.Items.Add("Base64")
        Me.comboAttachmentEncoding.Items.Add("Quoted-Printable")

        ' [Mail Creation] - [Encoding Method]
        Try
            ' The three indexes share one Try, so a bad field index also leaves the parameter and
            ' attachment combos unset.
            Me.comboFieldEncoding.SelectedIndex = _
            Integer.Parse(ini.GetValue(Application.ProductName, "FieldEncodingIndex", "0"))
            Me.comboParameterEncoding.SelectedIndex = _
            Integer.Parse(ini.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"))
            Me.comboAttachmentEncoding.SelectedIndex = _
            Integer.Parse(ini.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"))
        Catch
        End Try

        ' [Mail Creation] - [Adjustment]
        Try
            ' A value that does not parse or is outside the designer range of 10 to 255 keeps 70.
            Me.numericAdjustLen.Value = Integer.Parse(ini.GetValue(Application.ProductName, "AdjustLen", AppCommon.ADJUST_DEFAULT_LEN.ToString()))
        Catch
        End Try

        ' [Signature]
        ' The combo lists the rows of AppCommon.DvSgn by name, and its text and the body text are
        ' bound to the current row, so edits go straight into the table.
        Me._bmb = Me.BindingContext(AppCommon.DvSgn)
        ' The combo and the body box share BindingContext(AppCommon.DvSgn), so _bmb.Position, the
        ' combo selection and the shown body always refer to the same row.
        Me.comboSignatureName.DataSource = AppCommon.DvSgn
        Me.comboSignatureName.DisplayMember = "sgn_name"
        ' Binding the combo Text to sgn_name means that typing in the combo renames the current
        ' row once the edit is committed.
        Me.comboSignatureName.DataBindings.Add("Text", AppCommon.DvSgn, "sgn_name")
        Me.textSignatureBody.DataBindings.Add("Text", AppCommon.DvSgn, "sgn_body")
        Try
            ' Selecting an index moves _bmb.Position. An unparsable or out-of-range stored index
            ' is caught, and the position stays where binding put it.
            Me.comboSignatureName.SelectedIndex = _
            Integer.Parse(ini.GetValue(Application.ProductName, "SgnIndex", "0"))
        Catch
        End Try
        Me.setupControlStateSignature()

        ' Editionごとのコントロール状態の設定(課金対象項目等の入力不可化)
        Me.setupControlStateForCurrentEdition()
    End Sub

    ''' <summary>
    ''' Runs for every close, but only an OK result writes anything. Each section first sets the
    ''' AppCommon field and then writes the same value to the settings store.
    ''' </summary>
    Private Sub FormDlgSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim ini As New AwIni
        Dim cryptogramString As String

        If Me.DialogResult = DialogResult.OK Then
            ' [Basic Settings] - [User]
            AppCommon.FromName = Me.textFromName.Text
            AppCommon.FromAddress = Me.textFromAddress.Text
            ini.WriteValue(Application.ProductName, "FromName", AppCommon.FromName)
            ini.WriteValue(Application.ProductName, "FromAddress", AppCommon.FromAddress)
            ' [Basic Settings] - [Server]
            AppCommon.PopServer = Me.textPopServer.Text
            AppCommon.SmtpServer = Me.textSmtpServer.Text
            AppCommon.PopUserId = Me.textPopUserId.Text
            ' AppCommon keeps the password as plain text, and only the stored copy is encrypted.
            AppCommon.PopPassword = Me.textPopPassword.Text
            ini.WriteValue(Application.ProductName, "PopServer", AppCommon.PopServer)
            ini.WriteValue(Application.ProductName, "SmtpServer", AppCommon.SmtpServer)
            ini.WriteValue(Application.ProductName, "PopUserId", AppCommon.PopUserId)

            Dim decryptedCommonData() As Byte
            Dim encryptedCommonData() As Byte
            ' The password is turned into UTF-16 bytes, encrypted with AppCommon.CryptogramKey and
            ' then Base64 encoded, so it can be stored as text that Load can reverse.
            decryptedCommonData = Encoding.Unicode.GetBytes(AppCommon.PopPassword)
            encryptedCommonData = AwCryptogram.Encrypt(decryptedCommonData, AppCommon.CryptogramKey)
            cryptogramString = Convert.ToBase64String(encryptedCommonData)

            ini.WriteValue(Application.ProductName, "PopPassword", cryptogramString)
            ' [Basic Settings] - [Connection Method]
            AppCommon.ConnectDialup = Me.radioConnectDialup.Checked
            ' The entry is stored by its name rather than by index, and Load finds the name again
            ' with IndexOf.
            AppCommon.ConnectEntryName = Me.comboConnectEntry.Text
            ini.WriteValue(Application.ProductName, "ConnectDialup", AppCommon.ConnectDialup.ToString())
            ini.WriteValue(Application.ProductName, "ConnectEntryName", AppCommon.ConnectEntryName)

            ' [Send] - [Authentication Method]
            AppCommon.PopBeforSmtp = Me.checkPopBeforeSmtp.Checked
            AppCommon.SmtpAuth = Me.checkSmtpAuth.Checked
            AppCommon.SmtpAuthCramMd5 = Me.checkSmtpAuthCramMd5.Checked
            AppCommon.SmtpAuthLogin = Me.checkSmtpAuthLogin.Checked
            AppCommon.SmtpAuthPlain = Me.checkSmtpAuthPlain.Checked
            AppCommon.SmtpUser = Me.checkSmtpUser.Checked
            AppCommon.SmtpUserId = Me.textSmtpUserId.Text
            AppCommon.SmtpPassword = Me.textSmtpPassword.Text
            ini.WriteValue(Application.ProductName, "PopBeforSmtp", AppCommon.PopBeforSmtp.ToString())
            ini.WriteValue(Application.ProductName, "SmtpAuth", AppCommon.SmtpAuth.ToString())
            ini.WriteValue(Application.ProductName, "SmtpAuthCramMd5", AppCommon.SmtpAuthCramMd5.ToString())
            ini.WriteValue(Application.ProductName, "SmtpAuthLogin", AppCommon.SmtpAuthLogin.ToString())
            ini.WriteValue(Application.ProductName, "SmtpAuthPlain", AppCommon.SmtpAuthPlain.ToString())
            ini.WriteValue(Application.ProductName, "SmtpUser", AppCommon.SmtpUser.ToString())
            ini.WriteValue(Application.ProductName, "SmtpUserId", AppCommon.SmtpUserId)

            ' The SMTP password is encrypted and Base64 encoded like the POP one.
            decryptedCommonData = Encoding.Unicode.GetBytes(AppCommon.SmtpPassword)
            encryptedCommonData = AwCryptogram.Encrypt(decryptedCommonData, AppCommon.CryptogramKey)
            cryptogramString = Convert.ToBase64String(encryptedCommonData)

            ini.WriteValue(Application.ProductName, "SmtpPassword", cryptogramString)
            ' [Receive] - [Authentication Method]
            AppCommon.Apop = Me.checkApop.Checked
            ini.WriteValue(Application.ProductName, "Apop", AppCommon.Apop.ToString())
            ' [Receive] - [Automatic Receiving]
            AppCommon.AutoReceive = Me.checkAutoReceive.Checked
            ' CInt rounds any fraction to the nearest whole number, with ties going to the even
            ' one, so 2.5 becomes 2.
            AppCommon.AutoReceiveInterval = CInt(Me.numericAutoReceiveInterval.Value)
            AppCommon.AutoReceiveDialog = Me.checkAutoReceiveDialog.Checked
            AppCommon.AutoReceiveSound = Me.checkAutoReceiveSound.Checked
            ini.WriteValue(Application.ProductName, "AutoReceive", AppCommon.AutoReceive.ToString())
            ini.WriteValue(Application.ProductName, "AutoReceiveInterval", AppCommon.AutoReceiveInterval.ToString())
            ini.WriteValue(Application.ProductName, "AutoReceiveDialog", AppCommon.AutoReceiveDialog.ToString())
            ini.WriteValue(Application.ProductName, "AutoReceiveSound", AppCommon.AutoReceiveSound.ToString())
            ' [Receive] - [Others]
            AppCommon.LeaveMessage = Me.checkLeaveMessage.Checked
            ini.WriteValue(Application.ProductName, "LeaveMessage", AppCommon.LeaveMessage.ToString())

            ' [Mail Creation] - [Language]
            AppCommon.LanguageIndex = Me.comboLanguage.SelectedIndex
            AppCommon.Charset = Me.textCharset.Text
            AppCommon.ContentTransferEncodingIndex = Me.comboContentTransferEncoding.SelectedIndex
            ini.WriteValue(Application.ProductName, "LanguageIndex", AppCommon.LanguageIndex.ToString())
            ini.WriteValue(Application.ProductName, "Charset", AppCommon.Charset)
            ini.WriteValue(Application.ProductName, "ContentTransferEncodingIndex", AppCommon.ContentTransferEncodingIndex.ToString())
            ' Called only after LanguageIndex, Charset and ContentTransferEncodingIndex have all
            ' been assigned above.
            AppCommon.SetupCurrentEncoding()

            ' [Mail Creation] - [Encoding Method]
            AppCommon.FieldEncodingIndex = Me.comboFieldEncoding.SelectedIndex
            AppCommon.ParameterEncodingIndex = Me.comboParameterEncoding.SelectedIndex
            AppCommon.AttachmentEncodingIndex = Me.comboAttachmentEncoding.SelectedIndex
            ini.WriteValue(Application.ProductName, "FieldEncodingIndex", AppCommon.FieldEncodingIndex.ToString())
            ini.WriteValue(Application.ProductName, "ParameterEncodingIndex", AppCommon.ParameterEncodingIndex.ToString())
            ini.WriteValue(Application.ProductName, "AttachmentEncodingIndex", AppCommon.AttachmentEncodingIndex.ToString())
            ' Each Setup call follows the assignment of all three encoding indexes.
            AppCommon.SetupFieldEncoding()
            AppCommon.SetupParameterEncoding()
            AppCommon.SetupAttachmentEncoding()

            ' [Mail Creation] - [Adjustment]
            AppCommon.AdjustLen = CInt(Me.numericAdjustLen.Value)
            ini.WriteValue(Application.ProductName, "AdjustLen", AppCommon.AdjustLen.ToString())

            ' [Signature]
            ' With no signature selected the index is stored as 0.
            AppCommon.SgnIndex = Me._bmb.Position
            If AppCommon.SgnIndex < 0 Then
                AppCommon.SgnIndex = 0
            End If
            ini.WriteValue(Application.ProductName, "SgnIndex", AppCommon.SgnIndex.ToString())
            ' The pending edit of the current row is committed before the table is saved to the
            ' data file.
            Me._bmb.EndCurrentEdit()
            ' Update comes after EndCurrentEdit, so a name or body still being edited is included
            ' in the save.
            AppCommon.DbExDataSgn.Update()
        Else
            ' Signatures added, deleted or edited in this dialog are dropped from the table.
            AppCommon.DvSgn.Table.RejectChanges()
        End If
    End Sub

    ''' <summary>
    ''' The three CheckedChanged handlers each tie a panel's Enabled to its checkbox, and they also
    ''' run when Load sets Checked to a different value.
    ''' </summary>
    Private Sub checkSmtpAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSmtpAuth.CheckedChanged
        Me.panelSmtpAuth.Enabled = Me.checkSmtpAuth.Checked
    End Sub

    Private Sub checkSmtpUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSmtpUser.CheckedChanged
        Me.panelSmtpUser.Enabled = Me.checkSmtpUser.Checked
    End Sub

    Private Sub checkAutoReceive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkAutoReceive.CheckedChanged
        Me.panelAutoReceive.Enabled = Me.checkAutoReceive.Checked
    End Sub

    ''' <summary>
    ''' Forces the interval into Minimum..Maximum (1..60) when focus leaves the box.
    ''' </summary>
    Private Sub numericAutoReceiveInterval_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericAutoReceiveInterval.Leave
        If Me.numericAutoReceiveInterval.Value < Me.numericAutoReceiveInterval.Minimum Then
            Me.numericAutoReceiveInterval.Value = Me.numericAutoReceiveInterval.Minimum
        End If
        If Me.numericAutoReceiveInterval.Maximum < Me.numericAutoReceiveInterval.Value Then
            Me.numericAutoReceiveInterval.Value = Me.numericAutoReceiveInterval.Maximum
        End If
    End Sub

    Private Sub comboLanguage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles comboLanguage.SelectedIndexChanged
        Me.setupControlStateLanguage()
    End Sub

    ''' <summary>
    ''' Forces the line length into Minimum..Maximum (10..255) when focus leaves the box.
    ''' </summary>
    Private Sub numericAdjustLen_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericAdjustLen.Leave
        If Me.numericAdjustLen.Value < Me.numericAdjustLen.Minimum Then
            Me.numericAdjustLen.Value = Me.numericAdjustLen.Minimum
        End If
        If Me.numericAdjustLen.Maximum < Me.numericAdjustLen.Value Then
            Me.numericAdjustLen.Value = Me.numericAdjustLen.Maximum
        End If
    End Sub

    ''' <summary>
    ''' Setting comboLanguage to 0 raises SelectedIndexChanged, which puts us-ascii and 7bit back in
    ''' the charset and encoding controls. Nothing is saved until the dialog closes with OK.
    ''' </summary>
    Private Sub buttonResetPage4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonResetPage4.Click
        Me.comboLanguage.SelectedIndex = 0
        Me.comboFieldEncoding.SelectedIndex = 0
        Me.comboParameterEncoding.SelectedIndex = 0
        Me.comboAttachmentEncoding.SelectedIndex = 0
        ' Uses the same ADJUST_DEFAULT_LEN that Load uses when no length is stored.
        Me.numericAdjustLen.Value = AppCommon.ADJUST_DEFAULT_LEN
    End Sub

    Private Sub buttonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAdd.Click
        ' At most 10 signatures. The new row is only added to the table here; it reaches the data
        ' file when the dialog closes with OK.
        If 10 <= AppCommon.DvSgn.Count Then
            Exit Sub
        End If
        ' Each new row gets a fresh Guid as sgn_id, the name "Signature" and an empty body, so
        ' duplicate names are possible and rows are told apart only by the Guid.
        AppCommon.DbExDataSgn.AddNewRow(New String() {"sgn_id", "sgn_name", "sgn_body"}, _
            New Object() {Guid.NewGuid(), "Signature", ""}, False)
        ' Moves the binding to the last row of the view, and with it the combo selection and the
        ' body box.
        Me._bmb.Position = AppCommon.DvSgn.Count - 1
        ' With the first row added, this enables the panel and Delete.
        Me.setupControlStateSignature()
        Me.setupControlStateForCurrentEdition()
    End Sub

    Private Sub buttonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDelete.Click
        ' The selected row is only marked deleted here; the data file changes when the dialog
        ' closes with OK.
        If AppCommon.DvSgn.Count = 0 Then
            Exit Sub
        End If
        ' The row deleted is the one at the binding manager's current position, which is the
        ' signature shown in the combo.
        AppCommon.DbExDataSgn.DeleteRow(Me._bmb.Position, False)
        ' After the last row is deleted, this disables the panel and Delete.
        Me.setupControlStateSignature()
        Me.setupControlStateForCurrentEdition()
    End Sub

    Private Sub comboSignatureName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboSignatureName.Leave
        ' Commits the edited name to the row, so the list shows it.
        Me._bmb.EndCurrentEdit()
    End Sub

    Private Sub comboSignatureName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboSignatureName.DropDown
        ' Commits the edited name before the list opens.
        Me._bmb.EndCurrentEdit()
    End Sub
End Class
End Namespace
