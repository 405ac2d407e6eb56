Namespace MailMgr
Partial Class FormDlgAddressEdit
    Inherits System.Windows.Forms.Form

    Private label1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label
    Private buttonOK As System.Windows.Forms.Button
    Private buttonCancel As System.Windows.Forms.Button
    Private textEmail As System.Windows.Forms.TextBox
    Private textFn As System.Windows.Forms.TextBox
    '/// <summary>
    '/// Required designer variable.
    '/// </summary>
    Private components As System.ComponentModel.Container = Nothing

#Region "後処理"
    '/// <summary>
    '/// Clean up any resources being used.
    '/// </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso Not (components Is Nothing) Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region "Windows フォーム デザイナで生成されたコード "
    '/// <summary>
    '/// Required method for Designer support - do not modify
    '/// the contents of this method with the code editor.
    '/// </summary>
    Private Sub InitializeComponent()
        Me.textFn = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.textEmail = New System.Windows.Forms.TextBox
        Me.label2 = New System.Windows.Forms.Label
        Me.buttonOK = New System.Windows.Forms.Button
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'textFn
        '
        Me.textFn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.textFn.Location = New System.Drawing.Point(90, 17)
        Me.textFn.Name = "textFn"
        Me.textFn.Size = New System.Drawing.Size(285, 19)
        Me.textFn.TabIndex = 1
        Me.textFn.Text = ""
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(15, 17)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(70, 19)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Name"
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'textEmail
        '
        Me.textEmail.Location = New System.Drawing.Point(90, 45)
        Me.textEmail.Name = "textEmail"
        Me.textEmail.Size = New System.Drawing.Size(285, 19)
        Me.textEmail.TabIndex = 3
        Me.textEmail.Text = ""
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(15, 45)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(70, 19)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Mail Address"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'buttonOK
        '
        Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOK.Location = New System.Drawing.Point(215, 85)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.TabIndex = 4
        Me.buttonOK.Text = "OK"
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(300, 85)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.TabIndex = 5
        Me.buttonCancel.Text = "Cancel"
        '
        'FormDlgAddressEdit
        '
        Me.AcceptButton = Me.buttonOK
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(394, 125)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.buttonOK, Me.textFn, Me.label1, Me.textEmail, Me.label2, Me.buttonCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDlgAddressEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
