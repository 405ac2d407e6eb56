Namespace MailMgr
Partial Class FormDlgAddressEdit
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer = Nothing

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Private Sub InitializeComponent()
        Me.buttonOK = New System.Windows.Forms.Button
        Me.textFn = New System.Windows.Forms.TextBox
        Me.label1 = New System.Windows.Forms.Label
        Me.textEmail = New System.Windows.Forms.TextBox
        Me.label2 = New System.Windows.Forms.Label
        Me.buttonCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'buttonOK
        '
        Me.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOK.Location = New System.Drawing.Point(190, 75)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(90, 23)
        Me.buttonOK.TabIndex = 4
        Me.buttonOK.Text = "OK"
        '
        'textFn
        '
        Me.textFn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.textFn.Location = New System.Drawing.Point(90, 17)
        Me.textFn.Name = "textFn"
        Me.textFn.Size = New System.Drawing.Size(285, 19)
        Me.textFn.TabIndex = 1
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
        Me.textEmail.Location = New System.Drawing.Point(90, 42)
        Me.textEmail.Name = "textEmail"
        Me.textEmail.Size = New System.Drawing.Size(285, 19)
        Me.textEmail.TabIndex = 3
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(15, 42)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(70, 19)
        Me.label2.TabIndex = 2
        Me.label2.Text = "Mail Address"
        Me.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'buttonCancel
        '
        Me.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.buttonCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonCancel.Location = New System.Drawing.Point(285, 75)
        Me.buttonCancel.Name = "buttonCancel"
        Me.buttonCancel.Size = New System.Drawing.Size(90, 23)
        Me.buttonCancel.TabIndex = 5
        Me.buttonCancel.Text = "Cancel"
        '
        'FormDlgAddressEdit
        '
        Me.AcceptButton = Me.buttonOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.CancelButton = Me.buttonCancel
        Me.ClientSize = New System.Drawing.Size(394, 113)
        Me.Controls.Add(Me.buttonOK)
        Me.Controls.Add(Me.textFn)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.textEmail)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.buttonCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormDlgAddressEdit"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Edit"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private buttonOK As System.Windows.Forms.Button
    Private textFn As System.Windows.Forms.TextBox
    Private label1 As System.Windows.Forms.Label
    Private textEmail As System.Windows.Forms.TextBox
    Private label2 As System.Windows.Forms.Label
    Private buttonCancel As System.Windows.Forms.Button
End Class
End Namespace
