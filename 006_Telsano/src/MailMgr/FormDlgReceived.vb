Namespace MailMgr
Public NotInheritable Class FormDlgReceived

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Shared ReadOnly _formInstance As New FormDlgReceived

    Public Shared ReadOnly Property Instance() As FormDlgReceived
        Get
            Return _formInstance
        End Get
    End Property

    ''' <summary>
    ''' Closing by the user is cancelled and the form only hidden, so the single shared instance is never
    ''' disposed and can be shown again.
    ''' </summary>
    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        Dim closingArgs As System.Windows.Forms.FormClosingEventArgs = TryCast(e, System.Windows.Forms.FormClosingEventArgs)
        If closingArgs IsNot Nothing AndAlso closingArgs.CloseReason <> System.Windows.Forms.CloseReason.UserClosing Then
            MyBase.OnClosing(e)
            Return
        End If
        e.Cancel = True
        Me.Hide()
    End Sub

    Private Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

    Private Sub buttonOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonOK.Click
        Me.Close()
    End Sub
End Class
End Namespace
