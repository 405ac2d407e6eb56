#Region "Using"

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports System.Web
Imports System.Threading
Imports Telsano.Mail

#End Region

Namespace MailMgr
Partial Public Class FormMain
	Inherits System.Windows.Forms.Form

#Region "Private GUI Var"
    ''' <summary>
    ''' WithEvents lets any part of this partial class attach methods to these controls' events with
    ''' Handles clauses. Assigning a new object to one of these fields moves those handlers to the
    ''' new object, and assigning Nothing detaches them.
    ''' </summary>
    Private WithEvents menuHelpReadme As System.Windows.Forms.MenuItem
    Private WithEvents menuMailDeleteAttachment As System.Windows.Forms.MenuItem
    Private WithEvents menuMailRe As System.Windows.Forms.MenuItem
    Private WithEvents menuToolAddressBook As System.Windows.Forms.MenuItem
    Private WithEvents richDisplayText As System.Windows.Forms.RichTextBox
    Private WithEvents menuMailFw As System.Windows.Forms.MenuItem
    Private WithEvents menuMailNew As System.Windows.Forms.MenuItem
    Private WithEvents menuMailOpenAttachment As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSaveAttachment As System.Windows.Forms.MenuItem
    Private WithEvents listViewPartMessage As System.Windows.Forms.ListView
    Private WithEvents menuMailDelete As System.Windows.Forms.MenuItem
    Private WithEvents menuHelpUpdateCheck As System.Windows.Forms.MenuItem
    Private WithEvents menuHelpWebsite As System.Windows.Forms.MenuItem
    Private WithEvents treeView1 As System.Windows.Forms.TreeView
    ''' <summary>
    ''' System.Windows.Forms.Timer raises Tick on the UI thread, so its handler may touch controls
    ''' directly without Invoke.
    ''' </summary>
    Private WithEvents timerAutoReceive As System.Windows.Forms.Timer
    Private WithEvents menuMailDevelopAttachedMessage As System.Windows.Forms.MenuItem
    Private WithEvents menuMailReloadFromSource As System.Windows.Forms.MenuItem
    Private WithEvents menuFileDeleteTemp As System.Windows.Forms.MenuItem
    Private WithEvents menuMailReceive As System.Windows.Forms.MenuItem
    Private WithEvents menuMailBreak As System.Windows.Forms.MenuItem
    Private WithEvents menuToolEndDialup As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSend As System.Windows.Forms.MenuItem
    Private WithEvents menuToolBeginDialup As System.Windows.Forms.MenuItem
    Private WithEvents menuMailSR As System.Windows.Forms.MenuItem
    Private WithEvents menuMailOpened As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' ToolBarButton has no Click event of its own; every button press arrives through this
    ''' toolbar's ButtonClick event, so the buttons below need no WithEvents.
    ''' </summary>
    Private WithEvents toolBar1 As System.Windows.Forms.ToolBar
    ''' <summary>
    ''' Setting this field to a different MenuItem moves its Handles-based handlers with it, as with
    ''' the other WithEvents fields above.
    ''' </summary>
    Private WithEvents menuToolSetup As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Fields without WithEvents cannot appear in a Handles clause, so handling an event here means
    ''' changing the declaration or using AddHandler.
    ''' </summary>
    Private mainMenu As System.Windows.Forms.MainMenu
	''' <summary>
	''' Plain fields like this one are only references: events raised by these menus, buttons and
	''' panels reach code here only if handlers are added to them with AddHandler.
	''' </summary>
	Private menuFile As System.Windows.Forms.MenuItem
	Private menuHelp As System.Windows.Forms.MenuItem
    Private toolTip1 As System.Windows.Forms.ToolTip
    Private menuTool As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' A ToolBarButton is a component, not a Control. It draws its picture from the owning
    ''' ToolBar's ImageList, chosen by its ImageIndex.
    ''' </summary>
    Private toolBarButton1 As System.Windows.Forms.ToolBarButton
    Private toolBarButton2 As System.Windows.Forms.ToolBarButton
    Private toolBarButton3 As System.Windows.Forms.ToolBarButton
    Private toolBarButton4 As System.Windows.Forms.ToolBarButton
    Private toolBarButton5 As System.Windows.Forms.ToolBarButton
    Private toolBarButton6 As System.Windows.Forms.ToolBarButton
    Private toolBarButton7 As System.Windows.Forms.ToolBarButton
    Private menuMail As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' An ImageList hands out images by index, so inserting or reordering images here changes the
    ''' picture of every item that refers to an index.
    ''' </summary>
    Private imageToolBar As System.Windows.Forms.ImageList
    Private menuFolder As System.Windows.Forms.MenuItem
    Private imageListPartMessage As System.Windows.Forms.ImageList
    Private panel1 As System.Windows.Forms.Panel
    Private splitter1 As System.Windows.Forms.Splitter
    Private splitter2 As System.Windows.Forms.Splitter
    Private panel2 As System.Windows.Forms.Panel
    Private labelHeader1 As System.Windows.Forms.Label
    Private labelHeader2 As System.Windows.Forms.Label
    Private imageListViewMessage As System.Windows.Forms.ImageList
	Private menuFolderLine1 As System.Windows.Forms.MenuItem
	Private menuFolderLine2 As System.Windows.Forms.MenuItem
	Private menuMailLine1 As System.Windows.Forms.MenuItem
	Private menuMailLine2 As System.Windows.Forms.MenuItem
	Private menuMailLine3 As System.Windows.Forms.MenuItem
	Private menuMailLine4 As System.Windows.Forms.MenuItem
    Private toolBarButton8 As System.Windows.Forms.ToolBarButton
    Private menuToolLine1 As System.Windows.Forms.MenuItem
    Private menuMailLine6 As System.Windows.Forms.MenuItem
    Private menuMailLine7 As System.Windows.Forms.MenuItem
    Private menuMailLine5 As System.Windows.Forms.MenuItem
    Private menuFileLine2 As System.Windows.Forms.MenuItem
    Private menuFileLine1 As System.Windows.Forms.MenuItem
    Private menuToolLine2 As System.Windows.Forms.MenuItem
	Private imageTreeView As System.Windows.Forms.ImageList
	Private statusBar1 As System.Windows.Forms.StatusBar
	''' <summary>
	''' A Container disposes each component added to it when it is disposed itself, so components
	''' created without it need their own Dispose.
	''' </summary>
	Private components As System.ComponentModel.IContainer

#End Region

#Region "Pravite Var"


    ''' <summary>
    ''' A single field holds this sorter. Any member of the partial class works with the same
    ''' instance until the field is reassigned.
    ''' </summary>
    Private _listViewMessageSort As Telsano.ComponentExtension.AwListViewSort

    ''' <summary>
    ''' Holds a tree node reference or Nothing. Being a field, it keeps its value between separate
    ''' event calls, which a local variable would not.
    ''' </summary>
    Private _currentDragOverNode As System.Windows.Forms.TreeNode
    ''' <summary>
    ''' A 64-bit tick count kept alongside _currentDragOverNode. It should be compared only with
    ''' values taken from the same clock it was set from.
    ''' </summary>
    Private _currentNodeEnterTicks As Long

#End Region

End Class
End Namespace
