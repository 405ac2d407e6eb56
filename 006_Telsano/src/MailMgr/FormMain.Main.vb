' Declares the main window's message list and menu items, releases its owned components on
' disposal, and starts the application from a shared Main that runs this form on a single-threaded
' apartment thread.
Namespace MailMgr
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

	''' <summary>
	''' WithEvents lets Handles clauses attach event handlers to these controls.
	''' </summary>
	Private WithEvents listViewMessage As System.Windows.Forms.ListView
	Private WithEvents menuMailSource As System.Windows.Forms.MenuItem
	Private WithEvents menuFileImport As System.Windows.Forms.MenuItem
	Private WithEvents menuFileExport As System.Windows.Forms.MenuItem
	Private WithEvents menuHelpAbout As System.Windows.Forms.MenuItem
	Private WithEvents menuMailEdit As System.Windows.Forms.MenuItem
	Private WithEvents menuMailUnopened As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderSortCurrent As System.Windows.Forms.MenuItem
	Private WithEvents menuFileCompact As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderSortAll As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderEmptyTrashBox As System.Windows.Forms.MenuItem
	Private WithEvents menuFileExit As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderRename As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderDelete As System.Windows.Forms.MenuItem
	Private WithEvents menuFolderNew As System.Windows.Forms.MenuItem

	'Required by the Windows Form Designer

	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		' Owned components are released only on an explicit Dispose; finalizer calls pass False
		' and skip them.
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		' Always runs so the base form still releases its own resources.
		MyBase.Dispose(disposing)
	End Sub

#End Region

	'Create the application execution point
	<System.STAThread()> _
	Public Shared Sub Main()
		' Run shows the form and blocks until it closes.
		Application.Run(New FormMain)
	End Sub

End Class
End Namespace
