/*
 * Runs the main window of a POP/SMTP mail client that keeps message metadata in an mdb database
 * and each raw message as a file. The folder tree is stored as XML in trvtbl. The selected folder
 * filters the shared AppCommon.DvMd1 view into the message list, and the focused message fills the
 * header labels, body text and attachment list. Sending and receiving run as delegates started
 * with BeginInvoke, while the UI thread loops on DoEvents until a completion callback clears
 * _isSending or _isReceiving. Most edits change rows in AppCommon.DbExDataMd1/Md2, write them back
 * with Update, then rebuild the list, menus and status bar in that order.
 */
using System;
using System.Text;
using System.Drawing;
using System.IO;
using System.ComponentModel;
using System.Diagnostics;
using System.Threading;
using System.Windows.Forms;
using System.Data;
using System.Net;
using System.Xml;
using Microsoft.VisualBasic;
using Telsano.Utility;
using Telsano.IO;
using Telsano.ComponentExtension;
using Telsano.Setting;
using Telsano.Mail;
using Telsano.Dialup;
using Telsano.Data;

namespace MailMgr
{
 	/// <summary>
 	/// Form
 	/// </summary>
 	public partial class FormMain : System.Windows.Forms.Form
	{
		//private constant decralation----------------------------
		private const string CRLF = "\r\n";

		//private field-------------------------------------------
		private System.Windows.Forms.MainMenu mainMenu;
		private System.Windows.Forms.MenuItem menuFile;
		private System.Windows.Forms.MenuItem menuFileCompact;
		private System.Windows.Forms.MenuItem menuFileExit;
		private System.Windows.Forms.MenuItem menuHelp;
		private System.Windows.Forms.MenuItem menuHelpAbout;
		private System.Windows.Forms.MenuItem menuHelpReadme;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.MenuItem menuTool;
		private System.Windows.Forms.ToolBarButton toolBarButton1;
		private System.Windows.Forms.MenuItem menuToolSetup;
		private System.Windows.Forms.ToolBarButton toolBarButton2;
		private System.Windows.Forms.ToolBarButton toolBarButton3;
		private System.Windows.Forms.ToolBarButton toolBarButton4;
		private System.Windows.Forms.ToolBarButton toolBarButton5;
		private System.Windows.Forms.ToolBarButton toolBarButton6;
		private System.Windows.Forms.ToolBarButton toolBarButton7;
		private System.Windows.Forms.MenuItem menuMail;
		private System.Windows.Forms.MenuItem menuMailSR;
		private System.Windows.Forms.MenuItem menuMailSend;
		private System.Windows.Forms.MenuItem menuMailReceive;
		private System.Windows.Forms.MenuItem menuMailNew;
		private System.Windows.Forms.MenuItem menuMailFw;
		private System.Windows.Forms.MenuItem menuMailRe;
		private System.Windows.Forms.MenuItem menuMailDelete;
		private System.Windows.Forms.MenuItem menuMailUnopened;
		private System.Windows.Forms.MenuItem menuMailOpened;
		private System.Windows.Forms.MenuItem menuMailSource;
		private System.Windows.Forms.ImageList imageToolBar;
		private System.Windows.Forms.MenuItem menuFolderNew;
		private System.Windows.Forms.MenuItem menuFolderDelete;
		private System.Windows.Forms.MenuItem menuFolderRename;
		private System.Windows.Forms.MenuItem menuFolderEmptyTrashBox;
		private System.Windows.Forms.MenuItem menuFolder;
		private System.Windows.Forms.ImageList imageListPartMessage;
		private System.Windows.Forms.MenuItem menuFolderSortAll;
		private System.Windows.Forms.MenuItem menuFolderSortCurrent;
		private System.Windows.Forms.MenuItem menuMailSaveAttachment;
		private System.Windows.Forms.MenuItem menuMailEdit;
		private System.Windows.Forms.MenuItem menuMailOpenAttachment;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label labelHeader1;
		private System.Windows.Forms.Label labelHeader2;
		private System.Windows.Forms.ListView listViewMessage;
		private System.Windows.Forms.RichTextBox richDisplayText;
		private System.Windows.Forms.ImageList imageListViewMessage;
		private System.Windows.Forms.MenuItem menuFolderLine1;
		private System.Windows.Forms.MenuItem menuFolderLine2;
		private System.Windows.Forms.MenuItem menuMailLine1;
		private System.Windows.Forms.MenuItem menuMailLine2;
		private System.Windows.Forms.MenuItem menuMailLine3;
		private System.Windows.Forms.MenuItem menuMailLine4;
		private System.Windows.Forms.ListView listViewPartMessage;
		private System.Windows.Forms.MenuItem menuToolBeginDialup;
		private System.Windows.Forms.MenuItem menuToolEndDialup;
		private System.Windows.Forms.ToolBarButton toolBarButton8;
		private System.Windows.Forms.MenuItem menuMailBreak;
		private System.Windows.Forms.MenuItem menuToolAddressBook;
		private System.Windows.Forms.MenuItem menuToolLine1;
		private System.Windows.Forms.MenuItem menuFileDeleteTemp;
		private System.Windows.Forms.MenuItem menuMailReloadFromSource;
		private System.Windows.Forms.MenuItem menuMailDeleteAttachment;
		private MenuItem menuMailDevelopAttachedMessage;
		private MenuItem menuMailLine6;
		private MenuItem menuMailLine7;
		private MenuItem menuMailLine5;
		private MenuItem menuFileLine2;
		private MenuItem menuFileImport;
		private MenuItem menuFileExport;
		private MenuItem menuFileLine1;
		private System.Windows.Forms.Timer timerAutoReceive;
		private MenuItem menuToolLine2;
		private ImageList imageTreeView;
		private TreeView treeView1;
		private StatusBar statusBar1;
		private MenuItem menuHelpWebsite;
		private MenuItem menuHelpUpdateCheck;
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// Sorter attached to listViewMessage in FormMain_Load; listViewMessage_ColumnClick passes
		/// it the clicked column and the value type that column holds.
		/// </summary>
		private AwListViewSort _listViewMessageSort;
		/// <summary>
		/// Node currently highlighted as a drop target during a drag over the tree. DragOver
		/// restores the previous node's colors when the pointer moves to another node, and
		/// DragLeave and DragDrop reset it.
		/// </summary>
		private TreeNode _currentDragOverNode;
		/// <summary>
		/// DateTime.Ticks recorded when the pointer first entered _currentDragOverNode; DragOver
		/// compares it with the current time to decide whether to expand the hovered node.
		/// </summary>
		private long _currentNodeEnterTicks;


		//private instance field----------------------------------
		private AwPop _pop = new AwPop();
		/// <summary>
		/// SMTP client, configured from AppCommon settings at load and again after the setup
		/// dialog. The send worker uses it, while the UI thread may call ForciblyClose on it to
		/// interrupt a run.
		/// </summary>
		private AwSmtp _smtp = new AwSmtp();
		/// <summary>
		/// Dial-up helper; its Connected state decides whether dialupConnect dials and whether End
		/// Dial-up asks to hang up.
		/// </summary>
		private AwDialupLE _dialup = new AwDialupLE();
		/// <summary>
		/// True while the send worker runs. It is set on the UI thread before BeginInvoke and
		/// cleared by sendMessage_Callback, which ends the wait loop in menuMailSend_Click.
		/// </summary>
		private bool _isSending = false;
		/// <summary>
		/// Receive counterpart of _isSending: set before the receive worker starts and cleared by
		/// receiveMessage_Callback.
		/// </summary>
		private bool _isReceiving = false;
		/// <summary>
		/// Records a pending send request. If a receive is running, the request is kept, and
		/// menuMailReceive_Click starts the send when the receive ends. A break during a receive
		/// clears it.
		/// </summary>
		private bool _isSendWaiting = false;
		/// <summary>
		/// Records a pending receive request; menuMailSend_Click starts the receive when a send
		/// finishes, and a break during a send clears it.
		/// </summary>
		private bool _isReceiveWaiting = false;
		/// <summary>
		/// Set only by the auto-receive timer, so that a receive which stored new mail shows the
		/// notification dialog or beeps; it is cleared after every receive.
		/// </summary>
		private bool _isAutoReceiving = false;
		/// <summary>
		/// True only during menuMailSR_Click, so the Send and Receive handlers don't set their own
		/// waiting flags; the combined action sets _isReceiveWaiting once itself.
		/// </summary>
		private bool _isSendReceiveMode = false;
		/// <summary>
		/// Set by Esc or the Break menu item while a transfer runs. The wait loops poll it,
		/// force-close the connection and reset it.
		/// </summary>
		private bool _breakRequested = false;
		/// <summary>
		/// Number of messages stored during the current receive; it is reset to zero after each
		/// receive.
		/// </summary>
		private int _newReceivedCount = 0;
		/// <summary>
		/// Context menus that setupMenu rebuilds from clones of the main menu items.
		/// displayCurrentMessage detaches them while no message is both selected and focused.
		/// </summary>
		private ContextMenu _cmenuTreeView = new ContextMenu();
		private ContextMenu _cmenuMessage = new ContextMenu();
		private ContextMenu _cmenuAttachmentListView = new ContextMenu();
		/// <summary>
		/// ID of the folder whose messages are listed. treeView1_AfterSelect sets it last. The
		/// workers use it to decide whether to refresh the list, imported, developed and reloaded
		/// messages are filed under it, and it is saved on close.
		/// </summary>
		private Guid _currentNodeId = Guid.Empty;
		/// <summary>
		/// Message shown in the preview pane; the attachment commands act on this message.
		/// </summary>
		private Guid _currentMessageDataId = Guid.Empty;
		/// <summary>
		/// False while Send and Receive run inside a combined cycle, because menuMailSR_Click has
		/// already dialed; this stops a second dial prompt.
		/// </summary>
		private bool _permitDialup = true;
		/// <summary>
		/// When false, the workers skip their message boxes. A break and an auto-receive clear it,
		/// and it is restored after every run.
		/// </summary>
		private bool _showErrMsg = true;


		/// <summary>
		/// Inner node-tag class
		/// </summary>
		private class TreeNodeTag
		{
			//public field--------------------------------------------
			public Guid NodeId;
			/// <summary>
			/// NodeName is empty for user folders and holds one of the NodeName constants for the
			/// six system folders. The code uses an empty NodeName to allow deleting, renaming and
			/// dragging a folder. NodeText mirrors the visible label.
			/// </summary>
			public string NodeName = "";
			public string NodeText = "";
			/// <summary>
			/// Persisted in the tree XML. AfterExpand and AfterCollapse keep it current, and
			/// setupNodeExpanded reapplies it after sorting.
			/// </summary>
			public bool NodeExpanded = false;
		}


		/// <summary>
		/// Inner list-view-item tag class
		/// </summary>
		private class MessageListViewItemTag
		{
			//public field--------------------------------------------
			public Guid MessageDataId;
			/// <summary>
			/// Tag of each message list item. MessageDataId keys the md1tbl and md2tbl rows and the
			/// source file. MessageNodeId is the folder at build time, and the two flags are copied
			/// from md1_opened and md1_permitedit.
			/// </summary>
			public Guid MessageNodeId;
			public bool MessageOpend = false;
			public bool MessageEditable = false;
		}


		/// <summary>
		/// Inner node-attribute name class
		/// </summary>
		private class NodeAttributeName
		{
			//public declaration--------------------------------------
			public const string NodeId = "NodeId";
			/// <summary>
			/// XML attribute names under which each node's tag fields are stored; saveTreeView_Sub
			/// writes the same names as literal strings.
			/// </summary>
			public const string NodeName = "NodeName";
			public const string NodeText = "NodeText";
			public const string NodeExpanded = "NodeExpanded";
		}


		/// <summary>
		/// Inner node-name class
		/// </summary>
		private class NodeName
		{
			//public declaration--------------------------------------
			public const string Root = "Root";
			/// <summary>
			/// Internal identifiers of the system folders, kept in TreeNodeTag.NodeName.
			/// setupTreeView_Sub2 maps each to an icon and an AppSystemNodeId entry, and sortNode
			/// maps each to a fixed rank.
			/// </summary>
			public const string Receive = "Receive";
			public const string Send = "Send";
			public const string Sent = "Sent";
			public const string Draft = "Draft";
			public const string Trash = "Trash";
		}


		/// <summary>
		/// Inner node-text class
		/// </summary>
		private class NodeText
		{
			//public declaration--------------------------------------
			public const string Root = "Mail Box";
			/// <summary>
			/// Labels given to the system folders when setupTreeView has to build the default tree.
			/// </summary>
			public const string Receive = "Receive";
			public const string Send = "Send";
			public const string Sent = "Sent";
			public const string Draft = "Draft";
			public const string Trash = "Trash Box";
		}

		#region Delegate Type Declaration

		/// <summary>
		/// Delegate types matching methods that touch controls, so each method can call itself
		/// again through Control.Invoke when a worker calls it. d_sendMessage and d_receiveMessage
		/// start the workers with BeginInvoke.
		/// </summary>
		private delegate void d_displayCurrentMessage();
		private delegate void d_insertMessageListViewItem(ListViewItem lvi);
		private delegate void d_receiveMessage();
		private delegate void d_sendMessage();
		private delegate void d_setStatusBarText(string text);
		private delegate void d_setupMessageListView(bool selectedItemsRestore);
		private delegate void d_setupMessageListViewSelectedIndex(int selectedIndex);

		#endregion Delegate Type Declaration

		/// <summary>
		/// Windows Forms needs a single-threaded apartment for OLE drag and drop, which the tree
		/// and list use, and for the common dialogs.
		/// </summary>
		[STAThread]
		private static void Main()
		{
			Application.Run(new FormMain());
		}


		public FormMain()
		{
			InitializeComponent();
		}


