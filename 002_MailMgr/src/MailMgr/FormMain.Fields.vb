' Holds the main window's state as fields of a partial form class: menu items, a tool strip, a
' tree view, two list views and a rich text box, plus two event-raising objects in _pop and _smtp.
' Boolean flags track sending, receiving, waiting, combined send-receive mode and break requests.
' Two Guid fields hold the current node and message identifiers. Every flag except _showErrMsg
' starts False and both Guids start empty, so a new form begins idle with nothing current. The
' constructor only calls InitializeComponent.
Imports Telsano.Mail

Namespace MailMgr

    Partial Public Class FormMain
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' The WithEvents control fields are declared without instances, so each stays Nothing
        ''' until assigned. WithEvents lets methods of this class handle their events through
        ''' Handles clauses, and assigning a new object to a field moves those handlers to it.
        ''' </summary>
        Private WithEvents menuFileImport As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFileExport As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFileCompact As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFileDeleteTemp As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFileExit As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderNew As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderDelete As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderRename As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderSortAll As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderSortCurrent As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuFolderEmptyTrashBox As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailNew As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailRe As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailFw As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailEdit As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailSR As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents toolStrip1 As System.Windows.Forms.ToolStrip

        Private WithEvents menuMailSend As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailReceive As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailBreak As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailOpened As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailUnopened As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailOpenAttachment As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailSaveAttachment As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailDeleteAttachment As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailDevelopAttachedMessage As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailDelete As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailSource As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuMailReloadFromSource As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuToolSetup As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuToolAddressBook As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuToolBeginDialup As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuToolEndDialup As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuHelpReadme As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuHelpUpdateCheck As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuHelpWebsite As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents menuHelpAbout As System.Windows.Forms.ToolStripMenuItem

        Private WithEvents treeView1 As System.Windows.Forms.TreeView

        Private WithEvents listViewMessage As System.Windows.Forms.ListView

        Private WithEvents listViewPartMessage As System.Windows.Forms.ListView

        Private WithEvents richDisplayText As System.Windows.Forms.RichTextBox

        ''' <summary>
        ''' Unlike the control fields, _pop and _smtp are created by field initializers, so they
        ''' exist as soon as the form object is built.
        ''' </summary>
        Private WithEvents _pop As New AwPopLE()

        Private WithEvents _smtp As New AwSmtpLE()

        ''' <summary>
        ''' All six flags start False, so no send, receive, wait or break is pending when the form
        ''' opens.
        ''' </summary>
        Private _isSending As Boolean = False
        Private _isReceiving As Boolean = False
        Private _isSendWaiting As Boolean = False
        Private _isReceiveWaiting As Boolean = False
        Private _isSendReceiveMode As Boolean = False
        Private _breakRequested As Boolean = False

        Private _newReceivedCount As Integer = 0

        ''' <summary>
        ''' The three context menus are created empty by initializers and do not depend on
        ''' InitializeComponent to exist.
        ''' </summary>
        Private _cmenuTreeView As New ContextMenuStrip()

        Private _cmenuMessage As New ContextMenuStrip()

        Private _cmenuAttachmentListView As New ContextMenuStrip()

        ''' <summary>
        ''' Both identifiers start as Guid.Empty, which equals New Guid(), so no node or message
        ''' counts as current until one is assigned.
        ''' </summary>
        Private _currentNodeId As Guid = System.Guid.Empty

        Private _currentMessageDataId As Guid = System.Guid.Empty

        ''' <summary>
        ''' Starts True, unlike the transfer flags above.
        ''' </summary>
        Private _showErrMsg As Boolean = True

        ''' <summary>
        ''' VB runs the field initializers before the rest of the constructor body, so _pop, _smtp
        ''' and the context menus already exist when InitializeComponent executes.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
        End Sub

    End Class
End Namespace
