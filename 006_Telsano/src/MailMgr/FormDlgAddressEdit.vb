Namespace MailMgr
Public Class FormDlgAddressEdit

    Private _fn As String = ""
    Private _email As String = ""

    Public Sub New()
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()

    End Sub

#Region "public プロパティ"
    ' This property contains the fullname.
    Public Property Fn() As String
        Get
            Return _fn
        End Get
        Set(ByVal Value As String)
            _fn = Value
        End Set
    End Property

    ' This property contains the mail address.
    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Fn and Email must be set before the form is shown, because values set after Load are not
    ''' displayed.
    ''' </summary>
    Private Sub FormDlgAddressEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Display fullname and mail address in TextBox.
        textFn.Text = _fn
        textEmail.Text = _email
    End Sub

    Private Sub FormDlgAddressEdit_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Anything but OK, including Esc through CancelButton, empties both properties, so the
        ' caller cannot read the old values back after Cancel.
        If Me.DialogResult = DialogResult.OK Then

            ' Receive value if User click "OK".
            _fn = textFn.Text
            _email = textEmail.Text
        Else            ' User click "Cancel".

            ' No receive value as it is "Cancel".
            _fn = ""
            _email = ""
        End If
    End Sub

End Class
End Namespace