		protected override void Dispose( bool disposing )
		{
			if (disposing){
				if (components != null){ 
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}


		#region Windows Form Designer generated code

		/// <summary>
		/// Designer layout. The Reply, Forward, Reedit, state, attachment, delete and source menu
		/// items start disabled until setupMenu enables them. The fourth toolbar button (index 3)
		/// is a separator, which toolBar1_ButtonClick skips. The message list columns are added in
		/// FormMain_Load, not here.
		/// </summary>
		private void InitializeComponent()
		{
            this.components = new System.ComponentModel.Container();
            System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormMain));
            this.mainMenu = new System.Windows.Forms.MainMenu();
            this.menuFile = new System.Windows.Forms.MenuItem();
            this.menuFileImport = new System.Windows.Forms.MenuItem();
            this.menuFileExport = new System.Windows.Forms.MenuItem();
            this.menuFileLine1 = new System.Windows.Forms.MenuItem();
            this.menuFileCompact = new System.Windows.Forms.MenuItem();
            this.menuFileDeleteTemp = new System.Windows.Forms.MenuItem();
            this.menuFileLine2 = new System.Windows.Forms.MenuItem();
            this.menuFileExit = new System.Windows.Forms.MenuItem();
            this.menuFolder = new System.Windows.Forms.MenuItem();
            this.menuFolderNew = new System.Windows.Forms.MenuItem();
            this.menuFolderDelete = new System.Windows.Forms.MenuItem();
            this.menuFolderRename = new System.Windows.Forms.MenuItem();
            this.menuFolderLine1 = new System.Windows.Forms.MenuItem();
            this.menuFolderSortAll = new System.Windows.Forms.MenuItem();
            this.menuFolderSortCurrent = new System.Windows.Forms.MenuItem();
            this.menuFolderLine2 = new System.Windows.Forms.MenuItem();
            this.menuFolderEmptyTrashBox = new System.Windows.Forms.MenuItem();
            this.menuMail = new System.Windows.Forms.MenuItem();
            this.menuMailNew = new System.Windows.Forms.MenuItem();
            this.menuMailRe = new System.Windows.Forms.MenuItem();
            this.menuMailFw = new System.Windows.Forms.MenuItem();
            this.menuMailLine1 = new System.Windows.Forms.MenuItem();
            this.menuMailEdit = new System.Windows.Forms.MenuItem();
            this.menuMailLine2 = new System.Windows.Forms.MenuItem();
            this.menuMailSR = new System.Windows.Forms.MenuItem();
            this.menuMailSend = new System.Windows.Forms.MenuItem();
            this.menuMailReceive = new System.Windows.Forms.MenuItem();
            this.menuMailBreak = new System.Windows.Forms.MenuItem();
            this.menuMailLine3 = new System.Windows.Forms.MenuItem();
            this.menuMailOpened = new System.Windows.Forms.MenuItem();
            this.menuMailUnopened = new System.Windows.Forms.MenuItem();
            this.menuMailLine4 = new System.Windows.Forms.MenuItem();
            this.menuMailOpenAttachment = new System.Windows.Forms.MenuItem();
            this.menuMailSaveAttachment = new System.Windows.Forms.MenuItem();
            this.menuMailDeleteAttachment = new System.Windows.Forms.MenuItem();
            this.menuMailLine5 = new System.Windows.Forms.MenuItem();
            this.menuMailDevelopAttachedMessage = new System.Windows.Forms.MenuItem();
            this.menuMailLine6 = new System.Windows.Forms.MenuItem();
            this.menuMailDelete = new System.Windows.Forms.MenuItem();
            this.menuMailLine7 = new System.Windows.Forms.MenuItem();
            this.menuMailSource = new System.Windows.Forms.MenuItem();
            this.menuMailReloadFromSource = new System.Windows.Forms.MenuItem();
            this.menuTool = new System.Windows.Forms.MenuItem();
            this.menuToolSetup = new System.Windows.Forms.MenuItem();
            this.menuToolLine1 = new System.Windows.Forms.MenuItem();
            this.menuToolAddressBook = new System.Windows.Forms.MenuItem();
            this.menuToolLine2 = new System.Windows.Forms.MenuItem();
            this.menuToolBeginDialup = new System.Windows.Forms.MenuItem();
            this.menuToolEndDialup = new System.Windows.Forms.MenuItem();
            this.menuHelp = new System.Windows.Forms.MenuItem();
            this.menuHelpReadme = new System.Windows.Forms.MenuItem();
            this.menuHelpUpdateCheck = new System.Windows.Forms.MenuItem();
            this.menuHelpWebsite = new System.Windows.Forms.MenuItem();
            this.menuHelpAbout = new System.Windows.Forms.MenuItem();
            this.toolBar1 = new System.Windows.Forms.ToolBar();
            this.toolBarButton1 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton2 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton3 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton4 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton5 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton6 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton7 = new System.Windows.Forms.ToolBarButton();
            this.toolBarButton8 = new System.Windows.Forms.ToolBarButton();
            this.imageToolBar = new System.Windows.Forms.ImageList(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.imageListPartMessage = new System.Windows.Forms.ImageList(this.components);
            this.imageListViewMessage = new System.Windows.Forms.ImageList(this.components);
            this.imageTreeView = new System.Windows.Forms.ImageList(this.components);
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.listViewPartMessage = new System.Windows.Forms.ListView();
            this.richDisplayText = new System.Windows.Forms.RichTextBox();
            this.labelHeader2 = new System.Windows.Forms.Label();
            this.labelHeader1 = new System.Windows.Forms.Label();
            this.splitter2 = new System.Windows.Forms.Splitter();
            this.listViewMessage = new System.Windows.Forms.ListView();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.treeView1 = new System.Windows.Forms.TreeView();
            this.statusBar1 = new System.Windows.Forms.StatusBar();
            this.timerAutoReceive = new System.Windows.Forms.Timer(this.components);
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // mainMenu
            // 
            this.mainMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuFile,
            this.menuFolder,
            this.menuMail,
            this.menuTool,
            this.menuHelp});
            // 
            // menuFile
            // 
            this.menuFile.Index = 0;
            this.menuFile.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuFileImport,
            this.menuFileExport,
            this.menuFileLine1,
            this.menuFileCompact,
            this.menuFileDeleteTemp,
            this.menuFileLine2,
            this.menuFileExit});
            this.menuFile.Text = "&File";
            // 
            // menuFileImport
            // 
            this.menuFileImport.Index = 0;
            this.menuFileImport.Text = "&Import";
            this.menuFileImport.Click += new System.EventHandler(this.menuFileImport_Click);
            // 
            // menuFileExport
            // 
            this.menuFileExport.Index = 1;
            this.menuFileExport.Text = "&Export";
            this.menuFileExport.Click += new System.EventHandler(this.menuFileExport_Click);
            // 
            // menuFileLine1
            // 
            this.menuFileLine1.Index = 2;
            this.menuFileLine1.Text = "-";
            // 
            // menuFileCompact
            // 
            this.menuFileCompact.Index = 3;
            this.menuFileCompact.Text = "&Compact Data File";
            this.menuFileCompact.Click += new System.EventHandler(this.menuFileCompact_Click);
            // 
            // menuFileDeleteTemp
            // 
            this.menuFileDeleteTemp.Index = 4;
            this.menuFileDeleteTemp.Text = "&Delete Temporary Files";
            this.menuFileDeleteTemp.Click += new System.EventHandler(this.menuFileDeleteTemp_Click);
            // 
            // menuFileLine2
            // 
            this.menuFileLine2.Index = 5;
            this.menuFileLine2.Text = "-";
            // 
            // menuFileExit
            // 
            this.menuFileExit.Index = 6;
            this.menuFileExit.Text = "E&xit";
            this.menuFileExit.Click += new System.EventHandler(this.menuFileExit_Click);
            // 
            // menuFolder
            // 
            this.menuFolder.Index = 1;
            this.menuFolder.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuFolderNew,
            this.menuFolderDelete,
            this.menuFolderRename,
            this.menuFolderLine1,
            this.menuFolderSortAll,
            this.menuFolderSortCurrent,
            this.menuFolderLine2,
            this.menuFolderEmptyTrashBox});
            this.menuFolder.Text = "F&older";
            // 
            // menuFolderNew
            // 
            this.menuFolderNew.Index = 0;
            this.menuFolderNew.Text = "&New";
            this.menuFolderNew.Click += new System.EventHandler(this.menuFolderNew_Click);
            // 
            // menuFolderDelete
            // 
            this.menuFolderDelete.Index = 1;
            this.menuFolderDelete.Text = "&Delete";
            this.menuFolderDelete.Click += new System.EventHandler(this.menuFolderDelete_Click);
            // 
            // menuFolderRename
            // 
            this.menuFolderRename.Index = 2;
            this.menuFolderRename.Text = "&Rename";
            this.menuFolderRename.Click += new System.EventHandler(this.menuFolderRename_Click);
            // 
            // menuFolderLine1
            // 
            this.menuFolderLine1.Index = 3;
            this.menuFolderLine1.Text = "-";
            // 
            // menuFolderSortAll
            // 
            this.menuFolderSortAll.Index = 4;
            this.menuFolderSortAll.Text = "Sort &All Folders";
            this.menuFolderSortAll.Click += new System.EventHandler(this.menuFolderSortAll_Click);
            // 
            // menuFolderSortCurrent
            // 
            this.menuFolderSortCurrent.Index = 5;
            this.menuFolderSortCurrent.Text = "Sort &Current Folder";
            this.menuFolderSortCurrent.Click += new System.EventHandler(this.menuFolderSortCurrent_Click);
            // 
            // menuFolderLine2
            // 
            this.menuFolderLine2.Index = 6;
            this.menuFolderLine2.Text = "-";
            // 
            // menuFolderEmptyTrashBox
            // 
            this.menuFolderEmptyTrashBox.Index = 7;
            this.menuFolderEmptyTrashBox.Text = "&Empty Trash Box";
            this.menuFolderEmptyTrashBox.Click += new System.EventHandler(this.menuFolderEmptyTrashBox_Click);
            // 
            // menuMail
            // 
            this.menuMail.Index = 2;
            this.menuMail.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuMailNew,
            this.menuMailRe,
            this.menuMailFw,
            this.menuMailLine1,
            this.menuMailEdit,
            this.menuMailLine2,
            this.menuMailSR,
            this.menuMailSend,
            this.menuMailReceive,
            this.menuMailBreak,
            this.menuMailLine3,
            this.menuMailOpened,
            this.menuMailUnopened,
            this.menuMailLine4,
            this.menuMailOpenAttachment,
            this.menuMailSaveAttachment,
            this.menuMailDeleteAttachment,
            this.menuMailLine5,
            this.menuMailDevelopAttachedMessage,
            this.menuMailLine6,
            this.menuMailDelete,
            this.menuMailLine7,
            this.menuMailSource,
            this.menuMailReloadFromSource});
            this.menuMail.Text = "&Mail";
            // 
            // menuMailNew
            // 
            this.menuMailNew.Index = 0;
            this.menuMailNew.Text = "&New";
            this.menuMailNew.Click += new System.EventHandler(this.menuMailNew_Click);
            // 
            // menuMailRe
            // 
            this.menuMailRe.Enabled = false;
            this.menuMailRe.Index = 1;
            this.menuMailRe.Text = "&Reply";
            this.menuMailRe.Click += new System.EventHandler(this.menuMailRe_Click);
            // 
            // menuMailFw
            // 
            this.menuMailFw.Enabled = false;
            this.menuMailFw.Index = 2;
            this.menuMailFw.Text = "&Forward";
            this.menuMailFw.Click += new System.EventHandler(this.menuMailFw_Click);
            // 
            // menuMailLine1
            // 
            this.menuMailLine1.Index = 3;
            this.menuMailLine1.Text = "-";
            // 
            // menuMailEdit
            // 
            this.menuMailEdit.Enabled = false;
            this.menuMailEdit.Index = 4;
            this.menuMailEdit.Text = "Re&edit";
            this.menuMailEdit.Click += new System.EventHandler(this.menuMailEdit_Click);
            // 
            // menuMailLine2
            // 
            this.menuMailLine2.Index = 5;
            this.menuMailLine2.Text = "-";
            // 
            // menuMailSR
            // 
            this.menuMailSR.Index = 6;
            this.menuMailSR.Text = "Send &and Receive";
            this.menuMailSR.Click += new System.EventHandler(this.menuMailSR_Click);
            // 
            // menuMailSend
            // 
            this.menuMailSend.Index = 7;
            this.menuMailSend.Text = "&Send";
            this.menuMailSend.Click += new System.EventHandler(this.menuMailSend_Click);
            // 
            // menuMailReceive
            // 
            this.menuMailReceive.Index = 8;
            this.menuMailReceive.Text = "Re&ceive";
            this.menuMailReceive.Click += new System.EventHandler(this.menuMailReceive_Click);
            // 
            // menuMailBreak
            // 
            this.menuMailBreak.Index = 9;
            this.menuMailBreak.Text = "&Break Send and Receive";
            this.menuMailBreak.Click += new System.EventHandler(this.menuMailBreak_Click);
            // 
            // menuMailLine3
            // 
            this.menuMailLine3.Index = 10;
            this.menuMailLine3.Text = "-";
            // 
            // menuMailOpened
            // 
            this.menuMailOpened.Enabled = false;
            this.menuMailOpened.Index = 11;
            this.menuMailOpened.Text = "Set to &Opened State";
            this.menuMailOpened.Click += new System.EventHandler(this.menuMailOpened_Click);
            // 
            // menuMailUnopened
            // 
            this.menuMailUnopened.Enabled = false;
            this.menuMailUnopened.Index = 12;
            this.menuMailUnopened.Text = "Set to &Unopened State";
            this.menuMailUnopened.Click += new System.EventHandler(this.menuMailUnopened_Click);
            // 
            // menuMailLine4
            // 
            this.menuMailLine4.Index = 13;
            this.menuMailLine4.Text = "-";
            // 
            // menuMailOpenAttachment
            // 
            this.menuMailOpenAttachment.Enabled = false;
            this.menuMailOpenAttachment.Index = 14;
            this.menuMailOpenAttachment.Text = "O&pen Attachments";
            this.menuMailOpenAttachment.Click += new System.EventHandler(this.menuMailOpenAttachment_Click);
            // 
            // menuMailSaveAttachment
            // 
            this.menuMailSaveAttachment.Enabled = false;
            this.menuMailSaveAttachment.Index = 15;
            this.menuMailSaveAttachment.Text = "Sa&ve Attachments";
            this.menuMailSaveAttachment.Click += new System.EventHandler(this.menuMailSaveAttachment_Click);
            // 
            // menuMailDeleteAttachment
            // 
            this.menuMailDeleteAttachment.Enabled = false;
            this.menuMailDeleteAttachment.Index = 16;
            this.menuMailDeleteAttachment.Text = "Dele&te Attachments";
            this.menuMailDeleteAttachment.Click += new System.EventHandler(this.menuMailDeleteAttachment_Click);
            // 
            // menuMailLine5
            // 
            this.menuMailLine5.Index = 17;
            this.menuMailLine5.Text = "-";
            // 
            // menuMailDevelopAttachedMessage
            // 
            this.menuMailDevelopAttachedMessage.Enabled = false;
            this.menuMailDevelopAttachedMessage.Index = 18;
            this.menuMailDevelopAttachedMessage.Text = "Deve&lop Attached Message";
            this.menuMailDevelopAttachedMessage.Click += new System.EventHandler(this.menuMailDevelopAttachedMessage_Click);
            // 
            // menuMailLine6
            // 
            this.menuMailLine6.Index = 19;
            this.menuMailLine6.Text = "-";
            // 
            // menuMailDelete
            // 
            this.menuMailDelete.Enabled = false;
            this.menuMailDelete.Index = 20;
            this.menuMailDelete.Text = "&Delete Mail";
            this.menuMailDelete.Click += new System.EventHandler(this.menuMailDelete_Click);
            // 
            // menuMailLine7
            // 
            this.menuMailLine7.Index = 21;
            this.menuMailLine7.Text = "-";
            // 
            // menuMailSource
            // 
            this.menuMailSource.Enabled = false;
            this.menuMailSource.Index = 22;
            this.menuMailSource.Text = "D&isplay Source Message";
            this.menuMailSource.Click += new System.EventHandler(this.menuMailSource_Click);
            // 
            // menuMailReloadFromSource
            // 
            this.menuMailReloadFromSource.Enabled = false;
            this.menuMailReloadFromSource.Index = 23;
            this.menuMailReloadFromSource.Text = "Reload Fro&m Source Message";
            this.menuMailReloadFromSource.Click += new System.EventHandler(this.menuMailReloadFromSource_Click);
            // 
            // menuTool
            // 
            this.menuTool.Index = 3;
            this.menuTool.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuToolSetup,
            this.menuToolLine1,
            this.menuToolAddressBook,
            this.menuToolLine2,
            this.menuToolBeginDialup,
            this.menuToolEndDialup});
            this.menuTool.Text = "&Tools";
            // 
            // menuToolSetup
            // 
            this.menuToolSetup.Index = 0;
            this.menuToolSetup.Text = "&Setup";
            this.menuToolSetup.Click += new System.EventHandler(this.menuToolSetup_Click);
            // 
            // menuToolLine1
            // 
            this.menuToolLine1.Index = 1;
            this.menuToolLine1.Text = "-";
            // 
            // menuToolAddressBook
            // 
            this.menuToolAddressBook.Index = 2;
            this.menuToolAddressBook.Text = "&Address Book";
            this.menuToolAddressBook.Click += new System.EventHandler(this.menuToolAddressBook_Click);
            // 
            // menuToolLine2
            // 
            this.menuToolLine2.Index = 3;
            this.menuToolLine2.Text = "-";
            // 
            // menuToolBeginDialup
            // 
            this.menuToolBeginDialup.Index = 4;
            this.menuToolBeginDialup.Text = "&Begin Dial-up Connection";
            this.menuToolBeginDialup.Click += new System.EventHandler(this.menuToolBeginDialup_Click);
            // 
            // menuToolEndDialup
            // 
            this.menuToolEndDialup.Index = 5;
            this.menuToolEndDialup.Text = "&End Dial-up Connection";
            this.menuToolEndDialup.Click += new System.EventHandler(this.menuToolEndDialup_Click);
            // 
            // menuHelp
            // 
            this.menuHelp.Index = 4;
            this.menuHelp.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuHelpReadme,
            this.menuHelpUpdateCheck,
            this.menuHelpWebsite,
            this.menuHelpAbout});
            this.menuHelp.Text = "&Help";
            // 
            // menuHelpReadme
            // 
            this.menuHelpReadme.Index = 0;
            this.menuHelpReadme.Text = "&Readme";
            this.menuHelpReadme.Click += new System.EventHandler(this.menuHelpReadme_Click);
            // 
            // menuHelpUpdateCheck
            // 
            this.menuHelpUpdateCheck.Index = 1;
            this.menuHelpUpdateCheck.Text = "&Check Latest Release";
            this.menuHelpUpdateCheck.Click += new System.EventHandler(this.menuHelpUpdateCheck_Click);
            // 
            // menuHelpWebsite
            // 
            this.menuHelpWebsite.Index = 2;
            this.menuHelpWebsite.Text = "Web&site";
            this.menuHelpWebsite.Click += new System.EventHandler(this.menuHelpWebsite_Click);
            // 
            // menuHelpAbout
            // 
            this.menuHelpAbout.Index = 3;
            this.menuHelpAbout.Text = "&About";
            this.menuHelpAbout.Click += new System.EventHandler(this.menuHelpAbout_Click);
            // 
            // toolBar1
            // 
            this.toolBar1.Appearance = System.Windows.Forms.ToolBarAppearance.Flat;
            this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.toolBarButton1,
            this.toolBarButton2,
            this.toolBarButton3,
            this.toolBarButton4,
            this.toolBarButton5,
            this.toolBarButton6,
            this.toolBarButton7,
            this.toolBarButton8});
            this.toolBar1.DropDownArrows = true;
            this.toolBar1.ImageList = this.imageToolBar;
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.ShowToolTips = true;
            this.toolBar1.Size = new System.Drawing.Size(892, 25);
            this.toolBar1.TabIndex = 0;
            this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
            // 
            // toolBarButton1
            // 
            this.toolBarButton1.ImageIndex = 0;
            this.toolBarButton1.ToolTipText = "New";
            // 
            // toolBarButton2
            // 
            this.toolBarButton2.ImageIndex = 1;
            this.toolBarButton2.ToolTipText = "Reply";
            // 
            // toolBarButton3
            // 
            this.toolBarButton3.ImageIndex = 2;
            this.toolBarButton3.ToolTipText = "Forward";
            // 
            // toolBarButton4
            // 
            this.toolBarButton4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator;
            // 
            // toolBarButton5
            // 
            this.toolBarButton5.ImageIndex = 3;
            this.toolBarButton5.ToolTipText = "Send and Receive";
            // 
            // toolBarButton6
            // 
            this.toolBarButton6.ImageIndex = 4;
            this.toolBarButton6.ToolTipText = "Receive";
            // 
            // toolBarButton7
            // 
            this.toolBarButton7.ImageIndex = 5;
            this.toolBarButton7.ToolTipText = "Send";
            // 
            // toolBarButton8
            // 
            this.toolBarButton8.ImageIndex = 6;
            this.toolBarButton8.ToolTipText = "Address Book";
            // 
            // imageToolBar
            // 
            this.imageToolBar.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageToolBar.ImageSize = new System.Drawing.Size(16, 16);
            this.imageToolBar.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageToolBar.ImageStream")));
            this.imageToolBar.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // imageListPartMessage
            // 
            this.imageListPartMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageListPartMessage.ImageSize = new System.Drawing.Size(16, 16);
            this.imageListPartMessage.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // imageListViewMessage
            // 
            this.imageListViewMessage.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageListViewMessage.ImageSize = new System.Drawing.Size(16, 16);
            this.imageListViewMessage.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListViewMessage.ImageStream")));
            this.imageListViewMessage.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // imageTreeView
            // 
            this.imageTreeView.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
            this.imageTreeView.ImageSize = new System.Drawing.Size(16, 16);
            this.imageTreeView.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageTreeView.ImageStream")));
            this.imageTreeView.TransparentColor = System.Drawing.Color.Transparent;
            // 
            // panel1
            // 
            this.panel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel2,
            this.splitter2,
            this.listViewMessage,
            this.splitter1,
            this.treeView1});
            this.panel1.Location = new System.Drawing.Point(0, 24);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(891, 589);
            this.panel1.TabIndex = 1;
            // 
            // panel2
            // 
            this.panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.listViewPartMessage,
            this.richDisplayText,
            this.labelHeader2,
            this.labelHeader1});
            this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel2.Location = new System.Drawing.Point(185, 103);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(706, 486);
            this.panel2.TabIndex = 4;
            // 
            // listViewPartMessage
            // 
            this.listViewPartMessage.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.listViewPartMessage.BackColor = System.Drawing.SystemColors.Control;
            this.listViewPartMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.listViewPartMessage.HideSelection = false;
            this.listViewPartMessage.Location = new System.Drawing.Point(0, 448);
            this.listViewPartMessage.Name = "listViewPartMessage";
            this.listViewPartMessage.Size = new System.Drawing.Size(702, 34);
            this.listViewPartMessage.SmallImageList = this.imageListPartMessage;
            this.listViewPartMessage.TabIndex = 3;
            this.listViewPartMessage.View = System.Windows.Forms.View.List;
            this.listViewPartMessage.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewPartMessage_KeyDown);
            this.listViewPartMessage.DoubleClick += new System.EventHandler(this.listViewPartMessage_DoubleClick);
            this.listViewPartMessage.Leave += new System.EventHandler(this.listViewPartMessage_Leave);
            this.listViewPartMessage.SelectedIndexChanged += new System.EventHandler(this.listViewPartMessage_SelectedIndexChanged);
            // 
            // richDisplayText
            // 
            this.richDisplayText.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.richDisplayText.BackColor = System.Drawing.SystemColors.Window;
            this.richDisplayText.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.richDisplayText.ForeColor = System.Drawing.SystemColors.WindowText;
            this.richDisplayText.Location = new System.Drawing.Point(0, 38);
            this.richDisplayText.Name = "richDisplayText";
            this.richDisplayText.ReadOnly = true;
            this.richDisplayText.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth;
            this.richDisplayText.Size = new System.Drawing.Size(702, 407);
            this.richDisplayText.TabIndex = 2;
            this.richDisplayText.Text = "";
            this.richDisplayText.LinkClicked += new System.Windows.Forms.LinkClickedEventHandler(this.richDisplayText_LinkClicked);
            // 
            // labelHeader2
            // 
            this.labelHeader2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelHeader2.Location = new System.Drawing.Point(3, 20);
            this.labelHeader2.Name = "labelHeader2";
            this.labelHeader2.Size = new System.Drawing.Size(877, 12);
            this.labelHeader2.TabIndex = 1;
            this.labelHeader2.Text = "Subject:          Date:";
            this.labelHeader2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelHeader2.UseMnemonic = false;
            // 
            // labelHeader1
            // 
            this.labelHeader1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.labelHeader1.Location = new System.Drawing.Point(3, 3);
            this.labelHeader1.Name = "labelHeader1";
            this.labelHeader1.Size = new System.Drawing.Size(877, 12);
            this.labelHeader1.TabIndex = 0;
            this.labelHeader1.Text = "Sender:          To:";
            this.labelHeader1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.labelHeader1.UseMnemonic = false;
            // 
            // splitter2
            // 
            this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter2.Location = new System.Drawing.Point(185, 100);
            this.splitter2.Name = "splitter2";
            this.splitter2.Size = new System.Drawing.Size(706, 3);
            this.splitter2.TabIndex = 3;
            this.splitter2.TabStop = false;
            // 
            // listViewMessage
            // 
            this.listViewMessage.Dock = System.Windows.Forms.DockStyle.Top;
            this.listViewMessage.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.listViewMessage.FullRowSelect = true;
            this.listViewMessage.HideSelection = false;
            this.listViewMessage.Location = new System.Drawing.Point(185, 0);
            this.listViewMessage.Name = "listViewMessage";
            this.listViewMessage.Size = new System.Drawing.Size(706, 100);
            this.listViewMessage.SmallImageList = this.imageListViewMessage;
            this.listViewMessage.TabIndex = 2;
            this.listViewMessage.View = System.Windows.Forms.View.Details;
            this.listViewMessage.KeyDown += new System.Windows.Forms.KeyEventHandler(this.listViewMessage_KeyDown);
            this.listViewMessage.DoubleClick += new System.EventHandler(this.listViewMessage_DoubleClick);
            this.listViewMessage.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewMessage_ColumnClick);
            this.listViewMessage.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.listViewMessage_ItemDrag);
            this.listViewMessage.SelectedIndexChanged += new System.EventHandler(this.listViewMessage_SelectedIndexChanged);
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(182, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 589);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // treeView1
            // 
            this.treeView1.AllowDrop = true;
            this.treeView1.Dock = System.Windows.Forms.DockStyle.Left;
            this.treeView1.Font = new System.Drawing.Font("MS UI Gothic", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.treeView1.HideSelection = false;
            this.treeView1.ImageIndex = 6;
            this.treeView1.ImageList = this.imageTreeView;
            this.treeView1.Name = "treeView1";
            this.treeView1.SelectedImageIndex = 7;
            this.treeView1.Size = new System.Drawing.Size(182, 589);
            this.treeView1.TabIndex = 0;
            this.treeView1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.treeView1_KeyDown);
            this.treeView1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeView1_MouseDown);
            this.treeView1.AfterExpand += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterExpand);
            this.treeView1.AfterCollapse += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterCollapse);
            this.treeView1.DragOver += new System.Windows.Forms.DragEventHandler(this.treeView1_DragOver);
            this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
            this.treeView1.AfterLabelEdit += new System.Windows.Forms.NodeLabelEditEventHandler(this.treeView1_AfterLabelEdit);
            this.treeView1.ItemDrag += new System.Windows.Forms.ItemDragEventHandler(this.treeView1_ItemDrag);
            this.treeView1.DragLeave += new System.EventHandler(this.treeView1_DragLeave);
            this.treeView1.DragDrop += new System.Windows.Forms.DragEventHandler(this.treeView1_DragDrop);
            // 
            // statusBar1
            // 
            this.statusBar1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.statusBar1.Dock = System.Windows.Forms.DockStyle.None;
            this.statusBar1.Location = new System.Drawing.Point(0, 614);
            this.statusBar1.Name = "statusBar1";
            this.statusBar1.SizingGrip = false;
            this.statusBar1.Size = new System.Drawing.Size(892, 19);
            this.statusBar1.TabIndex = 2;
            // 
            // timerAutoReceive
            // 
            this.timerAutoReceive.Tick += new System.EventHandler(this.timerAutoReceive_Tick);
            // 
            // FormMain
            // 
            this.AutoScale = false;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 12);
            this.ClientSize = new System.Drawing.Size(892, 633);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel1,
            this.statusBar1,
            this.toolBar1});
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.KeyPreview = true;
            this.Menu = this.mainMenu;
            this.Name = "FormMain";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Mail Manager";
            this.KeyDown += new System.Windows.Forms.KeyEventHandler(this.FormMain_KeyDown);
            this.Closing += new System.ComponentModel.CancelEventHandler(this.FormMain_Closing);
            this.Load += new System.EventHandler(this.FormMain_Load);
            this.Activated += new System.EventHandler(this.FormMain_Activated);
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion
		
		//private method------------------------------------------
		
		/// <summary>
		/// Create a new mdb file.
		/// </summary>
		/// <param name="fileName">file name to create</param>
		/// <returns>true=ok / false=miss</returns>
		private bool createNewDataFile(string fileName)
		{

			// Builds a new data file. stmtbl holds one row with the product name and data version,
			// trvtbl one row for the folder-tree XML, md1tbl the per-message header fields and
			// state flags, md2tbl the body text with tab-separated attachment lists, and uidtbl
			// hashed server unique IDs. adrtbl and sgntbl hold name/e-mail and name/body pairs.
			// AwBoolCount records the outcome of opening the file and of each later statement, and
			// the method returns true only when none of them failed.
			AwBoolCount bc = new AwBoolCount();
			AwDao dao = new AwDao();
			AwDbData dbData = new AwDbData(fileName);
			string sql;
			bool rtnB;

			rtnB = dao.CreateDatabase(fileName);
			rtnB = dbData.Open();
			bc.AddValue(rtnB);

			sql = "Create Table stmtbl";
			sql += " (stm_name LongText";
			sql += ",stm_dataver LongText";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "Create Table trvtbl";
			sql += " (trv_xml LongText";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "Create Table md1tbl";
			sql += " (md1_id Guid";
			sql += ",md1_from LongText";
			sql += ",md1_sender LongText";
			sql += ",md1_replyto LongText";
			sql += ",md1_to LongText";
			sql += ",md1_cc LongText";
			sql += ",md1_bcc LongText";
			sql += ",md1_subject LongText";
			sql += ",md1_messageid LongText";
			sql += ",md1_inreplyto LongText";
			sql += ",md1_references LongText";
			sql += ",md1_date1 DateTime";
			sql += ",md1_date2 DateTime";
			sql += ",md1_date3 DateTime";
			sql += ",md1_size Long";
			sql += ",md1_attachment Bit";
			sql += ",md1_opened Bit";
			sql += ",md1_permitedit Bit";
			sql += ",md1_permitsend Bit";
			sql += ",md1_nodeid Guid";
			sql += ",PRIMARY KEY (md1_id)";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "Create Table md2tbl";
			sql += " (md2_id Guid";
			sql += ",md2_text LongText";
			sql += ",md2_type LongText";
			sql += ",md2_filename LongText";
			sql += ",md2_encoding LongText";
			sql += ",md2_cacheid LongText";
			sql += ",PRIMARY KEY (md2_id)";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);


			sql = "Create Table uidtbl";
			sql += " (uid_id LongText";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "Create Table adrtbl";
			sql += " (adr_id Guid";
			sql += ",adr_name LongText";
			sql += ",adr_email LongText";
			sql += ",PRIMARY KEY (adr_id)";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "Create Table sgntbl";
			sql += " (sgn_id Guid";
			sql += ",sgn_name LongText";
			sql += ",sgn_body LongText";
			sql += ",PRIMARY KEY (sgn_id)";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			// getDataFileEnabled compares this product name and AppValue.DataVersion on every
			// start, so a file written with another data version is rejected.
			sql = "Insert Into stmtbl ";
			sql += "Values ('" + Application.ProductName + "'";
			sql += ",'" + AppValue.DataVersion + "'";
			sql += ")";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			// trvtbl must hold exactly one row: saveTreeView updates it with no WHERE clause, and
			// setupTreeView reads it with ExecuteScalar. The empty string is what the first start
			// reads.
			sql = "Insert Into trvtbl Values ('')";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			// Index over the message ID and folder ID columns. The uidtbl index below serves the
			// duplicate-UID lookup in receiveMessage_Thread.
			sql = "CREATE INDEX lst_index ON md1tbl ";
			sql += "(md1_messageid, md1_nodeid)";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "CREATE INDEX lst_index ON uidtbl ";
			sql += "(uid_id)";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			sql = "CREATE INDEX adr_index ON adrtbl ";
			sql += "(adr_name, adr_email)";
			rtnB = dbData.Execute(sql, false);
			bc.AddValue(rtnB);

			rtnB = dbData.Close();
			bc.AddValue(rtnB);

			if (bc.FalseCount == 0){
				return true;
			}
			else{
				return false;
			}

		}


		/// <summary>
		/// Confirm the availability of the data file
		/// </summary>
		/// <param name="fileName">file name to confirm</param>
		/// <returns>enabled or not</returns>
		private bool getDataFileEnabled(string fileName)
		{

			// Accepts a data file only if the first row of stmtbl matches Application.ProductName
			// and AppValue.DataVersion. A missing table, an unreadable file or any other exception
			// leaves the result false, and FormMain_Load then refuses to start.
			bool rtnB = false;
			AwDbData dbData = new AwDbData(fileName);
			DataTable table = new DataTable();

			try{

				string sql;
				sql = "SELECT * FROM stmtbl";
				dbData.Open();
				dbData.Fill(table, sql, false);
				dbData.Close();
				if (0 < table.Rows.Count){
					DataRow dr = table.Rows[0];
					if (dr["stm_name"].ToString() == Application.ProductName &&
						dr["stm_dataver"].ToString() == AppValue.DataVersion)
					{
						rtnB = true;
					}
				}

			}
			catch{
			}

			return rtnB;

		}


		/// <summary>
		/// Send messages
		/// </summary>
		private void sendMessage_Thread()
		{

			// Send worker, started through BeginInvoke. It loads the Send folder rows with
			// md1_permitsend TRUE into its own AwDbExData, connects (after POP-before-SMTP when
			// enabled), rewrites each message's Date and Message-Id headers, and sends it. Each
			// sent message is moved to Sent; the first failure stops the run.
			AwDbExData dbExDataMd1 = null;
			try
			{

				dbExDataMd1 = new AwDbExData(AppCommon.DataFileName, "md1tbl");
				string sql;
				string statusBarText;
				sql = "SELECT * FROM md1tbl";
				// Jet SQL takes GUID literals in braces; the DataView filter below compares
				// against the plain string form instead.
				sql += " WHERE md1_nodeid = {" + AppSystemNodeId.Send.ToString() + "}";
				sql += " AND md1_permitsend = TRUE";
				dbExDataMd1.Fill(sql);

				DataView dvMd1 = dbExDataMd1.View;
				int cnt = 0;
				statusBarText = "Sending (Esc=Interrupt)";
				setStatusBarText(statusBarText);
				// The loop depends on this filter. Once a sent row's md1_nodeid becomes Sent, the
				// row leaves the view, so dvMd1[0] is always the next unsent message and the loop
				// ends when the view is empty.
				dvMd1.RowFilter = "md1_nodeid = '" + AppSystemNodeId.Send.ToString() + "'";
				// The total is captured before sending and used for the "n / total" progress text,
				// because the view's count shrinks as messages leave it.
				int rowCount = dvMd1.Count;

				#region pop before smtp
				// With POP-before-SMTP enabled, a POP login must succeed first. Otherwise the run
				// stops before any SMTP connection and tells the user, unless errors are muted.
				if (AppCommon.PopBeforSmtp && !executePopBeforSmtp()){
					if (_showErrMsg){
						string msg = "Cannot connect to the POP server.    ";
						MessageBox.Show(msg, "Confirmation",
							MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
					return;
				}
				#endregion

				if (!_smtp.Connect()){
					if (_showErrMsg){
						string msg = "Cannot connect to the SMTP server.    ";
						MessageBox.Show(msg, "Confirmation",
							MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
					return;
				}

				while (0 < dvMd1.Count)
				{
					Guid messageDataId = (Guid)dvMd1[0]["md1_id"];
					string srcFilePath = AppCommon.GetSrcMessagePath(messageDataId, true);
					// Uses the encoding detected from the stored source and falls back to the
					// configured charset when none is found; the same rule recurs wherever a
					// source message is read.
					Encoding enc = AppCommon.GetSrcMessageEncoding(messageDataId, true);
					if (enc == null){
						enc = AppCommon.CharsetEnc;
					}

					#region Field's correcting

					#region Date field
					// The "r" pattern formats local time and ends in the literal text GMT without
					// converting. That suffix is replaced with the local offset minus its colon,
					// so "+09:00" becomes "+0900".
					string theDate = DateTime.Now.ToString("r");
					string timezone = DateTime.Now.ToString("zzz").Replace(":", "");
					theDate = theDate.Replace("GMT", timezone);
					AppCommon.ReplaceSrcMessageHeaderFieldValue(
						messageDataId, true, enc, "Date", theDate);
					#endregion Date field

					#region Message-Id field
					int idx;
					// The Message-Id is a new GUID followed by the sender address from its first
					// "@" onward. If the address has no "@", the shared AppCommon.FromAddress is
					// itself prefixed with "@", a change that persists for later messages, and the
					// whole address becomes the suffix.
					idx = AppCommon.FromAddress.IndexOf("@");
					if (idx < 0){
						idx = 0;
						AppCommon.FromAddress = "@" + AppCommon.FromAddress;
					}
					string atmarkAddress = AppCommon.FromAddress.Substring(idx).Trim();
					string msgId = "<" + Guid.NewGuid().ToString() + atmarkAddress + ">";
					AppCommon.ReplaceSrcMessageHeaderFieldValue(
						messageDataId, true, enc, "Message-Id", msgId);
					// Stores the same ID in the row, so md1_messageid matches the header just
					// written into the source file.
					dvMd1[0].BeginEdit();
					dvMd1[0]["md1_messageid"] = msgId;
					dvMd1[0].EndEdit();
					#endregion Message-Id field

					#endregion Field's correcting

					cnt++;
					// The size is only shown in the status text. The "#,###" format prints 1234567
					// as "1,234,567" and prints nothing for 0.
					long l = AwFileProcessing.GetSize(srcFilePath);
					statusBarText = 
						"Sending (Esc=Interrupt)  " + cnt + " / " + rowCount +
						"  Size = " + l.ToString("#,###");
					setStatusBarText(statusBarText);

					// The whole source file is read as text in the chosen encoding and passed to
					// the SMTP client with that encoding.
					bool rtnB = _smtp.SendMessage(
						AwFileProcessing.ReadText(srcFilePath, enc), enc);
					if (rtnB){
						// On success, md1_date1 (the Sent Date column) gets the current time, the
						// row moves to Sent and is written back at once. The filter then drops it
						// from dvMd1.
						dvMd1[0].BeginEdit();
						dvMd1[0]["md1_date1"] = DateTime.Now.ToString();
						dvMd1[0]["md1_nodeid"] = AppSystemNodeId.Sent;
						dvMd1[0].EndEdit();
						dbExDataMd1.Update();
					}
					else{
						// On failure the run stops at this message, leaving it and any later ones
						// in the Send folder.
						dvMd1[0].CancelEdit();
						if (_showErrMsg){
							string msg = "An error occurred.    ";
							MessageBox.Show(msg, "Confirmation",
								MessageBoxButtons.OK, MessageBoxIcon.Information);
						}
						break;
					}
				}

			}
			catch{
			}
			finally{
				#region Finalization
				// The shared AppCommon datasets are touched only on the UI thread through Invoke.
				// Update followed by Refill lets the main view pick up rows this worker changed
				// through its own adapter.
				this.Invoke(new MethodInvoker(delegate{
					AppCommon.DbExDataMd1.Update();
					AppCommon.DbExDataMd1.Refill();
				}));
				#region When send or sent mode
				// The list is rebuilt only when Send or Sent is shown, the two folders whose
				// content changed; each call marshals itself to the UI thread.
				if (_currentNodeId == AppSystemNodeId.Send || _currentNodeId == AppSystemNodeId.Sent){
					setupMessageListView(false);
					setupMessageListViewSelectedIndex(0);
					displayCurrentMessage();
				}
				#endregion
				dbExDataMd1 = null;
				// Runs even after an exception or a forced close. POP is closed only in the
				// POP-before-SMTP case, where this run used it.
				_smtp.Close();
				if (AppCommon.PopBeforSmtp){
					_pop.Close();
				}
				// Forces a collection and waits for finalizers before the method returns and the
				// callback clears _isSending.
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
				#endregion
			}

		}


		private void sendMessage_Callback(System.IAsyncResult ar)
		{
			// Runs when sendMessage_Thread has returned. Clearing the flag lets the wait loop in
			// menuMailSend_Click exit and call EndInvoke.
			_isSending = false;
		}


		/// <summary>
		/// Receive messages
		/// </summary>
		private void receiveMessage_Thread()
		{

			// Receive worker. It connects to POP and lists the messages and their unique IDs.
			// Messages whose hashed ID is already in uidtbl are skipped; the others are downloaded
			// into new source files, parsed into the Receive folder and recorded in uidtbl. The
			// server copy is deleted unless AppCommon.LeaveMessage is set.
			AwDbData dbData = new AwDbData(AppCommon.DataFileName);
			try
			{

				string sql;
				string statusBarText;
				statusBarText = "Receiving (Esc=Interrupt)";
				setStatusBarText(statusBarText);
				if (!_pop.Connect()){
					if (_showErrMsg){
						string msg = "Cannot connect to the POP server    ";
						MessageBox.Show(msg, "Confirmation",
							MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
					return;
				}
				// Each list entry is split on a space and its second field used: the size from the
				// message list and the ID from the UID list. For example, "3 2048" gives a size of
				// 2048 for message 3.
				string[] fileNameList = _pop.GetMessageList();
				string[] fileUniqueIdList = _pop.GetMessageUniqueIdList();
				int fileCount = 0;
				if (fileNameList != null){
					fileCount = fileNameList.Length;
				}

				// Without a UID list the known-ID table is emptied. Every hash then stays empty,
				// so every listed message is downloaded.
				if (fileUniqueIdList == null){
					sql = "DELETE * FROM uidtbl";
					dbData.Execute(sql, true);
				}

				// POP message numbers start at 1, so j = i + 1 is used for retrieving and deleting
				// while i indexes the arrays.
				for (int i = 0; i < fileCount; i++)
				{

					int j = i + 1;

					int fileSize = 0;
					try{
						// A missing or non-numeric size leaves 0, which shows as empty in the
						// status text.
						fileSize = int.Parse(fileNameList[i].Split(' ')[1]);
					}
					catch{
					}

					string uniqueId = "";
					string hashUniqueId = "";
					try{
						uniqueId = fileUniqueIdList[i].Split(' ')[1];
						// Only the hash is stored. A missing entry or a hashing failure leaves it
						// empty, which turns off the duplicate check for this message.
						hashUniqueId = AwHash.GetHashString(uniqueId, Encoding.ASCII);
					}
					catch{
					}

					statusBarText = 
						"Receiving (Esc=Interrupt)  " + j + " / " + fileCount +
						"  Size = " + fileSize.ToString("#,###");
					setStatusBarText(statusBarText);

					// for duplicate-uid
					sql = "SELECT uid_id FROM uidtbl";
					sql += " WHERE uid_id = '" + hashUniqueId + "'";
					// ExecuteScalar returns null when no row matches, so a non-null result means
					// this ID was seen before.
					Object uidCntObj = dbData.ExecuteScalar(sql, true);

					// A message already downloaded is not fetched again; it is only deleted from
					// the server when copies are not kept there.
					if (hashUniqueId != "" && uidCntObj != null){
						// delete if exists
						if (!AppCommon.LeaveMessage){
							_pop.DeleteMessage(j);
						}
					}
					else{

						byte[] bytes = _pop.ReceiveMessageBytes(j);
						// A failed download ends the run. With errors shown, the user is told and
						// the method returns at once; when muted, the loop is left silently. The
						// finally block closes POP either way.
						if (bytes == null){
							if (_showErrMsg){
								string msg = "An error occurred.    ";
								MessageBox.Show(msg, "Confirmation",
									MessageBoxButtons.OK, MessageBoxIcon.Information);
								return;
							}
							break;
						}

						// Each received message gets a fresh GUID that names its source file and
						// keys its md1 and md2 rows. The cache and the rows are then built from
						// the saved bytes.
						Guid messageDataId = Guid.NewGuid();
						AwFileProcessing.WriteBytes(AppCommon.GetSrcMessagePath(messageDataId, true), bytes);
						Encoding enc = AppCommon.GetSrcMessageEncoding(messageDataId, true);
						if (enc == null){
							enc = AppCommon.CharsetEnc;
						}
						AppCommon.CreateCacheMessage(messageDataId, true, enc);
						AppCommon.SetupMdbDataFromSrcMessage(messageDataId, true, enc,
							AppSystemNodeId.Receive);

						// Add item to MessageListView When receive mode
						if (_currentNodeId == AppSystemNodeId.Receive){
							// When the Receive folder is on screen, the new item is inserted at
							// the top through the marshaled insert instead of rebuilding the list.
							// The row comes from the shared dataset that
							// SetupMdbDataFromSrcMessage filled.
							DataRow dr =
								AppCommon.DbExDataMd1.GetDataRow(new object[]{messageDataId});
							ListViewItem lvi = getMessageListViewItem(dr);
							insertMessageListViewItem(lvi);
						}

						// Add UniqueId
						sql = "Insert Into uidtbl Values ('" + hashUniqueId + "')";
						// The ID is recorded only after the message is stored, so a failure before
						// this point makes the message download again next time.
						dbData.Execute(sql, true);

						if (!AppCommon.LeaveMessage){
							_pop.DeleteMessage(j);
						}

						// Counted so menuMailReceive_Click can decide whether an auto-receive
						// shows a notification.
						_newReceivedCount++;

					}

				}

			}
			catch{
				// Any exception ends the run, including those caused by ForciblyClose during a
				// break. It is reported unless muted, and a break mutes errors before forcing the
				// close.
				if (_showErrMsg){
					string msg = "An error occurred.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			finally{
				_pop.Close();
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
			}

		}


		private void receiveMessage_Callback(IAsyncResult ar)
		{
			// Runs when receiveMessage_Thread has returned; clearing the flag ends the wait loop
			// in menuMailReceive_Click.
			_isReceiving = false;
		}


		/// <summary>
		/// Account of pop before send
		/// </summary>
		private bool executePopBeforSmtp()
		{

			// POP-before-SMTP step: a POP login that succeeds is closed again, followed by a
			// half-second pause before the caller opens SMTP. It returns false when the login
			// fails.
			if (!_pop.Connect()){
				return false;
			}
			_pop.Close();
			System.Threading.Thread.Sleep(500);

			return true;

		}


		/// <summary>
		/// Move a message
		/// </summary>
		/// <param name="id">message-id</param>
		/// <param name="dstNode">destination's tree-node</param>
		/// <param name="update">whether update or not</param>
		private void moveMessage(Guid id, TreeNode dstNode, bool update)
		{

			// Moves a message by changing md1_nodeid in the shared dataset. A move into Send needs
			// a non-blank To and a non-empty Subject; otherwise the edit is cancelled with a
			// message. Only rows with md1_permitedit become sendable, and others keep their
			// md1_permitsend value. Changes are written back only when update is true, so batch
			// callers pass false and call Update once.
			DataRow dr = AppCommon.DvMd1.Table.Rows.Find(id);
			TreeNodeTag tag = (TreeNodeTag)dstNode.Tag;

			dr.BeginEdit();
			dr["md1_nodeid"] = tag.NodeId;
			if (tag.NodeId == AppSystemNodeId.Send){
				// To is trimmed before the check, but Subject is not, so a subject of only spaces
				// passes.
				if (dr["md1_to"].ToString().Trim() == ""){
					string msg = "Cannot move because a destination does not exist.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					dr.CancelEdit();
					return;
				}
				if (dr["md1_subject"].ToString() == ""){
					string msg = "Cannot move because a subject does not exist.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					dr.CancelEdit();
					return;
				}
				if ((bool)dr["md1_permitedit"]){
					dr["md1_permitsend"] = true;
				}
			}
			dr.EndEdit();

			if (update){
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}

		}


		/// <summary>
		/// Copy a message
		/// </summary>
		/// <param name="id">message-id</param>
		/// <param name="dstNode">destination's tree-node</param>
		/// <param name="update">whether update or not</param>
		private void copyMessage(Guid id, TreeNode dstNode, bool update)
		{

			// Copies a message as a new md1/md2 row pair under a new GUID, cloned column by
			// column, plus a copy of the source file under the new ID. A copy into Send follows
			// the same To/Subject rule as moveMessage. The rows are added to the tables only after
			// the file copy, and written back only when update is true.
			DataRow drA = AppCommon.DvMd1.Table.Rows.Find(id);
			DataRow drB = AppCommon.DvMd2.Table.Rows.Find(id);
			TreeNodeTag tag = (TreeNodeTag)dstNode.Tag;

			DataRow drA2 = AppCommon.DvMd1.Table.NewRow();
			DataRow drB2 = AppCommon.DvMd2.Table.NewRow();
			Guid newMsgDataId = Guid.NewGuid();
			drA2.BeginEdit();
			for (int i = 0; i < drA2.Table.Columns.Count; i++){
				drA2[i] = drA[i];
			}
			drA2["md1_id"] = newMsgDataId;
			drA2["md1_nodeid"] = tag.NodeId;
			if (tag.NodeId == AppSystemNodeId.Send){
				if (drA["md1_to"].ToString().Trim() == ""){
					string msg = "Cannot copy because a destination does not exist.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					// A refused copy returns before any row is added or any file is copied.
					drA.CancelEdit();
					return;
				}
				if (drA["md1_subject"].ToString() == ""){
					string msg = "Cannot copy because a subject does not exist.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					drA.CancelEdit();
					return;
				}
				if ((bool)drA2["md1_permitedit"]){
					drA2["md1_permitsend"] = true;
				}
			}
			drA2.EndEdit();

			drB2.BeginEdit();
			for (int i = 0; i < drB2.Table.Columns.Count; i++){
				drB2[i] = drB[i];
			}
			drB2["md2_id"] = newMsgDataId;
			drB2.EndEdit();

			string srcFilePath, dstFilePath;
			srcFilePath = AppCommon.GetSrcMessagePath(id, true);
			dstFilePath = AppCommon.GetSrcMessagePath(newMsgDataId, true);
			AwFileProcessing.Copy(srcFilePath, dstFilePath);

			// Once added, the new rows show in DvMd1 only when its filter matches the destination
			// folder.
			AppCommon.DvMd1.Table.Rows.Add(drA2);
			AppCommon.DvMd2.Table.Rows.Add(drB2);

			if (update){
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}

		}


		/// <summary>
		/// Copy messages in tree
		/// </summary>
		/// <param name="srcNode">source's tree-node</param>
		/// <param name="dstNode">destination's tree-node</param>
		/// <param name="underLayer">whether include the sub-node or not</param>
		/// <param name="update">whether update or not</param>
		private void copyMessagesInNode(TreeNode srcNode, TreeNode dstNode,
			bool underLayer, bool update)
		{

			// Copies the messages of srcNode into dstNode, and of every subfolder when underLayer
			// is set. Child i of the source is paired with child i of the destination, so dstNode
			// must be a clone with the same child order, as treeView1_DragDrop provides. Message
			// IDs are read from the database file, so rows not yet written back are not copied.
			if (srcNode == null || dstNode == null){
				return;
			}

			#region messages in sub-node
			if (underLayer && 0 < srcNode.Nodes.Count){
				for (int i = 0; i < srcNode.Nodes.Count; i++){
					copyMessagesInNode(srcNode.Nodes[i], dstNode.Nodes[i], true, update);
				}
			}
			#endregion

			TreeNodeTag tagSrcNode = (TreeNodeTag)srcNode.Tag;
			TreeNodeTag tagDstNode = (TreeNodeTag)dstNode.Tag;

			AwDbData dbData = new AwDbData(AppCommon.DataFileName);
			DataTable dt = new DataTable();
			string sql =
				"SELECT * FROM md1tbl WHERE md1_nodeid = {" + tagSrcNode.NodeId.ToString() + "}";
			dbData.Open();
			dbData.Fill(dt, sql, false);
			dbData.Close();
			for (int i = 0; i < dt.Rows.Count; i++){
				copyMessage((Guid)dt.Rows[i]["md1_id"], dstNode, update);
			}
		}


		/// <summary>
		/// Delete a message completely
		/// </summary>
		/// <param name="id">message-id</param>
		/// <param name="confirmationMessage">display a confirmation message or not</param>
		/// <param name="update">update or not</param>
		/// <returns>ok or not</returns>
		private bool deleteMessage(Guid id, bool confirmationMessage, bool update)
		{

			// Deletes a message. One in the Trash or any folder below it is removed for good: both
			// rows and the source file go, after an optional question whose default is No. A
			// message anywhere else is just moved to the Trash. Returns false only when the user
			// declines.
			TreeNode tnTrashBox = getNode(treeView1.Nodes, AppSystemNodeId.Trash);

			DataRow drA = AppCommon.DvMd1.Table.Rows.Find(id);
			DataRow drB = AppCommon.DvMd2.Table.Rows.Find(id);

			TreeNode tnCurFolder =
				getNode(treeView1.Nodes, (Guid)drA["md1_nodeid"]);

			if (tnCurFolder == tnTrashBox ||
				getNodeRelationEnabled(tnTrashBox, tnCurFolder))
			{
				if (confirmationMessage){
					string msg = "Mail messages are completely deleted. Are you all right?    ";
					DialogResult ret =
						MessageBox.Show(msg, "Confirmation", 
						MessageBoxButtons.YesNo, MessageBoxIcon.Information,
						MessageBoxDefaultButton.Button2);
					if (ret == DialogResult.No){
						return false;
					}
				}
				drA.Delete();
				drB.Delete();
				if (update){
					AppCommon.DbExDataMd1.Update();
					AppCommon.DbExDataMd2.Update();
				}
				// The source file is deleted immediately even when update is false; the row
				// deletions stay pending until the caller's Update.
				AwFileProcessing.Delete(AppCommon.GetSrcMessagePath(id, true));
			}
			else{
				drA["md1_nodeid"] = AppSystemNodeId.Trash;
				if (update){
					AppCommon.DbExDataMd1.Update();
				}
			}

			return true;

		}


		/// <summary>
		/// Delete messages in folder
		/// </summary>
		/// <param name="tn">tree-node</param>
		/// <param name="underLayer">include sub layer's node or not</param>
		/// <param name="update">whether update or not</param>
		private void deleteMessagesInNode(TreeNode tn, bool underLayer, bool update)
		{

			// Runs deleteMessage without asking on every message stored in folder tn, and in its
			// subfolders when underLayer is set. Messages outside the Trash move there, and those
			// inside are destroyed. IDs come from the database file, so earlier changes must
			// already be written back.
			if (tn == null){
				return;
			}

			#region messages in sub-node
			if (underLayer && 0 < tn.Nodes.Count){
				for (int i = 0; i < tn.Nodes.Count; i++){
					deleteMessagesInNode(tn.Nodes[i], true, update);
				}
			}
			#endregion

			TreeNodeTag tagNode = (TreeNodeTag)tn.Tag;

			AwDbData dbData = new AwDbData(AppCommon.DataFileName);
			DataTable dt = new DataTable();
			string sql;
			sql = "SELECT * FROM md1tbl WHERE md1_nodeid = {" + tagNode.NodeId.ToString() + "}";
			dbData.Open();
			dbData.Fill(dt, sql, false);
			dbData.Close();
			for (int i = 0; i < dt.Rows.Count; i++){
				Guid id = (Guid)dt.Rows[i]["md1_id"];
				deleteMessage(id, false, false);
			}

			if (update){
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}

		}


		/// <summary>
		/// Deletes every selected message through deleteMessage. The question can only be asked for
		/// the first selected item, and only when that item lies in the Trash; declining leaves
		/// every item untouched. Rows are written back once at the end when update is true.
		/// </summary>
		private void deleteSelectedMessage(bool confirmMessage, bool update)
		{

			if (listViewMessage.SelectedIndices.Count == 0){
				return;
			}

			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				MessageListViewItemTag tag = new MessageListViewItemTag();
				tag = (MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				bool conf = false;
				if (i == 0){
					if (confirmMessage){
						conf = true;
					}
				}
				bool rtnB =
					deleteMessage(tag.MessageDataId, conf, false);
				if (!rtnB){
					return;
				}
			}

			if (update){
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
			}

		}


		/// <summary>
		/// Sets md1_opened on each selected message, mirrors it in the tag and switches the font:
		/// regular for opened, bold for unopened, as getMessageListViewItem does. The md1 table is
		/// written back once.
		/// </summary>
		private void changeOpendSelectedMessage(bool opened)
		{

			if (listViewMessage.Items.Count == 0){
				return;
			}
			if (listViewMessage.SelectedItems.Count == 0){
				return;
			}

			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){

				ListViewItem lvi = listViewMessage.SelectedItems[i];
				MessageListViewItemTag tag = (MessageListViewItemTag)lvi.Tag;
				Guid id = tag.MessageDataId;
				DataRow dr = AppCommon.DvMd1.Table.Rows.Find(id);
				dr["md1_opened"] = opened;
				tag.MessageOpend = opened;
				#region for ListView-Font
				if (tag.MessageOpend){
					lvi.Font =
						new System.Drawing.Font(
						lvi.Font.Name,
						lvi.Font.Size,
						System.Drawing.FontStyle.Regular);
				}
				else{
					lvi.Font =
						new System.Drawing.Font(
						lvi.Font.Name,
						lvi.Font.Size,
						System.Drawing.FontStyle.Bold);
				}
				#endregion
			}

			AppCommon.DbExDataMd1.Update();

		}


		/// <summary>
		/// Rebuilds the tree from the XML in trvtbl through setupTreeView_Sub1, with XmlResolver
		/// set to null so no external resources are resolved. If building throws, a default tree is
		/// created: a root holding the five system folders, each with a fresh GUID. Either way
		/// setupTreeView_Sub2 then publishes the system folder IDs.
		/// </summary>
		private void setupTreeView()
		{

			treeView1.Nodes.Clear();
			AwDbData dbData = new AwDbData(AppCommon.DataFileName);
			string sql;
			sql = "SELECT trv_xml FROM trvtbl";
			dbData.Open();
			Object treeObj = dbData.ExecuteScalar(sql, false);
			dbData.Close();
			string xml = "";
			if (treeObj != null){
				xml = treeObj.ToString().Trim();
			}

			try
			{
				StringReader sr = new StringReader(xml);
				XmlTextReader xtr = new XmlTextReader(sr);
				xtr.XmlResolver = null;
				setupTreeView_Sub1(treeView1.Nodes, xtr);
			}
			catch{
				TreeNode[] tna = new TreeNode[6];
				TreeNodeTag[] tgna = new TreeNodeTag[6];
				for (int i = 0; i < 6; i++){
					tna[i] = new TreeNode();
					tgna[i] = new TreeNodeTag();
					tgna[i].NodeId = Guid.NewGuid();
					tgna[i].NodeExpanded = false;
				}
				tgna[0].NodeText = NodeText.Root;
				tgna[0].NodeName = NodeName.Root;
				tna[0].Tag = tgna[0];
				tna[0].Text = tgna[0].NodeText;
				treeView1.Nodes.Add(tna[0]);

				tgna[1].NodeText = NodeText.Receive;
				tgna[1].NodeName = NodeName.Receive;
				tna[1].Tag = tgna[1];
				tna[1].Text = tgna[1].NodeText;
				tna[0].Nodes.Add(tna[1]);

				tgna[2].NodeText = NodeText.Send;
				tgna[2].NodeName = NodeName.Send;
				tna[2].Tag = tgna[2];
				tna[2].Text = tgna[2].NodeText;
				tna[0].Nodes.Add(tna[2]);
				
				tgna[3].NodeText = NodeText.Sent;
				tgna[3].NodeName = NodeName.Sent;
				tna[3].Tag = tgna[3];
				tna[3].Text = tgna[3].NodeText;
				tna[0].Nodes.Add(tna[3]);

				tgna[4].NodeText = NodeText.Draft;
				tgna[4].NodeName = NodeName.Draft;
				tna[4].Tag = tgna[4];
				tna[4].Text = tgna[4].NodeText;
				tna[0].Nodes.Add(tna[4]);

				tgna[5].NodeText = NodeText.Trash;
				tgna[5].NodeName = NodeName.Trash;
				tna[5].Tag = tgna[5];
				tna[5].Text = tgna[5].NodeText;
				tna[0].Nodes.Add(tna[5]);
			}

			setupTreeView_Sub2(treeView1.Nodes);

		}


		/// <summary>
		/// Walks the whole tree. For each system folder it sets a fixed icon from 0 to 5 and stores
		/// its NodeId in AppSystemNodeId, which sending, receiving and deleting use. User folders
		/// keep the tree's default icons from the designer (6, and 7 when selected). It has to run
		/// after every tree rebuild, because the IDs come from the XML.
		/// </summary>
		private void setupTreeView_Sub2(TreeNodeCollection tnc)
		{

			if (tnc == null){
				return;
			}

			for (int i = 0; i < tnc.Count; i++){

				if (0 < tnc[i].Nodes.Count){
					setupTreeView_Sub2(tnc[i].Nodes);
				}

				TreeNodeTag ttag = (TreeNodeTag)tnc[i].Tag;

				switch (ttag.NodeName){
					case NodeName.Root:
						tnc[i].ImageIndex = 0;
						tnc[i].SelectedImageIndex = 0;
						AppSystemNodeId.Root = ttag.NodeId;
						break;
					case NodeName.Receive:
						tnc[i].ImageIndex = 1;
						tnc[i].SelectedImageIndex = 1;
						AppSystemNodeId.Receive = ttag.NodeId;
						break;
					case NodeName.Send:
						tnc[i].ImageIndex = 2;
						tnc[i].SelectedImageIndex = 2;
						AppSystemNodeId.Send = ttag.NodeId;
						break;
					case NodeName.Sent:
						tnc[i].ImageIndex = 3;
						tnc[i].SelectedImageIndex = 3;
						AppSystemNodeId.Sent = ttag.NodeId;
						break;
					case NodeName.Draft:
						tnc[i].ImageIndex = 4;
						tnc[i].SelectedImageIndex = 4;
						AppSystemNodeId.Draft = ttag.NodeId;
						break;
					case NodeName.Trash:
						tnc[i].ImageIndex = 5;
						tnc[i].SelectedImageIndex = 5;
						AppSystemNodeId.Trash = ttag.NodeId;
						break;
				}
			}

		}


		/// <summary>
		/// Serializes the whole tree to indented XML and stores it in the single trvtbl row.
		/// Apostrophes are doubled for the SQL literal, so a label written it's appears as it''s in
		/// the statement. It is called after every structural change, expand, collapse and label
		/// edit, and on close.
		/// </summary>
		private void saveTreeView()
		{

			TreeView treeView = treeView1;
			StringWriter sw = new StringWriter();
			XmlTextWriter xw = new XmlTextWriter(sw);
			xw.Formatting = Formatting.Indented;
			xw.WriteStartDocument();
			saveTreeView_Sub(treeView.Nodes, xw);
			xw.Close();

			string xml = sw.ToString();

			AwDbData dbData = new AwDbData(AppCommon.DataFileName);
			string sql;
			sql = "UPDATE trvtbl SET trv_xml = '" + xml.Replace("'", "''") + "'";
			dbData.Open();
			dbData.Execute(sql, false);
			dbData.Close();

		}


		/// <summary>
		/// Writes one nested Node element per tree node, with NodeId, NodeName, NodeText and
		/// NodeExpanded ("True" or "False") as attributes; a node without a tag gets a bare
		/// element.
		/// </summary>
		private void saveTreeView_Sub(TreeNodeCollection tnc, XmlTextWriter xw)
		{
			if (tnc == null){
				return;
			}
			for (int i = 0; i < tnc.Count; i++){
				xw.WriteStartElement("Node");
				if (tnc[i].Tag != null){
					TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
					xw.WriteAttributeString("NodeId", tag.NodeId.ToString());
					xw.WriteAttributeString("NodeName", tag.NodeName);
					xw.WriteAttributeString("NodeText", tag.NodeText);
					xw.WriteAttributeString("NodeExpanded", tag.NodeExpanded.ToString());
				}
				if (0 < tnc[i].Nodes.Count){
					saveTreeView_Sub(tnc[i].Nodes, xw);
				}
				xw.WriteEndElement();
			}
		}


		/// <summary>
		/// Adds a user folder with an empty NodeName and a unique label ("Folder", then "Folder-2",
		/// and so on), then expands the parent so the new folder is visible. The caller saves the
		/// tree.
		/// </summary>
		private void addNode(TreeNodeCollection tnc)
		{
			TreeNodeTag tag = new TreeNodeTag();
			tag.NodeId = Guid.NewGuid();
			tag.NodeName = "";
			tag.NodeText = getNodeUniqueText(tnc, "Folder");
			tag.NodeExpanded = false;
			TreeNode tn = new TreeNode();
			tn.Tag = tag;
			tn.Text = tag.NodeText;
			tnc.Add(tn);
			if (0 < tnc.Count){
				if (tnc[0].Parent != null){
					tnc[0].Parent.Expand();
				}
			}
		}


		/// <summary>
		/// Deletes a folder; system folders are refused. A folder inside the Trash is destroyed
		/// after a question: every message in its subtree is removed for good, then the node. Any
		/// other folder is moved into the Trash as a clone, and the original is removed. The clone
		/// keeps the same NodeId, so its messages follow it unchanged and a later delete removes
		/// them for good.
		/// </summary>
		private void deleteNode(TreeNode tn)
		{

			TreeNodeTag tagDeleteNode = (TreeNodeTag)tn.Tag;
			string msg;
			if (tagDeleteNode.NodeName != ""){
				msg = "Cannot delete the System Folder.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			TreeNode tnTrashBox = getNode(treeView1.Nodes, AppSystemNodeId.Trash);

			if (getNodeRelationEnabled(tnTrashBox, tn)){
				msg = "Is deleted completely. Are you all right?    ";
				DialogResult ret =
					MessageBox.Show(msg, "Confirmation", 
					MessageBoxButtons.YesNo, MessageBoxIcon.Information,
					MessageBoxDefaultButton.Button2);
				if (ret == DialogResult.No){
					return;
				}
				deleteMessagesInNode(tn, true, false);
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
				tn.Remove();
				return;
			}

			#region messages in sub-node
			if (tnTrashBox != null){
				TreeNode tnClone = (TreeNode)tn.Clone();
				TreeNodeTag tag = (TreeNodeTag)tnClone.Tag;
				// The label is made unique among the Trash's children. TreeNode.Clone copies the
				// Tag reference, so this tag object is shared with tn, which is removed next.
				tag.NodeText = getNodeUniqueText(tnTrashBox.Nodes, tn.Text);
				tnClone.Text = tag.NodeText;
				tnClone.Tag = tag;
				tnTrashBox.Nodes.Add(tnClone);
				tn.Remove();
			}
			#endregion

		}


		/// <summary>
		/// Depth-first search that returns the first node whose tag has nodeId, checking a node's
		/// children before the node itself. It returns null when nothing matches or tnc is null.
		/// </summary>
		private TreeNode getNode(TreeNodeCollection tnc, Guid nodeId)
		{

			if (tnc == null){
				return null;
			}

			TreeNode tnRtn = null;
			for (int i = 0; i < tnc.Count; i++){
				if (0 < tnc[i].Nodes.Count){
					tnRtn = getNode(tnc[i].Nodes, nodeId);
				}
				if (tnRtn != null){
					break;
				}
				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
				if (tag.NodeId == nodeId){
					tnRtn = tnc[i];
					break;
				}
			}

			return tnRtn;

		}


		private TreeNodeCollection getNodeBelongCollection(TreeNode tn)
		{
			// A top-level node belongs to the tree's root collection; any other node belongs to
			// its parent's Nodes.
			TreeNodeCollection tncRtn;
			if (tn.Parent == null){
				tncRtn = tn.TreeView.Nodes;
			}
			else{
				tncRtn = tn.Parent.Nodes;
			}
			return tncRtn;
		}


		/// <summary>
		/// Re-expands every node whose tag says it was expanded; it never collapses a node.
		/// </summary>
		private void setupNodeExpanded(TreeNodeCollection tnc)
		{

			if (tnc == null){
				return;
			}

			for (int i = 0; i < tnc.Count; i++){

				if (0 < tnc[i].Nodes.Count){
					setupNodeExpanded(tnc[i].Nodes);
				}

				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
				if (tag.NodeExpanded){
					tnc[i].Expand();
				}

			}

		}


		/// <summary>
		/// Sorts one sibling collection, and every nested one when underLayer is set, by a key
		/// built from the label. System folders get a tab plus a fixed rank from 0 to 5, so among
		/// themselves they stay Root, Receive, Send, Sent, Draft, Trash whatever their labels say.
		/// Array.Sort(keys, items) reorders the nodes together with their keys, and the collection
		/// is then cleared and refilled.
		/// </summary>
		private void sortNode(TreeNodeCollection tnc, bool underLayer)
		{

			if (tnc == null){
				return;
			}

			string[] st = new string[(uint)tnc.Count];
			TreeNode[] tn = new TreeNode[(uint)tnc.Count];

			for (int i = 0; i < tnc.Count; i++){

				#region messages in sub-node
				if (underLayer && 0 < tnc[i].Nodes.Count){
					sortNode(tnc[i].Nodes, true);
				}
				#endregion

				TreeNodeTag tag = (TreeNodeTag)tnc[i].Tag;
				string s = "";
				switch (tag.NodeName){
					case NodeName.Root: s = "\t0";
						break;
					case NodeName.Receive: s = "\t1";
						break;
					case NodeName.Send: s = "\t2";
						break;
					case NodeName.Sent: s = "\t3";
						break;
					case NodeName.Draft: s = "\t4";
						break;
					case NodeName.Trash: s = "\t5";
						break;
				}

				st[i] = s + tag.NodeText;
				tn[i] = tnc[i];
			}

			Array.Sort(st, tn);
			tnc.Clear();
			for (int i = 0; i < tn.Length; i++){
				tnc.Add(tn[i]);
			}

		}


		/// <summary>
		/// Gives the node, and its subtree when underLayer is set, new GUIDs, keeping the name,
		/// text and expanded flag. The tag object is replaced rather than edited because a cloned
		/// node shares its tag with the source, and editing it would change the source's ID too.
		/// </summary>
		private void renewNodeId(TreeNode tn, bool underLayer)
		{

			if (tn == null){
				return;
			}

			#region messages in sub-node
			if (underLayer && 0 < tn.Nodes.Count){
				for (int i = 0; i < tn.Nodes.Count; i++){
					renewNodeId(tn.Nodes[i], true);
				}
			}
			#endregion

			TreeNodeTag tagOld = (TreeNodeTag)tn.Tag;
			TreeNodeTag tagNew = new TreeNodeTag();
			tagNew.NodeId = Guid.NewGuid();
			tagNew.NodeName = tagOld.NodeName;
			tagNew.NodeText = tagOld.NodeText;
			tagNew.NodeExpanded = tagOld.NodeExpanded;
			tn.Tag = tagNew;
		}


		/// <summary>
		/// Counts siblings whose label equals nodeText by ordinal, case-sensitive comparison; a
		/// null collection or null text gives 0.
		/// </summary>
		private int getNodeCount(TreeNodeCollection tnc, string nodeText)
		{

			if (tnc == null || nodeText == null){
				return 0;
			}

			int c = 0;
			for (int i = 0; i < tnc.Count; i++){
				if (tnc[i].Text == nodeText){
					c += 1;
				}
			}

			return c;
		}


		/// <summary>
		/// Appends "-2", "-3" and so on until no sibling has the label. With "Folder" and
		/// "Folder-2" present, the tries are Folder (taken), Folder-2 (taken), then Folder-3, which
		/// is returned.
		/// </summary>
		private string getNodeUniqueText(TreeNodeCollection tnc, string baseText)
		{

			if (tnc == null){
				return "";
			}

			string newText = baseText;
			int d = 2;
			int c;

			do{
				c = getNodeCount(tnc, newText);
				if (0 < c){
					newText = baseText + "-" + d;
					d += 1;
				}
			}while(0 < c);

			return newText;

		}


		/// <summary>
		/// Whether node has relation between node and node
		/// </summary>
		/// <param name="parentNode">Parent Node</param>
		/// <param name="childNode">child Node</param>
		private bool getNodeRelationEnabled(TreeNode parentNode, TreeNode childNode)
		{

			// Returns true when childNode lies strictly below parentNode, found by walking Parent
			// links up to the root. The same node on both sides gives false.
			bool ret = false;
			TreeNode tnWork = childNode;
			if (parentNode == childNode){
				ret = false;
			}
			else{
				while (tnWork != parentNode){
					if (tnWork.Parent == null){
						break;
					}
					tnWork = tnWork.Parent;
				}
				if (tnWork == parentNode){
					ret = true;
				}
			}

			return ret;

		}


		/// <summary>
		/// Rebuilds the message list from the shared DvMd1 after filtering it on the selected
		/// folder, adding rows in DvMd1's sort order. It marshals itself to the UI thread when a
		/// worker calls it. With restoreSelectedItems set, selection and focus are reapplied by
		/// message ID, and items that no longer exist are simply not selected. A folder must be
		/// selected in the tree.
		/// </summary>
		private void setupMessageListView(bool restoreSelectedItems)
		{

			#region For control invoke
			if (this.InvokeRequired){
				d_setupMessageListView del = new d_setupMessageListView(setupMessageListView);
				object[] param = { restoreSelectedItems };
				this.Invoke(del, param);
				return;
			}
			#endregion

			listViewMessage.BeginUpdate();

			Guid[] selectedIds = new Guid[listViewMessage.SelectedItems.Count];
			Guid focusedId = Guid.Empty;

			if (restoreSelectedItems){
				for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
					MessageListViewItemTag tag = new MessageListViewItemTag();
					tag = (MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
					selectedIds[i] = tag.MessageDataId;
					if (listViewMessage.SelectedItems[i].Focused){
						focusedId = tag.MessageDataId;
					}
				}
			}

			TreeNodeTag sltTag = (TreeNodeTag)treeView1.SelectedNode.Tag;
			// The filter compares the GUID column md1_nodeid with the string form of the folder
			// ID.
			AppCommon.DvMd1.RowFilter = "md1_nodeid = '" + sltTag.NodeId.ToString() + "'";
			listViewMessage.Items.Clear();
			for (int i = 0; i < AppCommon.DvMd1.Count; i++){
				ListViewItem lvi = getMessageListViewItem(AppCommon.DvMd1[i].Row);
				listViewMessage.Items.Add(lvi);
			}

			if (restoreSelectedItems){
				for (int i = 0; i < listViewMessage.Items.Count; i++){
					MessageListViewItemTag tag = new MessageListViewItemTag();
					tag = (MessageListViewItemTag)listViewMessage.Items[i].Tag;
					for (int j = 0; j < selectedIds.Length; j++){
						if (selectedIds[j] == tag.MessageDataId){
							listViewMessage.Items[i].Selected = true;
							break;
						}
					}
					if (focusedId == tag.MessageDataId){
						listViewMessage.Items[i].Focused = true;
					}
				}
			}
			listViewMessage.EndUpdate();

		}


		/// <summary>
		/// Selects and focuses one item, marshaling when needed. An index past the end picks the
		/// last item and a negative one picks none. For example, after deleting the last of five
		/// items, index 4 with four left selects item 3. The first selected item is then scrolled
		/// into view. The existing selection is not cleared, so callers rebuild the list first.
		/// </summary>
		private void setupMessageListViewSelectedIndex(int selectedIndex)
		{

			#region For control invoke
			if (this.InvokeRequired){
				d_setupMessageListViewSelectedIndex del = new d_setupMessageListViewSelectedIndex(setupMessageListViewSelectedIndex);
				object[] param = { selectedIndex };
				this.Invoke(del, param);
				return;
			}
			#endregion

			ListView lv = listViewMessage;
			if (0 < lv.Items.Count){
				lv.BeginUpdate();
				if (0 <= selectedIndex){
					if (selectedIndex < lv.Items.Count){
						lv.Items[selectedIndex].Selected = true;
						lv.Items[selectedIndex].Focused = true;
					}
					else{
						lv.Items[lv.Items.Count - 1].Selected = true;
						lv.Items[lv.Items.Count - 1].Focused = true;
					}
				}
				if (0 < lv.SelectedIndices.Count){
					lv.EnsureVisible(lv.SelectedIndices[0]);
				}
				lv.EndUpdate();
			}

		}


		private void insertMessageListViewItem(ListViewItem lvi)
		{

			#region For control invoke
			if (this.InvokeRequired){
				d_insertMessageListViewItem del = new d_insertMessageListViewItem(insertMessageListViewItem);
				object[] param = { lvi };
				this.Invoke(del, param);
				return;
			}
			#endregion

			// The receive worker calls this to put each newly received message at the top of the
			// list.
			listViewMessage.Items.Insert(0, lvi);

		}


		private ListViewItem getMessageListViewItem(DataRow dataRow)
		{

			// Builds an eight-column row in the order of the headers added in FormMain_Load.
			// Column 0 is left empty, and its icon (image 0) marks an attachment. Line breaks in
			// Subject, From and To become spaces, and an empty subject gets a placeholder.
			string[] str = new string[8];
			str[1] = dataRow["md1_subject"].ToString().Replace(CRLF, " ");
			if (str[1] == ""){
				str[1] = "-- No Subject --";
			}
			str[2] = dataRow["md1_from"].ToString().Replace(CRLF, " ");
			str[3] = dataRow["md1_to"].ToString().Replace(CRLF, " ");
			// md1_date1, md1_date2 and md1_date3 fill the Sent, Delivered and Received Date
			// columns. A date equal to AppCommon.MaxDate, compared in the "G" format to the
			// second, shows as blank.
			DateTime dt1 = Convert.ToDateTime(dataRow["md1_date1"]);
			if (dt1.ToString("G") == AppCommon.MaxDate.ToString("G")){
				str[4] = "";
			}
			else{
				str[4] = dt1.ToString("G");
			}
			DateTime dt2 = Convert.ToDateTime(dataRow["md1_date2"]);
			if (dt2.ToString("G") == AppCommon.MaxDate.ToString("G")){
				str[5] = "";
			}
			else{
				str[5] = dt2.ToString("G");
			}
			DateTime dt3 = Convert.ToDateTime(dataRow["md1_date3"]);
			if (dt3.ToString("G") == AppCommon.MaxDate.ToString("G")){
				str[6] = "";
			}
			else{
				str[6] = dt3.ToString("G");
			}
			// The size uses "#,###": 1234567 shows as "1,234,567", while 0 shows as empty.
			str[7] = int.Parse(dataRow["md1_size"].ToString()).ToString("#,###");

			ListViewItem lvi = new ListViewItem(str);
			MessageListViewItemTag tag = new MessageListViewItemTag();
			tag.MessageDataId = (Guid)dataRow["md1_id"];
			tag.MessageNodeId = (Guid)dataRow["md1_nodeid"];
			tag.MessageEditable = bool.Parse(dataRow["md1_permitedit"].ToString());
			tag.MessageOpend = bool.Parse(dataRow["md1_opened"].ToString());
			lvi.Tag = tag;
			if (bool.Parse(dataRow["md1_attachment"].ToString())){
				lvi.ImageIndex = 0;
			}
			if (tag.MessageOpend){
				// Opened messages keep the default font; unopened ones are bold, in the list's
				// font and size.
				lvi.Font = lvi.Font;
			}
			else{
				lvi.Font =
					new System.Drawing.Font(
					listViewMessage.Font.Name,
					listViewMessage.Font.Size,
					System.Drawing.FontStyle.Bold);
			}

			return lvi;

		}


		private ListViewItem getSelectedFocusedListViewItem(ListView lv)
		{

			// Returns the item that is both selected and focused; a focused item that is not
			// selected gives null.
			ListViewItem lvi = null;
			if (lv.Items.Count == 0){
				return lvi;
			}
			for (int i = 0; i < lv.SelectedItems.Count; i++){
				if (lv.SelectedItems[i].Focused){
					lvi = lv.SelectedItems[i];
					break;
				}
			}

			return lvi;

		}


		private void displayCurrentMessage()
		{

			#region For control invoke
			if (this.InvokeRequired){
				d_displayCurrentMessage del = new d_displayCurrentMessage(displayCurrentMessage);
				object[] param = { };
				this.Invoke(del, param);
				return;
			}
			#endregion

			// The preview starts greyed and without context menus. With no focused item the header
			// labels are reset and nothing is shown. A focused item is always displayed, but only
			// when it is also selected do the normal colors and menus return. It also sets
			// _currentMessageDataId, which the attachment commands use.
			ListViewItem lvi = null;
			richDisplayText.ForeColor = SystemColors.GrayText;
			listViewPartMessage.ForeColor = SystemColors.GrayText;
			richDisplayText.ContextMenu = null;
			listViewMessage.ContextMenu = null;
			listViewPartMessage.ContextMenu = null;
			richDisplayText.Clear();
			listViewPartMessage.Items.Clear();

			if (listViewMessage.Items.Count == 0){
				labelHeader1.Text = "Sender:          To:";
				labelHeader2.Text = "Subject:          Date:";
				return;
			}
			for (int i = 0; i < listViewMessage.Items.Count; i++){
				if (listViewMessage.Items[i].Focused){
					lvi = listViewMessage.Items[i];
					break;
				}
			}
			if (lvi == null){
				labelHeader1.Text = "Sender:          To:";
				labelHeader2.Text = "Subject:          Date:";
				return;
			}

			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				if (listViewMessage.SelectedItems[i].Focused){
					lvi = getSelectedFocusedListViewItem(listViewMessage);
					
					richDisplayText.ForeColor = SystemColors.WindowText;
					listViewPartMessage.ForeColor = SystemColors.WindowText;
					listViewMessage.ContextMenu = _cmenuMessage;
					richDisplayText.ContextMenu = _cmenuMessage;
					listViewPartMessage.ContextMenu = _cmenuAttachmentListView;
					break;
				}
			}
			MessageListViewItemTag tag = (MessageListViewItemTag)lvi.Tag;
			_currentMessageDataId = tag.MessageDataId;
			DataRow dr = AppCommon.DvMd1.Table.Rows.Find(_currentMessageDataId);
			DataRow dr2 = AppCommon.DvMd2.Table.Rows.Find(_currentMessageDataId);
			if (dr2 != null){
				// The md2 fields hold parallel tab-separated lists with one entry per part, and
				// entries with an empty file name are skipped. For example, md2_type
				// "text/plain\tapplication/pdf" with md2_filename "\treport.pdf" adds only
				// report.pdf.
				string[] typeArray = dr2["md2_type"].ToString().Split('\t');
				string[] fileArray = dr2["md2_filename"].ToString().Split('\t');
				string[] encArray = dr2["md2_encoding"].ToString().Split('\t');
				string[] ciA = dr2["md2_cacheid"].ToString().Split('\t');
				if (fileArray != null){
					for (int i = 0; i < fileArray.Length; i++){
						if (fileArray[i] != ""){
							attachmentListAddItem(typeArray[i], fileArray[i], encArray[i], ciA[i]);
						}
					}
				}
				richDisplayText.Text = dr2["md2_text"].ToString();
			}

			string from = dr["md1_from"].ToString();
			string to = dr["md1_to"].ToString();
			string subject = dr["md1_subject"].ToString();
			// The Date label shows md1_date1 (the Sent Date column) as stored.
			string date = dr["md1_date1"].ToString();
			labelHeader1.Text = "Sender: " + from + "    To: " + to;
			labelHeader2.Text = "Subject: " + subject + "    Date: " + date;

		}


		private void attachmentListAddItem(string type, string fileName, string enc, string cacheId)
		{

			// Writes a placeholder file with the attachment's extension in the workspace folder
			// and adds the icon AwIcon.GetIcon returns for it. The item uses the last image in the
			// list, so if getting the icon fails, it shows the image added before.
			ListViewItem lvi = new ListViewItem();

			AppPartMessageListViewItemTag tg = new AppPartMessageListViewItemTag();
			try{
				string ext = Path.GetExtension(fileName);
				string filePath = AppCommon.AppWorkSpacePath + "\\dummy" + ext;
				byte[] b = null;
				AwFileProcessing.WriteBytes(filePath, b);

				imageListPartMessage.Images.Add(AwIcon.GetIcon(filePath));
			}
			catch{
			}
			tg.Type = type;
			tg.FileName = fileName;
			tg.Encoding = enc;
			tg.CacheId = cacheId;
			lvi.Text = Path.GetFileNameWithoutExtension(tg.FileName);
			lvi.Tag = tg;
			lvi.ImageIndex = imageListPartMessage.Images.Count - 1;
			listViewPartMessage.Items.Add(lvi);

		}


		private void deleteSelectedAttachment()
		{

			// Deletes the selected attachments of the message in the preview. It needs a selection
			// and an existing source file, and asks first with No as the default. Each part is
			// removed from the source message and its cache file deleted. The selected messages
			// are then reloaded from source, so rows and lists show the change.
			string msg;
			if (listViewPartMessage.SelectedItems.Count == 0){
				msg = "There is not a selected file.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (!AppCommon.GetSrcMessageExists(_currentMessageDataId, true)){
				msg = "The source message is not found.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			msg = "Is deleted completely. Are you all right?    ";
			DialogResult ret =
				MessageBox.Show(msg, "Confirmation", 
				MessageBoxButtons.YesNo, MessageBoxIcon.Information,
				MessageBoxDefaultButton.Button2);
			if (ret == DialogResult.No){
				return;
			}

			Encoding enc = AppCommon.GetSrcMessageEncoding(_currentMessageDataId, true);
			if (enc == null){
				enc = AppCommon.CharsetEnc;
			}
			for (int i = 0; i < listViewPartMessage.SelectedItems.Count; i++){
				Cursor.Current = Cursors.WaitCursor;
				AppPartMessageListViewItemTag tag =
					(AppPartMessageListViewItemTag)listViewPartMessage.SelectedItems[i].Tag;
				AppCommon.DeleteSrcMessageAttachment(_currentMessageDataId, true, enc,
					tag.FileName, tag.CacheId);
				string attachedCacheFile =
					AppCommon.GetSrcMessagePartCachePath(tag.CacheId);
				File.Delete(attachedCacheFile);
				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();
				Cursor.Current = Cursors.Default;
			}

			menuMailReloadFromSource_Click(null, null);

		}


		private void developSelectedAttachment()
		{

			// Turns selected message/rfc822 attachments into separate messages. Each cached part
			// is copied to a new source file under a new GUID and parsed into the current folder,
			// and the list is rebuilt keeping the selection. The first part of another type stops
			// the loop with a message. A confirmation is shown after each developed part.
			string msg;
			if (listViewPartMessage.SelectedItems.Count == 0){
				msg = "There is not a selected file.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			if (!AppCommon.GetSrcMessageExists(_currentMessageDataId, true)){
				msg = "The source message is not found.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			Encoding enc = AppCommon.GetSrcMessageEncoding(_currentMessageDataId, true);
			if (enc == null){
				enc = AppCommon.CharsetEnc;
			}
			if (!AppCommon.GetSrcMessageCacheExists(_currentMessageDataId, true)){
				AppCommon.CreateCacheMessage(_currentMessageDataId, true, enc);
			}

			for (int i = 0; i < listViewPartMessage.SelectedItems.Count; i++){
				Cursor.Current = Cursors.WaitCursor;
				AppPartMessageListViewItemTag tag =
					(AppPartMessageListViewItemTag)listViewPartMessage.SelectedItems[i].Tag;
				if (tag.Type == "message/rfc822"){
					Guid newId = Guid.NewGuid();
					string cfp = AppCommon.AppCachePath + "\\" + tag.CacheId;
					string nfp = AppCommon.GetSrcMessagePath(newId, true);
					File.Copy(cfp, nfp, true);
					File.SetCreationTime(nfp, DateTime.Now);
					File.SetLastWriteTime(nfp, DateTime.Now);

					System.GC.Collect();
					System.GC.WaitForPendingFinalizers();

					enc = AppCommon.GetSrcMessageEncoding(newId, true);
					if (enc == null){
						enc = AppCommon.CharsetEnc;
					}
					AppCommon.CreateCacheMessage(newId, true, enc);
					AppCommon.SetupMdbDataFromSrcMessage(newId, true, enc,
						_currentNodeId);
					setupMessageListView(true);
				}
				else{
					msg = "Cannot develop this file because it is not an attached message. (message/rfc822)    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					return;
				}
				msg = "Developed an attached message.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				Cursor.Current = Cursors.Default;
			}

		}


		private void import()
		{

			// Imports .eml files, either every file in a chosen folder (answer Yes) or files
			// picked in an open dialog (answer No). Each file is copied to a new GUID path, given
			// Normal attributes and the current time, then parsed into the current folder. The
			// list and status bar are refreshed once at the end.
			string msg;
			string[] arg = null;
			msg = "Do you import existing all eml files in a specified folder?    ";
			DialogResult rtn =
				MessageBox.Show(msg, "Confirmation", 
				MessageBoxButtons.YesNo, MessageBoxIcon.Information);
			if (rtn == DialogResult.Yes){
				AwFolderDialog dialog = new AwFolderDialog();
				string dir = dialog.GetDirectory(
						"Selection", "Please select a target folder.", "");
				// An empty string means the folder dialog was cancelled.
				if (dir == ""){
					return;
				}
				arg = Directory.GetFiles(dir, "*.eml");
			}
			else{
				arg = AwFileDialog.GetOpenFileNames(
					"Import", "", "eml files (*.eml)|*.eml");
			}
			if (arg == null){
				return;
			}

			int cnt = arg.Length;
			if (cnt == 0){
				msg = "There is not a message which can import in the selected folder.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			msg = "Imports messages. Are you all right?    ";
			rtn = MessageBox.Show(msg, "Confirmation", 
				MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
			if (rtn == DialogResult.Cancel){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < cnt; i++){
				int j = i + 1;
				statusBar1.Text = "Importing.  " + j + " / " + cnt;
				Guid messageDataId = Guid.NewGuid();
				string srcMessageFilePath = AppCommon.GetSrcMessagePath(messageDataId, true);
				File.Copy(arg[i], srcMessageFilePath, true);
				// Clears attributes such as read-only that File.Copy carries over from the
				// original file.
				File.SetAttributes(srcMessageFilePath, FileAttributes.Normal);
				File.SetCreationTime(srcMessageFilePath, DateTime.Now);
				File.SetLastWriteTime(srcMessageFilePath, DateTime.Now);

				System.GC.Collect();
				System.GC.WaitForPendingFinalizers();

				Encoding enc = AppCommon.GetSrcMessageEncoding(messageDataId, true);
				if (enc == null){
					enc = AppCommon.CharsetEnc;
				}

				AppCommon.CreateCacheMessage(messageDataId, true, enc);
				AppCommon.SetupMdbDataFromSrcMessage(messageDataId, true, enc,
					_currentNodeId);
			}
			setupMessageListView(true);
			setupStatusBar();
			msg = "Completed the import.    ";
			MessageBox.Show(msg, "Confirmation",
				MessageBoxButtons.OK, MessageBoxIcon.Information);
			Cursor.Current = Cursors.Default;

		}


		private void export()
		{

			// Exports the selected messages' source files as .eml into a chosen folder, after an
			// OK/Cancel question.
			string msg;
			int errCnt = 0;

			if (listViewMessage.SelectedIndices.Count == 0){
				msg = "There is not a target message of the export.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}

			int cnt = listViewMessage.SelectedItems.Count;
			msg = "Exports messages. Are you all right?    ";
			DialogResult rtn = 
				MessageBox.Show(msg, "Confirmation", 
				MessageBoxButtons.OKCancel, MessageBoxIcon.Information);
			if (rtn == DialogResult.Cancel){
				return;
			}

			AwFolderDialog dialog = new AwFolderDialog();
			string dir = dialog.GetDirectory(
					"Selection", "Please select a destination folder.", "");
			if (dir == ""){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < cnt; i++){
				int j = i + 1;
				statusBar1.Text = "Exporting.  " + j + " / " + cnt;
				// Sub-item 1 is the Subject column, or the no-subject placeholder.
				string name = listViewMessage.SelectedItems[i].SubItems[1].Text;
				name = AwFileProcessing.ConvertToAllowedFileName(name);
				// The name is sanitized, then cut to 32 characters, so a 40-character subject
				// keeps its first 32 before ".eml" is appended. It then goes through
				// AwFileProcessing.ConvertToUniquePath before the copy.
				if (32 < name.Length){
					name = name.Substring(0, 32);
				}
				string filePath = dir + "\\" + name + ".eml";
				filePath = AwFileProcessing.ConvertToUniquePath(filePath);
				MessageListViewItemTag tag =
					(MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true)){
					string srcPath = AppCommon.GetSrcMessagePath(tag.MessageDataId, true);
					File.Copy(srcPath, filePath);
				}
				else{
					msg = "The source message is not found.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					// A missing source is reported for each message and counted; the final message
					// then says an error occurred instead of completion.
					errCnt++;
				}
			}
			setupStatusBar();
			System.GC.Collect();
			System.GC.WaitForPendingFinalizers();
			Cursor.Current = Cursors.Default;

			if (errCnt == 0){
				msg = "Completed the export.    ";
			}
			else{
				msg = "An error occurred.    ";
			}
			MessageBox.Show(msg, "Confirmation",
				MessageBoxButtons.OK, MessageBoxIcon.Information);

		}


		private void setupMenu()
		{

			// Enables menu items from the current selection and rebuilds the three context menus
			// from clones.
			bool featuredMessageCount = false;
			bool featuredMessageEditable = false;
			bool mailItemEnabled = false;
			bool mailAttachmentEnabled = false;

			if (0 < listViewMessage.Items.Count &&
				0 < listViewMessage.SelectedItems.Count)
			{
				MessageListViewItemTag tag = new MessageListViewItemTag();
				tag = (MessageListViewItemTag)listViewMessage.SelectedItems[0].Tag;
				// Only the first selected item decides. If it is editable, only Reedit is enabled;
				// otherwise Reply, Forward and the two state items are. So an editable first item
				// with others that are not enables Reedit and disables Reply.
				if (tag.MessageEditable){
					featuredMessageEditable = true;
					featuredMessageCount = false;
				}
				else{
					featuredMessageEditable = false;
					featuredMessageCount = true;
				}
				mailItemEnabled = true;
			}
			else{
				mailItemEnabled = false;
				featuredMessageEditable = false;
				featuredMessageCount = false;
			}

			// Attachment commands need the attachment list focused with a selection, which is why
			// its Leave handler runs this again.
			if (listViewPartMessage.Focused && 0 < listViewPartMessage.SelectedItems.Count){
				mailAttachmentEnabled = true;
			}
			else{
				mailAttachmentEnabled = false;
			}

			menuMailRe.Enabled = featuredMessageCount;
			menuMailFw.Enabled = featuredMessageCount;
			menuMailEdit.Enabled = featuredMessageEditable;
			menuMailOpened.Enabled = featuredMessageCount;
			menuMailUnopened.Enabled = featuredMessageCount;

			menuMailOpenAttachment.Enabled = mailAttachmentEnabled;
			menuMailSaveAttachment.Enabled = mailAttachmentEnabled;
			menuMailDeleteAttachment.Enabled = mailAttachmentEnabled;
			menuMailDevelopAttachedMessage.Enabled = mailAttachmentEnabled;

			menuMailDelete.Enabled = mailItemEnabled;
			menuMailSource.Enabled = mailItemEnabled;
			menuMailReloadFromSource.Enabled = mailItemEnabled;

			// Context menus are rebuilt from CloneMenu on every call so they carry the current
			// Enabled states. The tree menu always offers New; it adds Empty Trash Box only for
			// the Trash, and Delete and Rename only for user folders.
			_cmenuTreeView.MenuItems.Clear();
			_cmenuTreeView.MenuItems.Add(menuFolderNew.CloneMenu());
			if (treeView1.SelectedNode != null){
				TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
				if (tag.NodeName != ""){
					if (tag.NodeName == NodeName.Trash){
						_cmenuTreeView.MenuItems.Add(menuFolderEmptyTrashBox.CloneMenu());
					}
				}
				else{
					_cmenuTreeView.MenuItems.Add(menuFolderDelete.CloneMenu());
					_cmenuTreeView.MenuItems.Add(menuFolderRename.CloneMenu());
				}
			}

			_cmenuMessage.MenuItems.Clear();
			if (featuredMessageCount){
				_cmenuMessage.MenuItems.Add(menuMailRe.CloneMenu());
				_cmenuMessage.MenuItems.Add(menuMailFw.CloneMenu());
			}
			if (featuredMessageEditable){
				_cmenuMessage.MenuItems.Add(menuMailEdit.CloneMenu());
			}
			if (featuredMessageCount){
				_cmenuMessage.MenuItems.Add(menuMailOpened.CloneMenu());
				_cmenuMessage.MenuItems.Add(menuMailUnopened.CloneMenu());
			}
			if (mailItemEnabled){
				_cmenuMessage.MenuItems.Add(menuMailDelete.CloneMenu());
				_cmenuMessage.MenuItems.Add(menuMailSource.CloneMenu());
			}

			_cmenuAttachmentListView.MenuItems.Clear();
			if (mailAttachmentEnabled){
				_cmenuAttachmentListView.MenuItems.Add(menuMailOpenAttachment.CloneMenu());
				_cmenuAttachmentListView.MenuItems.Add(menuMailSaveAttachment.CloneMenu());
				_cmenuAttachmentListView.MenuItems.Add(menuMailDeleteAttachment.CloneMenu());
				// The develop command appears in the attachment context menu only in the
				// Professional Edition.
				if (AppValue.EditionName == "Professional Edition"){
					_cmenuAttachmentListView.MenuItems.Add("-");
					_cmenuAttachmentListView.MenuItems.Add(menuMailDevelopAttachedMessage.CloneMenu());
				}
			}

		}


		private void setupControlsForCurrentEdition()
		{

			// Disables features by edition; Light Edition also loses the address book and dial-up.
			// It must run after setupMenu, which sets the develop item's Enabled state again, and
			// every refresh calls the two in that order.
			if (AppValue.EditionName != "Professional Edition"){
				menuFileImport.Enabled = false;
				menuFileExport.Enabled = false;
				menuMailDevelopAttachedMessage.Enabled = false;
				menuHelpUpdateCheck.Enabled = false;
				listViewMessage.HeaderStyle = ColumnHeaderStyle.Nonclickable;
				if (AppValue.EditionName == "Light Edition"){
					menuToolAddressBook.Enabled = false;
					menuToolBeginDialup.Enabled = false;
					menuToolEndDialup.Enabled = false;
					toolBarButton8.Enabled = false;
				}
			}

		}


		private void setupStatusBar()
		{
			// Shows the selected folder's path without the root label, and only while nothing is
			// sending or receiving so progress text isn't overwritten. For Mail Box > Receive >
			// Work, the path built is "Mail Box/Receive/Work"; cutting "Mail Box" and the leading
			// slash leaves "Receive/Work", and the root alone gives "". With two or more messages
			// selected, the count is appended.
			if (!_isSending && !_isReceiving){
				TreeNode tn = treeView1.SelectedNode;
				string path = tn.Text;
				string pre = tn.Text;
				while (tn.Parent != null){
					tn = tn.Parent;
					pre = tn.Text;
					path = pre + "/" + path;
				}
				path = path.Substring(pre.Length);
				path = path.TrimStart('/');
				if (1 < listViewMessage.SelectedItems.Count){
					statusBar1.Text =
						path + "    Count of selected mails. " +
						listViewMessage.SelectedItems.Count;
				}
				else{
					statusBar1.Text = path;
				}
			}
		}


		private void setStatusBarText(string text)
		{
			#region For control invoke
			// Worker threads call this, so it marshals itself to the UI thread before setting the
			// text.
			if (this.InvokeRequired){
				d_setStatusBarText del = new d_setStatusBarText(setStatusBarText);
				object[] param = { text };
				this.Invoke(del, param);
				return;
			}
			#endregion

			statusBar1.Text = text;
		}


		private bool dialupConnect()
		{

			// Returns true at once when already connected. Otherwise it needs a configured entry
			// name and a successful dial dialog, and explains any failure to the user.
			if (!_dialup.Connected){
				if (AppCommon.ConnectEntryName == ""){
					string msg = "Please set an entry name of dial-up connection.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					return false;
				}
				bool rtnB =
					_dialup.ShowInternetDialDialog(this.Handle, AppCommon.ConnectEntryName);
				if (!rtnB){
					string msg = "Cannot begin dial-up connection.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					return false;
				}
			}

			return true;

		}

		

		//event handling------------------------------------------


		private void FormMain_Load(object sender, System.EventArgs e)
		{

			// Startup. Under a splash screen it creates the shared datasets and working folders,
			// creates the data file if missing and rejects a wrong-format one. It then restores
			// the layout and settings, configures the POP and SMTP clients and fills the datasets.
			// Next come the tree, columns and sorter, the menus, the setup prompt when required
			// settings are missing, and the auto-receive timer.
			AwSplash splash = new AwSplash();
			splash.BeginSplash(new FormSplash());

			AppCommon.MainForm = this;
			AwIni vIni = new AwIni();
			// The shared datasets are created here before anything else uses them; other code
			// reaches them through AppCommon.
			AppCommon.DbExDataMd1 = new AwDbExData(AppCommon.DataFileName, "md1tbl");
			AppCommon.DbExDataMd2 = new AwDbExData(AppCommon.DataFileName, "md2tbl");
			AppCommon.DbExDataSgn = new AwDbExData(AppCommon.DataFileName, "sgntbl");

			if (!Directory.Exists(AppCommon.AppSrcMessagePath)){
				Directory.CreateDirectory(AppCommon.AppSrcMessagePath);
			}
			if (!Directory.Exists(AppCommon.AppCachePath)){
				Directory.CreateDirectory(AppCommon.AppCachePath);
			}
			if (!Directory.Exists(AppCommon.AppWorkSpacePath)){
				Directory.CreateDirectory(AppCommon.AppWorkSpacePath);
			}
			if (!File.Exists(AppCommon.DataFileName)){
				createNewDataFile(AppCommon.DataFileName);
			}
			// A file from another product or data version, or one that can't be read, stops the
			// application.
			if (!getDataFileEnabled(AppCommon.DataFileName)){
				splash.EndSplash();
				this.Activate();
				string msg;
				msg = "Cannot start software because the format of the data file is not right.    \r";
				msg += "Please delete or rename the data file.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				Application.Exit();
				return;
			}

			AwFormSetting vFormSetting = new AwFormSetting();
			vFormSetting.RestoreLocation(this);
			vFormSetting.RestoreSize(this);
			try{
				// Pane sizes come from the INI file; a non-numeric value skips the rest of this
				// block and leaves the designer sizes.
				treeView1.Width =
					int.Parse(vIni.GetValue(this.Name, "TreeViewNodeWidth", treeView1.Width.ToString()));
				listViewMessage.Height =
					int.Parse(vIni.GetValue(this.Name, "ListViewMessageHeight", listViewMessage.Height.ToString()));
			}
			catch{
			}

			string newPassword1 = "";
			// Each password is stored as Base64 of encrypted UTF-16 text. Any decode or decrypt
			// failure leaves it empty, and an empty POP password triggers the setup prompt below.
			string enc1 = vIni.GetValue(Application.ProductName, "PopPassword", "");
			byte[] bytes1;
			byte[] bytes2;
			try{
				bytes1 = Convert.FromBase64String(enc1);
				bytes2 = AwCryptogram.Decrypt(bytes1, AppCommon.CryptogramKey);
				newPassword1 = Encoding.Unicode.GetString(bytes2);
			}
			catch{
			}

			string newPassword2 = "";
			string enc2 = vIni.GetValue(Application.ProductName, "SmtpPassword", "");
			byte[] bytes3;
			byte[] bytes4;
			try{
				bytes3 = Convert.FromBase64String(enc2);
				bytes4 = AwCryptogram.Decrypt(bytes3, AppCommon.CryptogramKey);
				newPassword2 = Encoding.Unicode.GetString(bytes4);
			}
			catch{
			}

			// All settings are read in one try block, so the first value that fails to parse stops
			// the rest, leaving them as they were. The charset and transfer-encoding values are
			// read before SetupCurrentEncoding, and the three encoding indexes before their setup
			// calls.
			try{
				AppCommon.FromName = vIni.GetValue(Application.ProductName, "FromName", "");
				AppCommon.FromAddress = vIni.GetValue(Application.ProductName, "FromAddress", "");
				AppCommon.PopServer = vIni.GetValue(Application.ProductName, "PopServer", "");
				AppCommon.SmtpServer = vIni.GetValue(Application.ProductName, "SmtpServer", "");
				AppCommon.PopUserId = vIni.GetValue(Application.ProductName, "PopUserId", "");
				AppCommon.PopPassword = newPassword1;
				AppCommon.ConnectDialup = bool.Parse(vIni.GetValue(Application.ProductName, "ConnectDialup", "False"));
				AppCommon.ConnectEntryName = vIni.GetValue(Application.ProductName, "ConnectEntryName", "");
				AppCommon.PopBeforSmtp = bool.Parse(vIni.GetValue(Application.ProductName, "PopBeforSmtp", "False"));
				AppCommon.SmtpAuth = bool.Parse(vIni.GetValue(Application.ProductName, "SmtpAuth", "False"));
				AppCommon.SmtpAuthCramMd5 = bool.Parse(vIni.GetValue(Application.ProductName, "SmtpAuthCramMd5", "False"));
				AppCommon.SmtpAuthLogin = bool.Parse(vIni.GetValue(Application.ProductName, "SmtpAuthLogin", "False"));
				AppCommon.SmtpAuthPlain = bool.Parse(vIni.GetValue(Application.ProductName, "SmtpAuthPlain", "False"));
				AppCommon.SmtpUser = bool.Parse(vIni.GetValue(Application.ProductName, "SmtpUser", "False"));
				AppCommon.SmtpUserId = vIni.GetValue(Application.ProductName, "SmtpUserId", "False");
				AppCommon.SmtpPassword = newPassword2;
				AppCommon.Apop = bool.Parse(vIni.GetValue(Application.ProductName, "Apop", "False"));
				AppCommon.AutoReceive = bool.Parse(vIni.GetValue(Application.ProductName, "AutoReceive", "False"));
				AppCommon.AutoReceiveInterval = int.Parse(vIni.GetValue(Application.ProductName, "AutoReceiveInterval", "10"));
				AppCommon.AutoReceiveDialog = bool.Parse(vIni.GetValue(Application.ProductName, "AutoReceiveDialog", "False"));
				AppCommon.AutoReceiveSound = bool.Parse(vIni.GetValue(Application.ProductName, "AutoReceiveSound", "False"));
				AppCommon.LeaveMessage = bool.Parse(vIni.GetValue(Application.ProductName, "LeaveMessage", "False"));
				AppCommon.LanguageIndex = int.Parse(vIni.GetValue(Application.ProductName, "LanguageIndex", "0"));
				AppCommon.Charset = vIni.GetValue(Application.ProductName, "Charset", "us-ascii");
				AppCommon.ContentTransferEncodingIndex = int.Parse(vIni.GetValue(Application.ProductName, "ContentTransferEncodingIndex", "0"));
				AppCommon.SetupCurrentEncoding();
				AppCommon.FieldEncodingIndex = int.Parse(vIni.GetValue(Application.ProductName, "FieldEncodingIndex", "0"));
				AppCommon.ParameterEncodingIndex = int.Parse(vIni.GetValue(Application.ProductName, "ParameterEncodingIndex", "0"));
				AppCommon.AttachmentEncodingIndex = int.Parse(vIni.GetValue(Application.ProductName, "AttachmentEncodingIndex", "0"));
				AppCommon.SetupFieldEncoding();
				AppCommon.SetupParameterEncoding();
				AppCommon.SetupAttachmentEncoding();
				AppCommon.AdjustLen = int.Parse(vIni.GetValue(Application.ProductName, "AdjustLen", 70.ToString()));
				AppCommon.SgnIndex = int.Parse(vIni.GetValue(Application.ProductName, "SgnIndex", "0"));
			}
			catch{
			}

			_pop.Server = AppCommon.PopServer;
			_pop.UserId = AppCommon.PopUserId;
			_pop.Password = AppCommon.PopPassword;
			_pop.Apop = AppCommon.Apop;

			_smtp.Server = AppCommon.SmtpServer;
			_smtp.Auth = AppCommon.SmtpAuth;
			_smtp.AuthCramMd5 = AppCommon.SmtpAuthCramMd5;
			_smtp.AuthLogin = AppCommon.SmtpAuthLogin;
			_smtp.AuthPlain = AppCommon.SmtpAuthPlain;
			// Unless a separate SMTP account is configured, SMTP authenticates with the POP
			// credentials; menuToolSetup_Click repeats this rule.
			if (AppCommon.SmtpUser){
				_smtp.UserId = AppCommon.SmtpUserId;
				_smtp.Password = AppCommon.SmtpPassword;
			}
			else{
				_smtp.UserId = AppCommon.PopUserId;
				_smtp.Password = AppCommon.PopPassword;
			}

			#region setup DataView for md1tbl
			string sql = "SELECT * FROM md1tbl";
			AppCommon.DbExDataMd1.Fill(sql);
			#endregion
			#region setup DataView for md2tbl
			sql = "SELECT * FROM md2tbl";
			AppCommon.DbExDataMd2.Fill(sql);
			#endregion

			#region setup DefaultValue
			// Default values for rows created in memory, such as the NewRow in copyMessage. The
			// date defaults are captured once, at startup.
			AppCommon.DbExDataMd1.View.Table.Columns["md1_messageid"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns["md1_subject"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns["md1_from"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns["md1_to"].DefaultValue = "";
			AppCommon.DbExDataMd1.View.Table.Columns["md1_date1"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns["md1_date2"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns["md1_date3"].DefaultValue = DateTime.Now.ToString();
			AppCommon.DbExDataMd1.View.Table.Columns["md1_size"].DefaultValue = 0;
			AppCommon.DbExDataMd1.View.Table.Columns["md1_attachment"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns["md1_opened"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns["md1_permitedit"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns["md1_permitsend"].DefaultValue = false;
			AppCommon.DbExDataMd1.View.Table.Columns["md1_nodeid"].DefaultValue = AppSystemNodeId.Receive;
			AppCommon.DbExDataMd2.View.Table.Columns["md2_text"].DefaultValue = "";
			#endregion

			AppCommon.DvMd1 = AppCommon.DbExDataMd1.View;
			// Orders messages newest first by Received, then Delivered, then Sent date;
			// setupMessageListView adds rows in this order.
			AppCommon.DvMd1.Sort = "md1_date3 DESC, md1_date2 DESC, md1_date1 DESC";
			AppCommon.DvMd2 = AppCommon.DbExDataMd2.View;

			#region setup DataView for sgntbl
			sql = "SELECT * FROM sgntbl";
			AppCommon.DbExDataSgn.Fill(sql);
			AppCommon.DvSgn = AppCommon.DbExDataSgn.View;
			#endregion

			setupTreeView();
			// Restores the folder selected last time by its ID; an empty or malformed ID selects
			// the root.
			string selectedNodeId = vIni.GetValue(this.Name, "TreeViewSelectedNode", "");
			if (selectedNodeId == ""){
				treeView1.SelectedNode = treeView1.Nodes[0];
			}
			else{
				Guid guid;
				TreeNode tn;
				try{
					guid = new Guid(selectedNodeId);
					tn = getNode(treeView1.Nodes, guid);
					treeView1.SelectedNode = tn;
				}
				catch{
					treeView1.SelectedNode = treeView1.Nodes[0];
				}
			}

			#region columnHeader
			// Columns are added in code, in the index order used by getMessageListViewItem and
			// listViewMessage_ColumnClick.
			listViewMessage.Columns.Add(" ", 20, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Subject", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Sender", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("To", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Sent Date", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Delivered Date", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Received Date", 100, HorizontalAlignment.Left);
			listViewMessage.Columns.Add("Size", 100, HorizontalAlignment.Right);
			try{
				listViewMessage.Columns[0].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_0", "20"));
				listViewMessage.Columns[1].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_1", "100"));
				listViewMessage.Columns[2].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_2", "100"));
				listViewMessage.Columns[3].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_3", "100"));
				listViewMessage.Columns[4].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_4", "100"));
				listViewMessage.Columns[5].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_5", "100"));
				listViewMessage.Columns[6].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_6", "100"));
				listViewMessage.Columns[7].Width = int.Parse(vIni.GetValue(this.Name, "ListColWidth_7", "100"));
			}
			catch{
			}
			// The initial sort is on column 6 (Received Date), descending; the mode is then set to
			// toggle so each later click reverses the order.
			_listViewMessageSort = new AwListViewSort(listViewMessage);
			_listViewMessageSort.SortType = AwListViewSortType.Descending;
			_listViewMessageSort.Sort(6, AwListViewColumnType.DateTime);
			_listViewMessageSort.SortType = AwListViewSortType.Toggle;
			#endregion

			treeView1.ContextMenu = _cmenuTreeView;
			listViewMessage.ContextMenu = _cmenuMessage;
			richDisplayText.ContextMenu = _cmenuMessage;
			listViewPartMessage.ContextMenu = _cmenuAttachmentListView;
			setupMenu();

			setupControlsForCurrentEdition();

			// If any required send/receive setting is empty, the user is offered the setup dialog.
			bool errFlg = false;
			if (AppCommon.FromAddress == ""){
				errFlg = true;
			}
			if (AppCommon.PopServer == ""){
				errFlg = true;
			}
			if (AppCommon.SmtpServer == ""){
				errFlg = true;
			}
			if (AppCommon.PopUserId == ""){
				errFlg = true;
			}
			if (AppCommon.PopPassword == ""){
				errFlg = true;
			}
			if (errFlg){
				splash.EndSplash();
				this.Activate();
				string msg = "Required information for the sending and receiving of mail was not found. Do you set it?    ";
				DialogResult rtn =
					MessageBox.Show(msg, "Confirmation", 
					MessageBoxButtons.YesNo, MessageBoxIcon.Information,
					MessageBoxDefaultButton.Button1);
				if (rtn == DialogResult.Yes){
					menuToolSetup_Click(null, null);
				}
			}

			#region auto receive
			if (AppCommon.AutoReceive){
				// The interval is set in minutes and the timer takes milliseconds, so 10 becomes
				// 600,000.
				timerAutoReceive.Interval = AppCommon.AutoReceiveInterval * 60 * 1000;
				timerAutoReceive.Start();
			}
			#endregion
			splash.EndSplash();
			this.Activate();

		}


		private void FormMain_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{

			// Saves the window layout, the tree, the selected folder and the column widths. It
			// then requests a break and deletes temporary source files, cache files older than
			// AppCommon.CacheKeepDays and workspace files, and finally offers to end a dial-up
			// connection.
			AwIni ini = new AwIni();

			AwFormSetting vFormSetting = new AwFormSetting();
			vFormSetting.SaveLocation(this);
			vFormSetting.SaveSize(this);
			ini.WriteValue(this.Name, "TreeViewNodeWidth", treeView1.Width.ToString());
			ini.WriteValue(this.Name, "ListViewMessageHeight", listViewMessage.Height.ToString());
			saveTreeView();
			ini.WriteValue(this.Name, "TreeViewSelectedNode", _currentNodeId.ToString());
			ini.WriteValue(this.Name, "ListColWidth_0", listViewMessage.Columns[0].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_1", listViewMessage.Columns[1].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_2", listViewMessage.Columns[2].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_3", listViewMessage.Columns[3].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_4", listViewMessage.Columns[4].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_5", listViewMessage.Columns[5].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_6", listViewMessage.Columns[6].Width.ToString());
			ini.WriteValue(this.Name, "ListColWidth_7", listViewMessage.Columns[7].Width.ToString());

			// If a transfer is running, this only sets _breakRequested, which the running wait
			// loop acts on.
			menuMailBreak_Click(null, null);

			#region delete all file from temporary directory
			string[] fileNameArray;
			fileNameArray = Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp");
			foreach(string fileName in fileNameArray){
				File.Delete(fileName);
			}
			fileNameArray = Directory.GetFiles(AppCommon.AppCachePath);
			for (int i = 0; i < fileNameArray.Length; i++){
				DateTime dt = File.GetLastWriteTime(fileNameArray[i]);
				// With CacheKeepDays at 7, cache files last written more than 7 days ago are
				// deleted; files that raise IOException, such as locked ones, are skipped.
				if (dt.AddDays(AppCommon.CacheKeepDays) < DateTime.Now){
					try{
						File.Delete(fileNameArray[i]);
					}
					catch(IOException){
					}
				}
			}
			fileNameArray = Directory.GetFiles(AppCommon.AppWorkSpacePath);
			foreach(string fileName in fileNameArray){
				try{
					File.Delete(fileName);
				}
				catch(IOException){
				}
			}
			System.GC.Collect();
			System.GC.WaitForPendingFinalizers();
			#endregion
			menuToolEndDialup_Click(null, null);

		}


		private void FormMain_Activated(object sender, EventArgs e)
		{

			// Other windows set AppCommon.NeedControlsUpdate after changing data; the main window
			// refreshes once when it is activated again, then clears the flag.
			if (AppCommon.NeedControlsUpdate){
				setupMessageListView(true);
				displayCurrentMessage();
				setupMenu();
				setupControlsForCurrentEdition();
				setupStatusBar();
				AppCommon.NeedControlsUpdate = false;
			}

		}


		/// <summary>
		/// Form-KeyDown event
		/// </summary>
		private void FormMain_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			// KeyPreview is on, so Esc reaches the form from any control; it has an effect only
			// while a transfer runs.
			if(e.KeyCode==System.Windows.Forms.Keys.Escape){
				menuMailBreak_Click(null, null);
				return;
			}
		}


		private void menuFileImport_Click(object sender, System.EventArgs e)
		{

			import();

		}


		private void menuFileExport_Click(object sender, System.EventArgs e)
		{
			export();
		}


		private void menuFileCompact_Click(object sender, System.EventArgs e)
		{

			// Compacts the data file through AwDao and reports the result.
			AwDao dao = new AwDao();
			Cursor.Current = Cursors.WaitCursor;
			bool rtnB = dao.CompactDatabase(AppCommon.DataFileName);
			Cursor.Current = Cursors.Default;
			string msg;
			if (rtnB){
				msg = "Compacted the data file.    ";
			}
			else{
				msg = "An error occurred.    ";
			}
			MessageBox.Show(msg, "Confirmation",
				MessageBoxButtons.OK, MessageBoxIcon.Information);

		}


		private void menuFileDeleteTemp_Click(object sender, EventArgs e)
		{
			// Unlike the cleanup on close, this deletes every cache file regardless of age and
			// does not catch file errors.
			string[] fileNameArray;
			fileNameArray = Directory.GetFiles(AppCommon.AppSrcMessagePath, "*.tmp");
			foreach(string fileName in fileNameArray){
				File.Delete(fileName);
			}
			fileNameArray = Directory.GetFiles(AppCommon.AppCachePath);
			foreach(string fileName in fileNameArray){
				File.Delete(fileName);
			}
			fileNameArray = Directory.GetFiles(AppCommon.AppWorkSpacePath);
			foreach(string fileName in fileNameArray){
				File.Delete(fileName);
			}
			System.GC.Collect();
			System.GC.WaitForPendingFinalizers();
			string msg;
			msg = "Deleted temporary files.    ";
			MessageBox.Show(msg, "Confirmation",
				MessageBoxButtons.OK, MessageBoxIcon.Information);
		}


		private void menuFileExit_Click(object sender, System.EventArgs e)
		{
			this.Close();
		}


		private void menuFolderNew_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;

			// The new folder goes under the selected folder, or at top level when none is
			// selected; the tree is saved at once.
			treeView1.Focus();
			treeView1.BeginUpdate();

			TreeNodeCollection tnc;
			if (treeView1.SelectedNode != null){
				tnc = treeView1.SelectedNode.Nodes;
			}
			else{
				tnc = treeView1.Nodes;
			}
			addNode(tnc);

			treeView1.EndUpdate();
			saveTreeView();
			Cursor.Current = Cursors.Default;

		}


		private void menuFolderDelete_Click(object sender, System.EventArgs e)
		{

			// After deleteNode, both datasets are cleared and refilled from the file, because
			// messages may have been moved or deleted. The list is rebuilt with its first item
			// selected.
			Cursor.Current = Cursors.WaitCursor;
			if (treeView1.SelectedNode != null){
				deleteNode(treeView1.SelectedNode);
				AppCommon.DbExDataMd1.Clear();
				AppCommon.DbExDataMd1.Refill();
				AppCommon.DbExDataMd2.Clear();
				AppCommon.DbExDataMd2.Refill();
				setupMessageListView(false);
				setupMessageListViewSelectedIndex(0);
				displayCurrentMessage();
				setupMenu();
				setupControlsForCurrentEdition();
				setupStatusBar();
			}
			saveTreeView();
			Cursor.Current = Cursors.Default;

		}


		private void menuFolderRename_Click(object sender, System.EventArgs e)
		{

			// System folders can't be renamed. LabelEdit must be on before BeginEdit, and
			// treeView1_AfterLabelEdit validates the result.
			if (treeView1.SelectedNode != null){
				TreeNode tn = treeView1.SelectedNode;
				TreeNodeTag tag = (TreeNodeTag)tn.Tag;
				if (tag.NodeName != ""){
					treeView1.LabelEdit = false;
					string msg = "Cannot rename of the system folders.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
					return;
				}
				treeView1.LabelEdit = true;
				tn.BeginEdit();
			}

		}


		private void menuFolderSortAll_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;

			treeView1.BeginUpdate();
			// The selected folder's ID is remembered because every node is re-added during
			// sorting. Expansion is then restored from the tags and the folder reselected by ID.
			TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
			Guid nodeId = tag.NodeId;
			sortNode(treeView1.Nodes, true);
			setupNodeExpanded(treeView1.Nodes);
			treeView1.SelectedNode = getNode(treeView1.Nodes, nodeId);
			saveTreeView();
			treeView1.EndUpdate();
			Cursor.Current = Cursors.Default;

		}


		private void menuFolderSortCurrent_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;

			treeView1.BeginUpdate();
			TreeNodeTag tag = (TreeNodeTag)treeView1.SelectedNode.Tag;
			Guid nodeId = tag.NodeId;
			// Sorts only the selected folder's siblings, and reselects it by searching that
			// collection.
			TreeNodeCollection tnc = getNodeBelongCollection(treeView1.SelectedNode);
			sortNode(tnc, false);
			setupNodeExpanded(treeView1.Nodes);
			treeView1.SelectedNode = getNode(tnc, nodeId);
			saveTreeView();
			treeView1.EndUpdate();
			Cursor.Current = Cursors.Default;

		}


		private void menuFolderEmptyTrashBox_Click(object sender, EventArgs e)
		{

			// After confirmation, destroys every message in the Trash subtree, removes its
			// subfolders, refills the datasets and refreshes the view.
			string msg;
			msg = "Do you empty the Trash Box?    ";
			DialogResult ret =
				MessageBox.Show(msg, "Confirmation", 
				MessageBoxButtons.YesNo, MessageBoxIcon.Information,
				MessageBoxDefaultButton.Button2);
			if (ret == DialogResult.No){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			TreeNode tn = getNode(treeView1.Nodes, AppSystemNodeId.Trash);
			deleteMessagesInNode(tn, true, false);
			AppCommon.DbExDataMd1.Update();
			AppCommon.DbExDataMd2.Update();
			while (0 < tn.Nodes.Count){
				tn.Nodes[0].Remove();
			}
			AppCommon.DbExDataMd1.Clear();
			AppCommon.DbExDataMd1.Refill();
			AppCommon.DbExDataMd2.Clear();
			AppCommon.DbExDataMd2.Refill();
			setupMessageListView(false);
			setupMessageListViewSelectedIndex(0);
			displayCurrentMessage();
			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();
			saveTreeView();
			Cursor.Current = Cursors.Default;
		}

		private void menuMailNew_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;
			// The editor opens modeless, so several can be open at once.
			FormMailEdit wForm_MailEdit = new FormMailEdit();
			wForm_MailEdit.Show();
			Cursor.Current = Cursors.Default;

		}


		private void menuMailRe_Click(object sender, System.EventArgs e)
		{

			// Opens one reply editor per selected message whose source file exists and reports
			// each missing one; menuMailFw_Click does the same for forwarding.
			if (listViewMessage.Items.Count == 0){
				return;
			}
			if (listViewMessage.SelectedItems.Count == 0){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				MessageListViewItemTag tag =
					(MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true)){
					FormMailEdit wForm_MailEdit =
						new FormMailEdit(tag.MessageDataId, tag.MessageNodeId, AppMessageType.Re);
					wForm_MailEdit.Show();
				}
				else{
					string msg = "The source message is not found.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			Cursor.Current = Cursors.Default;

		}


		private void menuMailFw_Click(object sender, System.EventArgs e)
		{

			if (listViewMessage.Items.Count == 0){
				return;
			}
			if (listViewMessage.SelectedItems.Count == 0){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				MessageListViewItemTag tag =
					(MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true)){
					FormMailEdit wForm_MailEdit =
						new FormMailEdit(tag.MessageDataId, tag.MessageNodeId, AppMessageType.Fw);
					wForm_MailEdit.Show();
				}
				else{
					string msg = "The source message is not found.    ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			Cursor.Current = Cursors.Default;

		}


		private void menuMailEdit_Click(object sender, System.EventArgs e)
		{

			// Only rows with md1_permitedit open in the editor; others are skipped silently.
			// Clearing md1_permitsend at once keeps the send worker from picking up a message
			// while it is being edited.
			if (listViewMessage.Items.Count == 0){
				return;
			}
			if (listViewMessage.SelectedItems.Count == 0){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				MessageListViewItemTag tag =
					(MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				DataRow dr =
					AppCommon.DvMd1.Table.Rows.Find(tag.MessageDataId);
				if (bool.Parse(dr["md1_permitedit"].ToString())){
					if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true)){
						Guid nodeId = (Guid)dr["md1_nodeid"];
						FormMailEdit wForm_MailEdit =
							new FormMailEdit(tag.MessageDataId, nodeId, AppMessageType.Normal);
						wForm_MailEdit.Show();
						dr["md1_permitsend"] = false;
						AppCommon.DbExDataMd1.Update();
					}
					else{
						string msg = "The source message is not found.    ";
						MessageBox.Show(msg, "Confirmation",
							MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
				}
			}
			Cursor.Current = Cursors.Default;

		}


		private void menuMailSR_Click(object sender, System.EventArgs e)
		{

			// Dials once here and sets _permitDialup to false so the Send and Receive handlers
			// don't dial again. _isReceiveWaiting is preset so the end of the send starts the
			// receive, and the receive runs inside this call. The mode flag keeps both handlers
			// from setting their own waiting flags.
			if (AppCommon.ConnectDialup && !dialupConnect()){
				return;
			}
			_permitDialup = false;
			_isSendReceiveMode = true;
			_isReceiveWaiting = true;
			menuMailSend_Click(null, null);
			_isSendReceiveMode = false;
			_breakRequested = false;
			_permitDialup = true;

		}


		private void menuMailSend_Click(object sender, System.EventArgs e)
		{

			// Records the request first, so a click while a transfer runs is not lost: the running
			// receive starts this send when it ends.
			if (!_isSendReceiveMode){
				_isSendWaiting = true;
			}

			if (_isSending || _isReceiving){
				return;
			}

			if (AppCommon.ConnectDialup && _permitDialup && !dialupConnect()){
				return;
			}

			#region Invoke method of asynchronous
			// BeginInvoke runs sendMessage_Thread on a thread-pool thread. The UI thread then
			// loops with 10 ms sleeps and DoEvents, which keeps the window responsive and lets Esc
			// or Break set _breakRequested.
			_isSending = true;
			d_sendMessage del2 = new d_sendMessage(this.sendMessage_Thread);
			IAsyncResult ar2 = del2.BeginInvoke(
				new System.AsyncCallback(this.sendMessage_Callback), null);

			while (_isSending){
				System.Threading.Thread.Sleep(10);
				Application.DoEvents();

				// A break mutes error boxes, force-closes SMTP so the worker's blocked call fails,
				// and cancels any queued receive.
				if (_breakRequested){
					_showErrMsg = false;
					_smtp.ForciblyClose();
					_breakRequested = false;
					_isReceiveWaiting = false;
				}
			}

			// The callback has cleared _isSending by this point, so EndInvoke completes the
			// asynchronous call.
			del2.EndInvoke(ar2);
			#endregion

			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();

			_showErrMsg = true;

			_isSendWaiting = false;
			// Starts a receive queued while this send ran, or preset by Send and Receive.
			if (_isReceiveWaiting){
				menuMailReceive_Click(null, null);
			}

		}


		private void menuMailReceive_Click(object sender, System.EventArgs e)
		{

			// Mirrors menuMailSend_Click for receiving: the request is recorded first, and a busy
			// transfer makes it wait.
			if (!_isSendReceiveMode){
				_isReceiveWaiting = true;
			}

			if (_isSending || _isReceiving){
				return;
			}

			if (AppCommon.ConnectDialup && _permitDialup && !dialupConnect()){
				return;
			}

			#region Invoke method of asynchronous
			_isReceiving = true;
			d_receiveMessage del1 = new d_receiveMessage(this.receiveMessage_Thread);
			IAsyncResult ar1 = del1.BeginInvoke(
				this.receiveMessage_Callback, null);

			while (_isReceiving){
				System.Threading.Thread.Sleep(10);
				Application.DoEvents();

				// A break mutes error boxes, force-closes POP and cancels any queued send.
				if (_breakRequested){
					_showErrMsg = false;
					_pop.ForciblyClose();
					_breakRequested = false;
					_isSendWaiting = false;
				}
			}
			del1.EndInvoke(ar1);
			#endregion


			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();

			// Notifications appear only for a timer-started receive that stored at least one
			// message.
			if (0 < _newReceivedCount && _isAutoReceiving){
				if (AppCommon.AutoReceiveDialog){
					FormDlgReceived.Instance.Show();
				}
				if (AppCommon.AutoReceiveSound){
					Interaction.Beep();
				}
			}
			_isAutoReceiving = false;
			_newReceivedCount = 0;

			_showErrMsg = true;

			_isReceiveWaiting = false;
			// Starts a send queued while this receive ran.
			if (_isSendWaiting){
				menuMailSend_Click(null, null);
			}

		}


		private void menuMailBreak_Click(object sender, System.EventArgs e)
		{

			// Only sets a flag; the wait loop of the running transfer performs the break.
			if (_isSending || _isReceiving){
				_breakRequested = true;
			}

		}


		private void menuMailOpened_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;
			// Marks the selected messages as opened; menuMailUnopened_Click does the reverse.
			changeOpendSelectedMessage(true);
			Cursor.Current = Cursors.Default;

		}


		private void menuMailUnopened_Click(object sender, System.EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;
			changeOpendSelectedMessage(false);
			Cursor.Current = Cursors.Default;

		}


		private void menuMailOpenAttachment_Click(object sender, EventArgs e)
		{
			string msg;
			if (listViewPartMessage.SelectedItems.Count == 0){
				msg = "There is not a selected file.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			// Each selected attachment of the previewed message is opened through
			// AppCommon.OpenAttachment; saving follows the same pattern with SaveAttachment.
			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < listViewPartMessage.SelectedItems.Count; i++){
				AppCommon.OpenAttachment(_currentMessageDataId, true,
						(AppPartMessageListViewItemTag)listViewPartMessage.SelectedItems[i].Tag);
			}
			Cursor.Current = Cursors.Default;
		}


		private void menuMailSaveAttachment_Click(object sender, EventArgs e)
		{
			string msg;
			if (listViewPartMessage.SelectedItems.Count == 0){
				msg = "There is not a selected file.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
				return;
			}
			Cursor.Current = Cursors.WaitCursor;
			for (int i = 0; i < listViewPartMessage.SelectedItems.Count; i++){
				AppCommon.SaveAttachment(_currentMessageDataId, true,
						(AppPartMessageListViewItemTag)listViewPartMessage.SelectedItems[i].Tag);
			}
			Cursor.Current = Cursors.Default;
		}


		private void menuMailDeleteAttachment_Click(object sender, EventArgs e)
		{

			deleteSelectedAttachment();

		}


		private void menuMailDevelopAttachedMessage_Click(object sender, EventArgs e)
		{

			developSelectedAttachment();

		}


		private void menuMailDelete_Click(object sender, System.EventArgs e)
		{

			if (listViewMessage.SelectedIndices.Count == 0){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;
			// The first selected position is remembered so selection afterwards lands on the item
			// now at that position, or on the last one. The datasets are refilled because
			// deleteMessage changed rows and files.
			int selectedIndex = listViewMessage.SelectedItems[0].Index;
			deleteSelectedMessage(true, true);
			AppCommon.DbExDataMd1.Clear();
			AppCommon.DbExDataMd1.Refill();
			AppCommon.DbExDataMd2.Clear();
			AppCommon.DbExDataMd2.Refill();
			setupMessageListView(false);
			setupMessageListViewSelectedIndex(selectedIndex);
			displayCurrentMessage();
			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();
			Cursor.Current = Cursors.Default;

		}


		private void menuMailSource_Click(object sender, EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			// Shows the raw source of the selected, focused message in the preview, replacing the
			// parsed body until the next displayCurrentMessage.
			ListViewItem lvi = getSelectedFocusedListViewItem(listViewMessage);
			if (lvi == null){
				return;
			}
			MessageListViewItemTag tag = (MessageListViewItemTag)lvi.Tag;
			if (AppCommon.GetSrcMessageExists(tag.MessageDataId, true)){
				Encoding enc = AppCommon.GetSrcMessageEncoding(tag.MessageDataId, true);
				if (enc == null){
					enc = AppCommon.CharsetEnc;
				}
				string filePath = AppCommon.GetSrcMessagePath(tag.MessageDataId, true);
				richDisplayText.Text = AwFileProcessing.ReadText(filePath, enc);
			}
			else{
				string msg = "The source message is not found.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			Cursor.Current = Cursors.Default;
		}


		private void menuMailReloadFromSource_Click(object sender, EventArgs e)
		{
			Cursor.Current = Cursors.WaitCursor;
			// Re-parses each selected message's source, rebuilding its cache and rows and filing
			// them under _currentNodeId, then refreshes the list, preview, menus and status bar.
			for (int i = 0; i < listViewMessage.SelectedItems.Count; i++){
				MessageListViewItemTag tag =
					(MessageListViewItemTag)listViewMessage.SelectedItems[i].Tag;
				Guid messageDataId = tag.MessageDataId;
				if (AppCommon.GetSrcMessageExists(messageDataId, true)){
					Encoding enc = AppCommon.GetSrcMessageEncoding(messageDataId, true);
					if (enc == null){
						enc = AppCommon.CharsetEnc;
					}
					AppCommon.CreateCacheMessage(messageDataId, true, enc);
					AppCommon.SetupMdbDataFromSrcMessage(messageDataId, true, enc,
						_currentNodeId);
				}
			}
			setupMessageListView(true);
			displayCurrentMessage();
			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();
			Cursor.Current = Cursors.Default;
		}


		private void menuToolSetup_Click(object sender, System.EventArgs e)
		{

			// After the modal setup dialog, the current settings are applied again to the POP and
			// SMTP clients.
			FormDlgSetup wForm_DlgSetup = new FormDlgSetup();
			wForm_DlgSetup.ShowDialog(this);
			_pop.Server = AppCommon.PopServer;
			_pop.UserId = AppCommon.PopUserId;
			_pop.Password = AppCommon.PopPassword;
			_pop.Apop = AppCommon.Apop;
			_smtp.Server = AppCommon.SmtpServer;
			_smtp.Auth = AppCommon.SmtpAuth;
			_smtp.AuthCramMd5 = AppCommon.SmtpAuthCramMd5;
			_smtp.AuthLogin = AppCommon.SmtpAuthLogin;
			_smtp.AuthPlain = AppCommon.SmtpAuthPlain;
			if (AppCommon.SmtpUser){
				_smtp.UserId = AppCommon.SmtpUserId;
				_smtp.Password = AppCommon.SmtpPassword;
			}
			else{
				_smtp.UserId = AppCommon.PopUserId;
				_smtp.Password = AppCommon.PopPassword;
			}

			// The timer is restarted so a new interval counts from now, and it stays stopped when
			// auto-receive is off.
			timerAutoReceive.Stop();
			if (AppCommon.AutoReceive){
				timerAutoReceive.Interval = AppCommon.AutoReceiveInterval * 60 * 1000;
				timerAutoReceive.Start();
			}

		}


		private void menuToolAddressBook_Click(object sender, EventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;
			// Reuses the address book window held in AppCommon.AddressBookForm, activating it in
			// normal state, and creates one only when none is held.
			FormAddressBook wForm_AddressBook = AppCommon.AddressBookForm;
			if (wForm_AddressBook == null){
				wForm_AddressBook = new FormAddressBook();
				wForm_AddressBook.Show();
			}
			else{
				AwFormUtility.ActivateWithStateNormal(wForm_AddressBook);
			}
			Cursor.Current = Cursors.Default;

		}


		private void menuToolBeginDialup_Click(object sender, EventArgs e)
		{

			dialupConnect();

		}


		private void menuToolEndDialup_Click(object sender, EventArgs e)
		{

			// Hangs up only when connected and the user confirms; closing the form calls this too.
			if (_dialup.Connected){
				string msg = "Do you end dial-up connection?    ";
				DialogResult ret =
					MessageBox.Show(msg, "Confirmation", 
					MessageBoxButtons.YesNo, MessageBoxIcon.Information,
					MessageBoxDefaultButton.Button1);
				if (ret == DialogResult.Yes){
					Cursor.Current = Cursors.WaitCursor;
					_dialup.HangUp();
					Cursor.Current = Cursors.Default;
				}
			}

		}


		private void menuHelpReadme_Click(object sender, System.EventArgs e)
		{
			// Opens the readme with its associated program; any failure is reported as a missing
			// file.
			string filePath = Application.StartupPath + "\\Readme_En.txt";
			try{
				System.Diagnostics.Process.Start(filePath);
			}
			catch{
				string msg = "Readme file is not found.    ";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
		}


		private void menuHelpUpdateCheck_Click(object sender, EventArgs e)
		{

			string msg;
			// Downloads an update description named after AppValue.UpdateCheckId and reads its
			// Date, Version, URL and Message keys from the Data section. The current product
			// version is compared with the one listed. When newer, the details are shown and the
			// download page may be opened. The local copy is deleted before and after the check.
			string localUpdateFileName = AppValue.UpdateCheckId.ToString().ToLower() + ".txt";
			string localUpdateFilePath = Application.StartupPath + @"\" + localUpdateFileName;
			string remoteUpdateFilePath =
				"http://www.vendor.example/en/update/" + localUpdateFileName;
			Cursor.Current = Cursors.WaitCursor;
			File.Delete(localUpdateFilePath);
			try{
				HttpWebRequest webRequest =
					(HttpWebRequest)HttpWebRequest.Create(remoteUpdateFilePath);
				HttpWebResponse webResponse = (HttpWebResponse)webRequest.GetResponse();
				Stream stream = webResponse.GetResponseStream();
				FileStream fileStream =
					new FileStream(localUpdateFilePath, FileMode.Create, FileAccess.Write);
				try{
					// Copies the response one byte at a time until ReadByte returns -1 at end of
					// stream.
					while (true){
						int i = stream.ReadByte();
						if (i == -1){
							break;
						}
						fileStream.WriteByte(Convert.ToByte(i));
					}
				}
				finally{
					fileStream.Close();
					stream.Close();
					webResponse.Close();
				}

				AwIni ini = new AwIni(localUpdateFilePath);
				string dataDate = ini.GetValue("Data", "Date", "");
				string dataVersion = ini.GetValue("Data", "Version", "");
				string dataUrl = ini.GetValue("Data", "URL", "");
				string dataMessage = ini.GetValue("Data", "Message", "");
				Version currentVersion = new Version(Application.ProductVersion);
				Version latestVersion = new Version(dataVersion);
				// Version components are compared numerically, so a component of 10 outranks 9;
				// zero or more means this copy is current.
				int ret = currentVersion.CompareTo(latestVersion);
				if (0 <= ret){
					msg = "This software is the latest.      ";
					MessageBox.Show(msg, "Confirmation",
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				else{
					msg = "The latest release was found.      \r\n";
					msg += "\r\n";
					msg += "Updated Date: " + dataDate + CRLF;
					msg += "Latest Version: " + latestVersion.ToString();
					if (dataMessage != ""){
						msg += "\r\n";
						msg += "\r\n";
						msg += dataMessage;
					}
					if (dataUrl != ""){
						msg += "\r\n";
						msg += "\r\n";
						msg += "Do you download?      ";
						DialogResult dr =
							MessageBox.Show(msg, "Confirmation",
								MessageBoxButtons.YesNo, MessageBoxIcon.Information);
						if (dr == DialogResult.Yes){
							try{
								Uri dataUri;
								// The download link is opened only when it is an absolute http or
								// https URI.
								if (Uri.TryCreate(dataUrl, UriKind.Absolute, out dataUri) &&
									(dataUri.Scheme == Uri.UriSchemeHttp || dataUri.Scheme == Uri.UriSchemeHttps))
								{
									System.Diagnostics.Process.Start(dataUri.AbsoluteUri);
								}
							}
							catch{
							}
						}
					}
					else{
						MessageBox.Show(msg, "Confirmation",
							MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
				}
			}
			catch{
				// Any failure, such as a network error, a missing key or an unparsable version,
				// gives this one message.
				msg = "Can not confirm the latest release.      \r\n";
				MessageBox.Show(msg, "Confirmation",
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			File.Delete(localUpdateFilePath);
			Cursor.Current = Cursors.Default;

		}


		private void menuHelpWebsite_Click(object sender, EventArgs e)
		{

			try{
				// Opens the product web page in the default handler; failures are ignored.
				System.Diagnostics.Process.Start("http://www.vendor.example/en/");
			}
			catch{
			}

		}


		private void menuHelpAbout_Click(object sender, System.EventArgs e)
		{

			FormDlgAbout wForm_DlgAbout = new FormDlgAbout();
			wForm_DlgAbout.ShowDialog(this);

		}


		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{

			string datafileName = AppCommon.DataFileName;

			((Control)toolBar1).Update();
			// Maps toolbar positions to menu handlers; index 3 is the separator and has no action.
			switch(toolBar1.Buttons.IndexOf(e.Button)){
				case 0 : menuMailNew_Click(null, null);
					break;
				case 1 : menuMailRe_Click(null, null);
					break;
				case 2 : menuMailFw_Click(null, null);
					break;
				case 4 : menuMailSR_Click(null, null);
					break;
				case 5 : menuMailReceive_Click(null, null);
					break;
				case 6 : menuMailSend_Click(null, null);
					break;
				case 7 : menuToolAddressBook_Click(null, null);
					break;
			}
		
		}


		private void treeView1_ItemDrag(object sender, ItemDragEventArgs e)
		{

			TreeNode tn = (TreeNode)e.Item;
			TreeNodeTag tag = (TreeNodeTag)tn.Tag;
			// System folders can't be dragged; a user folder is offered for either move or copy.
			if (tag.NodeName != ""){
				return;
			}
			treeView1.DoDragDrop(e.Item, DragDropEffects.Move | DragDropEffects.Copy);

		}


		private void treeView1_DragLeave(object sender, EventArgs e)
		{

			if (_currentDragOverNode != null){
				_currentDragOverNode.BackColor = SystemColors.Window;
				_currentDragOverNode.ForeColor = SystemColors.WindowText;
				_currentDragOverNode = null;
			}
	
		}


		private void treeView1_DragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{

			// KeyState 9 is the left button (1) plus Ctrl (8); only that exact combination copies,
			// and anything else moves.
			if (e.KeyState == 9){
				e.Effect = DragDropEffects.Copy;
			}
			else{
				e.Effect = DragDropEffects.Move;
			}

			TreeView tv = (TreeView)sender;
			Point pt = tv.PointToClient(new Point(e.X, e.Y));
			TreeNode tn = tv.GetNodeAt(pt);
			if (tn != null){
				// While the pointer stays over the same node, the node may be expanded based on
				// the ticks recorded on entry; a new node is highlighted and the previous one
				// restored.
				if (_currentDragOverNode == tn){
					if (1 < (DateTime.Now.Ticks - _currentNodeEnterTicks) * 10000000){
						tn.Expand();
					}
				}
				else{
					_currentNodeEnterTicks = DateTime.Now.Ticks;
					if (_currentDragOverNode != null){
						_currentDragOverNode.BackColor = SystemColors.Window;
						_currentDragOverNode.ForeColor = SystemColors.WindowText;
					}
					tn.BackColor = SystemColors.Highlight;
					tn.ForeColor = SystemColors.HighlightText;
				}
			}
			else if (_currentDragOverNode != null){
				_currentDragOverNode.BackColor = SystemColors.Window;
				_currentDragOverNode.ForeColor = SystemColors.WindowText;
			}
			_currentDragOverNode = tn;

		}


		private void treeView1_DragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{

			// Handles drops onto a folder. A dragged folder is moved or copied under the target,
			// and dragged messages are moved or copied into it. The highlight is then cleared and
			// the tree saved.
			TreeView tv = (TreeView)sender;
			Point pt = tv.PointToClient(new Point(e.X, e.Y));
			TreeNode tn = tv.GetNodeAt(pt);
			if (tn == null){
				return;
			}

			Cursor.Current = Cursors.WaitCursor;

			if (e.Data.GetDataPresent(typeof(TreeNode))){
				TreeNode tnSrcItem = (TreeNode)e.Data.GetData(typeof(TreeNode));
				// Dropping a folder onto itself or onto one of its descendants is ignored.
				if (tnSrcItem != tn){
					if (!getNodeRelationEnabled(tnSrcItem, tn)){
						TreeNode tnNewCloneItem = (TreeNode)tnSrcItem.Clone();
						// For a copy, the clone gets new IDs and the messages are duplicated into
						// its folders before it is inserted. A move keeps the IDs, so the messages
						// follow the folder.
						if (e.Effect == DragDropEffects.Copy){
							renewNodeId(tnNewCloneItem, true);
							copyMessagesInNode(
								tnSrcItem, tnNewCloneItem, true, false);
							AppCommon.DbExDataMd1.Update();
							AppCommon.DbExDataMd2.Update();
						}
						TreeNodeTag newTag = (TreeNodeTag)tnNewCloneItem.Tag;
						// The label is made unique among the target's children, except when the
						// folder is dropped onto its current parent.
						if (tnSrcItem.Parent != tn){
							newTag.NodeText = getNodeUniqueText(tn.Nodes, newTag.NodeText);
						}
						tnNewCloneItem.Tag = newTag;
						tnNewCloneItem.Text = newTag.NodeText;
						tn.Nodes.Add(tnNewCloneItem);
						tn.Expand();
						if (e.Effect == DragDropEffects.Move){
							tnSrcItem.Remove();
						}
						tv.SelectedNode = tnNewCloneItem;
					}
				}
			}
			else if (e.Data.GetDataPresent(typeof(ListViewItem))){
				// Every selected item of the source list is moved or copied, with one write-back
				// at the end. md1 is then refilled and the list rebuilt on its first item.
				AwDbData dbData = new AwDbData(AppCommon.DataFileName);
				ListViewItem lviSrcItem = 
					(ListViewItem)e.Data.GetData(typeof(ListViewItem));
				ListView.SelectedListViewItemCollection slvic =
					lviSrcItem.ListView.SelectedItems;
				for (int i = 0; i < slvic.Count; i++){
					MessageListViewItemTag tag =
						(MessageListViewItemTag)slvic[i].Tag;
					if (e.Effect == DragDropEffects.Move){
						moveMessage(tag.MessageDataId, tn, false);
					}
					else{
						copyMessage(tag.MessageDataId, tn, false);
					}
				}
				AppCommon.DbExDataMd1.Update();
				AppCommon.DbExDataMd2.Update();
				AppCommon.DbExDataMd1.Clear();
				AppCommon.DbExDataMd1.Refill();
				setupMessageListView(false);
				setupMessageListViewSelectedIndex(0);
				displayCurrentMessage();
				setupMenu();
				setupControlsForCurrentEdition();
				setupStatusBar();
			}
			if (_currentDragOverNode != null){
				_currentDragOverNode.BackColor = SystemColors.Window;
				_currentDragOverNode.ForeColor = SystemColors.WindowText;
			}
			saveTreeView();
			Cursor.Current = Cursors.Default;
		}


		/// <summary>
		/// Tree-view selected node event
		/// </summary>
		private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
		{

			// Refreshes the list, preview, menus and status bar for the new folder. _currentNodeId
			// is updated last, so during these calls it still holds the previous folder.
			Cursor.Current = Cursors.WaitCursor;
			((Control)treeView1).Update();

			TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;
			treeView1.LabelEdit = false;
			setupMessageListView(false);
			setupMessageListViewSelectedIndex(0);
			displayCurrentMessage();
			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();
			_currentNodeId = tag.NodeId;

			Cursor.Current = Cursors.Default;

		}


		/// <summary>
		/// Tree-view AfterCollapse event
		/// </summary>
		private void treeView1_AfterCollapse(object sender, TreeViewEventArgs e)
		{

			// Persists the collapsed state at once; AfterExpand does the same for expansion.
			TreeNodeTag tn = (TreeNodeTag)e.Node.Tag;
			tn.NodeExpanded = false;
			e.Node.Tag = tn;
			saveTreeView();

		}


		/// <summary>
		/// Tree-view AfterExpand event
		/// </summary>
		private void treeView1_AfterExpand(object sender, TreeViewEventArgs e)
		{

			TreeNodeTag tn = (TreeNodeTag)e.Node.Tag;
			tn.NodeExpanded = true;
			e.Node.Tag = tn;
			saveTreeView();

		}


		private void treeView1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{

			switch(e.KeyCode){
				case Keys.Delete :
					menuFolderDelete_Click(null, null);
					break;
			}

		}


		/// <summary>
		/// Tree-view AfterLabelEdit event
		/// </summary>
		private void treeView1_AfterLabelEdit(object sender, NodeLabelEditEventArgs e)
		{

			// A null label means editing ended without a change. A label already used by a sibling
			// cancels the edit. The status bar and the tree are updated either way.
			if (e.Label != null){
				TreeNodeCollection tnc = getNodeBelongCollection(e.Node);
				int cnt = getNodeCount(tnc, e.Label);
				if (0 < cnt){
					e.CancelEdit = true;
				}
				else{
					e.Node.Text = e.Label;
					TreeNodeTag tag = (TreeNodeTag)e.Node.Tag;
					tag.NodeText = e.Label;
					e.Node.Tag = tag;
				}
			}
			setupStatusBar();
			saveTreeView();

		}


		private void treeView1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{

			TreeView tv = (TreeView)sender;
			// A click on another node only selects it. A click on the node already selected turns
			// on label editing for user folders and off for system folders, so a second click can
			// start a rename.
			TreeNode tn = tv.GetNodeAt(new Point(e.X, e.Y));
			if (tn == null){
				return;
			}
			if (tv.SelectedNode != tn){
				tv.SelectedNode = tn;
				return;
			}
			TreeNodeTag tag = (TreeNodeTag)tn.Tag;
			if (tag.NodeName != ""){
				treeView1.LabelEdit = false;
			}
			else{
				treeView1.LabelEdit = true;
			}

		}

		
		private void listViewMessage_ItemDrag(object sender, ItemDragEventArgs e)
		{

			// Starts a drag of the item; treeView1_DragDrop then acts on every selected item of
			// this list.
			listViewMessage.DoDragDrop(e.Item, DragDropEffects.Move | DragDropEffects.Copy);

		}


		private void listViewMessage_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
		{
			switch(e.KeyCode){
				case Keys.Delete :
					menuMailDelete_Click(null, null);
					break;
				// Ctrl+A selects every message in the list.
				case Keys.A :
					if (e.Control){
						for (int i = 0; i < listViewMessage.Items.Count; i++){
							listViewMessage.Items[i].Selected = true;
						}
					}
					break;
			}
		}


		private void listViewMessage_DoubleClick(object sender, System.EventArgs e)
		{
 
			// Marks the selected messages opened, then opens the editor; the editor opens only for
			// editable messages.
			menuMailOpened_Click(null, null);
			menuMailEdit_Click(null, null);

		}

		
		private void listViewMessage_SelectedIndexChanged(object sender, System.EventArgs e)
		{

			displayCurrentMessage();
			setupMenu();
			setupControlsForCurrentEdition();
			setupStatusBar();

		}


		private void listViewMessage_ColumnClick(object sender,
			ColumnClickEventArgs e)
		{
			// Column 0, the attachment icon, doesn't sort. The text columns sort as strings, the
			// three date columns as dates and Size as a number.
			if (0 < e.Column){
				AwListViewColumnType colType = AwListViewColumnType.Object;
				switch (e.Column){
					case 1 :
					case 2 :
					case 3 :
						colType = AwListViewColumnType.String;
						break;
					case 4 :
					case 5 :
					case 6 :
						colType = AwListViewColumnType.DateTime;
						break;
					case 7 :
						colType = AwListViewColumnType.Numeric;
						break;
				}
				_listViewMessageSort.Sort(e.Column, colType);
			}
		}

		
		private void listViewPartMessage_SelectedIndexChanged(object sender, EventArgs e)
		{

			// The attachment selection changes which attachment commands are enabled.
			setupMenu();
			setupControlsForCurrentEdition();

		}


		private void listViewPartMessage_DoubleClick(object sender, EventArgs e)
		{

			menuMailOpenAttachment_Click(null, null);

		}


		private void listViewPartMessage_KeyDown(object sender, KeyEventArgs e)
		{

			switch (e.KeyCode){
				case Keys.Delete :
					menuMailDeleteAttachment_Click(null, null);
					break;
			}

		}


		private void listViewPartMessage_Leave(object sender, EventArgs e)
		{
			// Attachment commands need the attachment list focused, so leaving it disables them
			// again.
			setupMenu();
			setupControlsForCurrentEdition();
		}


		private void richDisplayText_LinkClicked(object sender,
			System.Windows.Forms.LinkClickedEventArgs e)
		{

			Cursor.Current = Cursors.WaitCursor;

			// A mailto link opens a new editor with the text after the 7-character "mailto:"
			// prefix as the To value.
			if (e.LinkText.StartsWith("mailto:")){
				FormMailEdit wForm_MailEdit = new FormMailEdit();
				wForm_MailEdit.To = e.LinkText.Substring(7);
				wForm_MailEdit.Show();
			}
			else{
				Uri linkUri;
				// Other links are opened only when they parse as absolute URIs that are neither
				// file nor UNC paths; errors while starting them are ignored.
				if (Uri.TryCreate(e.LinkText, UriKind.Absolute, out linkUri) &&
					!linkUri.IsFile && !linkUri.IsUnc)
				{
					try{
						System.Diagnostics.Process.Start(linkUri.AbsoluteUri);
					}
					catch{
					}
				}
			}

			Cursor.Current = Cursors.Default;

		}


		private void timerAutoReceive_Tick(object sender, EventArgs e)
		{
			// A timer-started receive mutes error boxes and marks the run as automatic, so new
			// mail can trigger the dialog or beep.
			_isAutoReceiving = true;
			_showErrMsg = false;
			menuMailReceive_Click(null, null);
		}


	// end class
	}
// end namespace
}
