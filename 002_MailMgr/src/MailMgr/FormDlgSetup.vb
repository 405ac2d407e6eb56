Imports System.Text

Imports Telsano.Setting
Imports Telsano.Utility

Namespace MailMgr
''' <summary>
''' Setup dialog. Load reads every field from the settings file, and closing with OK writes the
''' fields back and updates AppCommon.
''' </summary>
Public Class FormDlgSetup

    Public Sub New()
        ' Windows フォーム デザイナー サポートに必要です。
        InitializeComponent()
        ' InitializeComponent() 呼び出しを行ってください。
    End Sub

    Private Sub setupControlStateLanguage()
        Dim sampleIni As New AwIni

        ' Index 0 ("Default") forces us-ascii and 7bit. The last item ("Others") makes both fields
        ' editable. Any other item uses its own text as the charset.
        If Me.comboLanguage.SelectedIndex = 0 Then
            Me.textCharset.Enabled = False
            Me.comboContentTransferEncoding.Enabled = False
            Me.textCharset.Text = "us-ascii"
            Me.comboContentTransferEncoding.SelectedIndex = 0
        ElseIf Me.comboLanguage.SelectedIndex = Me.comboLanguage.Items.Count - 1 Then
            Me.textCharset.Enabled = True
            Me.comboContentTransferEncoding.Enabled = True

            ' Charsetの初期化
            If Me.textCharset.Text = "" Then
                Me.textCharset.Text = sampleIni.GetValue(Application.ProductName, "Charset", "us-ascii")
            End If

            ' ContentTransferEncodingの初期化
            If Me.comboContentTransferEncoding.SelectedIndex < 0 Then
                ' A stored index that is not numeric or is outside 0..3 falls back to 7bit.
                Try
                    Me.comboContentTransferEncoding.SelectedIndex = _
                    Integer.Parse(sampleIni.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"))
                Catch
                    Me.comboContentTransferEncoding.SelectedIndex = 0
                End Try
            End If
        Else
            Me.textCharset.Enabled = False
            Me.comboContentTransferEncoding.Enabled = False

            Dim charsetString As String = comboLanguage.Text()

            Me.textCharset.Text = charsetString

            ' The indexes follow the order of comboContentTransferEncoding items: 0 is 7bit, 1 is
            ' 8bit, 2 is base64 and 3 is quoted-printable. For example, iso-8859-1 selects 3,
            ' quoted-printable. These case strings must match the comboLanguage item texts
            ' exactly.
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

    Private Sub setupControlStateForCurrentEdition()
        ' Edition names are compared as exact strings. Every edition other than Professional loses
        ' automatic receiving, adjustment and signature. Light also loses the connection method
        ' and the send and receive authentication groups.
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
        Dim sampleIni As New AwIni

        ' [Basic Settings] - [User]
        Me.textFromName.Text = sampleIni.GetValue(Application.ProductName, "FromName", "")
        Me.textFromAddress.Text = sampleIni.GetValue(Application.ProductName, "FromAddress", "")
        ' [Basic Settings] - [Server]
        Me.textPopServer.Text = sampleIni.GetValue(Application.ProductName, "PopServer", "")
        Me.textSmtpServer.Text = sampleIni.GetValue(Application.ProductName, "SmtpServer", "")
        Me.textPopUserId.Text = sampleIni.GetValue(Application.ProductName, "PopUserId", "")

        Dim tempString As String = ""
        Dim encryptedCommonData() As Byte
        Dim decryptedCommonData() As Byte

        Dim cryptogramString As String = sampleIni.GetValue(Application.ProductName, "PopPassword", "")

        ' Any failure here leaves the password field empty instead of stopping the load, for
        ' example bad Base64 or a failed decryption.
        Try
            encryptedCommonData = Convert.FromBase64String(cryptogramString)
            decryptedCommonData = AwCryptogram.Decrypt(encryptedCommonData, AppCommon.CryptogramKey)
            ' UTF-16 must stay in step with Encoding.Unicode.GetBytes on save.
            tempString = System.Text.Encoding.Unicode.GetString(decryptedCommonData)
        Catch
        End Try

        Me.textPopPassword.Text = tempString

        ' A value that does not parse leaves the checkbox in its designer state, unchecked.
        Try
            Me.checkLeaveMessage.Checked = Boolean.Parse(sampleIni.GetValue(Application.ProductName, "LeaveMessage", "False"))
        Catch
        End Try

        Me.comboLanguage.Items.Add("Default")
        Me.comboLanguage.Items.Add("us-ascii")
        Me.comboLanguage.Items.Add("iso-8859-1")
        Me.comboLanguage.Items.Add("iso-8859-2")
        Me.comboLanguage.Items.Add("iso-2022-jp")
        Me.comboLanguage.Items.Add("utf-7")
        Me.comboLanguage.Items.Add("utf-8")
        Me.comboLanguage.Items.Add("Others")

        ' These items must be added before comboLanguage gets an index. Its SelectedIndexChanged
        ' handler sets comboContentTransferEncoding.SelectedIndex, and that throws while the list
        ' is empty.
        Me.comboContentTransferEncoding.Items.Add("7bit")
        Me.comboContentTransferEncoding.Items.Add("8bit")
        Me.comboContentTransferEncoding.Items.Add("base64")
        Me.comboContentTransferEncoding.Items.Add("quoted-printable")

        ' [Mail Creation] - [Language]
        Try
            ' Only the index is stored, so the item order above fixes the meaning of saved values.
            ' A non-numeric or out-of-range value leaves the combo unselected.
            Me.comboLanguage.SelectedIndex = _
            Integer.Parse(sampleIni.GetValue(Application.ProductName, "LanguageIndex", "0"))
        Catch
        End Try
        ' This runs after the combo lists are filled, so the charset fields are set even when the
        ' stored index equals the current one and no change event fires.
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
            ' All three combos share one Try. If the first value fails to parse or is out of
            ' range, the other two are skipped and stay unselected at -1.
            Me.comboFieldEncoding.SelectedIndex = _
            Integer.Parse(sampleIni.GetValue(Application.ProductName, "FieldEncodingIndex", "0"))
            Me.comboParameterEncoding.SelectedIndex = _
            Integer.Parse(sampleIni.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"))
            Me.comboAttachmentEncoding.SelectedIndex = _
            Integer.Parse(sampleIni.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"))
        Catch
        End Try

        ' Editionごとのコントロール状態の設定(課金対象項目等の入力不可化)
        Me.setupControlStateForCurrentEdition()
    End Sub

    Private Sub FormDlgSetup_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Dim sampleIni As New AwIni
        Dim cryptogramString As String

        ' Only OK stores values. Cancel closes without touching AppCommon or the settings file.
        If Me.DialogResult = DialogResult.OK Then
            ' [Basic Settings] - [User]
            AppCommon.FromName = Me.textFromName.Text
            AppCommon.FromAddress = Me.textFromAddress.Text
            sampleIni.WriteValue(Application.ProductName, "FromName", AppCommon.FromName)
            sampleIni.WriteValue(Application.ProductName, "FromAddress", AppCommon.FromAddress)
            ' [Basic Settings] - [Server]
            AppCommon.PopServer = Me.textPopServer.Text
            AppCommon.SmtpServer = Me.textSmtpServer.Text
            AppCommon.PopUserId = Me.textPopUserId.Text
            ' AppCommon keeps the plain password. Only the file copy is encrypted and Base64
            ' encoded.
            AppCommon.PopPassword = Me.textPopPassword.Text
            sampleIni.WriteValue(Application.ProductName, "PopServer", AppCommon.PopServer)
            sampleIni.WriteValue(Application.ProductName, "SmtpServer", AppCommon.SmtpServer)
            sampleIni.WriteValue(Application.ProductName, "PopUserId", AppCommon.PopUserId)

            Dim decryptedCommonData() As Byte
            Dim encryptedCommonData() As Byte
            decryptedCommonData = Encoding.Unicode.GetBytes(AppCommon.PopPassword)
            encryptedCommonData = AwCryptogram.Encrypt(decryptedCommonData, AppCommon.CryptogramKey)
            cryptogramString = Convert.ToBase64String(encryptedCommonData)

            sampleIni.WriteValue(Application.ProductName, "PopPassword", cryptogramString)
            ' [Receive] - [Others]
            AppCommon.LeaveMessage = Me.checkLeaveMessage.Checked
            sampleIni.WriteValue(Application.ProductName, "LeaveMessage", AppCommon.LeaveMessage.ToString())

            ' [Mail Creation] - [Language]
            AppCommon.LanguageIndex = Me.comboLanguage.SelectedIndex
            AppCommon.Charset = Me.textCharset.Text
            AppCommon.ContentTransferEncodingIndex = Me.comboContentTransferEncoding.SelectedIndex
            sampleIni.WriteValue(Application.ProductName, "LanguageIndex", AppCommon.LanguageIndex.ToString())
            sampleIni.WriteValue(Application.ProductName, "Charset", AppCommon.Charset)
            sampleIni.WriteValue(Application.ProductName, "ContentTransferEncodingIndex", AppCommon.ContentTransferEncodingIndex.ToString())
            AppCommon.SetupCurrentEncoding()

            ' [Mail Creation] - [Encoding Method]
            AppCommon.FieldEncodingIndex = Me.comboFieldEncoding.SelectedIndex
            AppCommon.ParameterEncodingIndex = Me.comboParameterEncoding.SelectedIndex
            AppCommon.AttachmentEncodingIndex = Me.comboAttachmentEncoding.SelectedIndex
            sampleIni.WriteValue(Application.ProductName, "FieldEncodingIndex", AppCommon.FieldEncodingIndex.ToString())
            sampleIni.WriteValue(Application.ProductName, "ParameterEncodingIndex", AppCommon.ParameterEncodingIndex.ToString())
            sampleIni.WriteValue(Application.ProductName, "AttachmentEncodingIndex", AppCommon.AttachmentEncodingIndex.ToString())
            AppCommon.SetupFieldEncoding()
            AppCommon.SetupParameterEncoding()
            AppCommon.SetupAttachmentEncoding()
        End If
    End Sub

    Private Sub checkSmtpAuth_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSmtpAuth.CheckedChanged
        Me.panelSmtpAuth.Enabled = Me.checkSmtpAuth.Checked
    End Sub

    Private Sub checkSmtpUser_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkSmtpUser.CheckedChanged
        Me.panelSmtpUser.Enabled = Me.checkSmtpUser.Checked
    End Sub

    Private Sub checkAutoReceive_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles checkAutoReceive.CheckedChanged
        Me.panelAutoReceive.Enabled = Me.checkAutoReceive.Checked
    End Sub

    Private Sub numericAutoReceiveInterval_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericAutoReceiveInterval.Leave
        ' This keeps the interval within the designer range of 1 to 60 minutes.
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

    Private Sub numericAdjustLen_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles numericAdjustLen.Leave
        ' This keeps the length within the designer range of 10 to 255 bytes.
        If Me.numericAdjustLen.Value < Me.numericAdjustLen.Minimum Then
            Me.numericAdjustLen.Value = Me.numericAdjustLen.Minimum
        End If
        If Me.numericAdjustLen.Maximum < Me.numericAdjustLen.Value Then
            Me.numericAdjustLen.Value = Me.numericAdjustLen.Maximum
        End If
    End Sub

    Private Sub buttonResetPage4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonResetPage4.Click
        ' Setting index 0 also resets the charset to us-ascii and the encoding to 7bit through the
        ' language change handler.
        Me.comboLanguage.SelectedIndex = 0
        Me.comboFieldEncoding.SelectedIndex = 0
        Me.comboParameterEncoding.SelectedIndex = 0
        Me.comboAttachmentEncoding.SelectedIndex = 0
    End Sub

    Private Sub buttonAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAdd.Click
    End Sub

    Private Sub buttonDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDelete.Click
    End Sub

    Private Sub comboSignatureName_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboSignatureName.Leave
    End Sub

    Private Sub comboSignatureName_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles comboSignatureName.DropDown
    End Sub
End Class
End Namespace
