' Edits a name and email pair in a dialog: the caller sets Fn and Email, Load copies them into the
' text boxes, and FormClosing writes the edited text back. Callers read the properties after the
' dialog closes.
Namespace MailMgr
Public Class FormDlgAddressEdit

    'プロパティ
    Private _fn As String = ""
    Private _email As String = ""

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

    Public Property Fn() As String
        Get
            Return _fn
        End Get
        Set(ByVal Value As String)
            _fn = Value
        End Set
    End Property

    Public Property Email() As String
        Get
            Return _email
        End Get
        Set(ByVal Value As String)
            _email = Value
        End Set
    End Property

    Private Sub FormDlgAddressEdit_Load(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles MyBase.Load

        ' Load reads the properties only once, so they must be set before the dialog is shown.
        textFn.Text = _fn
        textEmail.Text = _email
    End Sub

    Private Sub FormDlgAddressEdit_FormClosing(ByVal sender As Object, _
                                               ByVal e As FormClosingEventArgs) Handles MyBase.FormClosing

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            _fn = textFn.Text
            _email = textEmail.Text
        Else
            ' Any result other than OK clears both values, so the caller's original values are
            ' lost.
            _fn = ""
            _email = ""
        End If
    End Sub

End Class
End Namespace
