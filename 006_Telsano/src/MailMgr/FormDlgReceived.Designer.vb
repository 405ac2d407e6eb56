Namespace MailMgr
Partial Class FormDlgReceived
    Inherits System.Windows.Forms.Form

    Private WithEvents buttonOK As System.Windows.Forms.Button
    Private label1 As System.Windows.Forms.Label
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
        Me.buttonOK = New System.Windows.Forms.Button
        Me.label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'buttonOK
        '
        Me.buttonOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.buttonOK.Location = New System.Drawing.Point(150, 15)
        Me.buttonOK.Name = "buttonOK"
        Me.buttonOK.Size = New System.Drawing.Size(55, 21)
        Me.buttonOK.TabIndex = 1
        Me.buttonOK.Text = "OK"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(20, 16)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(120, 19)
        Me.label1.TabIndex = 0
        Me.label1.Text = "Received some mail."
        Me.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'FormDlgReceived
        '
        Me.AcceptButton = Me.buttonOK
        Me.AutoScale = False
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(224, 55)
        Me.ControlBox = False
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.label1, Me.buttonOK})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "FormDlgReceived"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Confirmation"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
End Namespace
