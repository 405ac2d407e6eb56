' Splash window whose constructor only builds its designer-made controls.
Namespace MailMgr
	Public Class FormSplash

		Public Sub New()
			InitializeComponent()
		End Sub

	End Class
End Namespace
